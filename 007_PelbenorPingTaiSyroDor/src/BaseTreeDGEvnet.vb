' Routes events from a TreeDgCtl tree-and-grid form in two stages. First, ExecEventFunction
' receives the event name, the shared m_EventDt table, the arguments and m_Bill. Then the matching
' AEv event is raised, unless bCancel is True by then. Tree selection, tree clicks, data filling,
' toolbar and menu clicks, and quick-find keys all follow this same order. bCancel travels ByRef
' through both stages, so a handler's cancel also reaches the original caller. FormLoadEnd is the
' exception: it keeps its flag local.
Imports Pelbenor.PingTai.PelbeNorEnum
Imports System.Windows.Forms

Public Class BaseTreeDGEvnet

#Region "固定变量和对象,表结构不可更改"
    ''' <summary>
    ''' Table passed unchanged to ExecEventFunction on every dispatch; this class never fills or
    ''' replaces it.
    ''' </summary>
    Public m_EventDt As Data.DataTable
    ''' <summary>
    ''' Tree-and-grid control passed to ExecEventFunction as the bill; it must be assigned from
    ''' outside because no member here sets it.
    ''' </summary>
    Public m_Bill As TreeDgCtl
#End Region

#Region "事件"
    '#AEVSTART TreeDgCtl
    '#########AEV##########
    Public Event AEvFormLoadEnd()

    Public Event AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    ''' <summary>
    ''' AEvButtonClickEnd is dispatched only through ButtonClickEnd, an entry point separate from
    ''' ButtonClick; the caller decides when each one runs.
    ''' </summary>
    Public Event AEvButtonClickEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    Public Event AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

    Public Event AEvTreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean)

    Public Event AEvTreeViewClick(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

    ''' <summary>
    ''' AEvFillData carries only bCancel, so handlers get no sender or arguments and must work
    ''' through the control or their own state.
    ''' </summary>
    Public Event AEvFillData(ByRef bCancel As Boolean)

    Public Event AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    Public Event AEvTreeViewTBClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    Public Event AEvQuickFindTextBoxKeyDown(ByVal sender As Object, ByVal e As PelbeNorEnum.QuitFindKeyEventArgs, ByRef bCancel As Boolean)

    Public Event AEvQuickFindAfter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)

    Public Sub ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ' The first argument spells the event's name exactly; renaming an event means updating
        ' this string as well.
        ExecEventFunction("AEvButtonClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvButtonClick(sender, e, bCancel)
    End Sub

    Public Sub TreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvTreeViewAfterSelect", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvTreeViewAfterSelect(sender, e, bCancel)
    End Sub

    Public Sub TreeViewClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvTreeViewClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvTreeViewClick(sender, e, bCancel)
    End Sub


    Public Sub FillData(ByRef bCancel As Boolean)
        ' This step has no sender or event arguments, so Nothing fills both slots.
        ExecEventFunction("AEvFillData", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvFillData(bCancel)
    End Sub

    Public Sub DGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvDGDoubleClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvDGDoubleClick(sender, e, bCancel)
    End Sub

    Public Sub FormLoadEnd()
        Dim b As Boolean
        ' A local flag is used, so a cancel only suppresses AEvFormLoadEnd and nothing reaches the
        ' caller.
        ExecEventFunction("AEvFormLoadEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, b)
        If b Then Exit Sub
        RaiseEvent AEvFormLoadEnd()
    End Sub

    Public Sub CMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvCMenuItemClicked", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvCMenuItemClicked(sender, e, bCancel)
    End Sub

    Public Sub TreeViewTBClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ' This uses the same ToolStrip click arguments as ButtonClick but its own event name, so
        ' the two sets of handlers never overlap.
        ExecEventFunction("AEvTreeViewTBClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvTreeViewTBClick(sender, e, bCancel)
    End Sub

    Public Sub QuickFindTextBoxKeyDown(ByVal sender As Object, ByVal e As PelbeNorEnum.QuitFindKeyEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvQuickFindTextBoxKeyDown", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvQuickFindTextBoxKeyDown(sender, e, bCancel)
    End Sub

    Public Sub QuickFindAfter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvQuickFindAfter", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvQuickFindAfter(sender, e, bCancel)
    End Sub
    Public Sub ButtonClickEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvButtonClickEnd", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        ' If the caller passes bCancel already True, ExecEventFunction still runs, but the event
        ' is skipped; this holds for every dispatch Sub here.
        If bCancel Then Exit Sub
        RaiseEvent AEvButtonClickEnd(sender, e, bCancel)
    End Sub
    '#AEVEND TreeDgCtl
#End Region

End Class
