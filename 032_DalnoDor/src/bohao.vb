' Partial form class that serves as a phone dial pad. The digit, star and hash buttons append
' characters to TextBox1, and the clear button empties it. The call button connects the ocx
' control to the address GetSysItem returns for "yyserveripaddress" and dials the number in the
' text box. The hang-up button connects again and stops the dial-out. Both call handlers connect
' again on every click, so nothing depends on an earlier connection.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Partial Public Class bohao

    Friend WithEvents tx As New AxTALRETRA.AxTALRETRAX
    ''' <summary>
    ''' Both call handlers use this control instance.
    ''' </summary>
    Dim ocx As TALRETRA.TALRETRAX = New TALRETRA.TALRETRAXClass
    Friend WithEvents str As Pelbenor.PingTai.SyroDor.BaseDGViewEvent

#Region "事件"
    Public Sub btnOnCallout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOnCallout.Click

        Dim ipaddress As String
        Dim bhqz As String
        ipaddress = GetSysItem("yyserveripaddress", 0)
        bhqz = GetSysItem("bhqz", 0)
        ' If the address is blank or only spaces, the handler neither connects nor dials.
        If ipaddress.Trim <> "" Then
            ocx.EC_Connect(ipaddress)
            Dim sbh As String
            sbh = GetLevelName()
            ' GetLevelName's result goes first, and the second argument is the untrimmed prefix
            ' plus the trimmed box text. For example, prefix "9" and box text " 123 " dial "9123".
            ocx.EC_SoftDialOut(sbh, bhqz + TextBox1.Text.Trim)
        End If

    End Sub
    Private Sub btnNum1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum1.Click
        TextBox1.Text = TextBox1.Text + "1"

    End Sub

    Private Sub btnNum2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum2.Click
        TextBox1.Text = TextBox1.Text + "2"

    End Sub

    Private Sub btnNum3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum3.Click
        TextBox1.Text = TextBox1.Text + "3"

    End Sub

    Private Sub btnNum4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum4.Click
        TextBox1.Text = TextBox1.Text + "4"

    End Sub

    Private Sub btnNum5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum5.Click
        TextBox1.Text = TextBox1.Text + "5"

    End Sub

    Private Sub btnNum6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum6.Click
        TextBox1.Text = TextBox1.Text + "6"

    End Sub

    Private Sub btnNum7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum7.Click
        TextBox1.Text = TextBox1.Text + "7"

    End Sub

    Private Sub btnNum8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum8.Click
        TextBox1.Text = TextBox1.Text + "8"

    End Sub

    Private Sub btnNum9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum9.Click
        TextBox1.Text = TextBox1.Text + "9"

    End Sub

    Private Sub btnNum10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum10.Click
        ' The tenth button adds "*" and the eleventh adds "#" rather than digits.
        TextBox1.Text = TextBox1.Text + "*"

    End Sub

    Private Sub btnNum0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum0.Click
        TextBox1.Text = TextBox1.Text + "0"

    End Sub

    Private Sub btnNum11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNum11.Click
        TextBox1.Text = TextBox1.Text + "#"

    End Sub

    Private Sub btnDisOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisOut.Click
        Dim ipaddress As String

        ipaddress = GetSysItem("yyserveripaddress", 0)
        ' The same blank-address check as dialing applies here, so nothing is sent without an
        ' address.
        If ipaddress.Trim <> "" Then
            ocx.EC_Connect(ipaddress)
            ' The box text is passed exactly as typed, with no prefix and no trimming.
            ocx.EC_StopSoftDialOut(TextBox1.Text)

        End If

    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        TextBox1.Clear()
    End Sub

#End Region

End Class
