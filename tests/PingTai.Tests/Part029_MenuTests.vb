''' <summary>
''' 029's SMS menus (sysmanu FHKey SendMobileMsg / SendMobileMsgGroup naming CalsaVan.ZenleVia
''' manuclick) in the main window of a plain login: the menu item opens the sending dialog.
''' </summary>
<Collection("Database")>
Public Class Part029_MenuTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub PlainLogin_SendSmsMenuItem_OpensTheSendingDialog()
        Dim f = MainWindow(False)
        Try
            Dim item = FindItem(f.Menu.MenuItems, "913002")
            Assert.Equal("发送短信", item.Text)
            Assert.Equal("群发短信", FindItem(f.Menu.MenuItems, "913003").Text)
            Dim opened As Boolean
            ModalDriver.RunModal(Of CalsaVan.ZenleVia.SendMsg)(Sub(d) opened = True, Sub() item.PerformClick())
            Assert.True(opened)
        Finally
            CloseMainWindow(f)
        End Try
    End Sub
End Class
