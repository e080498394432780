Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 029's SMS server screen (MsgSever on its card template 914100) as ClsPub opens it: the module class
''' is loaded by name and shows its status; starting needs a COM port. (Connecting the modem goes
''' through sms.dll, whose Declares Mono cannot marshal: README.)
''' </summary>
<Collection("Database")>
Public Class Part029_SmsServerTests
    Implements IDisposable
    Private ReadOnly m_Saved As Object()

    Public Sub New(db As DatabaseFixture)
        PelbeNorEnum.g_SystemTime = Now
        PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
        m_Saved = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_ZhanDianID, PelbeNorEnum.g_AppPath, PelbeNorEnum.g_ButtonDs_112}
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        PelbeNorEnum.g_ZhanDianID = CInt(BaseFunction.ExecReturnName("insert into bsdenglu(FHUserID,FHUserName) values(1,'Admin') select cast(scope_identity() as int) FID", "FID"))
        PelbeNorEnum.g_UserID = "Admin"
        ' The card toolbar set frmMain loads at start.
        PelbeNorEnum.g_ButtonDs_112 = BaseFunction.GetDataSet("select * from bsbutton where fhtype=-112 order by FHIndex,fid")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PelbeNorEnum.g_UserID = m_Saved(0) : PelbeNorEnum.g_ZhanDianID = m_Saved(1) : PelbeNorEnum.g_AppPath = m_Saved(2) : PelbeNorEnum.g_ButtonDs_112 = m_Saved(3)
    End Sub

    <Fact>
    Public Sub Server_screen_shows_its_status_and_will_not_start_without_a_port()
        Dim f As BaseText = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowEdit(914100, 0, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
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
