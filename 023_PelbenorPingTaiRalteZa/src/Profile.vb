' Saves the checkbox's multi-line setting to the bstemplate row matching m_FType and m_MapName,
' then closes the form; the other button closes without saving. The caller sets both key fields
' before the save button is clicked.
Imports Pelbenor.PingTai.BaseFunction

Public Class Profile
    Public m_MutiLine As Boolean
    Public m_FType As Integer
    Public m_MapName As String
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            m_MutiLine = Me.CheckBox1.Checked
            Dim tmpSql As String
            ' Single quotes in the map name are doubled to keep the SQL literal intact; the flag
            ' is written as 1 or 0.
            tmpSql = "update bstemplate set FMutiLine=" & IIf(m_MutiLine, 1, 0) & " where ftype=" & m_FType & " and mapname='" & Replace(m_MapName, "'", "''") & "'"
            ExecNoReturn(tmpSql)
            Me.Close()
        Catch ee As Exception
            ShowMsgBox(ee.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
