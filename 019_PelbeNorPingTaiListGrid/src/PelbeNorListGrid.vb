' Shows name/value settings as rows in the DG grid, with a label, a value and a remark column,
' plus hidden columns for row number, real value, type id and option list. InitRun must run first,
' because it creates the named columns that every other method finds cells by. FillData and
' FillDataEx load rows from the first table of a DataSet or from a Collection of Hashtables keyed
' by those column names. Entering a value cell whose type id marks a combo or date row lays DT, CB
' or CBC over it, and SetCtlVisible writes that control's text back. GetAllGridData returns the
' rows with display text converted to real values, and column widths are saved to and loaded from
' an ini file.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports System

Public Class PelbeNorListGrid
    ''' <summary>
    ''' These negative codes are stored in FHColTypeID and pick how a value cell is edited; any
    ''' other value means the cell is typed into directly.
    ''' </summary>
    Enum ColumnType
        TextBoxString = -100
        ComBoxString = -101
        ComBoxYseNo = -102
        DatePick = -103
    End Enum
    ''' <summary>
    ''' Only the value 1 matters: InitRun then gives alternating rows two background colours.
    ''' </summary>
    Public m_ColorRow As Integer
    Public m_MsgTitle As String
    ''' <summary>
    ''' An empty string keeps the built-in header; a non-empty m_GridHeadText1 also leaves the
    ''' remark header blank.
    ''' </summary>
    Public m_GridHeadText1 As String
    Public m_GridHeadText2 As String
    ''' <summary>
    ''' True while columns or rows are built, so DG_CellEnter does not pop up editors during
    ''' programmatic cell changes.
    ''' </summary>
    Public m_Loading As Boolean
    ''' <summary>
    ''' Must be set before InitRun, which copies it to the value column; SetGridCtl also checks it
    ''' on every call and then shows no editor.
    ''' </summary>
    Public m_ReadOnly As Boolean
    Private Sub ShowMsgBox(ByVal msg As String)
        MsgBox(msg, , m_MsgTitle)
    End Sub
    ''' <summary>
    ''' Adds the seven columns in a fixed order; index 0 is the label and index 1 the value, which
    ''' DG_CellEnter, SetGridCtl and EndDGEdit rely on.
    ''' </summary>
    Sub InitRun()
        Try
            m_Loading = True
            ' SetGridCtl sizes each editor from the height of row 0.
            Me.DG.RowTemplate.Height = 20
            ' Without a new-row line, RowCount equals the number of data rows that GetAllGridData
            ' walks.
            Me.DG.AllowUserToAddRows = False
            Dim Col As DataGridViewTextBoxColumn
            Col = New DataGridViewTextBoxColumn
            Col.Name = "FHeadText"
            If m_GridHeadText1 = "" Then
                Col.HeaderText = "名称"
            Else
                Col.HeaderText = m_GridHeadText1
            End If
            Col.DefaultCellStyle.NullValue = ""
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Col.ReadOnly = True
            Col.DefaultCellStyle.BackColor = Color.Bisque
            Me.DG.Columns.Add(Col)

            Col = New DataGridViewTextBoxColumn
            Col.Name = "FHValue"
            If m_GridHeadText2 = "" Then
                Col.HeaderText = "值"
            Else
                Col.HeaderText = m_GridHeadText2
            End If
            Col.DefaultCellStyle.NullValue = ""
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Col.ReadOnly = m_ReadOnly
            Me.DG.Columns.Add(Col)

            ' These columns are always named; the remark header is set only when m_GridHeadText1
            ' is empty. FillDataEx, SetGridCtl and GetAllGridData find cells by these names.
            Col = New DataGridViewTextBoxColumn
            Col.Name = "FHRemark"
            If m_GridHeadText1 = "" Then
                Col.HeaderText = "说明"
            End If
            Col.ReadOnly = True
            Col.DefaultCellStyle.BackColor = Color.Bisque
            Col.DefaultCellStyle.NullValue = ""
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Me.DG.Columns.Add(Col)

            Col = New DataGridViewTextBoxColumn
            Col.Name = "FNo"
            Col.DefaultCellStyle.NullValue = ""
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Col.Visible = False
            Me.DG.Columns.Add(Col)

            Col = New DataGridViewTextBoxColumn
            Col.Name = "FHRealValue"
            Col.DefaultCellStyle.NullValue = ""
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Col.Visible = False
            Me.DG.Columns.Add(Col)

            Col = New DataGridViewTextBoxColumn
            Col.Name = "FHColTypeID"
            Col.DefaultCellStyle.NullValue = ""
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Col.Visible = False
            Me.DG.Columns.Add(Col)

            Col = New DataGridViewTextBoxColumn
            Col.Name = "FHListValue"
            Col.DefaultCellStyle.NullValue = ""
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Col.Visible = False
            Me.DG.Columns.Add(Col)

            If m_ColorRow = 1 Then
                Me.DG.RowsDefaultCellStyle.BackColor = Color.PaleTurquoise
                Me.DG.AlternatingRowsDefaultCellStyle.BackColor = Color.WhiteSmoke
            End If
            Me.DG.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.DG.EditMode = DataGridViewEditMode.EditOnEnter
            ' DT is added into DG hidden; it shows only when a date row's value cell is entered.
            Me.DG.Controls.Add(DT) : DT.Visible = False
            m_Loading = False
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        Finally
            m_Loading = False
        End Try
    End Sub
    ''' <summary>
    ''' Only the first table is used; an empty or missing DataSet becomes Nothing and leaves one
    ''' blank row.
    ''' </summary>
    Public Sub FillData(ByVal Ds As System.Data.DataSet)
        FillDataEx(PackageData(Ds))
    End Sub
    Public Sub FillData(ByVal Col As Collection)
        FillDataEx(Col)
    End Sub
    ''' <summary>
    ''' Keys missing from a Hashtable give Nothing and an empty cell; FHRemark is not filled from
    ''' the input.
    ''' </summary>
    Public Sub FillDataEx(ByVal Col As Collection)
        Try
            m_Loading = True
            Dim I As Integer, Hs As Collections.Hashtable
            ' Clears all rows, then keeps one blank row for the case where the input is Nothing or
            ' empty.
            DG.RowCount = 0 : Me.DG.RowCount = 1
            If Col Is Nothing Then Exit Sub
            If Col.Count = 0 Then Exit Sub
            DG.RowCount = Col.Count
            For I = 1 To Col.Count
                ' The Collection is 1-based while grid rows are 0-based, hence I - 1.
                Hs = Col(I)
                DG.Rows(I - 1).Cells("FHeadText").Value = Hs("FHeadText")
                DG.Rows(I - 1).Cells("FHValue").Value = Hs("FHValue")
                DG.Rows(I - 1).Cells("FNo").Value = Hs("FNo")
                DG.Rows(I - 1).Cells("FHColTypeID").Value = Hs("FHColTypeID")
                DG.Rows(I - 1).Cells("FHListValue").Value = Hs("FHListValue")
                DG.Rows(I - 1).Cells("FHRealValue").Value = Hs("FHRealValue")
                ' DBNull from a DataSet is tested first; rows of the three editor types get a
                ' read-only value cell so their value changes only through the overlaid control.
                If Not IsDBNull(Hs("FHColTypeID")) AndAlso _
                    ((Hs("FHColTypeID") = PelbeNorListGrid.ColumnType.ComBoxYseNo) Or _
                    (Hs("FHColTypeID") = PelbeNorListGrid.ColumnType.ComBoxString) Or _
                    (Hs("FHColTypeID") = PelbeNorListGrid.ColumnType.DatePick)) Then
                    DG.Rows(I - 1).Cells("FHValue").ReadOnly = True
                End If
            Next I
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        Finally
            m_Loading = False
        End Try
    End Sub
    ''' <summary>
    ''' Each row becomes a Hashtable with one entry per column name; returns Nothing when there is
    ''' no table or no row.
    ''' </summary>
    Private Function PackageData(ByVal ds As DataSet) As Collection
        Dim Col As New Collection, I As Integer, Column As DataColumn, Hs As Hashtable
        If ds Is Nothing Then Return Nothing
        If ds.Tables.Count = 0 Then Return Nothing
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        For I = 0 To ds.Tables(0).Rows.Count - 1
            Hs = New Hashtable
            For Each Column In ds.Tables(0).Columns
                Hs.Add(Column.ColumnName, ds.Tables(0).Rows(I)(Column.ColumnName))
            Next
            Col.Add(Hs)
        Next
        Return Col
    End Function
    ''' <summary>
    ''' Example: entering column 1 on a row whose type id is "-101" gives Val = -101, so CB is
    ''' shown; any other cell only commits and hides an open editor.
    ''' </summary>
    Private Sub DG_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DG.CellEnter
        If m_Loading Then Exit Sub
        If e.ColumnIndex = 1 Then
            Select Case Val(DG.Rows(e.RowIndex).Cells("FHColTypeID").Value)
                Case ColumnType.ComBoxYseNo : SetGridCtl(CBC)
                Case ColumnType.DatePick : SetGridCtl(DT)
                Case ColumnType.ComBoxString : SetGridCtl(CB)
                Case Else : SetCtlVisible()
            End Select
        Else
            SetCtlVisible()
        End If
    End Sub
    ''' <summary>
    ''' obj is late bound, so DT, CB and CBC share this code; its Tag keeps the row index so
    ''' SetCtlVisible writes back to the right row even after the current cell moves.
    ''' </summary>
    Private Sub SetGridCtl(ByVal obj As Object)
        Try
            If m_ReadOnly Then Exit Sub
            ' Commits and hides any editor that is still open before reusing one.
            SetCtlVisible()
            obj.Width = DG.Columns(1).Width
            obj.Height = DG.Rows(0).Height
            Dim Height As Integer
            For I As Integer = 0 To Me.DG.CurrentCell.RowIndex
                Height = Height + DG.Rows(I).Height
            Next
            obj.tag = DG.CurrentCell.RowIndex
            Dim Top As Integer = Me.DG.GetCellDisplayRectangle(DG.CurrentCell.ColumnIndex, DG.CurrentCell.RowIndex, False).Y
            obj.Top = DG.Location.Y + Top
            ' Example: DG.Left 10, column 0 width 100 and row headers 41 put the editor at left
            ' 151, over the value column.
            obj.Left = DG.Left + DG.Columns(0).Width + DG.RowHeadersWidth
            ' Only CB gets its items rebuilt, from FHListValue in the form "texts|values";
            ' "Red,Blue|1,2" gives the items Red and Blue.
            If (obj.GetType.ToString = "System.Windows.Forms.ComboBox") And (obj.name = "CB") Then
                Dim strCBList As String = DG.Rows(DG.CurrentCell.RowIndex).Cells("FHListValue").Value
                Dim arrValue() As String = strCBList.Split("|")
                Dim ArrText() As String = arrValue(0).Split(",")
                CB.Items.Clear()
                For I As Integer = 0 To ArrText.Length - 1
                    CB.Items.Add(ArrText(I))
                Next
            End If
            obj.text = Me.DG.Rows(Me.DG.CurrentCell.RowIndex).Cells("FHValue").Value
            obj.Visible = True
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Each visible editor writes its text back to the row stored in its Tag and is hidden; combos
    ''' also store SelectedIndex in FHRealValue, which is -1 when nothing is selected.
    ''' </summary>
    Public Sub SetCtlVisible()
        If Me.DT.Visible Then
            ' Dates are stored as yyyy-MM-dd text.
            Me.DG.Rows(Val(Me.DT.Tag)).Cells("FHValue").Value = Format(Me.DT.Value, "yyyy-MM-dd")
            Me.DT.Visible = False
        End If
        If Me.CB.Visible Then
            Me.DG.Rows(Val(Me.CB.Tag)).Cells("FHValue").Value = Me.CB.Text
            Me.DG.Rows(Val(Me.CB.Tag)).Cells("FHRealValue").Value = Me.CB.SelectedIndex
            Me.CB.Visible = False
        End If
        If Me.CBC.Visible Then
            Me.DG.Rows(Val(Me.CBC.Tag)).Cells("FHValue").Value = Me.CBC.Text
            Me.DG.Rows(Val(Me.CBC.Tag)).Cells("FHRealValue").Value = Me.CBC.SelectedIndex
            Me.CBC.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A width change would leave an open editor misaligned, so it is committed and hidden.
    ''' </summary>
    Private Sub DG_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DG.ColumnWidthChanged
        SetCtlVisible()
    End Sub

    ''' <summary>
    ''' Scrolling moves the cell away from the editor, so it is committed and hidden too.
    ''' </summary>
    Private Sub DG_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles DG.Scroll
        SetCtlVisible()
    End Sub
    ''' <summary>
    ''' Text still in a visible editor is not read here; SetCtlVisible or EndDGEdit writes it into
    ''' FHValue first. Returns Nothing after showing the error.
    ''' </summary>
    Public Function GetAllGridData() As Collection
        Try
            Dim Col As New Collection, Hs As Hashtable
            For I As Integer = 0 To DG.RowCount - 1
                Hs = New Hashtable
                For K As Integer = 0 To DG.ColumnCount - 1
                    ' Copies every column, hidden ones included, under its column name.
                    Hs(DG.Columns(K).Name) = DG.Rows(I).Cells(DG.Columns(K).Name).Value
                Next
                ' FHRealValue is rebuilt from the display text, replacing the index SetCtlVisible
                ' stored.
                If (Val(DG.Rows(I).Cells("FHColTypeID").Value) = ColumnType.ComBoxString) Then
                    Dim strCBList As String = DG.Rows(I).Cells("FHListValue").Value
                    Dim arrValue() As String = strCBList.Split("|")
                    Dim ArrText() As String = arrValue(0).Split(",")
                    Dim Idx As Integer = -1
                    For j As Integer = 0 To ArrText.Length - 1
                        If DG.Rows(I).Cells("FHValue").Value = ArrText(j) Then
                            Idx = j
                            Exit For
                        End If
                    Next
                    ' Example: list "Red,Blue|1,2" with value Blue gives Idx 1 and real value "2";
                    ' text not in the list gives ""; a list without "|" raises an error.
                    ArrText = arrValue(1).Split(",")
                    If Idx >= 0 Then Hs("FHRealValue") = ArrText(Idx) Else Hs("FHRealValue") = ""
                ElseIf Val(DG.Rows(I).Cells("FHColTypeID").Value) = ColumnType.ComBoxYseNo Then
                    ' Only the text "是" counts as 1; any other text, empty included, gives 0.
                    If DG.Rows(I).Cells("FHValue").Value = "是" Then
                        Hs("FHRealValue") = 1
                    Else
                        Hs("FHRealValue") = 0
                    End If
                Else
                    Hs("FHRealValue") = Hs("FHValue")
                End If
                Col.Add(Hs)
            Next
            Return Col
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Errors are swallowed, and an empty or missing entry leaves the widths unchanged.
    ''' </summary>
    Private Sub SetDgColWidth(ByVal FKey As String, Optional ByVal FSection As String = "ColWidth")
        Try
            Dim Col As Object, Arr As Object, Index As Integer
            Dim FPath As String = BaseFunction.GetAppPath() & "\DataGridColWidth.ini"
            Dim StrText As String = BaseFunction.GetIniFileInfo(FPath, FSection, FKey)
            If Trim(StrText) = "" Then Exit Sub
            Arr = Split(StrText, ",")
            For Each Col In Me.DG.Columns
                ' Index reaches 1 before the first column, matching the leading comma that
                ' SaveDgColWidth writes: ",120,200" gives 120 to the first column and 200 to the
                ' second.
                Index = Index + 1
                If Index <= UBound(Arr) Then
                    ' Zero or non-numeric saved values are skipped.
                    If (Col.Width > 0) And (Val(Arr(Index)) > 0) Then
                        Col.Width = Val(Arr(Index))
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Public Sub SetColWidth(ByVal FKey As String, Optional ByVal FSection As String = "ColWidth")
        SetDgColWidth(FKey, FSection)
    End Sub
    Public Sub SaveColWidth(ByVal FKey As String, Optional ByVal FSection As String = "ColWidth")
        SaveDgColWidth(FKey, FSection)
    End Sub
    ''' <summary>
    ''' Builds a comma-led list of the widths of all columns, hidden ones included, in column order.
    ''' </summary>
    Private Sub SaveDgColWidth(ByVal FKey As String, ByVal FSection As String)
        Dim FCellText As String = ""
        For I As Integer = 0 To Me.DG.Columns.Count - 1
            FCellText = FCellText & "," & Me.DG.Columns(I).Width.ToString
        Next
        Dim FPath As String = Application.StartupPath & "\DataGridColWidth.ini"
        BaseFunction.SaveSettingIniFile(FPath, FSection, FKey, FCellText)
    End Sub
    ''' <summary>
    ''' Moving the current cell commits any in-cell edit and, through DG_CellEnter, commits and
    ''' hides an open editor. From column 0 it moves to column 1 when that column is visible,
    ''' otherwise it calls EndEdit.
    ''' </summary>
    Public Sub EndDGEdit()
        If Not Me.DG.CurrentCell Is Nothing Then
            If Not Me.DG.CurrentCell.ColumnIndex = 0 Then
                Me.DG.CurrentCell = Me.DG.Rows(Me.DG.CurrentCell.RowIndex).Cells(0)
            Else
                If Me.DG.Columns.Count > 1 Then
                    If Me.DG.Columns(1).Visible Then
                        Me.DG.CurrentCell = Me.DG.Rows(Me.DG.CurrentCell.RowIndex).Cells(1)
                    Else
                        Me.DG.EndEdit()
                    End If
                End If
            End If
        End If
    End Sub
End Class
