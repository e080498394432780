Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.ElsaNix

''' <summary>
''' 008's grid editor and head panel as users run them, over the SQL Server stand-in: approvers typed
''' into 多级审核's grid (-109) belong to their form's field; a salesperson's code typed into 041's grid
''' (10150) is looked up when the user moves on; a form picked for a menu item (-100) stays when the
''' user leaves the field; a bill's number already stored is refused for a new bill and for a reopened one changed to it.
''' </summary>
<Collection("Database")>
Public Class Part008_DefectTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        PelbeNorEnum.g_SelectedTemplateCol = New Collection
    End Sub

    ' Text typed into a grid cell as a user does; the cell stays in edit until the user moves on.
    Friend Shared Sub TypeInto(dg As DataGridView, row As Integer, col As String, text As String)
        dg.CurrentCell = dg.Rows(row).Cells(col)
        dg.BeginEdit(True)
        dg.EditingControl.Text = text
    End Sub

    <Fact>
    Public Sub Approvers_TypedInto109_BelongToTheFieldOfTheirForm()
        ' As 多级审核 (-108) opens the approvers of form 9's field FHChecker1 (BrowerTrans.EditMutichecker).
        Dim ds As DataSet = BaseFunction.GetDataSet("select *,fname FNo_FName,1 FInDb from BsMutiCheck where ftype=9 and fmapname='FHChecker1'")
        ModalDriver.Watch(Sub() Call New ClsPub().ShowBaseDG("EditMutichecker", -109, 0, ds, New Hashtable From {{"FType", 9}, {"MapName", "FHChecker1"}, {"ShowDialog", False}}))
        Dim d As BaseDG = Application.OpenForms.OfType(Of BaseDG)().Single()
        Try
            TypeInto(d.DG, 0, "FNo", "Admin")
            TypeInto(d.DG, d.DG.RowCount - 1, "FNo", "Admin")   ' the second line in the new row
            Assert.Equal({"保存成功"}, Click(d.TS, "Save"))
        Finally
            d.Close()
        End Try
        Assert.Equal({"Admin|9|FHChecker1", "Admin|9|FHChecker1"}, BaseFunction.GetDataSet("select FNo,FType,FMapName from BsMutiCheck where FType=9 order by FID").Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub SalespersonCodeTypedInto10150_IsLookedUpWhenTheUserMovesOn()
        ' As 041's 分配业务员 opens it (QueryTrans: ShowEdit(10150, ...)).
        ModalDriver.Watch(Sub() Call New ClsPub().ShowEdit(10150, 0, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        Dim d As BaseDG = Application.OpenForms.OfType(Of BaseDG)().Single()
        Try
            TypeInto(d.DG, 0, "FHYWYBH", "E002")
            TypeInto(d.DG, d.DG.RowCount - 1, "FHYWYBH", "E003")   ' the second one in the new row
            d.DG.CurrentCell = d.DG.Rows(0).Cells("FHYWYBH_FHName")
            Assert.Equal({"王芳|2", "刘强|3"}, {0, 1}.Select(Function(r) d.DG.GetGridCellValue(r, "FHYWYBH_FHName") & "|" & d.DG.GetGridCellValue(r, "FHYWYBH_FHYWYBHID")).ToArray())
        Finally
            d.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MenuCard_FormPickedFromTheListStaysWhenTheUserMovesOn()
        BaseFunction.ExecNoReturn("insert into tgroup(FID,FNo,FName,FType,FParentID) values(991306,'991306','新菜单',-100,-33)")
        ' 菜单管理 (platform mode): 关联单据 on a menu item without a form opens a new card.
        PelbeNorEnum.g_LoginType = "PingTai"
        Dim f As BaseTreeDG = Part006_DefectTests.OpenTreeAt(-100, -32, -33, 991306)
        Try
            Dim dg As DataGridView = CType(f.Controls.Find("DG", True)(0), DataGridView)
            dg.CurrentCell = dg.Rows(0).Cells("FNo")
            Assert.Empty(ClickInto(Of BaseText)(f.TS, "Edit", Sub(c)
                Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                Dim field As Control = c.GB.GetHeadControl("FHManuNo")
                ' A double click opens the list of forms; the user double-clicks 客户资料 (1001).
                ModalDriver.RunModal(Of frmGroupSelectItem)(
                    Sub(list)
                        Dim grid = CType(list.Controls.Find("DG", True)(0), DataGridView)
                        Dim row = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("FID").Value) = "1001")
                        grid.CurrentCell = row.Cells("FID")
                        GetType(DataGridView).GetMethod("OnCellDoubleClick", Flags).Invoke(grid, {New DataGridViewCellEventArgs(0, row.Index)})
                    End Sub,
                    Sub() GetType(Control).GetMethod("OnDoubleClick", Flags).Invoke(field, {EventArgs.Empty}))
                ModalDriver.Leave(field)   ' the user moves on
                c.SetHeadCtlText("FNo", "991306")
                Assert.Equal({"保存成功"}, Click(c.TS, "Save"))
            End Sub))
        Finally
            f.Close()
        End Try
        Assert.Equal(1001, CInt(BaseFunction.ExecReturnName("select FTypeID from sysmanu where FParentID=991306", "FTypeID")))
    End Sub

    ' Bill template <id> over tables <table>/<table>E, numbered from BsMaxID: head 单号; lines 货品 (必录 text) and 数量.
    Private Shared Sub SeedBill(id As Integer, table As String)
        BaseFunction.ExecNoReturn("create table " & table & "(FID int primary key, FNo varchar(50))" & vbCrLf & "create table " & table & "E(FEID int, FEIndex int, FEItem varchar(50), FEQty decimal(18,2))" & vbCrLf &
            "insert into BsMaxID(FTable,FID) values('" & table & "',0)" & vbCrLf &
            "insert into BsTransaction(FID,FNo,FType,FParentID,FFormName,FHeadTable,FEntryTable) values(" & id & ",'" & id & "',-4,1,'单据','" & table & "','" & table & "E')" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType) values(" & id & ",0,1,'FNo','单号',1)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible) values(" & id & ",0,2,'FID','内码',7,0)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,FMustInput) values(" & id & ",1,1,'FEItem','货品',1,1)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType) values(" & id & ",1,2,'FEQty','数量',2)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible) values(" & id & ",1,3,'FEID','单据',7,0)" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible) values(" & id & ",1,4,'FEIndex','行号',7,0)")
    End Sub

    <Fact>
    Public Sub Bill_NewWithAStoredNumberIsRefused_ReopenedSavesUnchangedButNotWithAnotherStoredNumber()
        SeedBill(991341, "T34Bill")
        ' A bill (new: fid 0) with the number typed into its box (Nothing: left as it is), saved.
        Dim Save = Function(fid As Integer, no As String) As List(Of String)
                       Dim f = OpenEdit(Of BaseTextDG)(991341, fid)
                       Try
                           If no IsNot Nothing Then f.SetHeadCtlText("FNo", no)
                           If fid = 0 Then TypeInto(f.DG, 0, "FEItem", "A01")
                           Return Click(f.TS, "Save")
                       Finally
                           Boxes(Sub() f.Close())
                       End Try
                   End Function
        Const Refused As String = "数据库已存在与此相同编号的记录，请重新录入"
        Assert.Equal({"保存成功"}, Save(0, "B1"))
        Assert.Equal({Refused}, Save(0, "B1"))
        Assert.Equal({"保存成功"}, Save(0, ""))   ' an empty box takes a new number
        Dim saved = BaseFunction.GetDataSet("select FID,FNo from T34Bill order by FID").Tables(0).Rows
        Assert.Equal(2, saved.Count)
        Assert.NotEqual("B1", CStr(saved(1)("FNo")))
        Assert.Equal({"保存成功"}, Save(CInt(saved(0)("FID")), Nothing))
        Assert.Equal({Refused}, Save(CInt(saved(0)("FID")), CStr(saved(1)("FNo"))))
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from T34Bill where FNo='B1'"))
    End Sub

    <Fact>
    Public Sub Bill_ARequiredTextLineWithTextSaves_ARefusedLineCheckWritesNothing()
        SeedBill(991371, "T37Bill")
        Dim Lines = Function() BaseFunction.GetDataSet("select FEItem from T37BillE order by FEIndex").Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FEItem"))).ToArray()
        ' A new bill whose line has text in the required 货品 is saved with it.
        Dim f = OpenEdit(Of BaseTextDG)(991371, 0)
        Try
            f.SetHeadCtlText("FNo", "B1")
            TypeInto(f.DG, 0, "FEItem", "A01")
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
        Finally
            Boxes(Sub() f.Close())
        End Try
        Assert.Equal({"A01"}, Lines())
        Dim fid = CInt(BaseFunction.ExecReturnName("select FID from T37Bill", "FID"))
        ' Reopened, a second line without its 货品: refused, the stored lines stay and the editor keeps both.
        f = OpenEdit(Of BaseTextDG)(991371, fid)
        Try
            TypeInto(f.DG, 1, "FEQty", "5")
            f.DG.EndEdit()
            TypeInto(f.DG, 2, "FEItem", "A03")
            Assert.Equal({"必须录入第2行的:货品"}, Click(f.TS, "Save"))
            Assert.Equal("A01|5", f.DG.GetGridCellValue(0, "FEItem") & "|" & f.DG.GetGridCellValue(1, "FEQty"))
        Finally
            Boxes(Sub() f.Close())
        End Try
        Assert.Equal({"A01"}, Lines())
        ' A new bill refused the same way is not stored at all.
        f = OpenEdit(Of BaseTextDG)(991371, 0)
        Try
            f.SetHeadCtlText("FNo", "B2")
            TypeInto(f.DG, 0, "FEQty", "5")
            f.DG.EndEdit()
            TypeInto(f.DG, 1, "FEItem", "A02")
            Assert.Equal({"必须录入第1行的:货品"}, Click(f.TS, "Save"))
        Finally
            Boxes(Sub() f.Close())
        End Try
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from T37Bill"))
    End Sub
End Class
