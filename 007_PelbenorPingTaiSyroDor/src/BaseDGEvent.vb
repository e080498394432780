' Routes form, toolbar, grid, quick-query and import notifications through two stages. Each event
' method first passes an event name, its sender and arguments, the shared m_EventDt table and
' m_Bill to ModPub.ExecEventFunction. Only if bCancel is False after that call does it raise the
' matching AEv event for subscribers. Where bCancel is ByRef, the caller's own variable carries
' the outcome of both stages back once the method returns. Two helpers read and write current-row
' cells by casting m_Bill.DG to PelbeNorDataGridView.
Imports System.Data
Imports Pelbenor.PingTai.GalriFen
Public Class BaseDGEvent
    ''' <summary>
    ''' Every method here reads m_Bill, either to pass to ExecEventFunction or to reach its DG grid,
    ''' so it must be assigned before the first call.
    ''' </summary>
    Public m_Bill As BaseDG
    ''' <summary>
    ''' Passed unchanged to every ExecEventFunction call alongside the event name string, so all
    ''' event methods look up against the same table.
    ''' </summary>
    Public m_EventDt As DataTable


    ''' <summary>
    ''' Events declared without bCancel are notification-only, so subscribers cannot veto the step
    ''' that raised them.
    ''' </summary>
    Public Event AEvFormLoadEnd()
    Public Event AEvSaveEnd(ByVal Ht As Hashtable)
    ''' <summary>
    ''' bCancel is ByRef, and the raising method forwards the caller's own variable, so a handler
    ''' that sets it True is seen by whoever called SaveBefor once it returns.
    ''' </summary>
    Public Event AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellValidatedBefore(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellValidatedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)

    Public Event AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    '右键    
    Public Event AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    '--快速查询框
    '查询框键盘按下
    Public Event AEvQuitInPutTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    '键盘输出字符
    Public Event AEvQuitInPutTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
    '回车快速查询
    Public Event AEvQuitInPutTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    '右键快速查询结果
    Public Event AEvQuitInPutTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

    ''' <summary>
    ''' Ds is ByRef, so a handler may replace the whole DataSet and the caller of ImportDataEnd
    ''' receives the replacement.
    ''' </summary>
    Public Event AEvImportDataEnd(ByRef Ds As DataSet, ByRef bCancel As Boolean)
    Public Event AEvImportDataShowEnd()
    '列表弹出选择
    Public Event AEvDGSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)

    '行进入
    Public Event AEvDGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    '行弹出网格选择
    Public Event AEvDGSelectItemEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    '快捷查询选择后
    Public Event AEvShowFilterEnd(ByVal Ht As Hashtable, ByRef bCancel As Boolean)

    ''' <summary>
    ''' Throws InvalidCastException if m_Bill.DG is not an PelbeNorDataGridView. It also requires
    ''' m_Bill to be assigned.
    ''' </summary>
    Public Function GetGridCurrentRowCellValue(ByVal FFieldName As String) As String
        Return CType(m_Bill.DG, PelbeNorDataGridView).GetGridCurrentRowCellValue(FFieldName)
    End Function
    ''' <summary>
    ''' Has the same cast requirement as the getter above, but addresses the cell by integer column
    ''' index rather than by field name.
    ''' </summary>
    Public Sub SetGridCurrentRowCellText(ByVal FCol As Integer, ByVal FText As String)
        CType(m_Bill.DG, PelbeNorDataGridView).SetGridCurrentRowCellText(FCol, FText)
    End Sub
    Public Sub FormLoadEnd()
        ' bCancel is a local that starts False, so whether AEvFormLoadEnd is raised depends only
        ' on what ExecEventFunction leaves in it.
        Dim bCancel As Boolean

        ' With no UI sender available, m_Bill is passed both as the sender and as the bill
        ' argument, and no EventArgs or Hashtable is supplied.
        Call ModPub.ExecEventFunction("AEvFormLoadEnd", Me.m_EventDt, Me.m_Bill, Nothing, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvFormLoadEnd()

    End Sub
    Public Sub SaveEnd(ByVal Ht As Hashtable)
        Dim bCancel As Boolean

        ' Ht is not handed to ExecEventFunction; only subscribers of AEvSaveEnd receive it.
        Call ModPub.ExecEventFunction("AEvSaveEnd", Me.m_EventDt, Me.m_Bill, Nothing, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvSaveEnd(Ht)

    End Sub
    Public Sub SaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ' An incoming bCancel of True is not checked before this call, so ExecEventFunction still
        ' runs even if the caller has already cancelled.
        Call ModPub.ExecEventFunction("AEvSaveBefor", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        ' Returning here skips every AEvSaveBefor subscriber and leaves bCancel True for the
        ' caller, so a veto from the first stage is final.
        If bCancel = True Then Exit Sub
        ' Handlers run after the first stage and may still set bCancel; the caller reads the
        ' combined result only after both stages finish.
        RaiseEvent AEvSaveBefor(sender, e, bCancel)
    End Sub
    Public Sub ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        ' The same two-stage pattern repeats from here through ShowFilterEnd. Only the event name
        ' and which of sender, e and Ht are forwarded change between methods.
        Call ModPub.ExecEventFunction("AEvButtonClick", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvButtonClick(sender, e, bCancel)
    End Sub
    Public Sub DGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGTextBoxKeyDown", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextBoxKeyDown(sender, e, bCancel)
    End Sub
    Public Sub DGTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGTextBoxkeypress", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextBoxkeypress(sender, e, bCancel)
    End Sub
    Public Sub DGCellValidatedBefore(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGCellValidatedBefore", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellValidatedBefore(sender, e, bCancel)
    End Sub
    Public Sub DGCellValidatedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGCellValidatedEnd", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellValidatedEnd(sender, e, bCancel)
    End Sub
    Public Sub DGCellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGCellEnter", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellEnter(sender, e, bCancel)
    End Sub
    Public Sub DGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGTextDoubleClick", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextDoubleClick(sender, e, bCancel)
    End Sub
    '右键菜单点击
    Public Sub CMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvCMenuItemClicked", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvCMenuItemClicked(sender, e, bCancel)
    End Sub

    '查询框键盘按下
    Public Sub QuitInPutTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvQuitInPutTextBoxKeyDown", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvQuitInPutTextBoxKeyDown(sender, e, bCancel)
    End Sub


    '键盘输出字符
    Public Sub QuitInPutTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvQuitInPutTextBoxkeypress", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvQuitInPutTextBoxkeypress(sender, e, bCancel)
    End Sub
    '回车快速查询
    Public Sub QuitInPutTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvQuitInPutTextEnter", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvQuitInPutTextEnter(sender, e, bCancel)
    End Sub
    '右键快速查询结果
    Public Sub QuitInPutTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvQuitInPutTextDoubleClick", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvQuitInPutTextDoubleClick(sender, e, bCancel)
    End Sub
    '导入数据完毕后
    Public Sub ImportDataEnd(ByRef Ds As DataSet, ByRef bCancel As Boolean)
        ' Ds is not passed to ExecEventFunction, so only AEvImportDataEnd subscribers can inspect
        ' or replace the DataSet.
        Call ModPub.ExecEventFunction("AEvImportDataEnd", Me.m_EventDt, Nothing, Nothing, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvImportDataEnd(Ds, bCancel)
    End Sub
    Public Sub ImportDataShowEnd()
        ' The event name string passed on the next line is "ImportDataShowEnd", unlike the
        ' "AEv"-prefixed names used by the other methods.
        Dim bCancel As Boolean
        Call ModPub.ExecEventFunction("ImportDataShowEnd", Me.m_EventDt, Nothing, Nothing, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvImportDataShowEnd()
    End Sub
    '列表选择开始
    Public Sub DGSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
        ' Ht goes ByRef to both stages, so ExecEventFunction and the subscribers share the same
        ' table, and a subscriber can swap it for the caller.
        Call ModPub.ExecEventFunction("AEvDGSelectItemBefore", Me.m_EventDt, Sender, Nothing, Me.m_Bill, Ht, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGSelectItemBefore(Sender, Ht, bCancel)
    End Sub
    '行进入
    Public Sub DGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGRowEnter", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGRowEnter(sender, e, bCancel)
    End Sub
    '弹出列表选择后
    Public Sub DGSelectItemEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
        ' Unlike DGSelectItemBefore, Nothing is passed for the Hashtable here, and Ht reaches only
        ' the raised AEvDGSelectItemEnd.
        Call ModPub.ExecEventFunction("AEvDGSelectItemEnd", Me.m_EventDt, sender, e, Me.m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGSelectItemEnd(sender, e, Ht, bCancel)
    End Sub
    '快捷菜单选择后
    Public Sub ShowFilterEnd(ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        ' Ht is ByVal, but Hashtable is a reference type. Entries added or changed by either stage
        ' are visible to the caller; assigning a new table inside a handler is not.
        Call ModPub.ExecEventFunction("AEvShowFilterEnd", Me.m_EventDt, Nothing, Nothing, Me.m_Bill, Ht, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvShowFilterEnd(Ht, bCancel)
    End Sub

End Class
