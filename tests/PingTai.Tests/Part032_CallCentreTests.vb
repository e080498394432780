Imports System.IO
Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' Signed in as Admin (employee 1, extension 8001) as the login leaves it, with the toolbar sets,
''' lookup tables and filter lists frmMain loads at start; the telephony stand-in's log and the SMS
''' gateway stand-in's outbox go to files of the test. The seed (46_callcentre_crm.sql) holds the templates, settings
''' (server 127.0.0.1, prefix 9, SMS account) and the customers C001-C003.
''' </summary>
Public MustInherit Class CallCentreTestBase
    Inherits SignedInTests
    Private ReadOnly m_LuoJi As DataSet
    Protected ReadOnly PhoneLog As String = Path.GetTempFileName()
    Protected ReadOnly SmsOutbox As String = Path.GetTempFileName()

    Protected Sub New()
        PelbeNorEnum.g_FHEmpNoID = 1
        m_LuoJi = LoadFilterNames(-1000117, -1000118, -1000105, -1000119)
        Environment.SetEnvironmentVariable("PINGTAI_PHONE_LOG", PhoneLog)
        Environment.SetEnvironmentVariable("PINGTAI_SMS_OUTBOX", SmsOutbox)
    End Sub

    Public Overrides Sub Dispose()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Close()
        Next
        PelbeNorEnum.g_FilterDS_LuoJi = m_LuoJi
        File.Delete(PhoneLog) : File.Delete(SmsOutbox)
        MyBase.Dispose()
    End Sub

    ' The lines the telephony stand-in logged for one action ("dial", "connect", ...): server, extension, number.
    Protected Function Logged(action As String) As String()
        Return File.ReadAllLines(PhoneLog).Select(Function(l) l.Split(ChrW(9))).Where(Function(p) p(1) = action).
            Select(Function(p) String.Join("|", p.Skip(2))).ToArray()
    End Function

    ' A head button of a card pressed as the user presses it; the texts of the message boxes it shows.
    Protected Shared Function Press(gb As Control, name As String) As List(Of String)
        Dim btn = CType(gb.Controls.Find(name, True).Single(), Button)
        Return ModalDriver.Boxes(Sub() btn.PerformClick())
    End Function
End Class

