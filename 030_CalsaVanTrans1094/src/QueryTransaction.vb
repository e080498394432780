''' <summary>
''' Once Init casts and stores the passed event object, each AEvDGDoubleClick it raises shows a
''' message box and leaves bCancel unchanged.
''' </summary>
Public Class QueryTransaction
    Private WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseTreeDGEvnet

    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub

    Private Sub m_Trans_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGDoubleClick

        MsgBox("a")
    End Sub


End Class
