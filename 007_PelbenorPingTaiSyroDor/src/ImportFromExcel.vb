Imports NPOI.SS.UserModel

''' <summary>
''' Reads the first sheet of an Excel workbook (.xls or .xlsx, through NPOI) into a grid's
''' dataset: the first row holds column titles, which the import template's HeadText items map
''' to field names (MapName).
''' </summary>
Public Class ImportFromExcel

    ''' <summary>
    ''' Adds one DataRow to Ds.Tables(0) for each sheet row that has at least one usable value, and
    ''' returns the same Ds. If the file dialog is cancelled or the sheet has no first row, Ds comes
    ''' back unchanged.
    ''' </summary>
    Public Function ImportFromExcel(ByVal HeadCol As Collection, ByVal Ds As DataSet, Optional ByVal FileName As String = "") As DataSet
        If FileName = "" Then
            Using Dlg As New OpenFileDialog
                Dlg.Filter = "Excel|*.xls;*.xlsx"
                If Dlg.ShowDialog() <> DialogResult.OK Then Return Ds
                FileName = Dlg.FileName
            End Using
        End If
        ' Ds must already hold a table whose columns are the target fields.
        Dim Dt As DataTable = Ds.Tables(0)
        Using Stream As New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
            ' NPOI's WorkbookFactory reads the stream's content to tell .xls from .xlsx, so the
            ' file extension plays no part.
            Dim Book As IWorkbook = WorkbookFactory.Create(Stream)
            Dim Sheet As ISheet = Book.GetSheetAt(0)
            Dim Title As IRow = Sheet.GetRow(Sheet.FirstRowNum)
            If Title Is Nothing Then Return Ds
            ' Maps a sheet column index to a field name. A title with no matching HeadText, or
            ' whose MapName is not a column of Dt, is left out. Only the first matching HeadCol
            ' item is used.
            Dim Fields As New Dictionary(Of Integer, String)
            Dim c As Integer
            ' NPOI's LastCellNum is one past the last cell, hence the -1. FirstCellNum is -1 for a
            ' row with no cells, which the c < 0 check skips.
            For c = Title.FirstCellNum To Title.LastCellNum - 1
                If c < 0 Then Continue For
                Dim Cell As ICell = Title.GetCell(c)
                If Cell Is Nothing Then Continue For
                Dim Text As String = Cell.ToString.Trim
                Dim i As Integer
                For i = 1 To HeadCol.Count
                    If HeadCol(i)("HeadText").ToString.Trim = Text AndAlso Dt.Columns.Contains(HeadCol(i)("MapName").ToString) Then
                        Fields(c) = HeadCol(i)("MapName").ToString
                        Exit For
                    End If
                Next
            Next
            Dim r As Integer
            ' Data starts on the row after the titles, and LastRowNum is inclusive.
            For r = Sheet.FirstRowNum + 1 To Sheet.LastRowNum
                Dim Row As IRow = Sheet.GetRow(r)
                If Row Is Nothing Then Continue For
                Dim NewRow As DataRow = Dt.NewRow
                ' If every mapped cell of a row is missing or empty, HasValue stays False and the
                ' row is not added.
                Dim HasValue As Boolean = False
                For Each Pair As KeyValuePair(Of Integer, String) In Fields
                    Dim Cell As ICell = Row.GetCell(Pair.Key)
                    If Cell Is Nothing Then Continue For
                    Dim Value As Object = CellValue(Cell)
                    If Value Is Nothing OrElse Value.ToString = "" Then Continue For
                    ' When a value won't convert to the column's type, that one cell is skipped
                    ' and the other cells of the row are still kept.
                    Try
                        NewRow(Pair.Value) = Value
                        HasValue = True
                    Catch ex As Exception
                    End Try
                Next
                If HasValue Then Dt.Rows.Add(NewRow)
            Next
        End Using
        Return Ds
    End Function

    Private Function CellValue(ByVal Cell As ICell) As Object
        ' A formula cell gives its cached result, so =2*3 yields 6.0 as a Double. Numeric cells
        ' with a date format give a DateTime.
        Select Case If(Cell.CellType = CellType.Formula, Cell.CachedFormulaResultType, Cell.CellType)
            Case CellType.Numeric
                If DateUtil.IsCellDateFormatted(Cell) Then Return Cell.DateCellValue
                Return Cell.NumericCellValue
            Case CellType.Boolean
                Return Cell.BooleanCellValue
            Case CellType.String
                Return Cell.StringCellValue.Trim
            Case Else
                Return Cell.ToString.Trim
        End Select
    End Function

    ''' <summary>Empty cells of the grid's columns take the column's default value (DValue).</summary>
    Public Function SetDataSetValues(ByVal HeadCol As Collection, ByVal Ds As DataSet) As DataSet
        ' A Nothing Ds is returned as it is.
        If Ds Is Nothing Then Return Ds
        Dim Dt As DataTable = Ds.Tables(0)
        Dim i As Integer
        For i = 1 To HeadCol.Count
            Dim MapName As String = HeadCol(i)("MapName").ToString
            If Not Dt.Columns.Contains(MapName) Then Continue For
            Dim DValue As String = HeadCol(i)("DValue").ToString
            If DValue = "" Then Continue For
            Dim Row As DataRow
            For Each Row In Dt.Rows
                ' DBNull and "" both count as empty. With DValue "0", each blank cell of that
                ' column gets "0" unless the column rejects it.
                If Row(MapName) Is DBNull.Value OrElse Row(MapName).ToString = "" Then
                    Try
                        Row(MapName) = DValue
                    Catch ex As Exception
                    End Try
                End If
            Next
        Next
        Return Ds
    End Function
End Class
