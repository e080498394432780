''' <summary>
''' Raises events directly, without the ExecEventFunction pre-check, so bCancel is decided only by
''' subscribers and flows back to the caller through ByRef. It offers four events, fewer than the
''' tree/grid relay, and m_DG is only a field for holders of this object.
''' </summary>
Public Class MainFormEvent

    Public m_DG As PelbeNorDataGridView
    Public Event AEvFormLoadEnd()
    Public Event AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvFillData(ByRef bCancel As Boolean)
    Public Event AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    Public Sub FormLoadEnd()
        RaiseEvent AEvFormLoadEnd()
    End Sub

    Public Sub DGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        RaiseEvent AEvDGDoubleClick(sender, e, bCancel)
    End Sub
    Public Sub CMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        RaiseEvent AEvCMenuItemClicked(sender, e, bCancel)
    End Sub

    Public Sub FillData(ByRef bCancel As Boolean)
        RaiseEvent AEvFillData(bCancel)
    End Sub
End Class
