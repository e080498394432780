Imports WinAppMain

''' <summary>
''' 025's main window in platform mode, started as the program starts it (its Load opens the menu
''' manager -100 and the form designer -102 as MDI children with toolbar buttons): the toolbar button
''' and the menu item of a window that is already open bring it back to the front.
''' </summary>
<Collection("Database")>
Public Class Part025_WindowSwitchTests
    Implements IDisposable
    Private ReadOnly m_Saved As Object()

    Public Sub New(db As DatabaseFixture)
        m_Saved = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_ZhanDianID, PelbeNorEnum.g_AppPath, PelbeNorEnum.g_LoginType}
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        PelbeNorEnum.g_ZhanDianID = CInt(BaseFunction.ExecReturnName("insert into bsdenglu(FHUserID,FHUserName) values(1,'Admin') select cast(scope_identity() as int) FID", "FID"))
        PelbeNorEnum.g_UserID = "Admin"
        PelbeNorEnum.g_LoginType = "PingTai"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PelbeNorEnum.g_UserID = m_Saved(0) : PelbeNorEnum.g_ZhanDianID = m_Saved(1) : PelbeNorEnum.g_AppPath = m_Saved(2) : PelbeNorEnum.g_LoginType = m_Saved(3)
    End Sub

    <Fact>
    Public Sub Toolbar_button_and_menu_item_bring_the_open_window_to_the_front()
        Dim f As New frmMain With {.m_strCmd = "PingTai", .M_LoginText = ""}
        Try
            ModalDriver.Watch(Sub() f.AddManu())
            ModalDriver.Watch(Sub() f.Show())
            Dim menuForm = f.MdiChildren.Single(Function(c) c.Name = "ShowSelf-100")
            Dim designer = f.MdiChildren.Single(Function(c) c.Name = "ShowSelf-102")
            Assert.Same(designer, f.ActiveMdiChild)
            ' The toolbar button of the menu manager (its Tag is the window's name).
            Dim tb = CType(f.Controls.Find("TB", True)(0), ToolStrip)
            Dim button = tb.Items.Cast(Of ToolStripItem)().Single(Function(i) CStr(i.Tag) = menuForm.Name)
            Dim raise = GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ModalDriver.Watch(Sub() raise.Invoke(tb, {New ToolStripItemClickedEventArgs(button)}))
            Assert.Same(menuForm, f.ActiveMdiChild)
            ' 平台 > 平台管理 > 单据定义 again: the open designer comes back, no second one opens.
            ModalDriver.Watch(Sub() Part025_StartTests.FindItem(f.Menu.MenuItems, "-12").PerformClick())
            Assert.Same(designer, f.ActiveMdiChild)
            Assert.Equal(1, f.MdiChildren.Count(Function(c) c.Name = "ShowSelf-102"))
        Finally
            For Each c In f.MdiChildren : c.Close() : Next
            f.Dispose()
        End Try
    End Sub
End Class
