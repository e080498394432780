' Relays a bill form's lifecycle, header-control, grid and toolbar notifications in two stages.
' Each relay sub first calls ModPub.ExecEventFunction with an event-name string, the shared table
' m_EventDt, a sender and arguments, the bill m_Bill, an optional Hashtable and the cancel flag.
' Unless the flag is True after that call, the sub then raises the declared .NET event of the same
' name. The two public fields are the state every method reads, so both must be set before the
' first call. Where a sub takes bCancel ByRef, a True value set in either stage reaches the sub's
' caller, while the two grid helpers skip this pipeline and call the bill's grid directly.
Imports Pelbenor.PingTai.PelbeNorPublicEnum

''' <summary>
''' Each string literal passed to ExecEventFunction is spelled exactly like the event the same sub
''' raises, including AEvHeadTeaxtboxkeypress and the lower-case AEvheadTextboxClick.
''' ExecEventFunction receives the string, while subscribers attach to the event member itself, so
''' renaming one side alone leaves the other side on the old name.
''' </summary>
Public Class BaseTextDGEvent
    ''' <summary>
    ''' The bill whose controls produce these notifications. Every relay sub passes it as the fifth
    ''' ExecEventFunction argument, and FormLoadEnd, NewBillEnd and BillClosed also pass it as the
    ''' sender. The grid helpers read its DG member.
    ''' </summary>
    Public m_Bill As BaseTextDG
    ''' <summary>
    ''' Handed unchanged as the second argument to each ExecEventFunction call. This class never
    ''' fills or reads it, so its rows are whatever the owner loaded before the first notification.
    ''' </summary>
    Public m_EventDt As DataTable

    ''' <summary>
    ''' These three lifecycle events carry no cancel parameter, so subscribers cannot veto anything
    ''' through them. They are raised only when ExecEventFunction has left the relay's local flag
    ''' False.
    ''' </summary>
    Public Event AEvFormLoadEnd()
    Public Event AEvNewBillEnd()
    Public Event AEvBillClosed(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' From here on, most events end with ByRef bCancel. VB passes that argument by reference
    ''' through RaiseEvent, so a handler that sets it to True changes the relay's variable and,
    ''' through it, the caller's. Handlers attached later to the same event see the value that
    ''' earlier handlers left.
    ''' </summary>
    Public Event AEvHeadTeaxtboxkeypress(ByVal sender As Object, ByVal e As KeyPressEventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadTextboxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadComboboxLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvheadTextboxDoubleClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadDateTimePickLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Receives the same Hashtable object that SaveEnd passed to ExecEventFunction, so any entries
    ''' that call added or changed are already present for handlers.
    ''' </summary>
    Public Event AEvSaveEnd(ByVal Ht As Hashtable)
    Public Event AEvSaveBeforeExecSQL(ByVal Ht As Hashtable, ByRef bCancel As Boolean)
    Public Event AEvSaveBefor(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) '保存前事件
    Public Event AEvButtonClick(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvButtonClickEnd(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGTextBoxkeypress(ByVal sender As Object, ByVal e As KeyPressEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellValidatedBefore(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellValidatedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadTextChanged(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadComboboxSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadCheckedChange(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' MapName, Formula and Ht reach subscribers of this event but are never passed to
    ''' ExecEventFunction by DGSumColumnData.
    ''' </summary>
    Public Event AEvDGSumColumnData(ByVal MapName As String, ByVal Formula As String, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
    Public Event AEvCMenuItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadCMenuItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Ds is ByRef, so a handler may replace the DataSet object itself, not just its tables, and
    ''' ImportDataEnd's caller then holds the new one.
    ''' </summary>
    Public Event AEvImportDataEnd(ByRef Ds As DataSet, ByRef bCancel As Boolean)
    Public Event AEvDGRowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Ht is ByRef here and in AEvHeadTextSelectItemBefore and AEvDGSelectItemEnd. A handler may
    ''' therefore substitute a different Hashtable, and the relay's caller receives it.
    ''' </summary>
    Public Event AEvDGSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    Public Event AEvDGCellValueChangedBegin(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellValueChangedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadCheckBoxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadComboboxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadDateTimePickGotFocus(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadDateTimePickValueChanged(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadLabelClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadPictureBoxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadPictureBoxDbClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvheadTextboxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadTextEnter(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadTextSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    Public Event AEvDGSelectItemEnd(ByVal sender As Object, ByVal e As EventArgs, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    Public Event AEvDGCellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGTextChanged(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Event AEvHeadSelBillEnd(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)


    ''' <summary>
    ''' The cast throws InvalidCastException when m_Bill.DG is not an PelbeNorDataGridView. Calling
    ''' this while m_Bill or m_Bill.DG is Nothing throws NullReferenceException.
    ''' </summary>
    Public Function GetGridCurrentRowCellValue(ByVal FFieldName As String) As String
        ' The result is whatever the grid's own GetGridCurrentRowCellValue returns for FFieldName;
        ' no conversion or Nothing check happens here.
        Return CType(m_Bill.DG, PelbeNorDataGridView). _
                     GetGridCurrentRowCellValue(FFieldName)
    End Function

    ''' <summary>
    ''' Uses the same cast as GetGridCurrentRowCellValue, so the same exceptions apply. FCol and
    ''' FText go to the grid unchanged, and nothing here calls ExecEventFunction or raises an event.
    ''' </summary>
    Public Sub SetGridCurrentRowCellText(ByVal FCol As Integer, ByVal FText As String)
        CType(m_Bill.DG, PelbeNorDataGridView).SetGridCurrentRowCellText(FCol, FText)
    End Sub

    ''' <summary>
    ''' bCancel is a local that starts False, so ExecEventFunction is the one thing that can
    ''' suppress AEvFormLoadEnd, and the caller cannot learn that it did. m_Bill is passed as both
    ''' sender and bill, and the arguments slot gets Nothing.
    ''' </summary>
    Public Sub FormLoadEnd()
        Dim bCancel As Boolean

        Call ModPub.ExecEventFunction("AEvFormLoadEnd", m_EventDt, _
                                      m_Bill, Nothing, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvFormLoadEnd()

    End Sub
    ''' <summary>
    ''' Same shape as FormLoadEnd: the bill is passed as sender, no event arguments are given, and a
    ''' cancellation stays inside this sub.
    ''' </summary>
    Public Sub NewBillEnd()
        Dim bCancel As Boolean

        Call ModPub.ExecEventFunction("AEvNewBillEnd", m_EventDt, _
                                      m_Bill, Nothing, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvNewBillEnd()

    End Sub
    ''' <summary>
    ''' ExecEventFunction receives m_Bill as sender together with the real e, while AEvBillClosed
    ''' receives the original sender. Code on the two paths therefore sees different sender objects
    ''' for the same close.
    ''' </summary>
    Public Sub BillClosed(ByVal sender As Object, ByVal e As EventArgs)
        Dim bCancel As Boolean

        Call ModPub.ExecEventFunction("AEvBillClosed", m_EventDt, _
                                      m_Bill, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvBillClosed(sender, e)

    End Sub
    ''' <summary>
    ''' The caller's flag is used as it arrives. If the caller already passes True,
    ''' ExecEventFunction still runs, and the event is skipped unless that call set the flag back to
    ''' False. The same holds for every relay that takes bCancel ByRef.
    ''' </summary>
    Public Sub DGCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGCellValueChanged", m_EventDt, sender, e, _
                                      m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellValueChanged(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' A True flag after ExecEventFunction stops AEvHeadTextChanged from firing. Because the flag
    ''' is ByRef, the caller also sees it as True on return.
    ''' </summary>
    Public Sub HeadTextChanged(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadTextChanged", m_EventDt, sender, e, _
                                      m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadTextChanged(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' ExecEventFunction gets no sender, arguments or Hashtable, so just the bill and the cancel
    ''' flag reach it, while MapName, Formula and Ht go to subscribers alone. Ht is ByVal, so a
    ''' handler can change its entries but cannot hand back a different table.
    ''' </summary>
    Public Sub DGSumColumnData(ByVal MapName As String, ByVal Formula As String, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGSumColumnData", m_EventDt, _
                                      Nothing, Nothing, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGSumColumnData(MapName, Formula, Ht, bCancel)

    End Sub
    ''' <summary>
    ''' Grid-side counterpart of HeadTextChanged, with the same two-stage relay and the same ByRef
    ''' flag.
    ''' </summary>
    Public Sub DGTextChanged(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGTextChanged", m_EventDt, sender, e, _
                                      m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextChanged(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' The same KeyPressEventArgs object goes to both stages. A change to its Handled or KeyChar
    ''' property made by ExecEventFunction is what subscribers see, and the caller sees the final
    ''' state once this returns.
    ''' </summary>
    Public Sub HeadTextboxkeypress(ByVal sender As Object, ByVal e As KeyPressEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadTeaxtboxkeypress", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadTeaxtboxkeypress(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' KeyEventArgs is likewise shared by both stages, so setting Handled or SuppressKeyPress in
    ''' either one is visible to the caller afterwards.
    ''' </summary>
    Public Sub HeadTextboxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadTextboxKeyDown", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadTextboxKeyDown(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' HeadTextboxLeave and HeadTextboxLeaveEnd each make their own ExecEventFunction call and
    ''' raise their own event. Nothing in this class links them, so a cancel in one does not by
    ''' itself stop the other.
    ''' </summary>
    Public Sub HeadTextboxLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadTextboxLeave", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadTextboxLeave(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' The second of the Leave pair: it has its own event name and its own cancel check, applied
    ''' only to AEvHeadTextboxLeaveEnd.
    ''' </summary>
    Public Sub HeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadTextboxLeaveEnd", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadTextboxLeaveEnd(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Passes the combo box sender through as Object, so handlers on both paths have to cast it
    ''' themselves.
    ''' </summary>
    Public Sub HeadComboboxLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadComboboxLeave", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadComboboxLeave(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' The sub's name lacks the Head prefix, but the string and event it uses are
    ''' AEvHeadComboboxSelectedIndexChanged. Search by the event name, not the sub name, when
    ''' tracing it.
    ''' </summary>
    Public Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadComboboxSelectedIndexChanged", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadComboboxSelectedIndexChanged(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Follows the same cancel rule as the text box Leave relays, for a header date picker.
    ''' </summary>
    Public Sub HeadDateTimePickLeave(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadDateTimePickLeave", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadDateTimePickLeave(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Besides the bill, Ht is the one argument that reaches ExecEventFunction, and the same object
    ''' is then raised to subscribers. The flag is local and starts False, so a cancel only
    ''' suppresses AEvSaveEnd and nothing goes back to the caller.
    ''' </summary>
    Public Sub SaveEnd(ByVal Ht As Hashtable)
        Dim bCancel As Boolean
        Call ModPub.ExecEventFunction("AEvSaveEnd", m_EventDt, _
                                       Nothing, Nothing, m_Bill, _
                                               Ht, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvSaveEnd(Ht)
    End Sub
    ''' <summary>
    ''' The flag is ByRef, so a veto set by ExecEventFunction or by an AEvSaveBefor handler is
    ''' visible to the caller when this returns.
    ''' </summary>
    Public Sub SaveBefor(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvSaveBefor", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvSaveBefor(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' ButtonClick and ButtonClickEnd both pass a ToolStripItemClickedEventArgs whose ClickedItem
    ''' identifies the toolbar item. Handlers of these general events must branch on that item to
    ''' tell buttons apart.
    ''' </summary>
    Public Sub ButtonClick(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvButtonClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvButtonClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Uses a separate event name and check from ButtonClick, so cancelling ButtonClick does not by
    ''' itself stop this one.
    ''' </summary>
    Public Sub ButtonClickEnd(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvButtonClickEnd", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvButtonClickEnd(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Grid-editor counterpart of HeadTextboxKeyDown. The shared KeyEventArgs lets either stage
    ''' mark the key as handled for the caller.
    ''' </summary>
    Public Sub DGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGTextBoxKeyDown", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextBoxKeyDown(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Grid-editor counterpart of HeadTextboxkeypress, sharing one KeyPressEventArgs across both
    ''' stages.
    ''' </summary>
    Public Sub DGTextBoxkeypress(ByVal sender As Object, ByVal e As KeyPressEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGTextBoxkeypress", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextBoxkeypress(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' A True flag from either stage returns to the caller through bCancel.
    ''' </summary>
    Public Sub DGCellValidatedBefore(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGCellValidatedBefore", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellValidatedBefore(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Relays with its own event name and flag check, independent of DGCellValidatedBefore.
    ''' </summary>
    Public Sub DGCellValidatedEnd(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGCellValidatedEnd", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellValidatedEnd(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Both stages get the same Hashtable object, so an entry added or changed by ExecEventFunction
    ''' is already present when AEvSaveBeforeExecSQL handlers run. A True flag from either stage
    ''' goes back to the caller.
    ''' </summary>
    Public Sub SaveBeforeExecSQL(ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvSaveBeforeExecSQL", m_EventDt, Nothing, Nothing, m_Bill, Ht, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvSaveBeforeExecSQL(Ht, bCancel)

    End Sub

    ''' <summary>
    ''' Named without the Head prefix, but it uses the string and event AEvHeadCheckedChange.
    ''' </summary>
    Public Sub CheckedChange(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadCheckedChange", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadCheckedChange(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' Same two-stage relay for a grid text double-click; the caller's flag controls whether the
    ''' event can fire.
    ''' </summary>
    Public Sub DGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGTextDoubleClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGTextDoubleClick(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' The grid-side context menu relay, distinct from HeadCMenuItemClicked. Handlers identify the
    ''' clicked entry through e.ClickedItem.
    ''' </summary>
    Public Sub CMenuItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvCMenuItemClicked", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvCMenuItemClicked(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' Header-side context menu relay; it shares the argument type of CMenuItemClicked but has a
    ''' separate name and cancel check.
    ''' </summary>
    Public Sub HeadCMenuItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadCMenuItemClicked", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadCMenuItemClicked(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' The lower-case h is kept in both the sub and the string, which match the event
    ''' AEvheadTextboxDoubleClick.
    ''' </summary>
    Public Sub headTextboxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvheadTextboxDoubleClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvheadTextboxDoubleClick(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' ExecEventFunction receives Nothing in place of Ds, so of the two stages only the
    ''' AEvImportDataEnd handlers see the imported DataSet, and they may replace it because it is
    ''' ByRef.
    ''' </summary>
    Public Sub ImportDataEnd(ByRef Ds As DataSet, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvImportDataEnd", m_EventDt, Nothing, Nothing, m_Bill, Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvImportDataEnd(Ds, bCancel)

    End Sub

    ''' <summary>
    ''' DGRowLeave and DGRowEnter use separate names and checks, so cancelling one does not by
    ''' itself stop the other.
    ''' </summary>
    Public Sub DGRowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGRowLeave", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGRowLeave(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Receives the same DataGridViewCellEventArgs in both stages, giving handlers the row and
    ''' column indexes of the entered row.
    ''' </summary>
    Public Sub DGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGRowEnter", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGRowEnter(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' DGClick and DGDoubleClick take a plain EventArgs, so handlers must find the clicked position
    ''' from the sender themselves.
    ''' </summary>
    Public Sub DGClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Relays a grid double-click with its own name and cancel check, separate from DGClick.
    ''' </summary>
    Public Sub DGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGDoubleClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGDoubleClick(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' ExecEventFunction gets Sender but Nothing for both the arguments and the Hashtable, so just
    ''' AEvDGSelectItemBefore handlers can reach Ht. They may replace it, since it is ByRef all the
    ''' way back to the caller.
    ''' </summary>
    Public Sub DGSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGSelectItemBefore", m_EventDt, _
                                      Sender, Nothing, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGSelectItemBefore(Sender, Ht, bCancel)

    End Sub

    ''' <summary>
    ''' Here e does reach ExecEventFunction but Ht again does not. Handlers receive Ht ByRef
    ''' together with the flag.
    ''' </summary>
    Public Sub DGSelectItemEnd(ByVal sender As Object, ByVal e As EventArgs, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGSelectItemEnd", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGSelectItemEnd(sender, e, Ht, bCancel)

    End Sub
    ''' <summary>
    ''' DGCellValueChangedBegin and DGCellValueChangedEnd have separate names and checks from each
    ''' other and from DGCellValueChanged, so each one is cancelled on its own.
    ''' </summary>
    Public Sub DGCellValueChangedBegin(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGCellValueChangedBegin", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellValueChangedBegin(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Relays with its own flag check, so a cancel in DGCellValueChangedBegin does not by itself
    ''' stop this event.
    ''' </summary>
    Public Sub DGCellValueChangedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvDGCellValueChangedEnd", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellValueChangedEnd(sender, e, bCancel)

    End Sub

    ''' <summary>
    ''' Takes a plain EventArgs, unlike the toolbar ButtonClick relay, so handlers identify the
    ''' button from the sender.
    ''' </summary>
    Public Sub HeadButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadButtonClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadButtonClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Relays a header check box click, separate from CheckedChange, with its own name and cancel
    ''' check.
    ''' </summary>
    Public Sub HeadCheckBoxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadCheckBoxClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadCheckBoxClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Relays a header combo box click under its own name, separate from SelectedIndexChanged.
    ''' </summary>
    Public Sub HeadComboboxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadComboboxClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadComboboxClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' HeadDateTimePickGotFocus and HeadDateTimePickValueChanged each run their own two-stage relay
    ''' for a header date picker.
    ''' </summary>
    Public Sub HeadDateTimePickGotFocus(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadDateTimePickGotFocus", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadDateTimePickGotFocus(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' A True flag from ExecEventFunction suppresses AEvHeadDateTimePickValueChanged and is
    ''' returned to the caller.
    ''' </summary>
    Public Sub HeadDateTimePickValueChanged(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadDateTimePickValueChanged", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadDateTimePickValueChanged(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Relays a header label click with the standard two stages.
    ''' </summary>
    Public Sub HeadLabelClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadLabelClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadLabelClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' HeadPictureBoxClick and HeadPictureBoxdbClick are separate relays with separate event names.
    ''' </summary>
    Public Sub HeadPictureBoxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadPictureBoxClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadPictureBoxClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' The sub is spelled dbClick, but the string and event use DbClick. Casing makes no difference
    ''' to VB identifiers, while the string is passed exactly as written.
    ''' </summary>
    Public Sub HeadPictureBoxdbClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadPictureBoxDbClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadPictureBoxDbClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Lower-case in both the sub and the string, matching the event AEvheadTextboxClick.
    ''' </summary>
    Public Sub headTextboxClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvheadTextboxClick", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvheadTextboxClick(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Relays a header text control entering focus; a veto from either stage returns through
    ''' bCancel.
    ''' </summary>
    Public Sub HeadTextEnter(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadTextEnter", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadTextEnter(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Header counterpart of DGSelectItemBefore, with the same Nothing arguments: ExecEventFunction
    ''' never sees Ht, and handlers may replace it.
    ''' </summary>
    Public Sub HeadTextSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadTextSelectItemBefore", m_EventDt, _
                                      Sender, Nothing, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadTextSelectItemBefore(Sender, Ht, bCancel)

    End Sub
    ''' <summary>
    ''' Relays a grid cell entry. Both stages receive the cell indexes in e, and the caller's flag
    ''' gates the event.
    ''' </summary>
    Public Sub DGCellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)

        Call ModPub.ExecEventFunction("AEvDGCellEnter", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvDGCellEnter(sender, e, bCancel)
    End Sub
    ''' <summary>
    ''' Relays the end of a header bill selection with the standard two stages and a ByRef flag.
    ''' </summary>
    Public Sub HeadSelBillEnd(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
        Call ModPub.ExecEventFunction("AEvHeadSelBillEnd", m_EventDt, _
                                      sender, e, m_Bill, _
                                      Nothing, bCancel)
        If bCancel = True Then Exit Sub
        RaiseEvent AEvHeadSelBillEnd(sender, e, bCancel)

    End Sub


End Class
