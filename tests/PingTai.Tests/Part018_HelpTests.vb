Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 018 on the SQL Server stand-in: the help form (BaseTreeDgTab, template EnumCSTemplet.帮助) opened
''' by ClsPub.ShowFrom with Pelbenor.PingTai.RaltaTro.TreeDGTabEvent loaded by name; the sample
''' entry 入门 of 44_projects_receipts_help.sql.
''' </summary>
<Collection("Database")>
Public Class Part018_HelpTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        LoadFilterNames()
    End Sub

    ' The help form with the topic group picked and the first entry entered; its RTF pane.
    Private Shared Function OpenEntry(ByRef f As BaseTreeDgTab) As RichTextBox
        Dim opened As Form = Nothing
        ModalDriver.Watch(Sub() opened = New ClsPub().ShowFrom(Nothing, False, "ShowSelf919001", Pelbenor.PingTai.RaltaTro.EnumCSTemplet.帮助))
        f = Assert.IsType(Of BaseTreeDgTab)(opened)
        Dim tv = Descendants(f).OfType(Of TreeView)().First(Function(x) x.Nodes.Count > 0)
        tv.Nodes(0).Expand()
        ModalDriver.Watch(Sub() tv.SelectedNode = tv.Nodes(0).Nodes(0))
        Dim dg = f.TreeDg.DG
        ModalDriver.Watch(Sub()
                              dg.CurrentCell = Nothing
                              dg.CurrentCell = dg.Rows(0).Cells("FNo")
                          End Sub)
        Return Descendants(f.CsTab.TabPages(0)).OfType(Of RichTextBox)().Single()
    End Function

    <Fact>
    Public Sub HelpEntry_ShownInItsPane_EditedAndShownAgain()
        Dim f As BaseTreeDgTab = Nothing
        Dim seeded As String = BaseFunction.ExecReturnName("select FHFile from PelbeNorECKFCont where FID=1", "FHFile")
        Dim pane = OpenEntry(f)
        Try
            Assert.StartsWith("在左侧选择一个主题", pane.Text)
            Assert.True(pane.ReadOnly)
            Dim treeBar = CType(f.Controls.Find("TreeViewTB", True)(0), ToolStrip)
            ' 编辑内容: the editor opens on the entry's text; the user rewrites it and saves.
            Dim shown = ModalDriver.Boxes(Sub() ModalDriver.RunModal(Of Pelbenor.PingTai.RaltaTro.HelpEdit)(
                Sub(d)
                    ' (Mono writes RTF of CJK text that it cannot read back, so the new text is Latin.)
                    Dim body = CType(d.Controls.Find("Txtbody", True)(0), RichTextBox)
                    Assert.NotEqual("", body.Text)
                    body.Text = "Pier extension: plan, build, accept."
                    ModalDriver.Press(CType(d.Controls.Find("TS", True)(0), ToolStrip), "Save")
                End Sub, ModalDriver.Clicking(treeBar, "EditHelp")))
            Assert.Equal({"保存成功"}, shown)
            Assert.StartsWith("Pier extension: plan, build, accept.", pane.Text)
        Finally
            f.Close()
        End Try
        ' Opened anew, the entry shows the saved text.
        pane = OpenEntry(f)
        Try
            Assert.StartsWith("Pier extension: plan, build, accept.", pane.Text)
        Finally
            f.Close()
            BaseFunction.ExecParam("update PelbeNorECKFCont set FHFile=@F where FID=1", "@F", seeded)
        End Try
    End Sub
End Class
