Imports Pelbenor.PingTai.BaseFunction

Public Class MainFormManuClick
    Private Sub showrili()
        Try
            Dim m_from As New GongChangRiLi
            m_from.ShowDialog()
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Only the FHKey value "GongChangRiLi" is handled: if CheckRight allows it, the calendar form
    ''' opens modally; other keys do nothing.
    ''' </summary>
    Public Sub ManuClick(ByVal FID As Integer, ByVal ht As Hashtable)
        If ht("FHKey") = "GongChangRiLi" Then
            If Not CheckRight("GongChangRiLi", True) Then Exit Sub
            showrili()
            Exit Sub
        End If
    End Sub
End Class
