Imports WinAppMain

''' <summary>
''' 029's SMS menus (sysmanu FHKey SendMobileMsg / SendMobileMsgGroup naming CalsaVan.ZenleVia
''' manuclick) in the main window of a plain login: the menu item opens the sending dialog.
''' </summary>
<Collection("Database")>
Public Class Part029_MenuTests
    Private ReadOnly m_Db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        m_Db = db
    End Sub

    <Fact>
    Public Sub PlainLogin_SendSmsMenuItem_OpensTheSendingDialog()
        Dim saved As Object() = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_LoginType, PelbeNorEnum.g_AppPath, PelbeNorEnum.g_ZhanDianID}
        ' Logged in as Admin, with the session row the right check asks for.
        PelbeNorEnum.g_UserID = "Admin"
        PelbeNorEnum.g_ZhanDianID = CInt(BaseFunction.ExecReturnName("insert into bsdenglu(FHUserID,FHUserName) values(1,'Admin') select cast(scope_identity() as int) FID", "FID"))
        PelbeNorEnum.g_LoginType = ""
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        Dim f As New frmMain With {.m_strCmd = "", .M_LoginText = ""}
        Try
            ModalDriver.Watch(Sub() f.AddManu())
            Dim item = Part025_StartTests.FindItem(f.Menu.MenuItems, "913002")
            Assert.Equal("发送短信", item.Text)
            Assert.Equal("群发短信", Part025_StartTests.FindItem(f.Menu.MenuItems, "913003").Text)
            Dim opened As Boolean
            ModalDriver.RunModal(Of CalsaVan.ZenleVia.SendMsg, Object)(Sub(d) opened = True, Function()
                                                                                                 item.PerformClick()
                                                                                                 Return Nothing
                                                                                             End Function)
            Assert.True(opened)
        Finally
            f.Dispose()
            PelbeNorEnum.g_UserID = saved(0) : PelbeNorEnum.g_LoginType = saved(1) : PelbeNorEnum.g_AppPath = saved(2) : PelbeNorEnum.g_ZhanDianID = saved(3)
        End Try
    End Sub
End Class
