Imports Pelbenor.PingTai.BaseFunction
''' <summary>
''' Group SMS (menu FHKey SendMobileMsgGroup): the recipients come from an SQL statement returning
''' FNo, FHName, FHPh, FHSelected (edited in frmSQL, which shows bscust as the example); every selected
''' row with a number gets the text as an OutBox row, as SendMsg does for one number.
''' </summary>
Public Class CustSendMsg
    Inherits Form

    Friend WithEvents DataGridView1 As New DataGridView
    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents CheckBox1 As New CheckBox
    Friend WithEvents DateTimePicker1 As New DateTimePicker
    Friend WithEvents Button1 As New Button
    Friend WithEvents Button2 As New Button
    Friend WithEvents Button3 As New Button
    ''' <summary>
    ''' Button1_Click reads the columns FHPh and FHSelected by name, so any replacement query must
    ''' return them. The constant 1 marks every customer as selected until the user edits the grid.
    ''' </summary>
    Private m_Sql As String = "select FNo,FHName,FHPh,1 FHSelected from bscust"

    Public Sub New()
        Me.Text = "群发短信"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(560, 420)
        DataGridView1.SetBounds(12, 12, 536, 250)
        ' Hides the blank new row, so the grid shows only the rows the query returned.
        DataGridView1.AllowUserToAddRows = False
        TextBox1.SetBounds(12, 270, 536, 90) : TextBox1.Multiline = True
        CheckBox1.Text = "定时发送" : CheckBox1.SetBounds(12, 370, 90, 20)
        DateTimePicker1.SetBounds(105, 368, 160, 21)
        DateTimePicker1.Format = DateTimePickerFormat.Custom
        DateTimePicker1.CustomFormat = "yyyy-MM-dd HH:mm"
        Button3.Text = "选择客户" : Button3.SetBounds(300, 385, 80, 25)
        Button1.Text = "发送" : Button1.SetBounds(385, 385, 75, 25)
        Button2.Text = "关闭" : Button2.SetBounds(470, 385, 75, 25)
        Me.Controls.AddRange(New Control() {DataGridView1, TextBox1, CheckBox1, DateTimePicker1, Button1, Button2, Button3})
    End Sub

    Private Sub LoadList()
        Try
            ' Binds a fresh table, so ticks changed in the previous list are lost. A failing query
            ' shows its message and keeps the previous data source.
            DataGridView1.DataSource = GetDataTable(m_Sql, "DefaultTable")
        Catch ex As Exception
            ShowMsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub CustSendMsg_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LoadList()
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button3.Click
        Dim f As New frmSQL
        f.TextBox1.Text = m_Sql
        f.ShowDialog()
        ' A cancelled dialog or a blank text keeps the current query and list.
        If f.m_OK AndAlso f.TextBox1.Text.Trim <> "" Then
            m_Sql = f.TextBox1.Text.Trim
            LoadList()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Try
            ' Is Nothing when the grid never received a table, for example when the first query
            ' failed. The click then ends silently, as it does for an empty message.
            Dim dt As DataTable = TryCast(DataGridView1.DataSource, DataTable)
            If dt Is Nothing Or TextBox1.Text.Trim = "" Then Exit Sub
            Dim SendTime As Date = Now
            ' Every row queued by this click shares one send time.
            If CheckBox1.Checked Then SendTime = DateTimePicker1.Value
            Dim n As Integer = 0
            For Each r As DataRow In dt.Rows
                ' A row counts as selected when its FHSelected text reads as a non-zero number,
                ' for example "1". Rows with a blank phone number are skipped and not counted.
                If Val(r("FHSelected").ToString) <> 0 And r("FHPh").ToString.Trim <> "" Then
                    SendMsg.QueueInOutBox(r("FHPh").ToString.Trim, TextBox1.Text.Trim, SendTime)
                    n += 1
                End If
            Next
            ' If an insert throws partway through, the rows before it stay queued and the error is
            ' shown instead of this count.
            ShowMsgBox("已加入发送队列" & n & "条", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
