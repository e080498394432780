''' <summary>
''' Launcher form whose two buttons each open a modal dialog, Button1 for SendMsg and Button2 for
''' CustSendMsg, disposing it once closed and silently ignoring any exception raised.
''' </summary>
Public Class Msg

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Using c As New SendMsg()
                c.ShowDialog()
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            Using c As New CustSendMsg()
                c.ShowDialog()
            End Using
        Catch ex As Exception

        End Try
    End Sub
End Class
