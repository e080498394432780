' Shows one record as a vertical property grid: each field described in m_HeadColData gets a row
' with its caption, map name, index and a value cell whose cell type follows the field's ColType.
' InitRun loads the field descriptors, builds the lookup tables in m_DsCombo and then lays out the
' rows, so the tables exist before select cells bind to them. Values move in and out by map name
' through SetGridListCellText and GetGridListCellText, which translate between 1-based descriptor
' positions and 0-based grid rows. When a select field is validated, or a lookup runs through F7,
' double-click or typed pinyin letters, SetSelectMapping copies columns of the chosen DataRow into
' the fields linked to it by map name. Several steps raise public events whose ByRef bCancel,
' where the raiser checks it, lets the host stop the step.
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.BaseFunction
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.DataGridViewDateTime
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.PelbeNorDataView

''' <summary>
''' Grid row r corresponds to entry r + 1 of m_HeadColData throughout, and the field's value lives
''' in that row's FHValue column.
''' </summary>
Public Class DataGridViewList
    Inherits Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView
    ''' <summary>
    ''' InitRun replaces 0 with -120. The shared g_BsTemplate_120 is loaded only while it is still
    ''' Nothing, so a later instance with another id reuses the first one's template.
    ''' </summary>
    Public m_TempID As Integer

    ''' <summary>
    ''' A 1-based Collection of field descriptors read by key (MapName, ColType, HeadText,
    ''' FReadOnly, SelItemCls and others). Entry i describes grid row i - 1. The code treats
    ''' GetCtlIndex on it as returning that 1-based position, or -1 when the map name is absent.
    ''' </summary>
    Public m_HeadColData As Collection

    Public m_TempIDData As Integer

    ''' <summary>
    ''' Optional parameters from the host; FillDataPre reads the keys PelbeNorPreFillData and
    ''' PelbeNorPreFillDataset from it.
    ''' </summary>
    Public m_ParCol As Hashtable

    ''' <summary>
    ''' Handed to item selection in the SQL path when the host supplies no BsTransactionDs of its
    ''' own.
    ''' </summary>
    Public m_BsTransactionDs As DataSet
    ''' <summary>
    ''' Passed to PackageHeadTextEx and GetCtlIndex when rows are built, and handed to item
    ''' selection when the host's SQL lookup supplies no BsTemplateDs.
    ''' </summary>
    Public m_BsTemplateDs As DataSet

    ''' <summary>
    ''' Passed with m_BsTemplateDs to PackageHeadTextEx whenever the descriptors are rebuilt.
    ''' </summary>
    Public m_FPage As Integer

    ''' <summary>
    ''' Set by every CellValueChanged, including value writes made by code such as FillData and
    ''' AddNew.
    ''' </summary>
    Public m_ValueChanged As Boolean

    ''' <summary>
    ''' Set back to 0 by AddNew.
    ''' </summary>
    Public m_FID As Integer

    ''' <summary>
    ''' Set True by AddNew.
    ''' </summary>
    Public m_IsNewRecord As Boolean

    Public m_Dt As DataTable


    Public m_SQL As String


    ''' <summary>
    ''' When above 0, AddNew writes it into column 1 of the FParentID field's row.
    ''' </summary>
    Public m_ParentID As Integer

    ''' <summary>
    ''' The trimmed cell value captured on CellEnter, replaced by the chosen text whenever a lookup
    ''' fills the editing box.
    ''' </summary>
    Public m_PreCellValue As String

    ''' <summary>
    ''' True while an F7 or double-click lookup is running, so a second lookup can't start inside
    ''' the first; each lookup clears it in its Finally.
    ''' </summary>
    Private m_F3Selecting As Boolean
    ''' <summary>
    ''' A double-click cooldown: it is set on each double-click and cleared only by Timer1's first
    ''' tick after the lookup, so clicks that arrive before then are ignored.
    ''' </summary>
    Public m_TimerSelecting As Boolean
    ''' <summary>
    ''' Set during DG_CellValueChanged when the changed column has an FAction and is editable, so a
    ''' nested CellValueChanged raised by the End handlers returns at once. m_DoActionRow keeps the
    ''' current row for those handlers.
    ''' </summary>
    Private m_DoActioning As Boolean
    Private m_DoActionRow As Integer

    ''' <summary>
    ''' Held True for the duration of AddNew and cleared in its Finally, even when AddNew fails.
    ''' </summary>
    Private m_DisableSetDValue As Boolean


    ''' <summary>
    ''' Order matters here: descriptors first, then the lookup tables built from them, then headers
    ''' and rows, because select cells bind to m_DsCombo.Tables(MapName) as each row is made. Each
    ''' cached object is loaded only while it is still Nothing, so a second call keeps them. An
    ''' exception is shown in a message box and leaves the setup as far as it got.
    ''' </summary>
    Public Sub InitRun()
        Try
            Me.RowTemplate.Height = 20
            If m_TempID = 0 Then
                m_TempID = -120
            End If
            If g_BsTemplate_120 Is Nothing Then
                g_BsTemplate_120 = GetBsTemplate(m_TempID)
            End If
            If m_HeadCol Is Nothing Then
                m_HeadCol = PackageHeadTextForRpt(g_BsTemplate_120)
            End If
            If m_HeadColData Is Nothing Then
                m_HeadColData = PackageHeadTextEx(m_BsTemplateDs, m_FPage, 0)
            End If

            SetAlternateChoicesUsingDataSource()
            SetGridHeadText()
            SetRowHeadText()
            ' Rows come only from the descriptors, so the user can't add, delete, reorder or
            ' resize them.
            Me.AllowUserToAddRows = False
            Me.AllowUserToDeleteRows = False
            Me.AllowUserToOrderColumns = False
            Me.AllowUserToResizeRows = False
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the descriptors on every call and lays out one row per entry; an empty descriptor
    ''' set leaves the rows untouched. Value cells are replaced for every listed type, so existing
    ''' values in them are lost.
    ''' </summary>
    Public Sub SetRowHeadText()
        Try
            m_HeadColData = PackageHeadTextEx(m_BsTemplateDs, m_FPage, 0)
            If m_HeadColData.Count = 0 Then Exit Sub
            ' There is one more row than there are fields. With 5 descriptors RowCount is 6: rows
            ' 0 to 4 get fields and row 5 gets no field data.
            Me.RowCount = m_HeadColData.Count + 1
            For i As Integer = 0 To m_HeadColData.Count() - 1
                ' Collection indexes start at 1, hence i + 1 for grid row i.
                Me.Rows(i).Cells("FHProperty").Value = m_HeadColData(i + 1)("HeadText").ToString
                Me.Rows(i).Cells("FHMapName").Value = m_HeadColData(i + 1)("MapName").ToString
                Me.Rows(i).Cells("FHIndex").Value = GetCtlIndex(m_BsTemplateDs, m_HeadColData(i + 1)("MapName").ToString)
                ' FReadOnly = 1 locks the row and tints it Bisque.
                Me.Rows(i).ReadOnly = IIf(m_HeadColData(i + 1)("FReadOnly") = 1, True, False)
                If Me.Rows(i).ReadOnly Then
                    Me.Rows(i).DefaultCellStyle.BackColor = Color.Bisque
                End If
                ' The row is shown only when both FVisibleEdit and Visible are 1; any other value
                ' in either hides it.
                If m_HeadColData(i + 1)("FVisibleEdit") = 1 And m_HeadColData(i + 1)("Visible") = 1 Then

                    Me.Rows(i).Visible = True
                Else
                    Me.Rows(i).Visible = False
                End If
                ' Swaps in the value cell for the field's type; other ColType values keep whatever
                ' cell FHValue already holds.
                Select Case m_HeadColData(i + 1)("ColType")
                    Case ColumnType.d_decimal, ColumnType.d_memo, ColumnType.d_string
                        SetValueCell(i, New DataGridViewTextBoxCell)
                    Case ColumnType.d_select, ColumnType.d_mulselect
                        Dim col As New DataGridViewComboBoxCell
                        ' Binds to the lookup table that SetAlternateChoicesUsingDataSource
                        ' renamed after this field's map name, showing its FName column.
                        col.DataSource = m_DsCombo.Tables(m_HeadColData(i + 1)("MapName").ToString())
                        col.DisplayMember = "FName"
                        SetValueCell(i, col)
                    Case ColumnType.d_check
                        Dim checkColumn As New DataGridViewCheckBoxCell
                        With checkColumn
                            .FlatStyle = FlatStyle.Standard
                            ' Stores 1 and 0 rather than True and False, matching the 0/1 that
                            ' SetGridListCellText writes for check fields.
                            .TrueValue = CType(1, Integer?)
                            .FalseValue = CType(0, Integer?)
                            .ThreeState = False
                            .Value = 0
                        End With
                        SetValueCell(i, checkColumn)
                    Case ColumnType.d_datetime

                        Dim colDataTime As New Pelbenor.PingTai.DataGridViewDateTime.DataGridViewDateTimeCell
                        SetValueCell(i, colDataTime)

                End Select
            Next
            Me.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            EditMode = DataGridViewEditMode.EditOnEnter
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub

    ' Row i's value cell: Mono's cell collection inserts the cell it is set to, so the one it moved
    ' on is taken out.
    Private Sub SetValueCell(ByVal i As Integer, ByVal Cell As DataGridViewCell)
        Me.Rows(i).Cells("FHValue") = Cell
        If Me.Rows(i).Cells.Count > Me.ColumnCount Then CType(Me.Rows(i).Cells, IList).RemoveAt(Me.Columns("FHValue").Index + 1)
    End Sub

    ''' <summary>
    ''' Loads every lookup list in one round trip: one SELECT per select or multi-select field,
    ''' batched into a single SQL string, with each result table then named after its field. The
    ''' renaming walks the descriptors in the same order the statements were appended, so table j
    ''' matches the j-th select field; with fields A and B, results 0 and 1 become A and B. With no
    ''' select fields m_DsCombo is left as it was.
    ''' </summary>
    Private Sub SetAlternateChoicesUsingDataSource()
        Try
            Dim SQLStr As String
            SQLStr = ""
            For i As Integer = 1 To m_HeadColData.Count()

                If m_HeadColData(i)("ColType") = ColumnType.d_select Or m_HeadColData(i)("ColType") = ColumnType.d_mulselect Then
                    ' The parent id comes from the SelParentID of the descriptor located by
                    ' GetTextNo on this map name with '_'. Val and CLng turn a blank or
                    ' non-numeric value into 0.
                    Dim selParentID As Integer = GetCtlIndex(m_HeadColData, GetTextNo(m_HeadColData(i)("MapName"), "_"))
                    SQLStr = SQLStr + vbCrLf + "select * from bssubmessage where fParentid=" & CLng(Val(m_HeadColData(selParentID)("SelParentID"))) & " order by fno"
                End If
            Next
            If SQLStr = "" Then Exit Sub

            Dim j As Integer = 0
            m_DsCombo = GetDataSet(SQLStr, "DefaultTable")
            For i As Integer = 1 To m_HeadColData.Count()
                If m_HeadColData(i)("ColType") = ColumnType.d_select Or m_HeadColData(i)("ColType") = ColumnType.d_mulselect Then
                    m_DsCombo.Tables(j).TableName = m_HeadColData(i)("MapName")
                    j += 1
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' This is one of two CellValueChanged handlers here; it only records that something changed.
    ''' </summary>
    Private Sub DataGridViewList_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellValueChanged
        m_ValueChanged = True
    End Sub
    ''' <summary>
    ''' Copies row FRow of DT into each field whose map name is a column of DT. Fields without a
    ''' matching column keep their values, so a partial table updates only its own columns.
    ''' </summary>
    Public Sub FillData(ByVal DT As DataTable, Optional ByVal FRow As Integer = 0)
        Try
            If m_HeadColData.Count = 0 Then Exit Sub
            For i As Integer = 1 To m_HeadColData.Count()
                If DT.Columns.Contains(m_HeadColData(i)("MapName")) Then
                    SetGridListCellText(m_HeadColData(i)("MapName"), GetDsValue(DT, FRow, m_HeadColData(i)("MapName")))
                End If

            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes by map name and normalises to the field type. Check fields get 1 for any nonzero Val,
    ''' so '2' becomes 1 and 'abc' becomes 0. Multi-select and decimal fields go through RoundDec
    ''' with FDec. Everything else is stored as given. An unknown map name is ignored.
    ''' </summary>
    Public Sub SetGridListCellText(ByVal MapName As String, ByVal FValue As String)
        Try
            Dim row As Integer = GetCtlIndex(m_HeadColData, MapName)

            If row = -1 Then Exit Sub
            If m_HeadColData(row)("ColType") = ColumnType.d_check Then
                Me.Rows(row - 1).Cells("FHValue").Value = IIf(Val(FValue) = 0, 0, 1)
            ElseIf m_HeadColData(row)("ColType") = ColumnType.d_mulselect Or m_HeadColData(row)("ColType") = ColumnType.d_decimal Then
                Me.Rows(row - 1).Cells("FHValue").Value = RoundDec(Val(FValue), m_HeadColData(row)("FDec"))
            ElseIf m_HeadColData(row)("ColType") = ColumnType.d_datetime Or m_HeadColData(row)("ColType") = ColumnType.Datetimedisabledits Then
                Me.Rows(row - 1).Cells("FHValue").Value = FValue
            Else
                Me.Rows(row - 1).Cells("FHValue").Value = FValue
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)

        End Try
    End Sub

    ''' <summary>
    ''' Reads by map name. Check fields come back as '1' only when the value equals 1, else '0'.
    ''' Other types return the cell value as a string, with Nothing turned into ''. An unknown map
    ''' name gives ''. On an exception the message is shown and the function returns Nothing.
    ''' </summary>
    Public Function GetGridListCellText(ByVal MapName As String) As String
        Try
            Dim row As Integer = GetCtlIndex(m_HeadColData, MapName)
            If row = -1 Then Return ""
            Dim FValue As String
            If m_HeadColData(row)("ColType") = ColumnType.d_check Then
                FValue = IIf(Me.Rows(row - 1).Cells("FHValue").Value = 1, "1", "0")
            ElseIf m_HeadColData(row)("ColType") = ColumnType.d_mulselect Or m_HeadColData(row)("ColType") = ColumnType.d_decimal Then
                FValue = Me.Rows(row - 1).Cells("FHValue").Value
            ElseIf m_HeadColData(row)("ColType") = ColumnType.d_datetime Or m_HeadColData(row)("ColType") = ColumnType.Datetimedisabledits Then
                FValue = Me.Rows(row - 1).Cells("FHValue").Value
            Else
                FValue = Me.Rows(row - 1).Cells("FHValue").Value
            End If
            If FValue Is Nothing Then
                FValue = ""
            End If
            Return FValue
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function

    ''' <summary>
    ''' Position-based read for grid row FRow and column FCol, with the type taken from descriptor
    ''' FRow + 1. Check values are converted to Boolean, so any nonzero value gives '1' and Nothing
    ''' gives '0'. On an exception the message is shown and Nothing is returned.
    ''' </summary>
    Public Function GetGridListCellText(ByVal FRow As Integer, ByVal FCol As Integer) As String
        Try

            Dim FValue As String
            If m_HeadColData(FRow + 1)("ColType") = ColumnType.d_check Then
                FValue = IIf(Me.Rows(FRow).Cells(FCol).Value, "1", "0")
            ElseIf m_HeadColData(FRow + 1)("ColType") = ColumnType.d_mulselect Or m_HeadColData(FRow + 1)("ColType") = ColumnType.d_decimal Then
                FValue = Me.Rows(FRow).Cells(FCol).Value
            ElseIf m_HeadColData(FRow + 1)("ColType") = ColumnType.d_datetime Or m_HeadColData(FRow + 1)("ColType") = ColumnType.Datetimedisabledits Then
                FValue = Me.Rows(FRow).Cells(FCol).Value

            Else
                FValue = Me.Rows(FRow).Cells(FCol).Value
            End If
            If FValue Is Nothing Then
                Return ""
            End If
            Return FValue
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function

    ''' <summary>
    ''' Snapshots the whole grid as one Hashtable per row, including the trailing field-less row,
    ''' keyed by column name, with values from GetGridCellValue. On failure it shows the error and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetAllGridData() As Collection
        Try

            Dim rData As New Collection
            For i As Integer = 0 To Me.RowCount - 1
                Dim Ht As Hashtable
                Ht = New Hashtable
                For j As Integer = 0 To Me.ColumnCount - 1
                    Ht(Me.Columns(j).Name) = GetGridCellValue(i, j)
                Next
                rData.Add(Ht)
            Next
            Return rData
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' When a FHBranch_FHBranchID field exists, the branch fields take g_BranchID and g_BranchName
    ''' first. Then any field with a non-empty DValue takes that value, so a DValue on a branch
    ''' field wins over the global.
    ''' </summary>
    Public Sub SetDefaultValue()
        Try
            For i As Integer = 1 To m_HeadColData.Count()
                If m_HeadColData(i)("MapName") = "FHBranch_FHBranchID" Then
                    SetGridListCellText(m_HeadColData(i)("MapName"), g_BranchID)
                    SetGridListCellText("FHBranch_FHBranchID", g_BranchID.ToString())
                    SetGridListCellText("FHBranch_FHBranchName", g_BranchName)
                End If
                If m_HeadColData(i)("DValue") <> "" Then
                    SetGridListCellText(m_HeadColData(i)("MapName"), m_HeadColData(i)("DValue"))
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' PelbeNorPreFillData is a Collection of items whose FiledName and FValue are written one by
    ''' one. PelbeNorPreFillDataset is then filled from its row 0 through FillData, so the dataset
    ''' wins where both name a field. Nothing happens without m_ParCol.
    ''' </summary>
    Public Sub FillDataPre()
        Try
            If Not m_ParCol Is Nothing Then
                If m_ParCol.Contains("PelbeNorPreFillData") Then
                    Dim SQLStr As String
                    SQLStr = ""
                    Dim coll As Collection
                    coll = m_ParCol.Item("PelbeNorPreFillData")
                    For i As Integer = 1 To coll.Count()
                        SetGridListCellText(coll(i)("FiledName"), coll(i)("FValue").ToString)
                    Next
                End If

                If m_ParCol.Contains("PelbeNorPreFillDataset") Then

                    FillData(m_ParCol("PelbeNorPreFillDataset"), 0)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub SetHeadSelectMapping(ByVal FIndex As Integer, ByVal Drow As DataRow)
        Dim mapName, FMapName As String
        mapName = m_HeadColData(FIndex)("MapName")
        For i As Integer = 1 To m_HeadColData.Count()
            FMapName = m_HeadColData(FIndex)("MapName")
            If mapName = GetTextNo(FMapName, "_") Then

                If Drow Is Nothing Then
                    SetGridListCellText(mapName, "")

                Else
                    If m_HeadColData(FIndex)("ColType") = ColumnType.d_mulselect Or m_HeadColData(FIndex)("ColType") = ColumnType.d_decimal Then
                        SetGridListCellText(mapName, RoundDec(Val(Drow(m_HeadColData(FIndex)("SelFieldName"))), m_HeadColData(FIndex)("FDec")).ToString())
                    Else
                        SetGridListCellText(mapName, Trim(Drow(m_HeadColData(FIndex)("SelFieldName"))))
                    End If

                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Resets the grid for a new record in this order: clear every field, apply defaults, apply
    ''' host pre-fill values, then set the parent id. Each later step overrides the earlier ones,
    ''' and editing is unlocked last.
    ''' </summary>
    Public Sub AddNew()
        Try
            m_DisableSetDValue = True
            m_FID = 0
            For i As Integer = 1 To m_HeadColData.Count()
                SetGridListCellText(m_HeadColData(i)("MapName"), "")
            Next
            SetDefaultValue()

            FillDataPre()
            ' GetCtlIndex gives -1 when FParentID is absent, which the >= 0 test excludes. Its
            ' 1-based position minus 1 is the grid row, and the value goes to column 1.
            If m_ParentID > 0 And GetCtlIndex(m_HeadColData, "FParentID") >= 0 Then
                SetGridCellText(GetCtlIndex(m_HeadColData, "FParentID") - 1, 1, m_ParentID.ToString())
            End If


            m_IsNewRecord = True
            lockbill(False)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            m_DisableSetDValue = False
        End Try
    End Sub
    ''' <summary>
    ''' Locks or unlocks the whole grid; while it is locked, SetCellValidatedValue and the
    ''' editing-control hookup do nothing.
    ''' </summary>
    Public Sub lockbill(ByVal bLock As Boolean)
        Me.ReadOnly = bLock
    End Sub
    ''' <summary>
    ''' Handlers set the ByRef bCancel True to stop the step that raised the event, where the raiser
    ''' checks it.
    ''' </summary>
    Public Event AEvDGCellValidatedBefore(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellValidatedEnd(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' The same path is public through SetCellValidated, so calling that directly runs the same
    ''' events and checks.
    ''' </summary>
    Private Sub DG_CellValidated(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellValidated
        Try

            SetCellValidated(e.RowIndex, e.ColumnIndex)
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Captures the value as it was before editing; bCancel from the handlers is not checked.
    ''' </summary>
    Private Sub DG_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellEnter
        m_PreCellValue = GetGridCellValue(e.RowIndex, e.ColumnIndex).Trim()
        Dim b As Boolean
        RaiseEvent AEvDGCellEnter(sender, e, b)

    End Sub

    ''' <summary>
    ''' Before handlers can cancel. Otherwise SetCellValidatedValue's checks run, then the End
    ''' handlers. Both events get Nothing as sender and args built as (Col, Row). bCancel is ByRef,
    ''' so the caller sees whether a handler cancelled.
    ''' </summary>
    Public Sub SetCellValidated(ByVal Row As Integer, ByVal Col As Integer, Optional ByRef bCancel As Boolean = False)
        Try
            Dim ex As New DataGridViewCellEventArgs(Col, Row)
            RaiseEvent AEvDGCellValidatedBefore(Nothing, ex, bCancel)
            If bCancel Then Exit Sub

            SetCellValidatedValue(ex.RowIndex)
            RaiseEvent AEvDGCellValidatedEnd(Nothing, ex, bCancel)
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Row arrives as a 0-based grid row and is shifted to the 1-based descriptor position. Nothing
    ''' is checked while the grid is read-only.
    ''' </summary>
    Private Sub SetCellValidatedValue(ByVal Row As Integer)
        Try

            If Me.ReadOnly Then Exit Sub
            Dim i As Integer

            If Me.ReadOnly Then Exit Sub
            Dim SValue As String
            Row = Row + 1
            ' For editable date fields, a year outside 1900 to 2100 is cleared: 2101-01-01 from
            ' the Backspace handler has year 2101 and is emptied. An empty value is filled with
            ' g_SystemTime's date as yyyy-MM-dd. Text that CDate can't parse throws and ends in
            ' the message box.
            If m_HeadColData(Row)("ColType") = ColumnType.d_datetime And m_HeadColData(Row)("FReadOnly") = 0 Then
                SValue = GetGridListCellText(m_HeadColData(Row)("MapName"))

                If (Trim(SValue) <> "") Then

                    If CDate(SValue).Year > 2100 Or CDate(SValue).Year < 1900 Then
                        SetGridListCellText(m_HeadColData(Row)("MapName"), "")

                    End If
                Else

                    SetGridListCellText(m_HeadColData(Row)("MapName"), Format(g_SystemTime, "yyyy-MM-dd").ToString)


                End If

            End If

            ' For editable select fields, the first lookup row whose FName equals the cell text
            ' goes to SetSelectMapping, together with the grid row of the field that GetTextNo
            ' locates from this map name. No match leaves the linked fields unchanged.
            If m_HeadColData(Row)("ColType") = ColumnType.d_select And m_HeadColData(Row)("FReadOnly") = 0 Then


                For i = 0 To m_DsCombo.Tables(m_HeadColData(Row)("MapName").ToString()).Rows.Count - 1

                    If m_DsCombo.Tables(m_HeadColData(Row)("MapName").ToString()).Rows(i)("FName") = GetGridListCellText(m_HeadColData(Row)("MapName")) Then
                        SetSelectMapping(GetCtlIndex(m_HeadColData, GetTextNo(m_HeadColData(Row)("MapName"), "_")) - 1, m_DsCombo.Tables(m_HeadColData(Row)("MapName").ToString()).Rows(i))
                        Exit For

                    End If
                Next

            End If
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' FRow is a 0-based grid row. Each other field whose GetTextNo(MapName, '_') equals this
    ''' field's map name gets column SelFieldName of Drow, through RoundDec with FDec for
    ''' multi-select and decimal fields. A Nothing row clears them. Fields with NeedSave = 0 are
    ''' always overwritten; others only when empty, hidden or read-only, so a value typed into a
    ''' visible editable field is kept.
    ''' </summary>
    Private Sub SetSelectMapping(ByVal FRow As Integer, ByVal Drow As DataRow)
        Try
            Dim mapName As String
            mapName = m_HeadColData(FRow + 1)("MapName")
            For i As Integer = 1 To m_HeadColData.Count()

                If m_HeadColData(i)("MapName") <> mapName And mapName = GetTextNo(m_HeadColData(i)("MapName"), "_") Then

                    If Drow Is Nothing Then
                        SetGridListCellText(m_HeadColData(i)("MapName"), "")
                    Else
                        If m_HeadColData(i)("NeedSave") = 0 Then

                            If m_HeadColData(i)("ColType") = ColumnType.d_mulselect Or m_HeadColData(i)("ColType") = ColumnType.d_decimal Then
                                SetGridListCellText(m_HeadColData(i)("MapName"), RoundDec(Val(Drow(m_HeadColData(i)("SelFieldName"))), m_HeadColData(i)("FDec")).ToString())
                            Else
                                SetGridListCellText(m_HeadColData(i)("MapName"), Drow(m_HeadColData(i)("SelFieldName")).ToString())
                            End If
                        Else
                            If GetGridListCellText(m_HeadColData(i)("MapName")).Trim() = "" Or m_HeadColData(i)("Visible") = 0 Or m_HeadColData(i)("FReadOnly") = 1 Then

                                If m_HeadColData(i)("ColType") = ColumnType.d_mulselect Or m_HeadColData(i)("ColType") = ColumnType.d_decimal Then
                                    SetGridListCellText(m_HeadColData(i)("MapName"), RoundDec(Val(Drow(m_HeadColData(i)("SelFieldName"))), m_HeadColData(i)("FDec")).ToString())
                                Else
                                    SetGridListCellText(m_HeadColData(i)("MapName"), Drow(m_HeadColData(i)("SelFieldName")).ToString())
                                End If

                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Raised before a lookup with Ht holding MapName. A handler may cancel, or add SQL (plus
    ''' optional HeadCol, BsTemplateDs and BsTransactionDs) to switch to the hashtable form of
    ''' SelItemTreeViewList.
    ''' </summary>
    Public Event AEvDGSelectItemBefore(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    ''' <summary>
    ''' FIndex is the 1-based descriptor position. Ht entries the handler left out are filled from
    ''' the field's SelItemCls and this grid's datasets. Without SQL, the list is keyed by the
    ''' grid's Name plus SelItemCls and given SelParentID. On an exception the message is shown and
    ''' Nothing is returned.
    ''' </summary>
    Private Function SelectItem(ByVal Sender As Object, ByVal FIndex As Integer, ByRef FSelected As Boolean, ByRef bCancel As Boolean) As DataRow
        Dim Ht As New Hashtable
        Try
            Ht = New Hashtable
            Ht("MapName") = m_HeadColData(FIndex)("MapName")
            RaiseEvent AEvDGSelectItemBefore(Sender, Ht, bCancel)
            If bCancel Then Return Nothing

            If Ht.Contains("SQL") Then
                Dim dataDs As DataSet
                dataDs = GetDataSet(Ht("SQL"), "DefaultTable")
                If Ht.Contains("HeadCol") = False Then
                    Ht("HeadCol") = PackageHeadTextEx(CInt(Val(m_HeadColData(FIndex)("SelItemCls"))), 0, 0)
                End If
                If Ht.Contains("BsTemplateDs") = False Then
                    Ht("BsTemplateDs") = m_BsTemplateDs

                End If
                If Ht.Contains("BsTransactionDs") = False Then
                    Ht("BsTransactionDs") = m_BsTransactionDs
                End If
                Return ClsSelectItem.SelItemTreeViewList(Ht, FSelected, "")


            Else

                Return ClsSelectItem.SelItemTreeViewList(CInt(Val(m_HeadColData(FIndex)("SelItemCls"))), "", FSelected, Me.Name + m_HeadColData(FIndex)("SelItemCls").ToString(), CInt(Val(m_HeadColData(FIndex)("SelParentID"))))
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Function
    Public Event AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Double-click lookup in the text editor. Finally starts Timer1 on every exit path, including
    ''' the early Exit Sub ones, and Timer1 later clears m_TimerSelecting. Unlike F7, the result is
    ''' also written to CurrentCell.Value, and the linked fields are mapped before the box text
    ''' changes.
    ''' </summary>
    Private Sub mytext_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_F3Selecting = True Or m_TimerSelecting Then Exit Sub
            m_TimerSelecting = True
            Dim bCancel As Boolean
            RaiseEvent AEvDGTextDoubleClick(sender, e, bCancel)
            If bCancel Then Exit Sub
            Dim row As Integer = Me.CurrentCell.RowIndex + 1
            Dim Drow As DataRow
            If m_HeadColData(row)("SelItemCls").ToString() = "" Then Exit Sub
            m_F3Selecting = True
            ' Receives the ByRef Boolean FSelected back as an Integer: True arrives as -1 and
            ' False as 0, so the = 0 test means nothing was picked.
            Dim FNoSel As Integer
            Drow = SelectItem(sender, row, FNoSel, bCancel)
            If bCancel Then Exit Sub
            If FNoSel = 0 Then Exit Sub
            SetSelectMapping(Me.CurrentCell.RowIndex, Drow)
            If Drow Is Nothing Then

                m_PreCellValue = ""
                sender.text = ""
            Else
                sender.text = Drow(m_HeadColData(row)("SelFieldName"))
                m_PreCellValue = sender.text
                CType(sender, TextBox).SelectionStart = CType(sender, TextBox).Text.Length
                Me.CurrentCell.Value = sender.text
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        Finally
            Timer1.Start()
            m_F3Selecting = False
        End Try
    End Sub
    ''' <summary>
    ''' Its Interval is not set, so the Windows Forms default of 100 ms applies.
    ''' </summary>
    Private WithEvents Timer1 As New System.Windows.Forms.Timer()
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        m_TimerSelecting = False
        Timer1.Stop()
    End Sub
    Public Event AEvDGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Host handlers see each key first; only keys that are neither handled nor cancelled reach
    ''' DGKeyDown.
    ''' </summary>
    Private Sub MyText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim bCancel As Boolean
        RaiseEvent AEvDGTextBoxKeyDown(sender, e, bCancel)
        If bCancel Then Exit Sub
        If Not e.Handled Then
            DGKeyDown(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' F7 opens the lookup for the current row's field when it has a SelItemCls and no lookup is
    ''' running. e.Handled is set first, so F7 never reaches the text box even when the lookup is
    ''' skipped. A chosen row fills the box with the caret at the end, a cleared choice empties it,
    ''' and mapping runs last.
    ''' </summary>
    Private Sub DGKeyDown(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.F7 And m_F3Selecting = False Then
            e.Handled = True
            Try
                Dim row As Integer = Me.CurrentCell.RowIndex + 1
                Dim Drow As DataRow
                If m_HeadColData(row)("SelItemCls").ToString() = "" Then Exit Sub
                m_F3Selecting = True
                Dim bCancel As Boolean
                Dim FNoSel As Integer
                Drow = SelectItem(sender, row, FNoSel, bCancel)
                If bCancel Then Exit Sub

                If FNoSel = 0 Then Exit Sub
                If Drow Is Nothing Then
                    sender.text = ""
                    m_PreCellValue = ""
                Else
                    sender.text = Drow(m_HeadColData(row)("SelFieldName"))
                    m_PreCellValue = sender.text
                    CType(sender, TextBox).SelectionStart = CType(sender, TextBox).Text.Length
                End If
                SetSelectMapping(Me.CurrentCell.RowIndex, Drow)


            Catch ex As Exception
                ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Finally
                m_F3Selecting = False
            End Try
        End If
    End Sub
    Public Event AEvDGTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Decimal fields pass keys through TextKeyPress with the field's FDec. Pinyin lookup applies
    ''' when SelItemCls is neither blank nor querybill, FUsedPinYin is 1 and the box already holds
    ''' text, so the first letter typed into an empty box is entered normally.
    ''' </summary>
    Private Sub mytext_keypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim bCancel As Boolean
        RaiseEvent AEvDGTextBoxkeypress(sender, e, bCancel)
        If bCancel Then Exit Sub
        If Not e.Handled Then
            Dim row As Integer, Drow As DataRow
            row = Me.CurrentCell.RowIndex + 1
            Select Case m_HeadColData(row)("ColType")
                Case ColumnType.d_decimal
                    TextKeyPress(9, m_HeadColData(row)("FDec"), sender, e)
            End Select
            If Trim(m_HeadColData(row)("SelItemCls")) <> "querybill" And Trim(m_HeadColData(row)("SelItemCls")) <> "" Then
                If m_HeadColData(row)("FUsedPinYin") = 1 Then
                    If sender.text.ToString.Length >= 1 Then
                        ' Letters of either case qualify because the key is lowercased. With 'zh'
                        ' in the box and 'a' pressed, the filter matches FHNamePingYIn containing
                        ' 'zha' and PingYinChar is 'zha'; quotes in the box text are doubled. The
                        ' key is always swallowed, and the box changes only when FNoSel is 1 and a
                        ' row came back.
                        Select Case e.KeyChar.ToString.ToLower
                            Case "a", "b", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"
                                Dim p1 As New Hashtable
                                p1("TempID") = CInt(Val(m_HeadColData(row)("SelItemCls")))
                                p1("PingYinFilter") = " and a.FHNamePingYIn like '%" & sender.text.Trim.Replace("'", "''") & e.KeyChar & "%'"
                                p1("PingYinChar") = sender.text.Trim & e.KeyChar
                                Dim DRow1 As DataRow
                                Dim FNoSel As Integer
                                DRow1 = ClsSelectItem.SelectItemByPinYinEx(p1, FNoSel, "")
                                e.Handled = True
                                If FNoSel = 1 And Not DRow1 Is Nothing Then
                                    sender.text = DRow1(m_HeadColData(row)("SelFieldName"))
                                    m_PreCellValue = sender.text
                                    SetSelectMapping(Me.CurrentCell.RowIndex, DRow1)

                                End If
                        End Select
                    End If
                End If
            End If

        End If

    End Sub


    Public Event AEvDGTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Forwards to host handlers; bCancel and any exception are ignored.
    ''' </summary>
    Private Sub mytext_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bCancel As Boolean
        Try
            RaiseEvent AEvDGTextEnter(sender, e, bCancel)
        Catch ex As Exception

        End Try
    End Sub

    Public Event AEvDGTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Forwards to host handlers; bCancel and any exception are ignored.
    ''' </summary>
    Private Sub mytext_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim bCancel As Boolean

            RaiseEvent AEvDGTextChanged(sender, e, bCancel)
        Catch ex As Exception

        End Try
    End Sub

    Public Event AEvDGCellValueChangedBegin(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Event AEvDGCellValueChangedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Begin handlers can cancel. m_HeadCol is indexed by column + 1, unlike the row-based
    ''' m_HeadColData. When that entry has an FAction and FReadOnly 0, m_DoActioning and
    ''' m_DoActionRow are set before the End event, so cell writes made by End handlers return early
    ''' here. Finally resets the flag.
    ''' </summary>
    Private Sub DG_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellValueChanged
        Try

            Dim bCancel As Boolean
            If m_DoActioning Then Exit Sub
            RaiseEvent AEvDGCellValueChangedBegin(sender, e, bCancel)
            If bCancel Then Exit Sub

            If m_HeadCol(e.ColumnIndex + 1)("FAction").ToString <> "" And m_HeadCol(e.ColumnIndex + 1)("FReadOnly") = 0 Then
                m_DoActioning = True
                m_DoActionRow = Me.CurrentCell.RowIndex
            End If
            RaiseEvent AEvDGCellValueChangedEnd(sender, e, bCancel)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            m_DoActioning = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the grid hands out its editing control and does nothing while the grid is
    ''' read-only. The control is matched by its type name string.
    ''' </summary>
    Private Sub DG_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles Me.EditingControlShowing
        If Me.ReadOnly Then Exit Sub

        If e.Control.GetType().ToString() = "System.Windows.Forms.DataGridViewTextBoxEditingControl" Then
            Dim MyText As DataGridViewTextBoxEditingControl = e.Control
            ' The grid reuses editing controls, so handlers are removed before being added, which
            ' keeps exactly one subscription of each.
            RemoveHandler MyText.KeyDown, AddressOf MyText_KeyDown
            RemoveHandler MyText.KeyPress, AddressOf mytext_keypress
            RemoveHandler MyText.Enter, AddressOf mytext_Enter
            RemoveHandler MyText.DoubleClick, AddressOf mytext_DoubleClick
            RemoveHandler MyText.TextChanged, AddressOf mytext_TextChanged
            AddHandler MyText.KeyDown, AddressOf MyText_KeyDown
            AddHandler MyText.KeyPress, AddressOf mytext_keypress
            AddHandler MyText.Enter, AddressOf mytext_Enter
            AddHandler MyText.DoubleClick, AddressOf mytext_DoubleClick
            AddHandler MyText.TextChanged, AddressOf mytext_TextChanged

        End If

        If e.Control.GetType().ToString() = "Pelbenor.PingTai.DataGridViewDateTime.DataGridViewDateTimeEditingControl" Then
            Dim CalenEditCtrl As New DataGridViewDateTimeEditingControl
            CalenEditCtrl = CType(e.Control, DataGridViewDateTimeEditingControl)

            ' Preloads the picker with the cell's date when the cell holds parseable date text;
            ' otherwise the picker keeps its earlier value.
            If (IsDate(Me.CurrentCell.Value) = True) Then
                CType(CalenEditCtrl, DateTimePicker).Value = CDate(Me.CurrentCell.Value)
            End If
            RemoveHandler CalenEditCtrl.KeyDown, AddressOf MyDt_KeyDow
            AddHandler CalenEditCtrl.KeyDown, AddressOf MyDt_KeyDow

        End If
    End Sub
    ''' <summary>
    ''' Backspace in a date editor hides the picker, puts 2101-01-01 in it and empties the cell.
    ''' Year 2101 lies outside the range SetCellValidatedValue keeps, so that date is cleared if it
    ''' reaches the cell.
    ''' </summary>
    Private Sub MyDt_KeyDow(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Back Then
            sender.Visible = False
            sender.Value = "2101-01-01"
            Me.CurrentCell.Value = ""
        End If
    End Sub
    Public Sub New()
        MyBase.New()

    End Sub
End Class
