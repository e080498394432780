' Relays bill-form and header-control events in two stages. Each public Sub first calls
' ExecEventFunction with the event's name, the m_EventDt table, the sender and event arguments,
' the m_Bill form and an optional Hashtable. It then raises the matching AEv event for subscribed
' handlers. A shared bCancel flag links the stages: when it is True after ExecEventFunction
' returns, the Sub exits and no handler runs. m_Bill and m_EventDt are read on every call, so each
' call uses whatever the owner has assigned at that moment.
Imports System.Data.SqlClient
Imports System.Security
Imports Pelbenor.PingTai.BaseFunction
Imports CalsaVan.PingTai.SoftTools
Public Class BaseTextEvent
    '表头所有控件全部事件声明
    '窗体
    Public Event AEvFormLoadEnd() '窗体载入完成
    Public Event AEvNewBillEnd() '新建单据完成时发生
    Public Event AEvBillClosed(ByVal sender As Object, ByVal e As System.EventArgs) '窗体关闭前发生


    ''' <summary>
    ''' In every event with a ByRef bCancel, a handler can set the flag. The raising Sub also takes
    ''' bCancel ByRef, so that value goes back to the control code that called the Sub.
    ''' </summary>
    Public Event AEvHeadTeaxtboxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)   '加入控件的keypress事件
    Public Event AEvHeadTextboxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs, ByRef bCancel As Boolean)    '加入控件的keydown事件
    Public Event AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvheadTextboxDoubleClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadComboboxLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadDateTimePickLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)

    ''' <summary>
    ''' Unlike the other events, this one has no bCancel parameter, so its handlers cannot report a
    ''' cancellation.
    ''' </summary>
    Public Event AEvSaveEnd(ByVal Ht As Collections.Hashtable)    '单据保存完成时发生
    ''' <summary>
    ''' Handlers that set bCancel here pass it back through SaveBefor to whoever started the save.
    ''' </summary>
    Public Event AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)   '保存之前发生
    Public Event AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)    '单击功能按钮时发生
    '加入控件所触发的事件
    Public Event AEvHeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadComboboxSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadCheckedChange(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Ht is ByRef, so a handler may fill it or replace it. HeadTextSelectItemBefore hands that
    ''' table back to its own caller.
    ''' </summary>
    Public Event AEvHeadTextSelectItemBefore(ByVal Sender As Object, ByRef Ht As Collections.Hashtable, ByRef bCancel As Boolean)  '调出弹出窗体时发生
    Public Event AEvHeadCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) 'CImageTextBox右键菜单后发生
    Public Event AEvHeadButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadCheckBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadComboboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadDateTimePickGotFocus(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadDateTimePickValueChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadLabelClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadPictureBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadPictureBoxDbClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvheadTextboxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadTextEnter(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)

    ''' <summary>
    ''' The bill form that owns these events. Every ExecEventFunction call receives it as the fifth
    ''' argument, and form-level Subs also send it as the sender.
    ''' </summary>
    Public m_Bill As BaseText
    ''' <summary>
    ''' Table handed unchanged to every ExecEventFunction call together with the event name.
    ''' </summary>
    Public m_EventDt As DataTable


    ''' <summary>
    ''' bCancel is local here, so a cancellation only suppresses AEvFormLoadEnd and is never seen by
    ''' the caller.
    ''' </summary>
    Public Sub FormLoadEnd()
        Dim bCancel As Boolean = False

        ' m_Bill is both the sender and the bill argument because no control is involved. The
        ' event arguments and the Hashtable are Nothing.
        ExecEventFunction("AEvFormLoadEnd", m_EventDt, m_Bill, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub


        ' Raised only when ExecEventFunction left bCancel False.
        RaiseEvent AEvFormLoadEnd()

    End Sub
    ''' <summary>
    ''' Same pattern as FormLoadEnd: the local bCancel means the caller cannot learn that the event
    ''' was skipped.
    ''' </summary>
    Public Sub NewBillEnd()

        Dim bCancel As Boolean = False

        ExecEventFunction("AEvNewBillEnd", m_EventDt, m_Bill, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        
        RaiseEvent AEvNewBillEnd()

    End Sub
    Public Sub BillClosed(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim bCancel As Boolean = False

        ' Here the sender comes from the caller rather than m_Bill, while m_Bill still goes in as
        ' the bill argument.
        ExecEventFunction("AEvBillClosed", m_EventDt, sender, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        
        RaiseEvent AEvBillClosed(sender, e)

    End Sub
    '加入控件所触发的事件
    Public Sub HeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        
        ' The check comes after the call, so a bCancel already True on entry still reaches
        ' ExecEventFunction. Unless that call clears it, AEvHeadTextChanged is then skipped.
        ExecEventFunction("AEvHeadTextChanged", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadTextChanged(sender, e, bCancel)

    End Sub
    Public Sub HeadTextboxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
         
        ' The name string repeats the event's declared spelling "Teaxt" exactly, keeping the two
        ' stages under one name.
        ExecEventFunction("AEvHeadTeaxtboxkeypress", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadTeaxtboxkeypress(sender, e, bCancel)
    End Sub

    Public Sub HeadTextboxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs, ByRef bCancel As Boolean)
         
        ' KeyEventArgs goes to both stages as the same object, so changes made to it in the first
        ' stage are visible to the handlers.
        ExecEventFunction("AEvHeadTextboxKeyDown", m_EventDt, sender, e, m_Bill, Nothing, bCancel)

        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadTextboxKeyDown(sender, e, bCancel)

    End Sub

    Public Sub HeadTextboxLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
             
        ExecEventFunction("AEvHeadTextboxLeave", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadTextboxLeave(sender, e, bCancel)

    End Sub
    Public Sub HeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
         
        ExecEventFunction("AEvHeadTextboxLeaveEnd", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadTextboxLeaveEnd(sender, e, bCancel)

    End Sub
    Public Sub HeadComboboxLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
             
        ExecEventFunction("AEvHeadComboboxLeave", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadComboboxLeave(sender, e, bCancel)

    End Sub
    Public Sub HeadDateTimePickLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
             
        ExecEventFunction("AEvHeadDateTimePickLeave", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadDateTimePickLeave(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' bCancel is local, so the caller of SaveEnd gets no signal when the event is suppressed.
    ''' </summary>
    Public Sub SaveEnd(ByVal Ht As Collections.Hashtable)
        Dim bCancel As Boolean = False

        ' The only call that fills the sixth argument. It passes the caller's Ht with sender and
        ' event arguments set to Nothing.
        ExecEventFunction("AEvSaveEnd", m_EventDt, Nothing, Nothing, m_Bill, Ht, bCancel)
        If bCancel = True Then Exit Sub
        
        RaiseEvent AEvSaveEnd(Ht)

    End Sub
    Public Sub SaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

        ' Example: the caller passes bCancel False and ExecEventFunction sets it True.
        ' AEvSaveBefor handlers then never run, and the caller sees True.
        ExecEventFunction("AEvSaveBefor", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvSaveBefor(sender, e, bCancel)

    End Sub
    Public Sub ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

        ExecEventFunction("AEvButtonClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvButtonClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' The Sub name omits the Head/Combobox prefix, but the string and the raised event both use
    ''' AEvHeadComboboxSelectedIndexChanged.
    ''' </summary>
    Public Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

        ExecEventFunction("AEvHeadComboboxSelectedIndexChanged", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadComboboxSelectedIndexChanged(sender, e, bCancel)
    End Sub
    ''' <summary>
    ''' Also the short name CheckedChange, linked to AEvHeadCheckedChange.
    ''' </summary>
    Public Sub CheckedChange(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

        ExecEventFunction("AEvHeadCheckedChange", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadCheckedChange(sender, e, bCancel)

    End Sub
    Public Sub headTextboxDoubleClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)

        ' The lower-case "head" in the string matches the declared event
        ' AEvheadTextboxDoubleClick.
        ExecEventFunction("AEvheadTextboxDoubleClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvheadTextboxDoubleClick(sender, e, bCancel)

    End Sub

    Public Sub HeadTextSelectItemBefore(ByVal Sender As Object, ByRef Ht As Collections.Hashtable, ByRef bCancel As Boolean)

        ' Ht is not given to ExecEventFunction: the sixth argument is Nothing and the event
        ' arguments are Nothing too. Only the raised event's handlers see the table.
        ExecEventFunction("AEvHeadTextSelectItemBefore", m_EventDt, Sender, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        ' Ht and bCancel are both ByRef through the event, so whatever a handler puts in them
        ' returns to this Sub's caller.
        RaiseEvent AEvHeadTextSelectItemBefore(Sender, Ht, bCancel)

    End Sub

    Public Sub HeadCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

     
        ' The menu-click arguments identify the chosen ToolStripItem for both stages.
        ExecEventFunction("AEvHeadCMenuItemClicked", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadCMenuItemClicked(sender, e, bCancel)

    End Sub
    Public Sub HeadButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)

        ' Header buttons use plain EventArgs, unlike the toolbar ButtonClick, which receives
        ' ToolStripItemClickedEventArgs.
        ExecEventFunction("AEvHeadButtonClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadButtonClick(sender, e, bCancel)

    End Sub
    Public Sub HeadCheckBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

        ExecEventFunction("AEvHeadCheckBoxClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadCheckBoxClick(sender, e, bCancel)

    End Sub
    Public Sub HeadComboboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

        ExecEventFunction("AEvHeadComboboxClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)

        If bCancel = True Then Exit Sub


        RaiseEvent AEvHeadComboboxClick(sender, e, bCancel)

    End Sub
    Public Sub HeadDateTimePickGotFocus(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)


        ' Runs on focus entry. A True bCancel stops only the AEvHeadDateTimePickGotFocus handlers,
        ' not the focus change itself.
        ExecEventFunction("AEvHeadDateTimePickGotFocus", m_EventDt, sender, e, m_Bill, Nothing, bCancel)

        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadDateTimePickGotFocus(sender, e, bCancel)

    End Sub
    Public Sub HeadDateTimePickValueChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)


        ' Fires per value change, so ExecEventFunction runs each time before the handlers do.
        ExecEventFunction("AEvHeadDateTimePickValueChanged", m_EventDt, sender, e, m_Bill, Nothing, bCancel)

        If bCancel = True Then Exit Sub


        RaiseEvent AEvHeadDateTimePickValueChanged(sender, e, bCancel)

    End Sub
    Public Sub HeadLabelClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)


        ' Labels reach the same two-stage path as input controls, with the label as the sender.
        ExecEventFunction("AEvHeadLabelClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)

         
        If bCancel = True Then Exit Sub


        RaiseEvent AEvHeadLabelClick(sender, e, bCancel)


    End Sub
    Public Sub HeadPictureBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)


        ExecEventFunction("AEvHeadPictureBoxClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
         
        If bCancel = True Then Exit Sub


        RaiseEvent AEvHeadPictureBoxClick(sender, e, bCancel)


    End Sub
    Public Sub HeadPictureBoxdbClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)


        ' The Sub is spelled "dbClick", while the string and event use "DbClick". VB names are
        ' case-insensitive, so the mismatch has no effect.
        ExecEventFunction("AEvHeadPictureBoxDbClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)

         
        If bCancel = True Then Exit Sub


        RaiseEvent AEvHeadPictureBoxDbClick(sender, e, bCancel)


    End Sub
    Public Sub headTextboxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        
        ' Single click on a header text box. Double clicks go through headTextboxDoubleClick
        ' instead.
        ExecEventFunction("AEvheadTextboxClick", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvheadTextboxClick(sender, e, bCancel)

    End Sub

    Public Sub HeadTextEnter(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)

        ' Last relay in the class. Like the others, it depends on m_EventDt and m_Bill being
        ' current at call time.
        ExecEventFunction("AEvHeadTextEnter", m_EventDt, sender, e, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub

        RaiseEvent AEvHeadTextEnter(sender, e, bCancel)

    End Sub
End Class
