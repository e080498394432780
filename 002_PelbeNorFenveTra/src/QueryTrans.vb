Imports Pelbenor.PingTai

''' <summary>
''' The list hook of the distribution bills (1101, 1104): the bill editor builds its grid from
''' m_ParCol("BillID"), so Add hands it 0 and Edit (or a double click) the FID of the current row.
''' </summary>
Public Class QueryTrans
    Private WithEvents m_Trans As SyroDor.BaseDGViewEvent

    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub

    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        If m_Trans.m_Bill.m_ParCol Is Nothing Then m_Trans.m_Bill.m_ParCol = New Hashtable
        If e.ClickedItem.Name = "Add" Then
            m_Trans.m_Bill.m_ParCol("BillID") = 0
        ElseIf e.ClickedItem.Name = "Edit" AndAlso m_Trans.m_Bill.DG.CurrentCell IsNot Nothing Then
            m_Trans.m_Bill.m_ParCol("BillID") = CInt(Val(m_Trans.m_Bill.DG.GetGridCellValue(m_Trans.m_Bill.DG.CurrentCell.RowIndex, "FID")))
        End If
    End Sub
End Class
