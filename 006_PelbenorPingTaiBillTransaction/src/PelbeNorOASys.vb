' Launches a fixed web login page for an office system when a menu entry is clicked.
Imports System.Data.SqlClient
Imports Pelbenor.PingTai.ElsaNix
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.RalteZa
Imports Pelbenor.PingTai.FlowCtl
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Public Class PelbeNorOASys
    '打开OA系统
    Public Sub ManuClick(ByVal FID As Integer, ByVal Ht As Hashtable)
        ' Any exception from the launch is caught and discarded, so the click always returns
        ' without raising an error.
        Try
            System.Diagnostics.Process.Start("http://oa.erp.example/SubModule/Login/Index.aspx")
        Catch ex As Exception

        End Try

    End Sub
End Class
