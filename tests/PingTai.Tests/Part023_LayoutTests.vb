Imports Pelbenor.PingTai.SyroDor


''' <summary>
''' 023 RalteZa, the bill layout editor, as the form designer (-102, BrowerTrans) opens it from its
''' 格式 button for a bill made in the designer, over the SQL Server stand-in.
''' </summary>
<Collection("Database")>
Public Class Part023_LayoutTests
    Inherits SignedInTests
    Private ReadOnly m_Dir As String

    Public Sub New(db As DatabaseFixture)
        MyBase.New("管理员", "")
        ' A program folder of its own once the designer is open (it loads its plug-in from the
        ' program's): the editor's size and the columns hidden from 表体 are kept in ini files there
        ' by form id, which the next run's forms of the same id would read.
        m_Dir = IO.Path.Combine(IO.Path.GetTempPath(), "pt023-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(m_Dir)
    End Sub

    Public Overrides Sub Dispose()
        IO.Directory.Delete(m_Dir, True)
        MyBase.Dispose()
    End Sub

    ' The designer opened as its menu opens it, with the form's node picked under its group 01.
    Friend Shared Function OpenDesignerOn(id As Integer) As BaseTreeBill
        Dim d = OpenForm(Of BaseTreeBill)(-102)
        Dim root = d.TV.TV.Nodes(0)
        ModalDriver.Watch(Sub() d.TV.SelectedNode = root)
        Dim group = root.Nodes.Cast(Of TreeNode)().First(Function(n) CStr(n.Tag) = "1")
        ModalDriver.Watch(Sub() d.TV.SelectedNode = group)
        Dim node = group.Nodes.Cast(Of TreeNode)().First(Function(n) CStr(n.Tag) = id.ToString)
        ModalDriver.Watch(Sub() d.TV.SelectedNode = node)
        Return d
    End Function

    ' The layout editor as the designer's 格式 button opens it for form id; work runs in it.
    Private Sub InLayoutEditor(id As Integer, work As Action(Of RalteZa.BillFormFormat))
        Dim d = OpenDesignerOn(id)
        Dim program = PelbeNorEnum.g_AppPath
        PelbeNorEnum.g_AppPath = m_Dir
        Try
            ModalDriver.RunModal(Of RalteZa.BillFormFormat, Object)(work, Function() Click(d.TS, "Format"))
        Finally
            d.Close()
            PelbeNorEnum.g_AppPath = program
        End Try
    End Sub

    ' The head control of a field where a new record of the bill shows it.
    Private Shared Function PlaceInBill(id As Integer, mapName As String) As Drawing.Point
        Dim bill = OpenEdit(Of BaseTextDG)(id, 0)
        Try
            Return bill.GB.Controls(mapName).Location
        Finally
            bill.Close()
        End Try
    End Function

    <Fact>
    Public Sub LayoutSaved_IsWhatTheBillShowsWhenItOpensAgain_AndResetGivesTheDefault()
        Dim id As Integer = Part006_DesignerTests.DefineForm("单据", "布局", "PT23Bill")
        Dim original = PlaceInBill(id, "FNo")
        InLayoutEditor(id, Sub(f)
                               Dim fno = f.GB.Controls("FNo")
                               fno.Left = 300 : fno.Top = 40
                               Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
                           End Sub)
        Assert.Equal(New Drawing.Point(300, 40), PlaceInBill(id, "FNo"))
        InLayoutEditor(id, Sub(f) Assert.Equal({"还原将造成全部的格式信息丢失，是否确定进行?", "还原成功"}, Click(f.TS, "HuanYuan", DialogResult.Yes)))
        Assert.Equal(original, PlaceInBill(id, "FNo"))
    End Sub

    <Fact>
    Public Sub LayoutEditor_OpensWithRoomForTheLines_AndSavesThatSplitForTheBill()
        Dim id As Integer = Part006_DesignerTests.DefineForm("单据", "分隔", "PT23Split")
        Part006_DesignerTests.AddNumberField(id, 1, "数量", "FEQty")
        Dim head As Integer
        InLayoutEditor(id, Sub(f)
                               Assert.True(f.DG.Height > f.GB.Height, f.GB.Height & " of " & f.SplitContainer1.Height)
                               head = f.GB.Height
                               Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
                           End Sub)
        ' The bill opens with its head this high (BaseTextDG.3), unless the user's own split in its ini file overrides it.
        Assert.Equal(head, CInt(BaseFunction.ExecReturnName("select FGBHeight from bstransaction where fid=" & id, "FGBHeight")))
    End Sub

    <Fact>
    Public Sub BodyButton_ColumnHiddenThereIsHiddenInTheBillOpenedFromItsList()
        Dim id As Integer = Part006_DesignerTests.DefineForm("单据", "表体", "PT23Body")
        Part006_DesignerTests.AddNumberField(id, 1, "数量", "FEQty")
        Part006_DesignerTests.AddNumberField(id, 1, "单价", "FEPrice")
        InLayoutEditor(id, Sub(f)
                               Assert.Empty(ModalDriver.RunModal(Of SelvaBex.frmPrintSetup, List(Of String))(
                                   Sub(p)
                                       Dim columns = CType(p.Controls.Find("lvHead", True)(0), ListView).Items.Cast(Of ListViewItem)
                                       Assert.Equal({"数量", "单价"}, columns.Select(Function(c) c.Text).ToArray())
                                       columns.First().Checked = False
                                       columns.Last().Checked = True
                                       CType(p.Controls.Find("Button3", True)(0), Button).PerformClick()
                                   End Sub,
                                   Function() Click(f.TS, "BiaoTi")))
                           End Sub)
        PelbeNorEnum.g_AppPath = m_Dir
        Dim list = OpenForm(Of BaseDGView)(id)
        Try
            ModalDriver.RunModal(Of BaseTextDG, List(Of String))(
                Sub(bill)
                    Assert.False(bill.DG.Columns("FEQty").Visible)
                    Assert.True(bill.DG.Columns("FEPrice").Visible)
                End Sub,
                Function() Click(list.DgView.TS, "Add"))
        Finally
            list.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SetupButton_MakesTheFocusedHeadFieldMultiLine()
        Dim id As Integer = Part006_DesignerTests.DefineForm("单据", "多行", "PT23Multi")
        InLayoutEditor(id, Sub(f)
                               Dim box = CType(f.GB.Controls("FNo"), TextBox)
                               box.Focus()
                               ModalDriver.RunModal(Of RalteZa.Profile, Object)(
                                   Sub(p)
                                       CType(p.Controls.Find("CheckBox1", True)(0), CheckBox).Checked = True
                                       CType(p.Controls.Find("Button1", True)(0), Button).PerformClick()
                                   End Sub,
                                   Function() Click(f.TS, "Setup"))
                               Assert.True(box.Multiline)
                           End Sub)
        Assert.Equal(1, CInt(BaseFunction.ExecReturnName("select FMutiLine from bstemplate where ftype=" & id & " and mapname='FNo'", "FMutiLine")))
    End Sub
End Class
