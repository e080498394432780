Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
''' <summary>
''' Send one SMS (menu FHKey SendMobileMsg, manuclick.SendMobileMsgSingle): the message goes into the
''' OutBox table (username, mbno, Msg, SendTime), which the SMS server screen MsgSever drains through
''' the modem. TextBox1 = mobile number, TextBox2 = text, CheckBox1 + DateTimePicker1 = send at a time.
''' </summary>
Public Class SendMsg
    Inherits Form

    Public m_FMsg As String = ""
    Public m_FPhNo As String = ""

    Friend WithEvents Label1 As New Label
    Friend WithEvents Label2 As New Label
    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents TextBox2 As New TextBox
    Friend WithEvents CheckBox1 As New CheckBox
    Friend WithEvents DateTimePicker1 As New DateTimePicker
    Friend WithEvents Button1 As New Button
    Friend WithEvents Button2 As New Button

    Public Sub New()
        Me.Text = "发送短信"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(400, 230)
        Label1.Text = "手机号码" : Label1.SetBounds(12, 15, 70, 20)
        TextBox1.SetBounds(90, 12, 295, 21)
        Label2.Text = "短信内容" : Label2.SetBounds(12, 45, 70, 20)
        TextBox2.SetBounds(90, 42, 295, 110) : TextBox2.Multiline = True
        CheckBox1.Text = "定时发送" : CheckBox1.SetBounds(90, 162, 90, 20)
        DateTimePicker1.SetBounds(185, 160, 200, 21)
        DateTimePicker1.Format = DateTimePickerFormat.Custom
        DateTimePicker1.CustomFormat = "yyyy-MM-dd HH:mm"
        Button1.Text = "发送" : Button1.SetBounds(225, 195, 75, 25)
        Button2.Text = "取消" : Button2.SetBounds(310, 195, 75, 25)
        Me.CancelButton = Button2
        Me.Controls.AddRange(New Control() {Label1, TextBox1, Label2, TextBox2, CheckBox1, DateTimePicker1, Button1, Button2})
    End Sub

    Private Sub SendMsg_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If m_FPhNo <> "" Then TextBox1.Text = m_FPhNo
        If m_FMsg <> "" Then TextBox2.Text = m_FMsg
    End Sub

    ''' <summary>Puts the message into OutBox; ShowMsg tells the user the result (False: called from code).</summary>
    Public Function Save(ByVal ShowMsg As Boolean) As Boolean
        If TextBox1.Text.Trim = "" Or TextBox2.Text.Trim = "" Then
            If ShowMsg Then ShowMsgBox("手机号码和短信内容不能为空", MsgBoxStyle.OkOnly)
            Return False
        End If
        Dim SendTime As Date = Now
        If CheckBox1.Checked Then SendTime = DateTimePicker1.Value
        QueueInOutBox(TextBox1.Text.Trim, TextBox2.Text.Trim, SendTime)
        If ShowMsg Then ShowMsgSaveSuccess()
        Return True
    End Function

    ''' <summary>One OutBox row from the signed-in user, for the SMS server screen to send at SendTime.</summary>
    Friend Shared Sub QueueInOutBox(ByVal MbNo As String, ByVal Msg As String, ByVal SendTime As Date)
        ExecParam("insert into OutBox(username,mbno,Msg,SendTime) values(@username,@mbno,@Msg,@SendTime)", "@username", g_UserName, "@mbno", MbNo, "@Msg", Msg, "@SendTime", SendTime)
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Try
            If Save(True) Then Me.Close()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
