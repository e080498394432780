Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 007's editors opened as the program opens them (ClsPub.ShowEdit), over the SQL Server stand-in:
''' a bill's sum row shows the totals of its lines; a saved bill refilled keeps the line being edited;
''' 附件 on a saved card opens the attachment manager (template -117) with the card's rows only, where a row is added as the card's
''' (numbered apart from another card's) and changed in place; a grid list's row the user may not edit opens read-only in its editor.
''' </summary>
<Collection("Database")>
Public Class Part007_DefectTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub Bill_SumRowShowsTheTotalOfTheLines()
        BaseFunction.ExecNoReturn("create table T13Sum(FID int primary key, FNo varchar(50))" & vbCrLf & "create table T13SumE(FEID int, FEIndex int, FEQty decimal(18,2))" & vbCrLf &
            "insert into BsTransaction(FID,FNo,FType,FParentID,FFormName,FHeadTable,FEntryTable) values(991311,'991311',-4,1,'合计','T13Sum','T13SumE')" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,FIsSum) values(991311,0,1,'FNo','单号',1,0)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,FIsSum) values(991311,1,1,'FEQty','数量',2,2)")
        Dim f = OpenEdit(Of BaseTextDG)(991311, 0)
        Try
            f.DG.CurrentCell = Nothing
            f.DG.Rows(0).Cells("FEQty").Value = 3
            ' The second line typed into the new row as a user does.
            f.DG.CurrentCell = f.DG.Rows(f.DG.Rows.Count - 1).Cells("FEQty")
            f.DG.BeginEdit(True)
            f.DG.EditingControl.Text = "5"
            f.DG.EndEdit()
            Dim sum As DataGridViewRow = f.DataGridViewSumRow.Rows(0)
            Assert.False(sum.IsNewRow)
            Assert.Equal(8D, CDec(sum.Cells("FEQty").Value))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Bill_SavedAndRefilled_KeepsTheTextOfTheCellBeingEdited()
        BaseFunction.ExecNoReturn("create table T13bBill(FID int primary key, FNo varchar(50))" & vbCrLf & "create table T13bBillE(FEID int, FEIndex int, FEItem varchar(50))" & vbCrLf &
            "insert into BsTransaction(FID,FNo,FType,FParentID,FFormName,FHeadTable,FEntryTable) values(991313,'991313',-4,1,'单据','T13bBill','T13bBillE')" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType) values(991313,0,1,'FNo','单号',1)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible) values(991313,0,2,'FID','内码',7,0)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType) values(991313,1,1,'FEItem','货品',1)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible) values(991313,1,2,'FEID','单据',7,0)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible) values(991313,1,3,'FEIndex','行号',7,0)")
        Dim f = OpenEdit(Of BaseTextDG)(991313, 0)
        Try
            f.SetHeadCtlText("FNo", "B1")
            f.DG.CurrentCell = f.DG.Rows(0).Cells("FEItem")
            f.DG.BeginEdit(True)
            f.DG.EditingControl.Text = "A01"   ' typed; Save refills the grid while the cell is edited
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Assert.Equal("A01", f.DG.EditingControl.Text)
            f.DG.CurrentCell = f.DG.Rows(1).Cells("FEItem")   ' the user moves on
            Assert.Equal("A01", f.DG.GetGridCellValue(0, "FEItem"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Card_FuJianListsTheAttachmentsOfTheRecord_AndARowAddedThereIsItsOwn()
        BaseFunction.ExecNoReturn("create table T13Card(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf & "insert into T13Card(FID,FNo,FName) values(7,'C7','卡片'),(8,'C8','卡片')" & vbCrLf &
            "insert into BsTransaction(FID,FNo,FType,FParentID,FFormName,FHeadTable) values(991312,'991312',-6,1,'卡片','T13Card')" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType) values(991312,0,1,'FID','内码',7)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType) values(991312,0,2,'FNo','编号',1)")
        Dim OpenCard = Function(fid As Integer) OpenEdit(Of BaseText)(991312, fid)
        ' 附件 on card fid: the rows listed there, then 新增 (or 修改 of the row listed) with its 说明 and 保存.
        Dim Attach = Sub(fid As Integer, button As String, text As String, listed As Integer)
                         Dim f = OpenCard(fid)
                         Try
                             Assert.Empty(ClickInto(Of BaseDGView)(f.TS, "FuJian", Sub(list)
                                                                                     Assert.Equal(-117, list.m_TempID)
                                                                                     Assert.Equal(listed, list.DgView.m_Ds.Tables(0).Rows.Count)
                                                                                     If listed > 0 Then list.DgView.DG.CurrentCell = list.DgView.DG.Rows(0).Cells("FHDescription")
                                                                                     Assert.Empty(ClickInto(Of BaseDG)(list.DgView.TS, button, Sub(d)
                                                                                                                                                Part040_EventFunctionTests.TypeIntoCell(d.DG, 0, "FHDescription", text)
                                                                                                                                                Assert.Equal({"保存成功"}, Click(d.TS, "Save"))
                                                                                                                                            End Sub))
                                                                                     Assert.Single(list.DgView.m_Ds.Tables(0).Rows)
                                                                                 End Sub))
                         Finally
                             f.Close()
                         End Try
                     End Sub
        Attach(7, "Add", "合同", 0)
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BsFuJianGuanLi where FHDescription='合同' and FHDate is not null and FHTempID=991312 and FHBillID=7"))
        ' Reopened, the card counts it in its title.
        Dim c = OpenCard(7)
        Try
            Assert.EndsWith("|1附件", c.Text)
        Finally
            c.Close()
        End Try
        ' The other card's list does not show it, and that card's own attachment is stored beside it;
        ' the first one, changed, keeps its one row.
        Attach(8, "Add", "发票", 0)
        Attach(7, "Edit", "合同二", 1)
        Assert.Equal({"7 合同二", "8 发票"}, BaseFunction.GetDataSet("select FHBillID,FHDescription from BsFuJianGuanLi where FHTempID=991312 order by FHBillID").Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1)).ToArray())
    End Sub

    <Fact>
    Public Sub GridList_RowTheUserMayNotEdit_OpensReadOnlyInTheEditor()
        BaseFunction.ExecNoReturn("create table T44Row(FID int primary key, FNo varchar(50), FBiller varchar(50))" & vbCrLf & "insert into T44Row values(1,'R1','李四')" & vbCrLf &
            "insert into BsDataRightrow(FHTempID,FHUserID,FHMapName,FHValue,FHViewRight,FHEditRight) values(99144,9144,'FBiller','',3,0)" & vbCrLf &
            "insert into BsDataRightrowJiaoSe(FHTempID,FHUserID,FHMapName,FHValue,FHViewRight,FHEditRight) values(99144,9144,'FBiller','',3,0)")
        Part007_FormTests.Template(99144, -2, "T44Row", "", {"0|FID|内码|7", "0|FNo|编号|1", "0|FBiller|制单人|1"})
        Dim l = OpenForm(Of BaseDGView)(99144)
        Dim saved As Object() = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_UserFID, PelbeNorEnum.g_UserName, PelbeNorEnum.g_JiaoSeID}
        Try
            SelectRow(l, 1)
            ' A user whose row right (his and his role's) lets him edit only the rows he made; this row is 李四's.
            PelbeNorEnum.g_UserID = "u9144" : PelbeNorEnum.g_UserFID = 9144 : PelbeNorEnum.g_UserName = "张三" : PelbeNorEnum.g_JiaoSeID = 9144
            Assert.Empty(ClickInto(Of BaseDG)(l.DgView.TS, "Edit", Sub(d) Assert.Equal({"只读状态不能保存"}, Click(d.TS, "Save"))))
        Finally
            PelbeNorEnum.g_UserID = saved(0) : PelbeNorEnum.g_UserFID = saved(1) : PelbeNorEnum.g_UserName = saved(2) : PelbeNorEnum.g_JiaoSeID = saved(3)
            l.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TreeTabEditor_NewRecordWithAStoredNumberIsRefused_WithNoNumberItTakesANewOne()
        BaseFunction.ExecNoReturn("create table T37Tab(FID int primary key, FNo varchar(50), FHName varchar(50), FHNamePingYin varchar(50), FParentID int)" & vbCrLf &
            "insert into T37Tab values(1,'A1','甲','',991381)" & vbCrLf & "insert into BsMaxID(FTable,FID) values('T37Tab',1)" & vbCrLf &
            "insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(991381,'G1','一组',99138,0,1)")
        Part007_FormTests.Template(99138, -1, "T37Tab", "", {"0|FID|内码|7", "0|FNo|编号|1", "0|FHName|名称|1", "0|FParentID|组|7"})
        ' 编辑方式 (set in the designer's -103) other than 0, -140 and -141: 新增 opens the tab editor.
        BaseFunction.ExecNoReturn("update BsTransaction set FTreeText='全部',FGroupType=99138,FHBillTypeID=1 where FID=99138")
        Dim f As BaseTreeDG = Part006_DefectTests.OpenTreeAt(99138, 991381)
        ' A new record, its number and name typed into the editor's fields, saved.
        Dim AddNew = Function(no As String, name As String) As List(Of String)
                         Dim shown As List(Of String) = Nothing
                         Assert.Empty(ClickInto(Of BaseTabToolStrip)(f.TS, "Add",
                             Sub(t)
                                 Dim tab = Descendants(t).OfType(Of CSTabCtl)().Single()
                                 tab.SetGridCellText("FNo", no)
                                 tab.SetGridCellText("FHName", name)
                                 shown = Click(t.TS, "Save")
                             End Sub))
                         Return shown
                     End Function
        Try
            Assert.Equal({"数据库已存在与此相同编号的记录，请重新录入"}, AddNew("A1", "乙"))
            Assert.Equal({"保存成功"}, AddNew("", "丙"))
        Finally
            f.Close()
        End Try
        Dim rows = BaseFunction.GetDataSet("select FNo,FHName from T37Tab order by FID").Tables(0).Rows
        Assert.Equal({"甲", "丙"}, rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FHName"))).ToArray())
        Assert.NotEqual("", CStr(rows(1)("FNo")))
    End Sub
End Class
