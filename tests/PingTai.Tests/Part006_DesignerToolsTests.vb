Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' The form designer's (-102, BrowerTrans) cut and paste of a form definition into another group,
''' and its export of a definition as a script through 038's generator; the log list's (1114,
''' BaseQueryTrans) 删除日志 with its date dialog (Filter1114). Over the SQL Server stand-in.
''' </summary>
<Collection("Database")>
Public Class Part006_DesignerToolsTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        MyBase.New("管理员", "")
    End Sub

    <Fact>
    Public Sub CutAndPaste_MovesTheFormIntoTheGroupPicked()
        ' DefineForm saves a card form through the -103 editor and returns its FID, so cut and
        ' paste act on a form that already exists in bstransaction.
        Dim id As Integer = Part006_DesignerTests.DefineForm("卡片", "剪切", "PT6Cut")
        ' A second designer group of type -102 gives the paste a target, and its FID 9612 is also
        ' the tree node's Tag that the lookup below matches.
        BaseFunction.ExecNoReturn("insert into tgroup(FID,FNo,FName,FType,FParentID) values(9612,'9612','其他',-102,0)")
        Dim d = Part023_LayoutTests.OpenDesignerOn(id)
        Try
            ' Cut shows no message box; the move is only checked after Past has run with another
            ' node selected.
            Assert.Empty(Click(d.TS, "Cut"))
            ' The target is searched among the children of the tree's first root, whose Tag holds
            ' each group's FID as text.
            Dim other = d.TV.TV.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) CStr(n.Tag) = "9612")
            ModalDriver.Watch(Sub() d.TV.SelectedNode = other)
            Assert.Equal({"粘贴成功"}, Click(d.TS, "Past"))
        Finally
            d.Close()
        End Try
        ' The paste is read back from the database: the form's FParentID must now equal the picked
        ' group's FID.
        Assert.Equal(9612, CInt(BaseFunction.ExecReturnName("select FParentID from bstransaction where fid=" & id, "FParentID")))
    End Sub

    <Fact>
    Public Sub Export_ScriptOfTheDefinitionRestoresIt()
        Dim id As Integer = Part006_DesignerTests.DefineForm("卡片", "导出", "PT6Exp")
        Dim script As String = Nothing
        Dim d = Part023_LayoutTests.OpenDesignerOn(id)
        Try
            ' RunModal drives the tool dialog that Export shows modally: the first delegate works
            ' the dialog while it is open, and the second makes the click and returns its message
            ' boxes.
            ModalDriver.RunModal(Of CalsaVan.PingTai.SoftTools.tool, List(Of String))(
                Sub(f)
                    Assert.Equal(id.ToString, f.Controls.Find("TextBox1", True)(0).Text)
                    CType(f.Controls.Find("Button1", True)(0), Button).PerformClick()   ' 生成Insert
                    script = f.Controls.Find("RichTextBox1", True)(0).Text
                End Sub,
                Function() Click(d.TS, "Export"))
        Finally
            d.Close()
        End Try
        ' The template count is taken before the delete so that the restored definition can be
        ' compared with it.
        Dim fields As Integer = BaseFunction.ExecReturnRowCount("select * from bstemplate where ftype=" & id)
        BaseFunction.ExecNoReturn("delete from bstransaction where fid=" & id & " delete from bstemplate where ftype=" & id)
        ' The script separates its batches with a go line after CRLF, so each piece is run on its
        ' own, and RemoveEmptyEntries drops any empty piece.
        For Each batch In script.Split({vbCrLf & "go"}, StringSplitOptions.RemoveEmptyEntries)
            BaseFunction.ExecNoReturn(batch)
        Next
        Assert.Equal("导出", BaseFunction.ExecReturnName("select FDescription from bstransaction where fid=" & id, "FDescription"))
        Assert.Equal(fields, BaseFunction.ExecReturnRowCount("select * from bstemplate where ftype=" & id))
    End Sub

    <Fact>
    Public Sub LogPurge_DeletesTheLogRowsAfterTheDayPicked()
        ' BsLog is emptied first so that the checks below see only these two rows, one before the
        ' picked day and one after it.
        BaseFunction.ExecNoReturn("delete from BsLog insert into BsLog(FUserName,FText,FCDate) values('a','旧','2026-01-05') insert into BsLog(FUserName,FText,FCDate) values('b','新','2026-03-05')")
        Dim list = OpenForm(Of BaseDGView)(1114)
        Try
            Dim boxes = ModalDriver.RunModal(Of Pelbenor.PingTai.BillTransaction.Filter1114, List(Of String))(
                Sub(f)
                    f.Controls.OfType(Of DateTimePicker)().Single().Value = New Date(2026, 2, 1)
                    f.Controls.OfType(Of Button)().First(Function(b) b.Text = "确定").PerformClick()
                End Sub,
                Function() Click(list.DgView.TS, "DeleteLog"))
            Assert.Equal({"删除成功"}, boxes)
            ' The list reloads after the delete and holds only the older row.
            Assert.Equal({"旧"}, list.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FText"))).ToArray())
        Finally
            list.Close()
        End Try
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BsLog"))
    End Sub
End Class
