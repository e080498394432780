' Handles cell editing for the grid: it wires handlers onto editors as they appear, writes
' configured formula results into the current row, and runs pick-lists on double click or F7.
' DG_EditingControlShowing hooks text and date editors, and the hooked handlers raise AEvDG*
' events that host code can cancel through IsCancel. Double click and F7 share the m_F3Selecting
' flag, so a second pick cannot start while one is open. Both find the column's settings in
' m_HeadCol by column name, call SelectItem, and write the chosen values back.
Imports Pelbenor.PingTai.DataGridViewDateTime
Imports System.Windows.Forms
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Partial Public Class GalriFen
    Inherits PelbeNorDataView.PelbeNorDataGridView
#Region "自有下拉框、提示器"
#End Region
    ''' <summary>
    ''' Runs every row of m_FormulaDt whose FHName equals MapName, so several formulas can fire for
    ''' one name. If there is no current cell, nothing runs.
    ''' </summary>
    Private Sub DoActionExecFormula(ByVal MapName As String)
        Dim Drv As Hashtable
        Dim i As Integer
        Dim j As Integer
        Dim m_Dbl As Double
        Dim ArrFHValueField() As String
        Dim HashParam As Hashtable
        Try
            If Me.CurrentCell Is Nothing Then Exit Sub

            For i = 0 To m_FormulaDt.Rows.Count - 1
                If m_FormulaDt.Rows(i)("FHName") = MapName Then
                    ' FHValueField is a comma list of inputs. For example, "Qty,Price," splits
                    ' into "Qty", "Price" and "", and the empty entry is skipped below.
                    ArrFHValueField = m_FormulaDt.Rows(i).Item("FHValueField").ToString.Split(",")
                    Drv = New Hashtable
                    For j = 0 To ArrFHValueField.Length - 1
                        If ArrFHValueField(j) <> "" Then
                            ' Inputs are read from the current row only, keyed by field name, for
                            ' CreateAndExecFormula to resolve.
                            Drv.Item(ArrFHValueField(j)) = GetGridCurrentRowCellValue(ArrFHValueField(j))
                        End If
                    Next
                    HashParam = New Hashtable
                    HashParam.Item("FHShowFormula") = m_FormulaDt.Rows(i).Item("FHXSZXGC")
                    m_Dbl = BaseFunction.CreateAndExecFormula(m_FormulaDt.Rows(i).Item("FHFormu"), m_FormulaDt.Rows(i).Item("FHMapName"), Drv, HashParam)
                    ' The result goes to the FHMapName cell. It is rounded with the FDec of the
                    ' current cell's m_HeadCol entry, which is 1-based, hence ColumnIndex + 1.
                    Me.SetGridCurrentRowCellText(m_FormulaDt.Rows(i).Item("FHMapName"), BaseFunction.RoundDec(m_Dbl, Val(m_HeadCol(Me.CurrentCell.ColumnIndex + 1)("FDec"))).ToString)
                End If
            Next
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Having a handler at all stops the grid's default data-error dialog, so conversion errors are
    ''' silently dropped.
    ''' </summary>
    Private Sub GalriFen_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles Me.DataError

    End Sub
    ''' <summary>
    ''' Nothing is hooked on a read-only grid, on a locked bill (m_lockbill), or when there is no
    ''' editor.
    ''' </summary>
    Private Sub DG_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles Me.EditingControlShowing
        Try
            If Me.ReadOnly Then Return
            If Me.m_lockbill Then Return
            If e.Control Is Nothing Then Return
            Dim i As Integer
            ' The tooltip collection is 1-based. The first entry whose MapName matches the current
            ' column name wins.
            For i = 1 To m_CalsaVan_ToolTipControls.Count
                If m_CalsaVan_ToolTipControls(i)("MapName") = Me.Columns(Me.CurrentCell.ColumnIndex).Name Then
                    m_CalsaVan_ToolTip.SetToolTip(e.Control, m_CalsaVan_ToolTipControls(i)("ToolTipText"))
                    Exit For
                End If
            Next
            '显示文本框
            If e.Control.GetType.ToString = "System.Windows.Forms.DataGridViewTextBoxEditingControl" Then
                Dim mytext As System.Windows.Forms.DataGridViewTextBoxEditingControl = e.Control
                ' The grid reuses one editing control across cells, so each handler is removed
                ' before it is added. Without this, the handlers would pile up and fire several
                ' times per event.
                RemoveHandler mytext.KeyDown, AddressOf MyText_KeyDown
                RemoveHandler mytext.KeyUp, AddressOf MyText_KeyUp
                RemoveHandler mytext.KeyPress, AddressOf mytext_keypress
                RemoveHandler mytext.Enter, AddressOf mytext_Enter
                RemoveHandler mytext.DoubleClick, AddressOf mytext_DoubleClick
                RemoveHandler mytext.TextChanged, AddressOf mytext_TextChanged
                AddHandler mytext.KeyDown, AddressOf MyText_KeyDown
                AddHandler mytext.KeyUp, AddressOf MyText_KeyUp
                AddHandler mytext.KeyPress, AddressOf mytext_keypress
                AddHandler mytext.Enter, AddressOf mytext_Enter
                AddHandler mytext.DoubleClick, AddressOf mytext_DoubleClick
                AddHandler mytext.TextChanged, AddressOf mytext_TextChanged
            Else
                ' A non-text editor closes the custom list. It also saves the remark box before
                ' hiding it, so typed remarks are kept.
                If m_SelftSoft_ListBox.Visible Then
                    m_SelftSoft_ListBox.Visible = False
                End If
                If Me.m_SelftSoft_TextBoxRemark.Visible Then
                    Save_CalsaVan_TextBoxItem()
                    m_SelftSoft_TextBoxRemark.Visible = False
                End If
            End If
            If e.Control.GetType.ToString = "Pelbenor.PingTai.DataGridViewDateTime.DataGridViewDateTimeEditingControl" Then
                Dim Dt As Pelbenor.PingTai.DataGridViewDateTime.DataGridViewDateTimeEditingControl = New Pelbenor.PingTai.DataGridViewDateTime.DataGridViewDateTimeEditingControl
                Dt = CType(e.Control, Pelbenor.PingTai.DataGridViewDateTime.DataGridViewDateTimeEditingControl)
                ' The picker opens on the cell's date when the cell holds one, and on the current
                ' time otherwise.
                If IsDate(Me.CurrentCell.Value) Then
                    Dt.Value = Me.CurrentCell.Value
                Else
                    Dt.Value = Now
                End If
                RemoveHandler Dt.KeyDown, AddressOf MyDt_KeyDow
                AddHandler Dt.KeyDown, AddressOf MyDt_KeyDow
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Backspace in a date editor hides the picker, resets its value and empties the cell.
    ''' </summary>
    Private Sub MyDt_KeyDow(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Back Then
            sender.Visible = False
            sender.Value = "2101-01-01"
            Me.CurrentCell.Value = ""
        End If
    End Sub

    ''' <summary>
    ''' Shows the custom drop-down list before raising AEvDGTextEnter. IsCancel is not checked
    ''' afterwards, and any error is swallowed.
    ''' </summary>
    Private Sub mytext_Enter(ByVal sender As Object, ByVal e As EventArgs)
        Dim IsCancel As Boolean
        Try
            '文本框进入调用自有下拉框
            '可自由编辑备注
            Showm_SelftSoft_ListBox()
            RaiseEvent AEvDGTextEnter(sender, e, IsCancel)

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Forwards the editor's text changes as AEvDGTextChanged, and swallows any error.
    ''' </summary>
    Private Sub mytext_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim IsCancel As Boolean
        Try

            RaiseEvent AEvDGTextChanged(sender, e, IsCancel)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Picks one or more values for the current column and writes them into the editor, the cell
    ''' and, for a Collection result, the rows below.
    ''' </summary>
    Private Sub mytext_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim IsCancel As Boolean
        Dim msg As Boolean
        Dim obj As Object
        Dim SelData As Hashtable
        Dim B As Integer
        Dim Fsel As Integer
        Dim RowNo As Integer
        Dim mPro As Integer
        Dim NextRow As Integer
        Try

            Showm_SelftSoft_TextBox()
            ' Every Exit Sub inside this Try still runs the Finally block. So even these early
            ' returns start Timer1 and clear m_F3Selecting.
            If m_F3Selecting = True Then Exit Sub
            If m_TimerSelecting = True Then Exit Sub
            ' m_TimerSelecting is set here but is not cleared in this method. Until something else
            ' clears it, later double clicks return at the line above.
            m_TimerSelecting = True
            RaiseEvent AEvDGTextDoubleClick(sender, e, IsCancel)
            If IsCancel Then Exit Sub
            B = BaseFunction.GetCtlIndex(m_HeadCol, Me.Columns(Me.CurrentCell.ColumnIndex).Name)
            ' A column takes part only if it has a SelItemCls or its FHProperty contains
            ' "FHSelbillFromRpt^".
            If m_HeadCol(B)("SelItemCls").ToString = "" And m_HeadCol(B)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") = -1 Then Exit Sub
            m_F3Selecting = True
            obj = SelectItem(sender, B, msg, IsCancel)
            If msg Then Fsel = 1 Else Fsel = 0
            If IsCancel Then Exit Sub
            SelData = New Hashtable
            SelData.Item("Data") = obj
            SelData.Item("FSelected") = Fsel
            ' When nothing was selected, the method returns before AEvDGSelectItemEnd is raised.
            ' The F7 path raises the event first.
            If Fsel = 0 Then Exit Sub
            RaiseEvent AEvDGSelectItemEnd(sender, e, SelData, IsCancel)
            If IsCancel Then Exit Sub
            If obj Is Nothing Then
                m_PreCellValue = ""
                sender.text = ""
            ElseIf obj.GetType.ToString = "Microsoft.VisualBasic.Collection" Then
                NextRow = Me.CurrentCell.RowIndex
                If Not obj Is Nothing Then
                    If CType(obj, Collection).Count > 0 Then
                        ' Rows are added so that one row always remains after the filled block.
                        ' With RowCount 5, current row 3 and 4 items, 5-3=2 <= 4 gives
                        ' 5+4-(5-3-1)=8: rows 3 to 6 are filled and row 7 is left. With RowCount
                        ' 10, 7 > 4, so no rows are added.
                        If Me.RowCount - NextRow <= CType(obj, Collection).Count Then Me.RowCount = Me.RowCount + CType(obj, Collection).Count - (Me.RowCount - NextRow - 1)
                        For RowNo = 1 To CType(obj, Collection).Count
                            mPro += 1
                            ' mPro counts up in step with RowNo, so item k lands in row
                            ' NextRow+k-1. Its SelFieldName value also goes into the current
                            ' column.
                            SetReturnRowValue(NextRow + RowNo - 1, Me.CurrentCell.ColumnIndex, CType(obj, Collection)(mPro))
                            Me.Rows(NextRow + RowNo - 1).Cells(Me.CurrentCell.ColumnIndex).Value = CType(obj, Collection)(mPro)(m_HeadCol(B)("SelFieldName"))
                        Next
                        ' The editor shows the picked text (Mono writes the editor's text back when the cell is left).
                        If IsCurrentCellInEditMode Then RefreshEdit()
                    End If
                End If
            Else
                ' A report pick fills the row from the returned DataRow. The editor text is taken
                ' from that row only if its table has the column named by the current column's
                ' m_HeadCol MapName.
                If m_HeadCol(B)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
                    SetReturnDRow(Me.CurrentCell.RowIndex, Me.CurrentCell.ColumnIndex, obj)
                    If CType(obj, DataRow).Table.Columns.Contains(m_HeadCol(Me.CurrentCell.ColumnIndex + 1)("MapName")) Then
                        sender.text = obj(m_HeadCol(Me.CurrentCell.ColumnIndex + 1)("MapName"))
                    End If
                Else
                    '设置一组同时改变的值 ,获取返回处理之后的obj 去设置其他关联控件，如未处理则仍然是obj
                    SetSelectMapping(Me.CurrentCell.ColumnIndex, obj)
                    sender.text = obj(m_HeadCol(B)("SelFieldName"))
                End If

                If obj Is Nothing Then
                    m_PreCellValue = ""
                    sender.text = ""
                Else
                    ' m_PreCellValue records the accepted text. The caret moves to the end and the
                    ' cell is written directly, so the value stays even if the edit is abandoned.
                    m_PreCellValue = sender.text
                    CType(sender, TextBox).SelectionStart = CType(sender, TextBox).Text.Length

                    Me.CurrentCell.Value = sender.text
                End If
            End If
            Exit Sub


        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        Finally
            Timer1.Start()
            m_F3Selecting = False
        End Try

    End Sub
    ''' <summary>
    ''' F7 runs a pick for the current column, and F4 copies the value from the row above. e is
    ''' ByRef, so Handled = True reaches the caller.
    ''' </summary>
    Private Sub DGKeyDown(ByVal sender As Object, ByRef e As KeyEventArgs)
        Dim IsCancel As Boolean
        Dim msg As Boolean
        Dim obj As Object
        Dim SelData As Hashtable
        Dim B As Integer
        Dim Fsel As Integer
        If e.KeyCode = Keys.F7 And (m_F3Selecting = False) Then
            e.Handled = True

            Try

                B = BaseFunction.GetCtlIndex(m_HeadCol, Me.Columns(Me.CurrentCell.ColumnIndex).Name)
                If m_HeadCol(B)("SelItemCls").ToString = "" And m_HeadCol(B)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") = -1 Then Exit Sub
                ' A pick from a report or of several rows fills the line as a double click does (the code below fills no rows).
                If m_HeadCol(B)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then mytext_DoubleClick(sender, e) : Exit Sub
                ' m_F3Selecting blocks re-entry while SelectItem is open, and Finally clears it on
                ' every path.
                m_F3Selecting = True
                obj = SelectItem(sender, B, msg, IsCancel)
                If msg Then Fsel = 1 Else Fsel = 0
                If IsCancel Then Exit Sub
                SelData = New Hashtable
                SelData.Item("Data") = obj
                SelData.Item("FSelected") = Fsel
                ' Unlike a double click, AEvDGSelectItemEnd is raised here even when nothing was
                ' selected, and it can cancel before the write.
                RaiseEvent AEvDGSelectItemEnd(sender, e, SelData, IsCancel)
                If IsCancel Then Exit Sub
                If Fsel = 0 Then Exit Sub


                ' The first template row for SelItemCls decides the write. When its FType is -7,
                ' nothing is written here.
                If PublicFunction.GetBufferTemplateEx(Val(m_HeadCol(B)("SelItemCls")), 1).Tables(0).Rows(0)("FType") <> -7 Then
                    If obj Is Nothing Then
                        sender.text = ""
                        m_PreCellValue = ""
                    Else
                        sender.text = obj(m_HeadCol(B)("SelFieldName"))
                        m_PreCellValue = sender.text
                        CType(sender, TextBox).SelectionStart = CType(sender, TextBox).Text.Length
                    End If
                    ' The mapping to related columns runs after the editor text is set, and it
                    ' runs even when obj is Nothing.
                    SetSelectMapping(Me.CurrentCell.ColumnIndex, obj)
                End If


            Catch ex As Exception
                BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Finally
                m_F3Selecting = False
            End Try
        End If

        If e.KeyCode = Keys.F4 Then
            ' The first row has no row above to copy from, so F4 does nothing there.
            If Me.CurrentCell.RowIndex - 1 < 0 Then Exit Sub
            SetGridCellText(Me.CurrentCell.RowIndex, Me.Columns(Me.CurrentCell.ColumnIndex).Name, GetGridCellValue(Me.CurrentCell.RowIndex - 1, Me.Columns(Me.CurrentCell.ColumnIndex).Name))
            sender.text = GetGridCellValue(Me.CurrentCell.RowIndex - 1, Me.Columns(Me.CurrentCell.ColumnIndex).Name)
            CType(sender, TextBox).SelectionStart = CType(sender, TextBox).Text.Length
        End If
    End Sub
End Class
