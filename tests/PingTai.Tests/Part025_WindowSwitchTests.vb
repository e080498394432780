''' <summary>
''' 025's main window in platform mode, started as the program starts it (its Load opens the menu
''' manager -100 and the form designer -102 as MDI children with toolbar buttons): the toolbar button
''' and the menu item of a window that is already open bring it back to the front.
''' </summary>
<Collection("Database")>
Public Class Part025_WindowSwitchTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        MyBase.New("Admin", "PingTai")
    End Sub

    <Fact>
    Public Sub Toolbar_button_and_menu_item_bring_the_open_window_to_the_front()
        Dim f = MainWindow(True, "PingTai")
        Try
            Dim menuForm = f.MdiChildren.Single(Function(c) c.Name = "ShowSelf-100")
            Dim designer = f.MdiChildren.Single(Function(c) c.Name = "ShowSelf-102")
            Assert.Same(designer, f.ActiveMdiChild)
            ' The toolbar button of the menu manager (its Tag is the window's name).
            Dim tb = CType(f.Controls.Find("TB", True)(0), ToolStrip)
            Dim button = tb.Items.Cast(Of ToolStripItem)().Single(Function(i) CStr(i.Tag) = menuForm.Name)
            ModalDriver.Watch(Sub() ModalDriver.Press(tb, button))
            Assert.Same(menuForm, f.ActiveMdiChild)
            ' 平台 > 平台管理 > 单据定义 again: the open designer comes back, no second one opens.
            ModalDriver.Watch(Sub() FindItem(f.Menu.MenuItems, "-12").PerformClick())
            Assert.Same(designer, f.ActiveMdiChild)
            Assert.Equal(1, f.MdiChildren.Count(Function(c) c.Name = "ShowSelf-102"))
        Finally
            CloseMainWindow(f)
        End Try
    End Sub
End Class
