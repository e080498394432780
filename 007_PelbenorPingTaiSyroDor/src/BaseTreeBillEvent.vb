' Routes each form, grid, tree and menu notification of a tree-style bill first through the
' configurable hook ModPub.ExecEventFunction and then, unless cancelled, out as a .NET event.
' Every execution method follows the same order: it calls ExecEventFunction with a name text equal
' to the event it may raise, the shared m_EventDt and m_Bill, and the caller's arguments. It then
' checks the cancel flag and raises the matching event only when the flag is still False. The bill
' owner must assign both public fields, because this class never sets them.
Option Explicit On

Public Class BaseTreeBillEvent
    '*****************************************************************************
    '存放基础单据事件信息
    '*****************************************************************************

    Public m_Bill As BaseTreeBill
    ''' <summary>
    ''' Handed unchanged to every ExecEventFunction call together with the event name text. This
    ''' class never reads or fills it.
    ''' </summary>
    Public m_EventDt As DataTable

#Region "公共事件申明"

    ''' <summary>
    ''' Has no parameters, so its handlers cannot cancel anything or see a sender.
    ''' </summary>
    Public Event AEvFormLoadEnd()

    ''' <summary>
    ''' Each event below carries bCancel ByRef. A handler can set it to True to report cancellation
    ''' back through the execution method to its caller. Every attached handler still runs, and a
    ''' later one sees and can overwrite an earlier one's value.
    ''' </summary>
    Public Event AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvButtonClickEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    Public Event AEvDGDoubleClickTop(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGDoubleClickBottom(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

    Public Event AEvTreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean)
    Public Event AEvTreeViewClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvFillData(ByRef bCancel As Boolean)
    Public Event AEvDGClickTop(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGClickBottom(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGRowEnterTop(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    '右键点击事件
    Public Event AEvCMenuItemClickedTop(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvCMenuItemClickedBottom(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    '左侧树按钮事件
    Public Event AEvTreeViewTBClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)


#End Region

#Region "公共事件执行代码"

    ''' <summary>
    ''' For example, if ExecEventFunction leaves bCancel True, the method exits and AEvDGRowEnterTop
    ''' is never raised. If it stays False, handlers receive the same variable, and the caller reads
    ''' whatever value they leave.
    ''' </summary>
    Public Sub TopDGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGRowEnterTop", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGRowEnterTop(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' The name text must stay identical to the event name for the hook and the event to stay
    ''' paired.
    ''' </summary>
    Public Sub ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvButtonClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvButtonClick(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' Has its own hook name and event, kept separate from AEvButtonClick. Each runs only when its
    ''' own method is called.
    ''' </summary>
    Public Sub ButtonClickEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvButtonClickEnd", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvButtonClickEnd(sender, e, bCancel)
    End Sub

    Public Sub TreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvTreeViewAfterSelect", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvTreeViewAfterSelect(sender, e, bCancel)
    End Sub

    Public Sub TreeViewClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvTreeViewClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvTreeViewClick(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' No control or event arguments exist here, so Nothing is passed for both sender and e.
    ''' </summary>
    Public Sub FillData(ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvFillData", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvFillData(bCancel)
    End Sub

    Public Sub DGDoubleClickTop(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGDoubleClickTop", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGDoubleClickTop(sender, e, bCancel)
    End Sub

    Public Sub DGDoubleClickBottom(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGDoubleClickBottom", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGDoubleClickBottom(sender, e, bCancel)
    End Sub

    Public Sub DGClickTop(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGClickTop", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGClickTop(sender, e, bCancel)
    End Sub

    Public Sub DGClickBottom(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGClickBottom", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGClickBottom(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' Has no bCancel parameter, so the cancel outcome is kept in a local and never reaches the
    ''' caller.
    ''' </summary>
    Public Sub FormLoadEnd()
        Dim ee As Boolean
        ' ee starts False as a new Boolean. The method raises AEvFormLoadEnd only if
        ' ExecEventFunction leaves it False.
        Call ModPub.ExecEventFunction("AEvFormLoadEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, ee)
        If ee = True Then Exit Sub
        RaiseEvent AEvFormLoadEnd()
    End Sub

    ''' <summary>
    ''' Same hook-then-event order as the toolbar methods, but for items of a context menu.
    ''' </summary>
    Public Sub CMenuItemClickedTop(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvCMenuItemClickedTop", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvCMenuItemClickedTop(sender, e, bCancel)
    End Sub

    Public Sub CMenuItemClickedBottom(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvCMenuItemClickedBottom", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvCMenuItemClickedBottom(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' Handles item clicks on the toolbar beside the tree. A cancel from the hook suppresses
    ''' AEvTreeViewTBClick just as in the other methods.
    ''' </summary>
    Public Sub TreeViewTBClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvTreeViewTBClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvTreeViewTBClick(sender, e, bCancel)
    End Sub

#End Region

End Class
