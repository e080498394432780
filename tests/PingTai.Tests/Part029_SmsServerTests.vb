Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 029's SMS server screen (MsgSever on its card template 914100) as ClsPub opens it: the module class
''' is loaded by name and shows its status; starting needs a COM port. (Connecting the modem goes
''' through sms.dll, whose Declares Mono cannot marshal: README.)
''' </summary>
<Collection("Database")>
Public Class Part029_SmsServerTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub Server_screen_shows_its_status_and_will_not_start_without_a_port()
        Dim f = OpenEdit(Of BaseText)(914100, 0)
        Try
            Assert.Equal("请选择端口并启动服务", f.GetHeadText("FHZhuangTAi"))
            Assert.Equal("COM1", f.GetHeadText("FHCom"))
            f.SetHeadCtlText("FHCom", "")
            Dim start = CType(f.Controls.Find("FHQiDong", True)(0), Button)
            Assert.Equal({"必须选择Com口才能启动程序"}, ModalDriver.Boxes(Sub() start.PerformClick()).ToArray())
            Assert.True(start.Enabled)
        Finally
            f.Close()
        End Try
    End Sub
End Class
