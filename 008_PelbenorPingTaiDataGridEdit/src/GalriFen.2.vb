' Validates edited grid cells and fills related cells from lookup rows. Lookup lists for
' select-item and mapped columns are loaded in one batched query, and each result table is renamed
' so validation can find a column's choices by its MapName. The CellValidated, CellLeave and
' CellEnter handlers lead into SetCellValidated. It raises a cancellable before-event, normalises
' the value by column type, raises an end-event and records the current value as the baseline for
' the next change check. State shared across these calls is the m_HeadCol column metadata,
' m_DsCombo, m_PreCellValue and the pending new-row cell.
Imports System.Windows.Forms
Imports System.Drawing

Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.DataGridViewDateTime


Partial Public Class GalriFen
    Inherits PelbeNorDataView.PelbeNorDataGridView


#Region "验证"

#Region "Cell "

    ''' <summary>
    ''' Builds one multi-statement query with a select for each qualifying column, then names the
    ''' returned tables in the same order. Both loops must skip exactly the same columns, or the
    ''' names shift onto the wrong tables. Example: if only columns 2 and 5 qualify, Tables(0) takes
    ''' column 2's MapName and Tables(1) takes column 5's.
    ''' </summary>
    Private Sub SetAlternateChoicesUsingDataSource()
        Try
            Dim IntRowIndex As Integer
            Dim mnuSql As String = ""
            Dim FHnu As Integer
            For i As Integer = 1 To m_HeadCol.Count
                If m_HeadCol(i)("ColType") = ColumnType.ClsSelectItem Or m_HeadCol(i)("ColType") = ColumnType.MapCol Then
                    ' FHnu is the header entry found from this column's MapName through GetTextNo,
                    ' and its SelParentID chooses the list to load.
                    FHnu = GetCtlIndex(m_HeadCol, GetTextNo(CStr(m_HeadCol(i)("MapName")), "_"))
                    ' Columns whose parent has one of these four SelParentID values get no query
                    ' here, because SetCellValidatedValue reads their lists from g_FilterDS_LuoJi.
                    If m_HeadCol(FHnu)("SelParentID") = -1000117 Or m_HeadCol(FHnu)("SelParentID") = -1000118 Or m_HeadCol(FHnu)("SelParentID") = -1000119 Or m_HeadCol(FHnu)("SelParentID") = -1000105 Then
                        Continue For
                    End If


                    ' Each select goes on its own line. SelParentID passes through CInt, so only
                    ' an integer is concatenated into the SQL text.
                    mnuSql = mnuSql & vbCrLf & "select * from bssubmessage where fParentid=" & CInt(m_HeadCol(FHnu)("SelParentID")) & " order by fno"
                End If
            Next


            ' When no column qualifies, no query runs and m_DsCombo keeps its previous contents.
            If Not mnuSql = "" Then
                IntRowIndex = 0
                m_DsCombo = GetDataSet(mnuSql, "DefaultTable")
                For i As Integer = 1 To m_HeadCol.Count

                    If m_HeadCol(i)("ColType") = ColumnType.ClsSelectItem Or m_HeadCol(i)("ColType") = ColumnType.MapCol Then
                        FHnu = GetCtlIndex(m_HeadCol, GetTextNo(CStr(m_HeadCol(i)("MapName")), "_"))
                        If m_HeadCol(FHnu)("SelParentID") = -1000117 Or m_HeadCol(FHnu)("SelParentID") = -1000118 Or m_HeadCol(FHnu)("SelParentID") = -1000119 Or m_HeadCol(FHnu)("SelParentID") = -1000105 Then
                            Continue For
                        End If
                        ' IntRowIndex counts result tables, not grid rows, and advances only for
                        ' columns that received a select in the first loop.
                        m_DsCombo.Tables(IntRowIndex).TableName = m_HeadCol(i)("MapName")
                        IntRowIndex = IntRowIndex + 1

                    End If
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

