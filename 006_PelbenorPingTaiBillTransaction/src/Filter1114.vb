''' <summary>
''' Date asked by the log list's "删除日志" (template 1114): m_Ok when confirmed, m_Date the day
''' chosen (the caller deletes the log rows after it).
''' </summary>
Public Class Filter1114
    Inherits System.Windows.Forms.Form

    Public m_Ok As Boolean
    Public m_Date As Date = Today
    Friend WithEvents DTP As New DateTimePicker
    Friend WithEvents ButtonOK As New Button
    Friend WithEvents ButtonCancel As New Button

    Public Sub New()
        Me.Text = "删除日志"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False : Me.MinimizeBox = False
        Me.ClientSize = New Size(260, 90)
        Dim Lbl As New Label With {.Text = "日期", .Location = New Point(12, 16), .AutoSize = True}
        DTP.Format = DateTimePickerFormat.Short
        DTP.Location = New Point(60, 12) : DTP.Width = 180
        DTP.Value = m_Date
        ButtonOK.Text = "确定" : ButtonOK.Location = New Point(84, 52)
        ButtonCancel.Text = "取消" : ButtonCancel.Location = New Point(168, 52)
        Me.Controls.AddRange(New Control() {Lbl, DTP, ButtonOK, ButtonCancel})
        Me.AcceptButton = ButtonOK : Me.CancelButton = ButtonCancel
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        m_Date = DTP.Value.Date
        m_Ok = True
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        m_Ok = False
        Me.Close()
    End Sub
End Class
