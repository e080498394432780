''' <summary>
''' 029 manuclick.SendMobileMsgSingle, the SMS call other parts make (032): with ShowForm False the
''' message is queued in OutBox for the SMS server screen without showing the dialog.
''' </summary>
<Collection("Database")>
Public Class Part029_SmsTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub Message_sent_from_code_is_queued_in_the_outbox_at_its_time()
        Dim t As New DateTime(2026, 3, 4, 10, 30, 0)
        Call New CalsaVan.ZenleVia.manuclick().SendMobileMsgSingle("13800138000", "到货通知", t, False)
        Dim dt = BaseFunction.GetDataTable("select username,mbno,Msg,SendTime from OutBox where mbno='13800138000'", "DefaultTable")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("Admin", dt.Rows(0)("username"))
        Assert.Equal("到货通知", dt.Rows(0)("Msg"))
        Assert.Equal(t, CDate(dt.Rows(0)("SendTime")))
    End Sub
End Class
