''' <summary>
''' Routes the bill form's lifecycle and header-control events through two stages. Each method first
''' calls ModPub.ExecEventFunction with the event's own name, m_EventDt, the incoming sender and
''' args, m_Bill, an optional Hashtable and a Boolean cancel flag. If the flag is True after that
''' call, the method returns at once. Otherwise it raises the matching .NET event to subscribers.
''' Lifecycle methods (load, new bill, close, save end) keep a local flag that starts False. The
''' header-control methods take the flag ByRef from their caller, so its final value flows back out.
''' </summary>
Public Class BaseTextTabEvent
    ''' <summary>
    ''' Passed as the fifth argument of every ExecEventFunction call. The class never assigns it, so
    ''' the owner must set it before any method here runs.
    ''' </summary>
    Public m_Bill As BaseTextTab
    ''' <summary>
    ''' Passed as the second argument of every ExecEventFunction call alongside the event name. Like
    ''' m_Bill, it is only read here and must be assigned by the owner.
    ''' </summary>
    Public m_EventDt As DataTable
    '加载结束事件
    Public Event AEvFormLoadEnd()
    ''' <summary>
    ''' Lifecycle pattern: the caller gets no cancel flag, so cancelling only suppresses the
    ''' AEvFormLoadEnd subscribers and nothing is reported back.
    ''' </summary>
    Public Sub FormLoadEnd()
        '添加事件执行函数入口
        Dim bCancel As Boolean
        ' A local Boolean already starts False. The explicit assignment shows that only
        ' ExecEventFunction can turn cancellation on here.
        bCancel = False
        ' A load-end has no control or event args, so both slots get Nothing. The name string is
        ' identical to the event declared above, as it is in every method of this class.
        ModPub.ExecEventFunction("AEvFormLoadEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        ' Reached only when ExecEventFunction left bCancel False.
        RaiseEvent AEvFormLoadEnd()
    End Sub
    '新建单后事件
    Public Event AEvNewBillEnd()
    ''' <summary>
    ''' Same local-flag pattern as FormLoadEnd, used once a new bill has been set up.
    ''' </summary>
    Public Sub NewBillEnd()
        '添加事件执行函数入口
        Dim bCancel As Boolean
        bCancel = False
        ' When adding a new event, keep this string identical to the event's declared name, as
        ' each method here does.
        ModPub.ExecEventFunction("AEvNewBillEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvNewBillEnd()
    End Sub
    '关闭单后事件
    Public Event AEvBillClosed(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Unlike the other lifecycle methods, this one receives real sender and e values and forwards
    ''' both unchanged to ExecEventFunction and to the event.
    ''' </summary>
    Public Sub BillClosed(ByVal sender As Object, ByVal e As System.EventArgs)
        '添加事件执行函数入口
        Dim bCancel As Boolean
        bCancel = False
        ModPub.ExecEventFunction("AEvBillClosed", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvBillClosed(sender, e)
    End Sub
    '单头TextChanged事件(可传出CancelEventArgs)
    Public Event AEvHeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' First of the cancellable header methods. bCancel belongs to the caller and is not reset
    ''' here, so a True passed in stays True unless ExecEventFunction clears it. In that case no
    ''' event is raised.
    ''' </summary>
    Public Sub HeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadTextChanged", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        ' Every subscriber receives the same ByRef variable, so a handler setting it True is seen
        ' by later handlers and by the caller after return. Setting it does not stop the remaining
        ' handlers from running.
        RaiseEvent AEvHeadTextChanged(sender, e, bCancel)
    End Sub
    '单头Textbox_KeyPress事件(可传出KeyPressEventArgs)
    Public Event AEvHeadTeaxtboxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' The method name differs in spelling from the event and name string it uses. Any new caller
    ''' or config entry must use the spelling in the string, not this method's name.
    ''' </summary>
    Public Sub HeadTextboxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadTeaxtboxkeypress", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadTeaxtboxkeypress(sender, e, bCancel)
    End Sub
    '单头Textbox_KeyDown事件(可传出KeyEventArgs)
    Public Event AEvHeadTextboxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Forwards KeyEventArgs as is. Handlers can change its properties on the same object the
    ''' caller holds.
    ''' </summary>
    Public Sub HeadTextboxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadTextboxKeyDown", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadTextboxKeyDown(sender, e, bCancel)
    End Sub
    '单头Textbox_Leave事件(可传出CancelEventArgs)
    Public Event AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Raised on leaving a header textbox. HeadTextboxLeaveEnd is a separate entry point, and
    ''' nothing here calls one from the other, so their order is set by the caller.
    ''' </summary>
    Public Sub HeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadTextboxLeave", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadTextboxLeave(sender, e, bCancel)
    End Sub
    '单头Textbox_Leave后事件(可传出CancelEventArgs)
    Public Event AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Same flow as HeadTextboxLeave but under its own event name, so logic can be attached to the
    ''' later stage separately.
    ''' </summary>
    Public Sub HeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadTextboxLeaveEnd", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadTextboxLeaveEnd(sender, e, bCancel)
    End Sub
    '单头headTextboxDoubleClick事件(可传出CancelEventArgs)
    Public Event AEvheadTextboxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Lower-case method and event names are used as they stand. The name string must match the
    ''' event exactly, including case.
    ''' </summary>
    Public Sub headTextboxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvheadTextboxDoubleClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvheadTextboxDoubleClick(sender, e, bCancel)
    End Sub
    '单头Combobox_Leave事件(可传出CancelEventArgs)
    Public Event AEvHeadComboboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Combobox counterpart of HeadTextboxLeave, with the same ByRef cancel flow.
    ''' </summary>
    Public Sub HeadComboboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadComboboxLeave", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadComboboxLeave(sender, e, bCancel)
    End Sub
    '单头DateTimePick_Leave事件(可传出CancelEventArgs)
    Public Event AEvHeadDateTimePickLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Date picker counterpart of the leave handlers. Any date value checks live in
    ''' ExecEventFunction or the subscribers, not here.
    ''' </summary>
    Public Sub HeadDateTimePickLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadDateTimePickLeave", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadDateTimePickLeave(sender, e, bCancel)
    End Sub
    '保存后事件
    Public Event AEvSaveEnd(ByVal Ht As Hashtable)
    ''' <summary>
    ''' Ht is handed only to the raised AEvSaveEnd event. The ExecEventFunction call below receives
    ''' Nothing in its Hashtable slot.
    ''' </summary>
    Public Sub SaveEnd(ByVal Ht As Hashtable)
        '添加事件执行函数入口
        Dim bCancel As Boolean
        ' Local flag, so a cancellation here just skips the AEvSaveEnd subscribers and the caller
        ' learns nothing of it.
        bCancel = False
        ModPub.ExecEventFunction("AEvSaveEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvSaveEnd(Ht)
    End Sub
    '保存按钮保存前事件
    Public Event AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Pre-save hook on the toolbar click. The caller receives the final bCancel after both stages
    ''' have run.
    ''' </summary>
    Public Sub SaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvSaveBefor", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvSaveBefor(sender, e, bCancel)
    End Sub
    '单头按钮click事件(可传出CancelEventArgs)
    Public Event AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Takes ToolStripItemClickedEventArgs, unlike HeadButtonClick below, which takes plain
    ''' EventArgs. The two are separate events with separate names.
    ''' </summary>
    Public Sub ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvButtonClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvButtonClick(sender, e, bCancel)
    End Sub
    '单头选择后事件
    Public Event AEvHeadComboboxSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' The method name lacks the Head/Combobox parts of its event name. The string passed to
    ''' ExecEventFunction is the event's full name, not the method's.
    ''' </summary>
    Public Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadComboboxSelectedIndexChanged", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadComboboxSelectedIndexChanged(sender, e, bCancel)
    End Sub
    '单头选择框Event Checked Change 事件(可传出CancelEventArgs)
    Public Event AEvHeadCheckedChange(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' As with SelectedIndexChanged, the event and string carry a Head prefix that the method name
    ''' lacks.
    ''' </summary>
    Public Sub CheckedChange(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadCheckedChange", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadCheckedChange(sender, e, bCancel)
    End Sub
    '单头TextSelectItem事件前触发
    Public Event AEvHeadTextSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Here the Hashtable slot of ExecEventFunction is used: Ht is passed instead of Nothing, and e
    ''' is Nothing because no EventArgs is supplied.
    ''' </summary>
    Public Sub HeadTextSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadTextSelectItemBefore", m_EventDt, Sender, Nothing, m_Bill, Ht, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        ' Ht is ByRef in the event too, so a handler that replaces the table makes the caller's
        ' variable point to the new one.
        RaiseEvent AEvHeadTextSelectItemBefore(Sender, Ht, bCancel)
    End Sub
    '单头ContextMenuStrip的ItemClicked事件
    Public Event AEvHeadCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Context-menu clicks on the header carry ToolStripItemClickedEventArgs, so handlers can read
    ''' which item was clicked from e.
    ''' </summary>
    Public Sub HeadCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadCMenuItemClicked", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadCMenuItemClicked(sender, e, bCancel)
    End Sub
    '单头button click 事件(可传出CancelEventArgs)
    Public Event AEvHeadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Plain button click on the header, with the same ByRef cancel flow as the other header
    ''' handlers.
    ''' </summary>
    Public Sub HeadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadButtonClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadButtonClick(sender, e, bCancel)
    End Sub
    '单头checkbox click 事件(可传出CancelEventArgs)
    Public Event AEvHeadCheckBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Checkbox click is a separate event from AEvHeadCheckedChange. A caller may fire both for one
    ''' user action.
    ''' </summary>
    Public Sub HeadCheckBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadCheckBoxClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadCheckBoxClick(sender, e, bCancel)
    End Sub
    '单头combobox click 事件(可传出CancelEventArgs)
    Public Event AEvHeadComboboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Combobox click is separate from the combobox leave and selection events above.
    ''' </summary>
    Public Sub HeadComboboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadComboboxClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadComboboxClick(sender, e, bCancel)
    End Sub
    '单头DateTimePick_GotFocus事件(可传出CancelEventArgs)
    Public Event AEvHeadDateTimePickGotFocus(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Focus-gain hook for the header date picker, the counterpart of HeadDateTimePickLeave.
    ''' </summary>
    Public Sub HeadDateTimePickGotFocus(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadDateTimePickGotFocus", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadDateTimePickGotFocus(sender, e, bCancel)
    End Sub
    '单头DateTimePick_ValueChanged事件(可传出CancelEventArgs)
    Public Event AEvHeadDateTimePickValueChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Value-change hook for the date picker. A True flag after either stage keeps the subscribers
    ''' from seeing the change.
    ''' </summary>
    Public Sub HeadDateTimePickValueChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadDateTimePickValueChanged", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadDateTimePickValueChanged(sender, e, bCancel)
    End Sub
    '单头Label Click 事件(可传出CancelEventArgs)
    Public Event AEvHeadLabelClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Label clicks go through the same two-stage dispatch as input controls.
    ''' </summary>
    Public Sub HeadLabelClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadLabelClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadLabelClick(sender, e, bCancel)
    End Sub
    '单头PictureBox Click 事件(可传出CancelEventArgs)
    Public Event AEvHeadPictureBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Single-click hook for a header PictureBox. The double-click hook follows as its own event.
    ''' </summary>
    Public Sub HeadPictureBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadPictureBoxClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadPictureBoxClick(sender, e, bCancel)
    End Sub
    '单头PictureBox dbClick 事件(可传出CancelEventArgs)
    Public Event AEvHeadPictureBoxDbClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' The method name is spelled "dbClick" while the event and string use "DbClick". Only the
    ''' string has to match the event.
    ''' </summary>
    Public Sub HeadPictureBoxdbClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadPictureBoxDbClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadPictureBoxDbClick(sender, e, bCancel)
    End Sub
    '单头textboxClick 事件(可传出CancelEventArgs)
    Public Event AEvheadTextboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Separate from headTextboxDoubleClick, so a double click may reach both hooks if the caller
    ''' forwards both.
    ''' </summary>
    Public Sub headTextboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvheadTextboxClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvheadTextboxClick(sender, e, bCancel)
    End Sub
    '单头Text Enter 事件(可传出CancelEventArgs)
    Public Event AEvHeadTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Enter hook for a header text control, forwarded with the same ByRef cancel flow as the other
    ''' header events.
    ''' </summary>
    Public Sub HeadTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        '添加事件执行函数入口
        ModPub.ExecEventFunction("AEvHeadTextEnter", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        RaiseEvent AEvHeadTextEnter(sender, e, bCancel)
    End Sub
End Class
