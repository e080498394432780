' Gives a DgViewCtl grid form one dispatch point per UI event. Each public Sub first passes the
' event's name, the shared m_EventDt table, the event arguments and m_Bill to ExecEventFunction,
' then raises the matching AEv event unless bCancel is True by then. Every dispatch passes the
' current values of both fields, so the owner should assign them before the first event arrives.
Imports Pelbenor.PingTai.PelbeNorEnum
Imports System.Windows.Forms
Public Class BaseDGViewEvent

#Region "固定变量和对象,表结构不可更改"
    ''' <summary>
    ''' Table passed to ExecEventFunction on every dispatch; nothing in this class fills or changes
    ''' it.
    ''' </summary>
    Public m_EventDt As Data.DataTable
    ''' <summary>
    ''' Grid control passed to ExecEventFunction as the bill; no member here assigns it.
    ''' </summary>
    Public m_Bill As DgViewCtl
#End Region


#Region "事件集合"
    '#AEVSTART DgViewCtl
    '########AEV########

    Public Event AEvFormLoadEnd()

    ''' <summary>
    ''' Because bCancel is ByRef, a handler that sets it to True hands that value back through the
    ''' dispatching Sub's own ByRef parameter to its caller.
    ''' </summary>
    Public Event AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    Public Event AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

    Public Event AEvShowFilterEnd(ByVal Ht As System.Collections.Hashtable, ByRef bCancel As Boolean)

    Public Event AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    Public Event AEvQuickFindTextBoxKeyDown(ByVal sender As Object, ByVal e As PelbeNorEnum.QuitFindKeyEventArgs, ByRef bCancel As Boolean)

    Public Event AEvQuickFindAfter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)

    Public Event AEvDisposed(ByVal sender As Object, ByVal e As System.EventArgs)


    '#AEVEND DgViewCtl 以下子程序请不要修改
    Public Sub ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvButtonClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        ' A True bCancel at this point skips AEvButtonClick subscribers entirely; every dispatch
        ' Sub below keeps this two-stage order.
        If bCancel Then Exit Sub
        RaiseEvent AEvButtonClick(sender, e, bCancel)
    End Sub

    Public Sub DGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvDGDoubleClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvDGDoubleClick(sender, e, bCancel)
    End Sub
    Public Sub FormLoadEnd()
        ' A local flag is used, so a cancel only suppresses the event and the caller never learns
        ' of it.
        Dim b As Boolean
        ExecEventFunction("AEvFormLoadEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, b)
        If b Then Exit Sub
        RaiseEvent AEvFormLoadEnd()
    End Sub
    Public Sub ShowFilterEnd(ByVal Ht As System.Collections.Hashtable, ByRef bCancel As Boolean)
        ' Sender and e go in as Nothing, so the filter Hashtable Ht reaches only AEvShowFilterEnd
        ' subscribers.
        ExecEventFunction("AEvShowFilterEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvShowFilterEnd(Ht, bCancel)
    End Sub

    Public Sub CMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvCMenuItemClicked", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvCMenuItemClicked(sender, e, bCancel)
    End Sub
    Public Sub QuickFindTextBoxKeyDown(ByVal sender As Object, ByVal e As PelbeNorEnum.QuitFindKeyEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvQuickFindTextBoxKeyDown", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvQuickFindTextBoxKeyDown(sender, e, bCancel)
    End Sub

    Public Sub QuickFindAfter(ByVal sender As Object, ByVal e As KeyEventArgs, ByRef bCancel As Boolean)
        ExecEventFunction("AEvQuickFindAfter", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvQuickFindAfter(sender, e, bCancel)
    End Sub

    Public Sub Disposed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Local flag as in FormLoadEnd; AEvDisposed itself has no bCancel, so subscribers cannot
        ' cancel anything.
        Dim bCancel As Boolean
        ExecEventFunction("AEvDisposed", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel Then Exit Sub
        RaiseEvent AEvDisposed(sender, e)
    End Sub
    '#AEVEND DgViewCtl 
#End Region

End Class
