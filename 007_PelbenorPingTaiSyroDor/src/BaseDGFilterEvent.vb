' Relays grid-form events in two stages. Each public Sub first hands the event's name, its
' arguments, the m_Bill form and the m_EventDt table to ModPub.ExecEventFunction. Only if bCancel
' is still False afterwards does it raise the matching AEv event to handlers attached to this
' object. Every Sub keeps this check-then-raise order, so a True bCancel from the first stage
' hides the event from form handlers. m_Bill and m_EventDt are shared by all calls and must be
' assigned before any Sub runs, and two helpers read and write the current grid row through
' m_Bill.DG.
Imports System.Data
Imports System.Windows.Forms
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.SelvaBex

Public Class BaseDGFilterEvent
    ''' <summary>
    ''' The form whose DG grid the cell helpers use, also passed to ExecEventFunction with every
    ''' event; if it is left Nothing, the helpers throw a NullReferenceException when they read
    ''' m_Bill.DG.
    ''' </summary>
    Public m_Bill As BaseDG
    ''' <summary>
    ''' Passed unchanged as the second argument to every ExecEventFunction call; this class never
    ''' reads or alters it.
    ''' </summary>
    Public m_EventDt As DataTable
#Region "窗体事件 包括窗体加载，确定 删除 ...等等"
    ''' <summary>
    ''' 窗体加载之后执行的事件
    ''' </summary>
    Public Event AEvFormLoadEnd()
    ''' <summary>
    ''' 保存之后执行的事件
    ''' </summary>
    Public Event AEvSaveEnd(ByVal Ht As Hashtable)
    ''' <summary>
    ''' 保存之前执行的事件
    ''' </summary>
    Public Event AEvSaveBefor(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' 工具栏中的按钮
    ''' </summary>
    Public Event AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
#End Region
#Region "DataGridView事件"
    ''' <summary>
    ''' 表格中文本框键盘按下事件
    ''' </summary>
    Public Event AEvDGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' 表格中文本框键盘连击事件
    ''' </summary>
    Public Event AEvDGTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Like every event here that carries a ByRef bCancel, a handler that sets it to True changes
    ''' the variable the raising Sub holds, and when several handlers are attached the last one to
    ''' write wins.
    ''' </summary>
    Public Event AEvDGCellValidatedBefore(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellValidatedEnd(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvCMenuItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
#End Region
#Region "快速查询区域"
    ''' <summary>
    ''' 快速查询区域文本框按键按下事件
    ''' </summary>
    Public Event AEvQuitInPutTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' 快速查询区域文本框按键连击事件
    ''' </summary>
    Public Event AEvQuitInPutTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' 快速查询区域文本框回车事件
    ''' </summary>
    Public Event AEvQuitInPutTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Takes plain EventArgs, which carry no data, so handlers learn which control was clicked only
    ''' from sender.
    ''' </summary>
    Public Event AEvQuitInPutTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
#End Region
    ''' <summary>
    ''' 导入数据完成之后执行的事件
    ''' </summary>
    Public Event AEvImportDataEnd(ByRef Ds As DataSet, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Carries a ByRef Hashtable instead of event args; DGSelectItemBefore passes the same
    ''' Hashtable object to ExecEventFunction first, so both stages work on one table.
    ''' </summary>
    Public Event AEvDGSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    '在表格中某行刚成为当前行的时候触发
    Public Event AEvDGRowEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Carries both EventArgs and a ByRef Hashtable; DGSelectItemEnd gives Ht only to handlers of
    ''' this event, not to ExecEventFunction.
    ''' </summary>
    Public Event AEvDGSelectItemEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef Ht As Hashtable, ByRef bCancel As Boolean)

#Region "由这里调用可以赋值列辅助方法"

    ''' <summary>
    ''' Delegates to m_Bill.DG's own GetGridCurrentRowCellValue and returns its string as is;
    ''' nothing here checks for an unknown field or a missing current row.
    ''' </summary>
    Public Function GetGridCurrentRowCellValue(ByVal FFieldName As String) As String
        Dim fgrid As PelbeNorDataGridView
        Dim FstrVal As String
        fgrid = m_Bill.DG
        FstrVal = fgrid.GetGridCurrentRowCellValue(FFieldName)
        Return FstrVal
    End Function

    ''' <summary>
    ''' FCol is a column index, not a field name; FText goes into that cell of the grid's current
    ''' row, and the accepted range of FCol is whatever the grid method allows.
    ''' </summary>
    Public Sub SetGridCurrentRowCellText(ByVal FCol As Integer, ByVal FText As String)
        Dim fgrid As PelbeNorDataGridView
        fgrid = m_Bill.DG
        fgrid.SetGridCurrentRowCellText(FCol, FText)
    End Sub

#End Region
#Region "首先执行本模块内事件，判断事件返回值确定是否执行窗体内事件"
    ''' <summary>
    ''' bCancel is a local that starts False, so cancelling only skips AEvFormLoadEnd and nothing
    ''' reports it back; sender and e are Nothing because the event has no arguments.
    ''' </summary>
    Public Sub FormLoadEnd()
        Dim bCancel As Boolean
        ModPub.ExecEventFunction("AEvFormLoadEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvFormLoadEnd()
    End Sub

    ''' <summary>
    ''' Ht reaches only AEvSaveEnd handlers, since the first stage gets Nothing in its place; as in
    ''' FormLoadEnd, the cancel flag is local.
    ''' </summary>
    Public Sub SaveEnd(ByVal Ht As Hashtable)
        Dim bCancel As Boolean
        ModPub.ExecEventFunction("AEvSaveEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvSaveEnd(Ht)
    End Sub

    ''' <summary>
    ''' Here bCancel is the caller's own variable. If the first stage sets it True, AEvSaveBefor is
    ''' never raised and the caller reads True afterwards. If it stays False, a form handler can
    ''' still set it True and the caller sees that instead.
    ''' </summary>
    Public Sub SaveBefor(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvSaveBefor", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvSaveBefor(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' The string passed matches the name of the event raised next, as in every Sub here.
    ''' </summary>
    Public Sub ButtonClick(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvButtonClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvButtonClick(sender, e, bCancel)
    End Sub

#Region "表格中的一些事件"
    ''' <summary>
    ''' The grid text box key events follow SaveBefor's pattern, so a cancel from either stage flows
    ''' back to the caller through bCancel.
    ''' </summary>
    Public Sub DGTextBoxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvDGTextBoxKeyDown", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextBoxKeyDown(sender, e, bCancel)
    End Sub

    Public Sub DGTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvDGTextBoxkeypress", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextBoxkeypress(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' The first stage sees the same DataGridViewCellEventArgs as the form handlers, so both get
    ''' one row and column index.
    ''' </summary>
    Public Sub DGCellValidatedBefore(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvDGCellValidatedBefore", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellValidatedBefore(sender, e, bCancel)
    End Sub

    Public Sub DGCellValidatedEnd(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvDGCellValidatedEnd", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellValidatedEnd(sender, e, bCancel)
    End Sub

    Public Sub DGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvDGTextDoubleClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextDoubleClick(sender, e, bCancel)
    End Sub

    Public Sub CMenuItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvCMenuItemClicked", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvCMenuItemClicked(sender, e, bCancel)
    End Sub

#End Region
#Region "快速查询区域事件"

    ''' <summary>
    ''' This Sub and the three below it repeat the two-stage pattern for the quick query text box,
    ''' passing that control's own sender and e to both stages.
    ''' </summary>
    Public Sub QuitInPutTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvQuitInPutTextBoxKeyDown", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvQuitInPutTextBoxKeyDown(sender, e, bCancel)
    End Sub

    Public Sub QuitInPutTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvQuitInPutTextBoxkeypress", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvQuitInPutTextBoxkeypress(sender, e, bCancel)
    End Sub

    Public Sub QuitInPutTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvQuitInPutTextEnter", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvQuitInPutTextEnter(sender, e, bCancel)
    End Sub

    Public Sub QuitInPutTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvQuitInPutTextDoubleClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvQuitInPutTextDoubleClick(sender, e, bCancel)
    End Sub
#End Region
#End Region
    ''' <summary>
    ''' ExecEventFunction receives Nothing for sender, e and the Hashtable, so Ds reaches only
    ''' AEvImportDataEnd handlers; because it is ByRef there, a handler may replace the caller's
    ''' DataSet with another one.
    ''' </summary>
    Public Sub ImportDataEnd(ByRef Ds As DataSet, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvImportDataEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvImportDataEnd(Ds, bCancel)
    End Sub
    ''' <summary>
    ''' The only Sub that passes its Hashtable into the first stage; since Ht is also ByRef in the
    ''' event, a form handler can swap the caller's Hashtable for a new object.
    ''' </summary>
    Public Sub DGSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction("AEvDGSelectItemBefore", m_EventDt, Sender, Nothing, m_Bill, Ht, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGSelectItemBefore(Sender, Ht, bCancel)
    End Sub
    ''' <summary>
    ''' 在表格中某行刚成为当前行的时候触发
    ''' </summary>
    Public Sub DGRowEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        ' The grid's row-enter cell args pass unchanged to both stages, so each sees the row index
        ' of the row becoming current.
        ModPub.ExecEventFunction("AEvDGRowEnter", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGRowEnter(sender, e, bCancel)
    End Sub
    Public Sub DGSelectItemEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
        ' Follows the same order as DGSelectItemBefore, but the first stage gets Nothing where the
        ' Hashtable would go, while e is passed through.
        ModPub.ExecEventFunction("AEvDGSelectItemEnd", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGSelectItemEnd(sender, e, Ht, bCancel)
    End Sub

End Class
