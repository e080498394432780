''' <summary>
''' 029's SMS menus (sysmanu FHKey SendMobileMsg / SendMobileMsgGroup naming CalsaVan.ZenleVia
''' manuclick, and 短信服务 on card 914100) in the main window of a plain login: the menu items open
''' the sending dialog and the SMS server screen.
''' </summary>
<Collection("Database")>
Public Class Part029_MenuTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub PlainLogin_SendSmsMenuItem_OpensTheSendingDialog()
        Dim f = MainWindow(True)
        Try
            Dim item = FindItem(f.Menu.MenuItems, "913002")
            Assert.Equal("发送短信", item.Text)
            Assert.Equal("群发短信", FindItem(f.Menu.MenuItems, "913003").Text)
            Dim opened As Boolean
            ModalDriver.RunModal(Of CalsaVan.ZenleVia.SendMsg)(Sub(d) opened = True, Sub() item.PerformClick())
            Assert.True(opened)
            ' 短信服务 opens the SMS server screen.
            Dim server = CType(OpenFromMenu(f, "913004"), Pelbenor.PingTai.SyroDor.BaseText)
            Assert.Equal("请选择端口并启动服务", server.GetHeadText("FHZhuangTAi"))
            server.Close()
        Finally
            CloseMainWindow(f)
        End Try
    End Sub
End Class
