''' <summary>
''' Dialog that collects a BOM number and a quantity. On load it refills both boxes from
''' FilterSetting.ini in the application folder, and on close it writes them back. The OK button
''' copies the text into the public fields and sets m_Ok. The other button closes and leaves m_Ok
''' False, so callers should read the fields only when m_Ok is True.
''' </summary>
Public Class PeiTaoYongLiang
    Public m_Ok As Boolean
    Public m_BomNo As String
    Public m_Qty As Double
    Private m_Path As String
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        m_BomNo = TextBox1.Text
        ' Val reads only the leading number, so "12abc" gives 12 and text that is not numeric
        ' gives 0.
        m_Qty = Val(TextBox2.Text())
        m_Ok = True
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub

    Private Sub PeiTaoYongLiang_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' This runs on every close, whether by OK, cancel or the window box, so the typed values
        ' are kept even after a cancel.
        m_Path = PingTai.BaseFunction.GetAppPath() & "\FilterSetting.ini"
        PingTai.BaseFunction.SaveSettingIniFile(m_Path, "frmyuefilter1001089", "TextBox1", TextBox1.Text)
        PingTai.BaseFunction.SaveSettingIniFile(m_Path, "frmyuefilter1001089", "TextBox2", TextBox2.Text)
    End Sub

    Private Sub PeiTaoYongLiang_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Read errors are swallowed so the dialog still opens, just without the restored values.
        Try
            m_Path = PingTai.BaseFunction.GetAppPath() & "\FilterSetting.ini"
            TextBox1.Text = PingTai.BaseFunction.GetIniFileInfo(m_Path, "frmyuefilter1001089", "TextBox1")
            TextBox2.Text = PingTai.BaseFunction.GetIniFileInfo(m_Path, "frmyuefilter1001089", "TextBox2")
        Catch ex As Exception

        End Try
    End Sub
End Class
