' For the bohao menu key, checks the bohao_001 right and, only if it is granted, shows the bohao
' dialog modally, disposing it afterwards.
Imports Pelbenor.PingTai.BaseFunction
Public Class mainclick
    Sub ManuClick(ByVal FID As Integer, ByVal ht As Hashtable)
        If ht.Item("FHKey") = "bohao" Then
            Dim str As String = "bohao_001"
            Dim b As DataSet = Nothing
            Dim td As DataSet = Nothing
            If Not CheckRightEx(str, b, td) Then
                Exit Sub
            End If
            Using u As New bohao
                u.ShowDialog()
            End Using
        End If


    End Sub


End Class
