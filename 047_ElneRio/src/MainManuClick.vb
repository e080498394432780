Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' Opens the screen of a menu item whose sysmanu row names this class: Ht("FHKey") is the
''' template id of the screen (MainFormTrans passes the same for its report screens). The main
''' window hands its own window as Ht("Parent").
''' </summary>
Public Class MainManuClick
    Public Sub ManuClick(ByVal FID As Integer, ByVal Ht As Hashtable)
        Try
            Dim TempID As Integer = Val(Ht("FHKey"))
            If TempID = 0 Then Exit Sub
            Dim ParCol As New Hashtable
            ParCol("BsTransactionDs") = GetBsTransaction(TempID)
            If ParCol("BsTransactionDs").Tables(0).Rows.Count = 0 Then Exit Sub
            Dim Pub As New ClsPub
            Pub.ShowFrom(Ht("Parent"), False, "ShowSelf" & TempID, TempID, ParCol)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
