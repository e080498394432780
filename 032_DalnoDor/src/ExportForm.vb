' Closes the form when Button1 is clicked; the form returns no result to its caller.
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.PelbeNorEnum.ConstSystemBillID
Imports Pelbenor.PingTai.PelbeNorEnum.TopRightType
Imports Pelbenor.PingTai.PelbeNorEnum.ConstTemplateID
Imports Pelbenor.PingTai.BaseFunction

Public Class ExportForm

   
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
