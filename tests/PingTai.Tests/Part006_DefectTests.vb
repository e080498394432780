Imports System.IO
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.BillTransaction

''' <summary>
''' 006's administration jobs as a user runs them from the program's forms, over the SQL Server
''' stand-in: a user account saved in 用户管理 (9) logs in; a bill defined in the designer with a
''' looked-up name it saves takes two lines; the formula editor follows the row moved to; a button
''' row typed in 按钮 is saved; 1143's new row takes the form it was opened for; rows added in the
''' grid editor (1111) get their own ids; the menu manager links a form to a node with no form, and
''' (platform login) makes two new groups under the selected one.
''' </summary>
<Collection("Database")>
Public Class Part006_DefectTests
    Inherits SignedInTests
    Private ReadOnly m_Db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        MyBase.New("Admin", "PingTai")
        m_Db = db
    End Sub

    Private Shared Function FindNode(nodes As TreeNodeCollection, tag As Integer) As TreeNode
        For Each n As TreeNode In nodes
            If Val(n.Tag) = tag Then Return n
            Dim found = FindNode(n.Nodes, tag)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ' A tree list (ShowFrom of an FType -1 template) with the group of that tag selected by the user.
    Friend Shared Function OpenTreeAt(tempID As Integer, ParamArray path() As Integer) As BaseTreeDG
        Dim f = OpenForm(Of BaseTreeDG)(tempID)
        Dim tv As TreeView = CType(f.Controls.Find("TV", True)(0), PelbeNorDataView.PelbeNorTreeView).TV
        For Each tag As Integer In path
            ModalDriver.Watch(Sub() tv.SelectedNode = FindNode(tv.Nodes, tag))
        Next
        Return f
    End Function

    <Fact>
    Public Sub UserAccount_SavedIn9_GetsItsEmployeeNameAndIdAndLogsIn()
        BaseFunction.ExecNoReturn("insert into tgroup(FID,FNo,FName,FType,FParentID) values(991301,'91','职员组',9,0)")
        Dim f As BaseTreeDG = OpenTreeAt(9, 991301)
        Try
            Dim shown As List(Of String) = Nothing
            Assert.Empty(ClickInto(Of BaseDG)(f.TS, "Add",
                Sub(d)
                    d.DG.CurrentCell = Nothing
                    d.DG.SetGridCellText(0, "FNo", "u913")
                    d.DG.SetGridCellText(0, "FHEmpNo_FHname", "孙七")
                    d.DG.SetGridCellText(0, "FPWD", "pw913")
                    ' The employee id is typed last: its cell is still being edited when Save is clicked.
                    d.DG.CurrentCell = d.DG.Rows(0).Cells("FHEmpNo_FHEmpNoID")
                    d.DG.BeginEdit(True)
                    d.DG.EditingControl.Text = "913"
                    shown = Click(d.TS, "Save")
                End Sub))
            Assert.Equal({"保存成功"}, shown)
        Finally
            f.Close()
        End Try
        Dim row As DataRow = BaseFunction.GetDataTable("select * from bsuser where FNo='u913'", "u").Rows(0)
        Assert.Equal(913, CInt(row("FID")))
        Assert.Equal("孙七", row("FName").ToString)
        Assert.Equal(913, CInt(row("FHEmpNoID")))
        ' The login form against the accounts file that points at this database.
        PelbeNorEnum.g_AppPath = Path.Combine(Path.GetTempPath(), "Part006" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(PelbeNorEnum.g_AppPath)
        File.WriteAllText(Path.Combine(PelbeNorEnum.g_AppPath, "Account.ini"), "[Account]" & vbCrLf & "Count=1" & vbCrLf & "Name0=测试" & vbCrLf & "ConnString0=" & m_Db.ConnString & vbCrLf & "LoginText0=" & vbCrLf)
        Dim boxes As Integer
        Assert.True(Part025_LoginTests.Login("u913", "pw913", boxes).m_OK)
        Assert.Equal(913, PelbeNorEnum.g_UserFID)
        Assert.Equal("孙七", PelbeNorEnum.g_UserName)
    End Sub

    <Fact>
    Public Sub DesignedBill_WithASavedLookupName_SavesTwoLinesAndReadsThemBack()
        Dim id As Integer = Part006_DesignerTests.DefineForm("单据", "领料", "PT6Pick")
        ' The field editor on the lines page: a lookup of the users (template 9) whose name is saved.
        Part006_DesignerTests.AddField(id, 1, "领料人", "FEMan", 0,
            Sub(fe)
                fe.Controls.Find("TextBox4", True)(0).Text = "50"
                fe.Controls.Find("TxtSelItemCls", True)(0).Text = "9 用户"
                fe.Controls.Find("TxtSelFieldName", True)(0).Text = "用户名称"
                CType(fe.Controls.Find("CheckBoxSave", True)(0), CheckBox).Checked = True
            End Sub, {"此字段为从其他资料选择而来,通常不需要保存,<Yes>需要保存,<No>不需要保存", "保存成功"})
        Dim f = OpenEdit(Of BaseTextDG)(id, 0), fid As Integer
        Try
            f.DG.CurrentCell = Nothing
            f.DG.Rows(0).Cells("FEMan").Value = "Admin"
            f.DG.Rows(0).Cells("FEMan_FEManID").Value = 1
            Dim r = f.DG.Rows(f.DG.Rows.Add())
            r.Cells("FEMan").Value = "孙七"
            r.Cells("FEMan_FEManID").Value = 913
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            fid = f.m_FID
        Finally
            f.Close()
        End Try
        Dim lines = BaseFunction.GetDataTable("select FEIndex,FEMan,FEManID from PT6PickEntry where FEID=" & fid & " order by FEIndex", "e")
        Assert.Equal({"Admin", "孙七"}, lines.Rows.Cast(Of DataRow).Select(Function(l) l("FEMan").ToString).ToArray())
        Assert.NotEqual(lines.Rows(0)("FEIndex"), lines.Rows(1)("FEIndex"))
        f = OpenEdit(Of BaseTextDG)(id, fid)
        Try
            Assert.Equal("孙七", f.DG.GetGridCellValue(1, "FEMan"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FormulaEditor_TextTypedForARowStaysWithThatRow()
        BaseFunction.ExecNoReturn("insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType) values(991302,0,1,'FHQty','数量',2)" & vbCrLf &
                                  "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType) values(991302,0,2,'FHAmount','金额',2)")
        Using fm As New Formula With {.m_FTempID = 991302, .m_MapName = "FHQty"}
            ModalDriver.Watch(AddressOf fm.Show)
            Dim dg As DataGridView = CType(fm.Controls.Find("DG", True)(0), DataGridView)
            Dim box As TextBox = CType(fm.Controls.Find("TextBox1", True)(0), TextBox)
            ModalDriver.Watch(Sub() dg.CurrentCell = dg.Rows(1).Cells("FHHeadText"))
            box.Text = "[数量]*2"
            ' Moving back to 数量 shows its own (empty) formula and keeps 金额's.
            ModalDriver.Watch(Sub() dg.CurrentCell = dg.Rows(0).Cells("FHHeadText"))
            Assert.Equal("", box.Text)
            Assert.Equal("[数量]*2", dg.Rows(1).Cells("FHText").Value)
            Assert.Equal("", CStr(dg.Rows(0).Cells("FHText").Value & ""))
            fm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ButtonEditor_RowTypedIntoTheGridIsSaved()
        Using f As New EditButton With {.m_FTempID = 991303}
            f.Show()
            Dim dg As DataGridView = f.Controls.OfType(Of DataGridView).Single()
            ' Typed into the new row as a user does: the command, then the name.
            For Each cell In {"FHKey|Add", "FHName|新增"}
                dg.CurrentCell = dg.Rows(dg.RowCount - 1).Cells(cell.Split("|"c)(0))
                If cell.StartsWith("FHName") Then dg.CurrentCell = dg.Rows(0).Cells("FHName")
                dg.BeginEdit(True)
                dg.EditingControl.Text = cell.Split("|"c)(1)
                dg.EndEdit()
            Next
            Dim save = GetType(EditButton).GetMethod("ButtonSave_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Assert.Equal({"保存成功"}, Boxes(Sub() save.Invoke(f, {Nothing, EventArgs.Empty})))
        End Using
        Dim row As DataRow = BaseFunction.GetDataTable("select * from bsbutton where FHType=991303", "b").Rows(0)
        Assert.Equal("Add", row("FHKey").ToString)
        Assert.Equal("新增", row("FHName").ToString)
        Assert.True(CInt(row("FID")) > 86)   ' a new id after the seeded buttons
    End Sub

    <Fact>
    Public Sub EventFunctions1143_NewRowTakesTheFormItWasOpenedFor()
        ' The designer's 事件函数 button opens the 1143 list for the selected form (BrowerTrans).
        Dim f As BaseDGView = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowFrom(Nothing, False, "EventFunction1143", 1143, New Hashtable From {{"TempID", 9}}))
        Try
            Dim shown As String = Nothing, saved As List(Of String) = Nothing
            Assert.Empty(ClickInto(Of BaseText)(f.DgView.TS, "Add",
                Sub(c)
                    shown = c.GetHeadText("FHTempID")
                    c.SetHeadCtlText("FNo", "E9")
                    c.SetHeadCtlText("FHEventNoID", "5")
                    c.SetHeadCtlText("FHCanShu", "abc")
                    saved = Click(c.TS, "Save")
                End Sub))
            Assert.Equal({"保存成功"}, saved)
            Assert.Equal("9", shown)
        Finally
            f.Close()
        End Try
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from PTBaseFunctionExec where FNo='E9' and FHTempID=9 and FHEventNoID=5 and FHCanShu='abc'"))
    End Sub

    <Fact>
    Public Sub MergedTitles1111_TwoNewRowsKeepTwoIds()
        ' As the designer's 合并 opens it (BrowerTrans.Edit1111) for template 9.
        Dim ds As DataSet = BaseFunction.GetDataSet("select *,1 FInDb from PelbeNorDbTitle where FHTempID=9")
        Dim d As BaseDG = Nothing
        ModalDriver.Watch(Sub() d = New ClsPub().ShowBaseDG("EditMutichecker_1111", 1111, 0, ds, New Hashtable From {{"TempID", "9"}, {"ShowDialog", False}}))
        d = Application.OpenForms.OfType(Of BaseDG)().Single()
        Try
            d.DG.CurrentCell = Nothing
            d.DG.SetGridCellText(0, "FHHeadText", "编号")
            d.DG.SetGridCellText(0, "FHGuanLian", "FNo")
            d.DG.Rows.Add()
            d.DG.SetGridCellText(1, "FHHeadText", "名称")
            d.DG.SetGridCellText(1, "FHGuanLian", "FName")
            d.DG.SetGridCellText(1, "FHTempID", "9")
            Assert.Equal({"保存成功"}, Click(d.TS, "Save"))
        Finally
            d.Close()
        End Try
        Dim ids = BaseFunction.GetDataTable("select FID from PelbeNorDbTitle where FHTempID=9", "t").Rows.Cast(Of DataRow).Select(Function(r) CInt(r("FID"))).ToList()
        Assert.Equal(2, ids.Count)
        Assert.DoesNotContain(0, ids)
        Assert.NotEqual(ids(0), ids(1))
    End Sub

    <Fact>
    Public Sub MenuManager_TwoNewGroups_AreMadeUnderTheSelectedGroup()
        Dim f As BaseTreeDG = OpenTreeAt(-100, -32)
        Try
            For Each no In {"99251", "99252"}
                Assert.Empty(ModalDriver.RunModal(Of frmGroup, List(Of String))(
                    Sub(g)
                        Ctl(Of TextBox)(g, "TextBox1").Text = no
                        Ctl(Of TextBox)(g, "TextBox2").Text = "组" & no
                        Assert.Equal({"保存成功"}, ModalDriver.Boxes(Sub() Ctl(Of Button)(g, "Button1").PerformClick()))
                    End Sub,
                    Function() Click(f.TS, "AddGroup")))
            Next
        Finally
            f.Close()
        End Try
        Assert.Equal({"-32", "-32"}, BaseFunction.GetDataTable("select FParentID from tgroup where FNo in ('99251','99252')", "g").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray())
    End Sub

    <Fact>
    Public Sub MenuManager_RightsOnTheRootAndExportWithNoNode_DoNothing()
        Dim f As BaseTreeDG = OpenTreeAt(-100, 0)
        Try
            Assert.Empty(Click(f.TS, "QuanXian"))
            ModalDriver.Watch(Sub() CType(f.Controls.Find("TV", True)(0), PelbeNorDataView.PelbeNorTreeView).TV.SelectedNode = Nothing)
            Assert.Empty(Click(f.TS, "Export"))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MenuManager_NewGroupAfterCode100_IsProposedTheNextFreeCode()
        ' 平台管理 (9701) already has sub-groups 970199 and 9701100: a new one is proposed 9701101.
        BaseFunction.ExecNoReturn("insert into tgroup(FID,FNo,FName,FType,FParentID) values(991401,'970199','组99',-100,-33),(991402,'9701100','组100',-100,-33)")
        Dim auto As Integer = PelbeNorEnum.g_BaseItemNoAutoCreate
        PelbeNorEnum.g_BaseItemNoAutoCreate = 1   ' proposed codes on (setting 0102)
        Dim f As BaseTreeDG = OpenTreeAt(-100, -32, -33)
        Try
            Dim proposed As String = Nothing
            Assert.Empty(ModalDriver.RunModal(Of frmGroup, List(Of String))(
                Sub(g) proposed = Ctl(Of TextBox)(g, "TextBox1").Text,
                Function() Click(f.TS, "AddGroup")))
            Assert.Equal("9701101", proposed)
        Finally
            f.Close()
            PelbeNorEnum.g_BaseItemNoAutoCreate = auto
            BaseFunction.ExecNoReturn("delete from tgroup where FID in (991401,991402)")
        End Try
    End Sub

    <Fact>
    Public Sub MenuManager_NodeWithoutAForm_IsLinkedThroughItsEmptyRow()
        BaseFunction.ExecNoReturn("insert into tgroup(FID,FNo,FName,FType,FParentID) values(991304,'991304','新菜单',-100,-33)")
        ' A node with a form (单据定义) first, then the new node; its list has only the empty row.
        Dim f As BaseTreeDG = OpenTreeAt(-100, -32, -33, -12, 991304)
        Try
            Dim dg As DataGridView = CType(f.Controls.Find("DG", True)(0), DataGridView)
            dg.CurrentCell = dg.Rows(0).Cells("FNo")   ' the user clicks it
            Dim parent As Integer = -1, isNew As Boolean
            Assert.Empty(ClickInto(Of BaseText)(f.TS, "Edit", Sub(c)   ' 关联单据
                                                                 parent = c.m_ParentID
                                                                 isNew = c.m_IsNewRecord
                                                             End Sub))
            Assert.Equal(991304, parent)
            Assert.True(isNew)
        Finally
            f.Close()
        End Try
    End Sub
End Class
