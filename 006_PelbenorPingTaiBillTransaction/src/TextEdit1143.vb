' Copies the "TempID" entry of the bill's parameter collection into the head field FHTempID, both
' after the form loads (only for template 1143) and when a new bill starts. Init must run first to
' attach the handlers, and each copy leaves a filled field alone.
Imports Pelbenor.PingTai.SyroDor
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Public Class TextEdit1143
    Dim WithEvents m_Trans As BaseTextEvent
    Public Sub Init(ByVal obj As Object)
        ' Assigning the WithEvents field connects the Handles clauses below to this object's
        ' events.
        m_Trans = obj
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            ' AndAlso short-circuits, so Contains is reached only when m_ParCol is not Nothing.
            If m_Trans.m_Bill.m_TempID = 1143 AndAlso m_Trans.m_Bill.GB.GetHeadText("FHTempID") = "" AndAlso m_Trans.m_Bill.m_ParCol IsNot Nothing AndAlso m_Trans.m_Bill.m_ParCol.Contains("TempID") Then
                m_Trans.m_Bill.GB.SetHeadCtlText("FHTempID", m_Trans.m_Bill.m_ParCol("TempID").ToString)
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub m_Trans_AEvHeadButtonClick(ByVal sender As System.Object, ByVal e As EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadButtonClick
        
    End Sub

    Private Sub m_Trans_AEvheadTextboxDoubleClick(ByVal sender As System.Object, ByVal e As EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvheadTextboxDoubleClick
        Try
           
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvNewBillEnd() Handles m_Trans.AEvNewBillEnd
        Try
            '当新增模式进入时，如果是从钩稽来源的单据新增单据，需要填写来源
            If m_Trans.m_Bill.GB.GetHeadText("FHTempID") = "" AndAlso m_Trans.m_Bill.m_ParCol IsNot Nothing AndAlso m_Trans.m_Bill.m_ParCol.Contains("TempID") Then
                m_Trans.m_Bill.GB.SetHeadCtlText("FHTempID", m_Trans.m_Bill.m_ParCol("TempID").ToString)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