''' <summary>
''' 032 DalnoDor as the framework loads it from the template rows and the menu: the customer card's
''' buttons dial through the telephony stand-in and send SMS through the gateway stand-in, the tabbed
''' customer form, the lists that connect to the voice server, the fill-rate report and the dial pad.
''' </summary>
<Collection("Database")>
Public Class Part032_CallCentreTests
    Inherits CallCentreTestBase

    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub CardDialButtonDialsTheCustomersMobileWithThePrefixFromTheEmployeesExtension()
        Dim card = OpenEdit(Of BaseText)(1001, 1)
        Assert.Equal("", card.GetHeadText("FHHFSJ"))
        Assert.Empty(Press(card.GB, "FHHB1"))
        ' Connected to the voice server of the settings, dialled 9 + 13800000001 from extension 8001, hung up.
        Assert.Equal({"127.0.0.1|8001|913800000001"}, Logged("dial"))
        Assert.Equal(1, Logged("disconnect").Length)
        Assert.NotEqual("", card.GetHeadText("FHHFSJ"))
    End Sub

    <Fact>
    Public Sub CardSmsButtonHandsTheSettingsTextToTheGatewayForTheCompanyPhone()
        Dim card = OpenEdit(Of BaseText)(1001, 1)
        Dim shown = Press(card.GB, "FHF2")
        Assert.Equal({"服务器返回结果标示：0", "服务器返回结果描述：已写入发件箱 1 条"}, shown.Select(Function(s) s.Trim()).ToArray())
        Dim sent = File.ReadAllLines(SmsOutbox).Single().Split(ChrW(9))
        Assert.Equal({"pingtai", "02161234567", "尊敬的客户您好，感谢您的来电。"}, {sent(1), sent(3), sent(4)})
    End Sub

    <Fact>
    Public Sub TabbedCardShowsTheCustomerWithItsContactsAndDialsTheCompanyPhone()
        BaseFunction.ExecNoReturn("delete from PelbeNorCustCont insert into PelbeNorCustCont(FID,FNo,FHCustNoID,FHZhuangTaiID,FHCont) values(91,'L1',1,1,'寄了样品')")
        ' The list of 10151 is the customer list 1001; editing a row opens the tabbed card (TextTabl) on it.
        Dim list = OpenForm(Of BaseDGView)(10151)
        Assert.Equal(1001, list.DgView.m_TempID)
        list.DgView.DG.CurrentCell = list.DgView.DG.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("FNo").Value) = "C001").Cells("FNo")
        ModalDriver.RunModal(Of BaseTextTab, List(Of String))(
            Sub(card)
                Assert.Equal("华东贸易公司", card.GetHeadText("FHName"))
                Dim contacts = CType(card.CsTab.GetControlCSGridView(0), DgViewCtl)
                Assert.Equal("寄了样品", contacts.DG.Rows(0).Cells("FHCont").Value)
                Assert.Empty(Press(card.GB, "FHHB2"))
            End Sub,
            Function() ModalDriver.Click(list.DgView.TS, "Edit"))
        Assert.Equal({"127.0.0.1|8001|902161234567"}, Logged("dial"))
    End Sub

    <Fact>
    Public Sub RecordingsListConnectsToTheVoiceServerAndPlaysTheRowsRecording()
        Dim list = OpenForm(Of BaseDGView)(1086)
        Assert.Equal({"127.0.0.1||"}, Logged("connect"))
        list.DgView.DG.CurrentCell = list.DgView.DG.Rows(0).Cells("FNo")
        Dim played = ModalDriver.RunModal(Of DalnoDor.PlayVoi, List(Of String))(
            Sub(f) Assert.Equal({"rec\0001.wav", "127.0.0.1"}, {f.m_Filename, f.m_Host}),
            Function() ModalDriver.Click(list.DgView.TS, "BoFangLuYin"))
        Assert.Empty(played)
    End Sub

    <Fact>
    Public Sub CustomerListImportOpensTheGridEditorOfTheCustomers()
        Dim list = OpenForm(Of BaseDGView)(1001)
        ModalDriver.RunModal(Of BaseDG, List(Of String))(
            Sub(f)
                Assert.Equal(1001, f.m_TempID)
                Assert.Contains("FHName", f.DG.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Name))
            End Sub,
            Function() ModalDriver.Click(list.DgView.TS, "daoru"))
    End Sub

    <Fact>
    Public Sub FillRateReportAppendsTheShareOfValidRows()
        ' Eight registered rows, three of them marked valid: 37.5%.
        Dim sql = "delete from SSYouXiaoLv"
        For i As Integer = 1 To 8
            sql &= " insert into SSYouXiaoLv(FID,FHSJBH,FHSFYLXYX) values(" & i & ",'S" & i & "','" & If(i Mod 3 = 0 OrElse i = 8, "√", "") & "')"
        Next
        BaseFunction.ExecNoReturn(sql)
        Dim list = OpenForm(Of BaseDGView)(921003)
        ' 过滤 confirmed with no condition, as the user does; the report then reruns the list's query.
        ModalDriver.RunModal(Of Filter, List(Of String))(Sub(dlg) dlg.PackageData(), Function() ModalDriver.Click(list.DgView.TS, "Filter"))
        Dim rows = list.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().ToArray()
        Assert.Equal(9, rows.Length)
        Assert.All(rows.Take(8), Sub(r) Assert.Equal(8, CInt(r("FHZS"))))
        Assert.Equal("有效率:37.5%", rows(8)("FHSJBH"))
    End Sub

    <Fact>
    Public Sub DialPadFromTheMenuDialsThePrefixedNumberAndHangsUp()
        Dim main = MainWindow(False)
        Try
            Dim item = FindItem(main.Menu.MenuItems, "921104")
            Assert.Equal("拨号", item.Text)
            ModalDriver.RunModal(Of DalnoDor.bohao)(
                Sub(pad)
                    For Each key In {"btnNum8", "btnNum8", "btnNum0", "btnNum1", "btnOnCallout", "btnDisOut"}
                        CType(pad.Controls.Find(key, True).Single(), Button).PerformClick()
                    Next
                End Sub, Sub() item.PerformClick())
        Finally
            CloseMainWindow(main)
        End Try
        Assert.Equal({"127.0.0.1|8001|98801"}, Logged("dial"))
        Assert.Equal({"127.0.0.1||8801"}, Logged("stop"))
    End Sub
End Class
