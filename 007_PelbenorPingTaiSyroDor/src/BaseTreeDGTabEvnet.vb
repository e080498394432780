' Relays grid, tree, menu, toolbar and quick-find notifications to handlers in two stages. Each
' method first calls ExecEventFunction with the matching event name, m_EventDt, the sender and
' arguments, m_Bill and the ByRef bCancel flag. If that leaves bCancel True, the method returns
' and the .NET event is not raised. Otherwise it raises the matching AEv event, where subscribers
' can still set bCancel for the caller to read afterwards. Both fields are read on every call, so
' the owner assigns them before calling any method.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Public Class BaseTreeDGTabEvnet

    ''' <summary>
    ''' Passed as the fifth argument to every ExecEventFunction call in this class.
    ''' </summary>
    Public m_Bill As BaseTreeDgTab
    ''' <summary>
    ''' Passed with each event name to every ExecEventFunction call here.
    ''' </summary>
    Public m_EventDt As DataTable

    Public Event AEvFormLoadEnd()
    ''' <summary>
    ''' bCancel is ByRef, so a subscriber that sets it to True changes the variable the wrapper
    ''' method received, and the caller sees the result.
    ''' </summary>
    Public Event AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)


    Public Event AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvTreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean)
    Public Event AEvFillData(ByRef bCancel As Boolean)
    Public Event AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvTreeViewTBClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvQuickFindTextBoxKeyDown(ByVal sender As Object, ByVal e As PelbeNorEnum.QuitFindKeyEventArgs, ByRef bCancel As Boolean)
    Public Event AEvQuickFindAfter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)

    Public Sub ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ' The name string matches the event's own name, and the sixth argument is Nothing in every
        ' call in this class.
        ExecEventFunction("AEvButtonClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        ' All subscribers share one bCancel variable, so a later handler sees, and can overwrite,
        ' what an earlier one set.
        RaiseEvent AEvButtonClick(sender, e, bCancel)
    End Sub

    Public Sub TreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvTreeViewAfterSelect", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        RaiseEvent AEvTreeViewAfterSelect(sender, e, bCancel)
    End Sub

    Public Sub FillData(ByRef bCancel As Boolean)
        ' FillData has no sender or event arguments, so Nothing is passed for both.
        ExecEventFunction("AEvFillData", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        RaiseEvent AEvFillData(bCancel)
    End Sub

    Public Sub DGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvDGDoubleClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        RaiseEvent AEvDGDoubleClick(sender, e, bCancel)
    End Sub

    Public Sub FormLoadEnd()
        ' This local starts as False and is never returned, so cancelling here only stops the
        ' event, and AEvFormLoadEnd subscribers cannot cancel anything.
        Dim bCancel As Boolean
        ExecEventFunction("AEvFormLoadEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        RaiseEvent AEvFormLoadEnd()
    End Sub

    Public Sub CMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvCMenuItemClicked", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        RaiseEvent AEvCMenuItemClicked(sender, e, bCancel)
    End Sub

    Public Sub TreeViewTBClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvTreeViewTBClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        RaiseEvent AEvTreeViewTBClick(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' Unlike QuickFindAfter, this takes the project's QuitFindKeyEventArgs rather than the
    ''' standard KeyEventArgs.
    ''' </summary>
    Public Sub QuickFindTextBoxKeyDown(ByVal sender As Object, ByVal e As PelbeNorEnum.QuitFindKeyEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvQuickFindTextBoxKeyDown", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        RaiseEvent AEvQuickFindTextBoxKeyDown(sender, e, bCancel)
    End Sub


    Public Sub QuickFindAfter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvQuickFindAfter", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        RaiseEvent AEvQuickFindAfter(sender, e, bCancel)
    End Sub

    Public Sub DGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvDGRowEnter", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then
            Exit Sub
        End If
        RaiseEvent AEvDGRowEnter(sender, e, bCancel)
    End Sub
End Class
