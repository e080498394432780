' Host entry points for text messaging. ManuClick picks the single or group send dialog from
' ht("FHKey") after a permission check. SendMobileMsgSingle either shows a prefilled
' single-message dialog or fills its controls and saves without showing it.
Imports Pelbenor.PingTai.BaseFunction

Public Class manuclick
    Public Sub ManuClick(ByVal FID As Integer, ByVal ht As System.Collections.Hashtable)
        ' Both keys are tested independently; each opens its dialog only when CheckRightEx passes
        ' for that key.
        If ht.Item("FHKey") = "SendMobileMsg" Then
            Dim m_KeyID As String = "SendMobileMsg_002"
            If CheckRightEx(m_KeyID, Nothing, Nothing) = False Then
                Exit Sub
            End If

            Using c As New SendMsg()
                c.ShowDialog()
            End Using
        End If

        If ht.Item("FHKey") = "SendMobileMsgGroup" Then
            Dim m_KeyID As String = "MobileMsgGroup_002"
            If CheckRightEx(m_KeyID, Nothing, Nothing) = False Then
                Exit Sub
            End If

            Using c As New CustSendMsg()
                c.ShowDialog()
            End Using
        End If
    End Sub
    Public Sub SendMobileMsgSingle(ByVal MobileNo As String, ByVal Msg As String, ByVal SendTime As Date, Optional ByVal ShowForm As Boolean = True)
        Try
            Dim m_KeyID As String = "SendMobileMsg_002"
            If CheckRightEx(m_KeyID, Nothing, Nothing) = False Then
                Exit Sub
            End If

            Dim c As SendMsg
            c = New SendMsg()
            c.m_FMsg = Msg
            c.m_FPhNo = MobileNo
            ' When ShowForm is False the form is never shown: its controls are filled directly,
            ' including SendTime in DateTimePicker1, and Save(False) is called.
            If ShowForm = True Then
                c.ShowDialog()
            Else

                c.DateTimePicker1.Value = SendTime
                c.CheckBox1.Checked = True
                c.TextBox1.Text = MobileNo
                c.TextBox2.Text = Msg
                c.Save(False)

            End If
        Catch ex As Exception
            ' Any failure, including one from Save, is shown as the full exception text.
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

End Class
