Imports Pelbenor.PingTai.PelbeNorDataView

''' <summary>
''' 009 PelbeNorTreeView, the group tree of the tree forms, over the seeded menu groups (tgroup
''' FType -100) in the SQL Server stand-in.
''' </summary>
<Collection("Database")>
Public Class Part009_TreeTests
    Private ReadOnly m_Db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        m_Db = db
    End Sub

    <Fact>
    Public Sub Group_tree_loads_levels_on_selection_and_opens_the_path_to_a_group()
        Using host As New Form
            Dim tree As New PelbeNorTreeView With {.Dock = DockStyle.Fill}
            host.Controls.Add(tree)
            host.Show()
            tree.m_BsTransactionDs = New DataSet
            tree.m_FGroupType = -100
            tree.m_RootTreeText = "菜单"
            ModalDriver.Watch(AddressOf tree.Run)

            Dim root = tree.TV.Nodes(0)
            Assert.Equal("菜单", root.Text)
            Assert.Equal({"10(业务)", "97(平台)", "98(常用菜单)", "99(系统)"}, root.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
            Assert.Equal(0, root.Nodes(3).Nodes.Count)

            ' -19 主界面 lies under 9901 系统设置 under 99 系统: each level is loaded as it is opened,
            ' from the root the tree forms select first.
            tree.SelectedNode = root
            ModalDriver.Watch(Sub() tree.ExpandAndSelectTreeNode(-19))
            Assert.Equal("990101(主界面)", tree.SelectedNode.Text)
            Assert.Equal({"9901(系统设置)", "9902(帮助)"}, root.Nodes(3).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        End Using
    End Sub
End Class