#End Region
    ' A cell of the row being added, validated once Mono has added the row: until then its cells read
    ' as empty (.NET adds the row as soon as the user types into it).
    Private m_NewRowCell As DataGridViewCellEventArgs
    ''' <summary>
    ''' Fires on every CellLeave but acts only when a new-row cell is pending and its row is no
    ''' longer the new row. The pending cell is cleared before validating, so it is validated once.
    ''' </summary>
    Private Sub DG_CellLeaveAfterNewRow(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Me.CellLeave
        If m_NewRowCell Is Nothing OrElse Rows(m_NewRowCell.RowIndex).IsNewRow Then Exit Sub
        Dim Cell As DataGridViewCellEventArgs = m_NewRowCell
        m_NewRowCell = Nothing
        SetCellValidated(Cell.RowIndex, Cell.ColumnIndex, False)
    End Sub
    Private Sub DG_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellValidated
        Try
            Dim bCancel As Boolean
            m_NewRowCell = Nothing
            ' A cell of the new row is parked instead of validated, and DG_CellLeaveAfterNewRow
            ' picks it up later.
            If Rows(e.RowIndex).IsNewRow Then m_NewRowCell = e : Exit Sub
            ' Mono raises CellValidated from CommitEdit before it stores the text being edited: store
            ' it first, so that the handlers see the typed value and do not refill the editor with the old one.
            If IsCurrentCellInEditMode AndAlso CurrentCell.RowIndex = e.RowIndex AndAlso CurrentCell.ColumnIndex = e.ColumnIndex AndAlso TypeOf EditingControl Is IDataGridViewEditingControl Then
                ' The editor text is parsed with the cell's inherited style and written to Value
                ' only when it differs from the current formatted value, so an unchanged cell is
                ' not rewritten.
                Dim Typed As Object = CType(EditingControl, IDataGridViewEditingControl).GetEditingControlFormattedValue(DataGridViewDataErrorContexts.Commit)
                If Not Object.Equals(Typed, CurrentCell.FormattedValue) Then CurrentCell.Value = CurrentCell.ParseFormattedValue(Typed, CurrentCell.InheritedStyle, Nothing, Nothing)
            End If
            SetCellValidated(e.RowIndex, e.ColumnIndex, bCancel)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub DG_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellEnter


        Dim bCancel As Boolean

        Try
            '保存分录信息，并隐藏弹出框


            m_PreCellValue = GetGridCellValue(e.RowIndex, e.ColumnIndex).Trim


            If m_SelftSoft_ListBox.Visible = True Then m_SelftSoft_ListBox.Visible = False


            ' The remark box's text is saved before the box is hidden, so moving to another cell
            ' keeps what was typed.
            If m_SelftSoft_TextBoxRemark.Visible = True Then
                Save_CalsaVan_TextBoxItem() '保存可编辑框的值


                m_SelftSoft_TextBoxRemark.Visible = False
            End If

            RaiseEvent AEvDGCellEnter(sender, e, bCancel)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Handlers of the before-event can set bCancel to stop both value normalisation and the
    ''' end-event. m_PreCellValue is refreshed afterwards, so validating again without a new edit
    ''' does not repeat the lookup.
    ''' </summary>
    Public Sub SetCellValidated(ByVal Row As Integer, ByVal Col As Integer, ByRef bCancel As Boolean)
        Try

            Dim eCell As DataGridViewCellEventArgs = New DataGridViewCellEventArgs(Col, Row)


            RaiseEvent AEvDGCellValidatedBefore(Me, eCell, bCancel)
            If bCancel = True Then Exit Sub
            SetCellValidatedValue(eCell.RowIndex, eCell.ColumnIndex)
            RaiseEvent AEvDGCellValidatedEnd(Me, eCell, bCancel)

            m_PreCellValue = GetGridCurrentCellValue()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub
    Private Sub SetCellValidatedValue(ByVal Row As Integer, ByVal Col As Integer)
        Try
            Dim intno As Integer
            Dim text As String
            ' Nothing is changed when the grid or the column is read-only.
            If Me.ReadOnly = True Then Exit Sub
            If Me.ReadOnly = True Then Exit Sub
            If Me.Columns(Col).ReadOnly = True Then Exit Sub




            ' intno is the header entry matched by grid column name, and every branch below keys
            ' on its ColType and FReadOnly.
            intno = GetCtlIndex(m_HeadCol, Me.Columns(Col).Name)
            If m_HeadCol(intno)("ColType") = ColumnType.DateType And m_HeadCol(intno)("FReadOnly") = 0 Then
                text = CStr(GetGridCellValue(Row, m_HeadCol(intno)("MapName")))
                ' An editable date outside 1900 to 2100 is cleared, and an empty one gets the
                ' system date. Example: "1850-01-01" becomes "", and "" becomes g_SystemTime as
                ' yyyy-MM-dd. Text that CDate cannot parse throws and ends in the message box.
                If Trim(text) <> "" Then

                    If CDate(text).Year > 2100 Or CDate(text).Year < 1900 Then
                        SetGridCellText(Row, Col, "")
                    End If
                Else
                    SetGridCellText(Row, Col, Format(PelbeNorEnum.g_SystemTime, "yyyy-MM-dd").ToString)

                End If
            End If
            '只有在单元格可编辑时，才执行该分支赋值
            If m_HeadCol(intno)("ColType") = ColumnType.ClsSelectItem And m_HeadCol(intno)("FReadOnly") = 0 Then
                ' For these four parent IDs the list is the g_FilterDS_LuoJi table named after the
                ' SelParentID. Other select columns use the m_DsCombo table named by MapName.
                If m_HeadCol(intno)("SelParentID") = -1000117 Or m_HeadCol(intno)("SelParentID") = -1000118 Or m_HeadCol(intno)("SelParentID") = -1000119 Or m_HeadCol(intno)("SelParentID") = -1000105 Then


                    For iRow As Integer = 0 To PelbeNorEnum.g_FilterDS_LuoJi.Tables(m_HeadCol(intno)("SelParentID").ToString).Rows.Count - 1


                        ' The first list row whose FName equals the cell value is mapped onto the
                        ' column named by GetTextNo of MapName. If no row matches, nothing is
                        ' mapped.
                        If PelbeNorEnum.g_FilterDS_LuoJi.Tables(m_HeadCol(intno)("SelParentID").ToString).Rows(iRow)("FName") = GetGridCellValue(Row, m_HeadCol(intno)("MapName")) Then
                            SetSelectMapping(Me.Columns(GetTextNo(CStr(m_HeadCol(intno)("MapName")), "_")).Index, PelbeNorEnum.g_FilterDS_LuoJi.Tables(m_HeadCol(intno)("SelParentID").ToString).Rows(iRow))
                            Exit For
                        End If

                    Next
                Else
                    For iRow As Integer = 0 To m_DsCombo.Tables(m_HeadCol(intno)("MapName").ToString).Rows.Count - 1
                        If m_DsCombo.Tables(m_HeadCol(intno)("MapName").ToString).Rows(iRow)("FName") = GetGridCellValue(Row, m_HeadCol(intno)("MapName")) Then
                            SetSelectMapping(Me.Columns(GetTextNo(CStr(m_HeadCol(intno)("MapName")), "_")).Index, m_DsCombo.Tables(m_HeadCol(intno)("MapName").ToString).Rows(iRow))
                            Exit For
                        End If

                    Next

                End If
            End If

            ' Non-select-item columns with a selection class are resolved through
            ' ClsSelectItem.SelectItemNoForm, except when FHProperty carries the FHSelbillFromRpt^
            ' marker.
            If m_HeadCol(intno)("SelItemCls").ToString <> "" And m_HeadCol(intno)("ColType") <> ColumnType.ClsSelectItem And m_HeadCol(intno)("FReadOnly") = 0 Then
                If m_HeadCol(intno)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") = -1 Then
                    Dim strName As String = GetGridCellValue(Row, m_HeadCol(intno)("MapName")).ToString.Trim


                    ' The lookup runs only when the value differs from the value on entry.
                    If Not m_PreCellValue = strName Then
                        Dim strSelItemCls As String = m_HeadCol(intno)("SelItemCls")
                        Dim Drow As DataRow = ClsSelectItem.SelectItemNoForm(strSelItemCls, strName, "", m_HeadCol(intno)("SelParentID"))

                        ' A missing match empties the cell, and a found row writes its
                        ' SelFieldName field into it.
                        If Drow Is Nothing Then
                            SetGridCellText(Row, Col, "")
                        Else

                            SetGridCellText(Row, Col, CStr(Drow(m_HeadCol(intno)("SelFieldName"))))

                        End If

                        ' SetSelectMapping is called with the lookup result even when it is
                        ' Nothing.
                        SetSelectMapping(Col, Drow)

                    End If
                End If
            End If


        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the row of CurrentCell, not a row passed in, so it relies on the current cell being the
    ''' one just validated.
    ''' </summary>
    Private Sub SetSelectMapping(ByVal FCol As Integer, ByVal Drow As DataRow)

        SetRowValueByMapName(Me.CurrentCell.RowIndex, FCol, Drow)

    End Sub
    ''' <summary>
    ''' Resolves a column name to its index and then uses the integer overload. An unknown name
    ''' throws, and the error is shown in a message box.
    ''' </summary>
    Public Sub SetRowValueByMapName(ByVal Frow As Integer, ByVal ColName As String, ByVal Drow As DataRow)
        Try
            SetRowValueByMapName(Frow, Me.Columns(ColName).Index, Drow)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Passes straight to SetReturnRowValue.
    ''' </summary>
    Public Sub SetRowValueByMapName(ByVal Frow As Integer, ByVal FCol As Integer, ByVal Drow As DataRow)
        SetReturnRowValue(Frow, FCol, Drow)

    End Sub


    ''' <summary>
    ''' Copies each field of Drow into the same-named grid column of row Frow, skipping names that
    ''' GetCtlIndex cannot find in m_HeadCol (-1). A Nothing row copies nothing.
    ''' </summary>
    Private Sub SetReturnDRow(ByVal Frow As Integer, ByVal FCol As Integer, ByVal Drow As DataRow)
        Try


            If Drow Is Nothing Then Exit Sub
            Dim text As String
            Dim i As Integer
            For i = 0 To Drow.Table.Columns.Count - 1
                text = Drow.Table.Columns(i).ColumnName
                If Not GetCtlIndex(m_HeadCol, text) = -1 Then
                    SetGridCellText(Frow, text, Drow(i).ToString)
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

#End Region

End Class
