Imports Pelbenor.PingTai.ElsaNix

''' <summary>
''' 013 group pick (MutiSelectTGroup) over the seeded menu groups (tgroup FType -100, template
''' -100) in the SQL Server stand-in.
''' </summary>
<Collection("Database")>
Public Class Part013_GroupPickTests
    Private ReadOnly m_Db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        m_Db = db
    End Sub

    <Fact>
    Public Sub Checking_a_group_picks_it_with_every_group_below_it()
        Dim selected As Integer
        Dim groups = ModalDriver.RunModal(Of MutiGroupSelect, Collection)(
            Sub(f)
                Dim root = CType(f.Controls.Find("TV", True)(0), TreeView).Nodes(0)
                Assert.Equal({"10(业务)", "97(平台)", "98(常用菜单)", "99(系统)"}, root.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
                root.Nodes(1).Checked = True
                CType(f.Controls.Find("Button1", True)(0), Button).PerformClick()
            End Sub,
            Function() ClsSelectItem.MutiSelectTGroup(-100, selected))
        Assert.Equal(1, selected)
        Dim ids = groups.Cast(Of Hashtable)().Select(Function(h) CInt(h("FID"))).ToArray()
        Assert.Equal({-32, -33, -12}, ids.Take(3).ToArray())   ' 97 平台 > 9701 平台管理 > 970101 单据定义 ...
        Assert.Equal("9701(平台管理)", groups(2)("FText"))
        Assert.Equal(ids.Length, ids.Distinct().Count())
        Assert.DoesNotContain(-10, ids)   ' 99 系统 was not checked
    End Sub
End Class
