' Shows a flow chart for one group: on load the FlowShow control reads that group's chart from the
' database, and the button opens its designer.
Imports System.Drawing.Drawing2D
Imports FlowCtl.FlowShow
Public Class frmFlowChar

    ''' <summary>
    ''' The load handler reads this, so it must be set before the form loads.
    ''' </summary>
    Public m_GroupID As Integer

    Private Sub frmFlowChar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Load errors are reported to the user; the chart stays empty.
            Me.FlowShow1.LoadFromDB(g_ConnString, Me.m_GroupID)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Me.FlowShow1.ShowDesinger()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
