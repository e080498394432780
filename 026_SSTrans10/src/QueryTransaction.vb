' Shows a message box when the object given to Init raises AEvFormLoadEnd.
Imports Pelbenor.PingTai.SyroDor

Public Class QueryTransaction
    Private WithEvents m_Trans As BaseTreeDGEvnet
    Public Sub Init(ByVal o As Object)
        ' The handler below gets no events until this assignment runs.
        m_Trans = o
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        MsgBox("ajjdd")
    End Sub

End Class
