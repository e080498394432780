' Reacts to events raised by the BaseDGEvent object handed to Init. When a button is clicked on a
' bill whose template ID is -116, it copies the TempID parameter into the FBillID cell of the grid
' rows. Init must run first, since every handler reads m_Trans.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports CalsaVan.PingTai.FlowControl.Flow
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.BaseFunction.BaseFunction.ConvertUtil
Public Class BaseEdit_116

#Region " #Region变量定义"


#End Region

#Region "#Region初始化调用"
    Dim WithEvents m_Trans As BaseDGEvent
    ''' <summary>
    ''' Assigning obj to the WithEvents field attaches the handlers below.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        m_Trans = obj
    End Sub
#End Region

#Region "#Region自定义方法"

#End Region
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try

            If m_Trans.m_Bill.m_TempID = -116 Then
                ' The Nothing check comes first so Contains is never called on a missing
                ' collection.
                If Not (m_Trans.m_Bill.m_ParCol Is Nothing) AndAlso m_Trans.m_Bill.m_ParCol.Contains("TempID") Then
                    ' The loop stops at RowCount - 2, so the last row is skipped: with 3 rows,
                    ' indexes 0 and 1 are set.
                    For i As Integer = 0 To m_Trans.m_Bill.DG.RowCount - 2
                        CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCellText(i, "FBillID", m_Trans.m_Bill.m_ParCol("TempID").ToString())
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are shown in a message box rather than rethrown.
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

  
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If m_Trans.m_Bill.m_ParCol Is Nothing = False Then
                If m_Trans.m_Bill.m_ParCol.Contains("TempID") = True Then

                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' bCancel is never set here.
    ''' </summary>
    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        Try

        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
