Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 006's system forms with forms made in the designer, over the SQL Server stand-in: a form's own
''' system parameters (-116, from the designer's 设置), auxiliary data (-105), and a bill that needs
''' two approvers (多级审核 -108, approvers through -109) audited by each in turn.
''' </summary>
<Collection("Database")>
Public Class Part006_SystemTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        MyBase.New("管理员", "")
    End Sub

    <Fact>
    Public Sub SystemParameters_OfAFormSetFromTheDesigner_AndChangedAgain()
        Dim id As Integer = Part006_DesignerTests.DefineForm("卡片", "参数", "PT6Par")
        Dim d = Part023_LayoutTests.OpenDesignerOn(id)
        Try
            ' The value is saved twice, first 2 and then 3, so the second pass must find the row
            ' the first one wrote.
            For Each value In {"2", "3"}
                ' Setup opens the form's parameter grid modally; the Setup click itself shows no
                ' box, and only the grid's Save does.
                Assert.Empty(ModalDriver.RunModal(Of BaseDG, List(Of String))(
                    Sub(f)
                        ' The row is picked by its FHKey cell, and Single fails if that key is
                        ' missing or repeated.
                        Dim row = f.DG.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells("FHKey").Value) = "QueryPrintTitle")
                        Part040_EventFunctionTests.TypeIntoCell(f.DG, row.Index, "FHRealValue", value)
                        Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
                    End Sub,
                    Function() Click(d.TS, "Setup")))
            Next
        Finally
            d.Close()
        End Try
        ' The second change updates the stored row.
        Assert.Equal("3", BaseFunction.GetSysItem("QueryPrintTitle", id))
        ' GetSysItem reads the value by key and form id, and the single row shows that the second
        ' save did not add another.
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from SysItem where FHKey='QueryPrintTitle' and FBillID=" & id))
    End Sub

    ' The auxiliary data form as its menu opens it; its tree's top categories.
    Private Shared Function OpenAuxiliaryData(ByRef tree As TreeView) As BaseTreeDG
        Dim f = OpenForm(Of BaseTreeDG)(-105)
        ' Find can return several controls named TV, and the first one that has nodes is taken as
        ' the category tree.
        tree = f.Controls.Find("TV", True).OfType(Of TreeView)().First(Function(x) x.Nodes.Count > 0)
        tree.Nodes(0).Expand()
        Return f
    End Function

    <Fact>
    Public Sub AuxiliaryData_RowAddedToACategory_AndACategoryHiddenFromOtherLogins()
        ' g_LoginType is shared global state, so it is saved here and restored in Finally for the
        ' tests that follow.
        Dim saved = PelbeNorEnum.g_LoginType
        PelbeNorEnum.g_LoginType = "PingTai"
        Dim tree As TreeView = Nothing
        Dim f = OpenAuxiliaryData(tree)
        Try
            ' Category nodes carry their tgroup FID in Tag, and 386 is the category that gets a
            ' row and is then marked unused.
            Dim closed = tree.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) CStr(n.Tag) = "386")
            ModalDriver.Watch(Sub() tree.SelectedNode = closed)
            ' 新增 opens the grid editor of the category's rows: one added and saved.
            Assert.Empty(ModalDriver.RunModal(Of BaseDG, List(Of String))(
                Sub(g)
                    ' Row 0 of the editor's grid is the new row being typed in.
                    Part040_EventFunctionTests.TypeIntoCell(g.DG, 0, "FNo", "9")
                    Part040_EventFunctionTests.TypeIntoCell(g.DG, 0, "FName", "暂停")
                    Assert.Equal({"保存成功"}, Click(g.TS, "Save"))
                End Sub,
                Function() Click(f.TS, "Add")))
            ' The added row is stored in bssubmessage with the category's FID as its FParentID.
            Assert.Equal("暂停", BaseFunction.ExecReturnName("select FName from bssubmessage where FParentID=386 and FNo='9'", "FName"))
            ' UnUse acts on the selected category, and the check after closing shows its tgroup
            ' FVisible set to 0.
            Assert.Equal({"修改成功"}, Click(f.TS, "UnUse"))
        Finally
            f.Close()
        End Try
        Assert.Equal("0", BaseFunction.ExecReturnName("select FVisible from tgroup where FID=386", "FVisible"))
        ' Other logins see only the categories in use.
        PelbeNorEnum.g_LoginType = ""
        ' Reopened with an empty login type, the tree still lists 385 but leaves out 386.
        f = OpenAuxiliaryData(tree)
        Try
            Dim shown = tree.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) CStr(n.Tag)).ToList()
            Assert.Contains("385", shown)
            Assert.DoesNotContain("386", shown)
        Finally
            f.Close()
            PelbeNorEnum.g_LoginType = saved
            ' FVisible is set back to 1 so that later tests on the shared database find the
            ' category in use.
            BaseFunction.ExecNoReturn("update tgroup set FVisible=1 where FID=386")
        End Try
    End Sub

    <Fact>
    Public Sub TwoApprovers_SetIn108_AuditTheBillEachInTurn()
        ' With FMutiCheck and FMutiCheckByOrder set to 1, the designed bill needs several
        ' approvers who audit in order.
        Dim id As Integer = Part007_DesignedFormTests.DesignedBill("PT6Two", Sub(def)
                                                                             def.SetHeadCtlText("FMutiCheck", "1")
                                                                             def.SetHeadCtlText("FMutiCheckByOrder", "1")
                                                                         End Sub)
        ' AddChecker adds a second approval field, which gives the two fields FHChecker1 and
        ' FHChecker2 that the grid below lists.
        Part007_DesignedFormTests.AddChecker(id, "审核人二")
        Assert.Equal({"保存成功"}, Part006_DesignerTests.PutOnMenu(id, 9625))
        ' Two users with the bill's audit rights, as the rights dialog grants them.
        BaseFunction.ExecNoReturn("insert into bsuser(FID,FNo,FName) values(9621,'u9621','张三') insert into bsuser(FID,FNo,FName) values(9622,'u9622','李四')")
        For Each u In {"u9621", "u9622"}
            ' Each user is granted every right whose FID is the bill id followed by an underscore;
            ' [_] makes LIKE match a literal underscore, not any character.
            BaseFunction.ExecNoReturn("insert into bsrightgrant(FUserID,FRightID) select '" & u & "',FID from bsrightlist where FID like '" & id & "[_]%'")
        Next
        ' 多级审核: the bill's two approval fields, one approver each.
        Dim f = OpenForm(Of BaseTreeBill)(-108)
        Try
            Dim node = f.TV.TV.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) CStr(n.Tag) = id.ToString)
            ModalDriver.Watch(Sub() f.TV.SelectedNode = node)
            Assert.Equal({"FHChecker1", "FHChecker2"}, f.DG.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("MapName").Value)).ToArray())
            For Each level In {0, 1}
                ' The field's row is made current first so that Add attaches the new approver to
                ' that approval field.
                f.DG.CurrentCell = f.DG.Rows(level).Cells("HeadText")
                ' Level 0 gives u9621 and level 1 gives u9622, which matches the rows that
                ' BsMutiCheck must hold.
                Dim user = "u962" & (level + 1)
                Assert.Empty(ModalDriver.RunModal(Of BaseDG, List(Of String))(
                    Sub(g)
                        Part040_EventFunctionTests.TypeIntoCell(g.DG, 0, "FNo", user)
                        Assert.Equal({"保存成功"}, Click(g.TS, "Save"))
                    End Sub,
                    Function() Click(f.TS, "Add")))
            Next
        Finally
            f.Close()
        End Try
        ' Each row's columns are joined with |, so level 0 reads FHChecker1|u9621|0, and ordering
        ' by FLevel fixes the order.
        Assert.Equal({"FHChecker1|u9621|0", "FHChecker2|u9622|1"}, BaseFunction.GetDataSet("select FMapName,FNo,FLevel from BsMutiCheck where FType=" & id & " order by FLevel").Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
        ' The bill saved, then audited by each approver in turn.
        Dim fid As Integer
        Part007_DesignedFormTests.InNewBill(id, Sub(bill)
                                                    Part007_DesignedFormTests.SaveOneLine(bill, "SH01", "螺母", 2)
                                                    ' m_FID of the saved bill is kept so that each
                                                    ' approver can reopen that same record.
                                                    fid = bill.m_FID
                                                End Sub)
        ' audit switches the global user and then opens the bill anew, so each click is judged on
        ' that user's rights; the bill is closed even if Click throws.
        Dim audit = Function(user As String, name As String, button As String) As List(Of String)
                        PelbeNorEnum.g_UserID = user : PelbeNorEnum.g_UserName = name
                        Dim bill = OpenEdit(Of BaseTextDG)(id, fid)
                        Try
                            Return Click(bill.TS, button)
                        Finally
                            bill.Close()
                        End Try
                    End Function
        ' status joins FHStatusID and both checker names from the single PT6Two row, so an empty
        ' checker shows as nothing between the bars.
        Dim status = Function() String.Join("|", BaseFunction.GetDataSet("select FHStatusID,FHChecker1,FHChecker2 from PT6Two").Tables(0).Rows(0).ItemArray)
        ' The second approver is refused while the first level is still unaudited.
        Assert.Contains("您没有当前级别操作的权限", audit("u9622", "李四", "Check").Single())
        Assert.Equal({"审核成功"}, audit("u9621", "张三", "Check"))
        Assert.Equal("51|张三|", status())
        Assert.Equal({"审核成功"}, audit("u9622", "李四", "Check"))
        Assert.Equal("51|张三|李四", status())
        ' Un-audit goes back down: the second approver first.
        Assert.Contains("您没有当前级别的操作权限", audit("u9621", "张三", "UnCheck").Single())
        ' Un-audit runs in reverse, and after both steps the status is back to 50 with both
        ' checker names empty.
        Assert.Equal({"反审核成功"}, audit("u9622", "李四", "UnCheck"))
        Assert.Equal({"反审核成功"}, audit("u9621", "张三", "UnCheck"))
        Assert.Equal("50||", status())
    End Sub
End Class
