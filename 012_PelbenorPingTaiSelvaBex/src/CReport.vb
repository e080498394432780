' CReport, which 007's lists print through (DgViewCtl.PrintFile; TreeDgCtl "Print" and "PrintPreView") and no file
' defines: the list's rows printed through an Excel workbook, the way ExportToExcel fills one.

''' <summary>
''' Prints the first table of a DataSet under the head texts of its columns. The workbook comes from m_TempFileName
''' (program folder first, then PrintFileTemplate), else book1.xls; its first TitleRows rows (the report's title)
''' stay above the list on every page.
''' </summary>
Public Class CReport

    Public m_TempFileName As String = ""

    Private xlApp As Excel.Application

    ''' <summary>
    ''' Prints the list. With PrintRows above 0 every page holds PrintRows data rows under the title rows and the head
    ''' row, e.g. 5 rows with PrintRows 2 print as three pages; 0 prints all rows on one sheet. The fifth argument
    ''' (callers pass Nothing) is not used.
    ''' </summary>
    Public Function PrintDoc(ByVal Ds As DataSet, ByVal HeadCol As Collection, Optional ByVal TitleRows As Integer = 0, Optional ByVal PrintRows As Integer = 0, Optional ByVal FParam As Object = Nothing) As Integer
        Return PrintList(Ds, HeadCol, TitleRows, PrintRows, False)
    End Function

    ''' <summary>Shows the list in the print preview, all rows on one sheet.</summary>
    Public Function PrintPreviewDoc(ByVal Ds As DataSet, ByVal HeadCol As Collection) As Integer
        Return PrintList(Ds, HeadCol, 0, 0, True)
    End Function

    Private Function PrintList(ByVal Ds As DataSet, ByVal HeadCol As Collection, ByVal TitleRows As Integer, ByVal PrintRows As Integer, ByVal Preview As Boolean) As Integer
        If Ds Is Nothing OrElse Ds.Tables.Count = 0 Then Return 1
        If HeadCol Is Nothing OrElse HeadCol.Count = 0 Then Return 1
        Dim RowCount As Integer = Ds.Tables(0).Rows.Count
        Dim PageRows As Integer = IIf(PrintRows > 0, PrintRows, Math.Max(RowCount, 1))
        Dim FirstRow As Integer = 0
        xlApp = New Excel.ApplicationClass
        Do
            OpenTemplate()
            For j As Integer = 1 To HeadCol.Count
                xlApp.Cells(TitleRows + 1, j) = HeadCol(j)("HeadText")
            Next
            For i As Integer = 0 To PageRows - 1
                If FirstRow + i >= RowCount Then Exit For
                For j As Integer = 1 To HeadCol.Count
                    xlApp.Cells(TitleRows + 2 + i, j) = CellText(GetDsValue(Ds, FirstRow + i, HeadCol(j)("MapName")), HeadCol(j)("ColType"), HeadCol(j)("FDec"))
                Next
            Next
            If Preview Then
                xlApp.Visible = True
                xlApp.ActiveWorkbook.PrintPreview()
                xlApp.Visible = False
            Else
                xlApp.ActiveWorkbook.PrintOut()
            End If
            ' The template is closed unsaved, so the next page starts from it again.
            xlApp.DisplayAlerts = False
            xlApp.Workbooks.Close()
            FirstRow += PageRows
        Loop While FirstRow < RowCount
        Return 0
    End Function

    Private Sub OpenTemplate()
        If m_TempFileName.Length = 0 Then
            xlApp.Workbooks.Open(GetAppPath() & "\book1.xls")
        ElseIf IO.File.Exists(GetAppPath() & "\" & m_TempFileName) Then
            xlApp.Workbooks.Open(GetAppPath() & "\" & m_TempFileName)
        Else
            xlApp.Workbooks.Open(GetAppPath() & "\PrintFileTemplate\" & m_TempFileName)
        End If
    End Sub

    ' Amounts (decimal text and dropdown columns) rounded to FDec places, dates as yyyy-MM-dd, the rest as they are.
    Private Function CellText(ByVal FValue As Object, ByVal ColType As Object, ByVal FDec As Object) As Object
        If FValue Is Nothing OrElse FValue.ToString = "" Then Return ""
        If Val(ColType) = PelbeNorEnum.ColumnType.TextBoxDecimal Or Val(ColType) = PelbeNorEnum.ColumnType.ComBoxDecimal Then Return RoundDec(Val(FValue.ToString), Val(FDec))
        If Val(ColType) = PelbeNorEnum.ColumnType.DatePick AndAlso IsDate(FValue) Then Return Format(CDate(FValue), "yyyy-MM-dd")
        Return FValue
    End Function

    Public Sub DisposeExcel()
        Try
            If Not xlApp Is Nothing Then
                xlApp.DisplayAlerts = False
                xlApp.Workbooks.Close()
                xlApp.Quit()
                xlApp = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
