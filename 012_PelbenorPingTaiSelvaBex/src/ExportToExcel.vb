' Writes a DataSet or a DataGridView into a new workbook opened from an Excel template, then saves
' it as an Excel file or as tab-delimited text. Expor2xls starts Excel in the shared xlApp field
' and chooses the columns, either directly or through an ini file keyed by m_FSaveKey.
' FillGridHead and FillGridBody then write into that instance through FillCellValue, and
' DisposeExcel closes it. ExportExcelByDG works on its own local Excel instance, and OpenExcel
' only shows an existing file.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Public Class ExportToExcel
    ''' <summary>
    ''' Key looked up in the ColVisible section of ColVisibleSetting.ini; set it before calling
    ''' Expor2xls with Direct False.
    ''' </summary>
    Public m_FSaveKey As String

    ''' <summary>
    ''' Template workbook name; when empty, book1.xls in the application folder is used.
    ''' </summary>
    Public m_TempFileName As String = ""
    ''' <summary>
    ''' Excel instance shared by Expor2xls, the Fill methods, OpenExcel and DisposeExcel; the Fill
    ''' methods need it already opened.
    ''' </summary>
    Private xlApp As Excel.Application
    Public Function Expor2xls(ByVal Ds As DataSet, ByVal HeadCol As Collection, Optional ByVal Path As String = "", Optional ByVal Direct As Boolean = False) As Integer
        Dim SaveName As String = ""
        Dim saveasDlg As New SaveFileDialog

        Try
            If Ds Is Nothing Then Exit Function
            ' A DataSet with no tables throws here, and the Catch below reports it.
            If Ds.Tables(0).Rows.Count = 0 Then Exit Function
            If Path.Length = 0 Then
                saveasDlg.Filter = "Excel文件（*.xls)|*.xls|文本文件(制表符分隔)(*.txt)|*.txt|所有文件(*.*)|*.*"
                saveasDlg.ShowDialog()
                SaveName = saveasDlg.FileName.ToString()
                ' Cancelling the dialog leaves FileName empty, so nothing is exported.
                If SaveName.Trim.Length = 0 Then Return 0
            Else
                SaveName = Path
            End If


            xlApp = New Excel.ApplicationClass
            ' A named template is tried in the application folder first, then in its
            ' PrintFileTemplate subfolder.
            If m_TempFileName.Length = 0 Then
                xlApp.Workbooks.Open(GetAppPath() & "\book1.xls")
            Else
                If IO.File.Exists(GetAppPath() & "\" & m_TempFileName) Then
                    xlApp.Workbooks.Open(GetAppPath() & "\" & m_TempFileName)
                Else
                    xlApp.Workbooks.Open(GetAppPath() & "\PrintFileTemplate\" & m_TempFileName)
                End If
            End If

            Dim rHeadCol As Collection
            If Direct = False Then
                ' Without Direct, the columns are filtered and reordered by the ini settings, and
                ' a Nothing result from a failed read is treated as no columns below.
                rHeadCol = GetSettingFromInitFile(HeadCol)
            Else
                rHeadCol = HeadCol
            End If
            If rHeadCol Is Nothing Then
                MsgBox("没有选定要导出的列")
                ' Excel is already running at this point, so it must be closed before leaving.
                DisposeExcel()
                Exit Function
            End If
            If rHeadCol.Count = 0 Then
                MsgBox("没有选定要导出的列")
                DisposeExcel()
                Exit Function
            End If
            FillGridHead(Ds, rHeadCol)
            FillGridBody(Ds, rHeadCol)

            xlApp.DisplayAlerts = True
            ' FilterIndex 2 is the tab-delimited text entry; a path passed in by the caller is
            ' always saved in the default format.
            If Path.Length = 0 AndAlso saveasDlg.FilterIndex = 2 Then
                xlApp.ActiveWorkbook.SaveAs(SaveName, Excel.XlFileFormat.xlText)
            Else
                xlApp.ActiveWorkbook.SaveAs(SaveName)
            End If
            DisposeExcel()
        Catch ee As Exception
            MsgBox(ee.ToString)
            DisposeExcel()
        End Try
    End Function
    ''' <summary>The name 007's tree list (TreeDgCtl) calls Expor2xls by.</summary>
    Public Function ExportToExcel(ByVal Ds As DataSet, ByVal HeadCol As Collection, Optional ByVal Path As String = "", Optional ByVal Direct As Boolean = False) As Integer
        Return Expor2xls(Ds, HeadCol, Path, Direct)
    End Function


    ''' <summary>
    ''' Writes one cell at the given 1-based position: Nothing becomes an empty string, Int and
    ''' Decimal values go through Val and RoundDec with Dec, and everything else is written as text.
    ''' </summary>
    Private Sub FillCellValue(ByVal FValue As String, ByVal row As Integer, ByVal Col As Integer, ByVal ColType As Integer, ByVal Dec As Integer)
        Dim xlRange As Object
        If FValue Is Nothing Then
            xlApp.Cells(row, Col) = ""
        ElseIf ColType = CShort(PelbeNorEnum.ColumnType.Int) Or ColType = CShort(PelbeNorEnum.ColumnType.Decimal) Then
            xlApp.Cells(row, Col) = RoundDec(Val(FValue), Dec)
        Else
            xlApp.Cells(row, Col) = FValue
        End If
        xlRange = xlApp.Cells(row, Col)
        ' Dates also get a yyyy-MM-dd cell format.
        If ColType = CShort(PelbeNorEnum.ColumnType.DateTime) Then
            xlRange.NumberFormatLocal = "yyyy-MM-dd"
        ElseIf ColType = CShort(PelbeNorEnum.ColumnType.Int) Or ColType = CShort(PelbeNorEnum.ColumnType.Decimal) Then
        End If
        xlRange = Nothing
    End Sub


    Public Sub FillGridHead(ByVal Ds As DataSet, ByVal HeadCol As Collection)

        For j As Integer = 1 To HeadCol.Count
            ' The header goes in sheet row 1, one column per HeadCol item, in collection order.
            FillCellValue(HeadCol(j)("HeadText"), 1, j, CShort(PelbeNorEnum.ColumnType.Text), 0)
        Next

    End Sub

    Public Sub FillGridBody(ByVal Ds As DataSet, ByVal HeadCol As Collection)

        ' DataRow i goes to sheet row i + 2 because row 1 holds the header, so the first data row
        ' (i = 0) lands in row 2.
        For i As Integer = 0 To Ds.Tables(0).Rows.Count - 1
            For j As Integer = 1 To HeadCol.Count
                Dim FValue As String
                FValue = GetDsValue(Ds, i, HeadCol(j)("MapName"))

                ' Non-empty dates are parsed with CDate and rewritten as yyyy-MM-dd before they
                ' are written.
                If HeadCol(j)("ColType") = PelbeNorEnum.ColumnType.DateTime _
                And FValue <> "" Then
                    FValue = Format(CDate(FValue), "yyyy-MM-dd")
                End If
                FillCellValue(FValue, i + 2, j, HeadCol(j)("ColType"), CInt(HeadCol(j)("FDec")))
            Next
        Next
    End Sub


    Public Sub DisposeExcel()

        Try
            If Not xlApp Is Nothing Then
                ' With alerts off, Close does not prompt to save the changed template workbook.
                xlApp.DisplayAlerts = False
                xlApp.Workbooks.Close()
                xlApp.Quit()
                xlApp = Nothing
            End If
        Catch ex As Exception
        End Try
        GC.Collect()
    End Sub

    Private Function GetSettingFromInitFile(ByVal HeadCol As Collection) As Collection
        Dim NewCol As New Collection
        Dim ValueArray
        Dim ColIndex As Integer
        Dim i As Integer
        Try
            Dim FFileName As String
            FFileName = GetAppPath() & "\ColVisibleSetting.ini"
            Dim ColStr As String
            ColStr = GetIniFileInfo(FFileName, "ColVisible", m_FSaveKey)
            ' With no saved setting, the HeadCol items whose Visible is 1 are kept in their
            ' original order.
            If Trim(ColStr) = "" Then
                For i = 0 To HeadCol.Count - 1
                    If HeadCol(i + 1)("Visible") = 1 Then
                        NewCol.Add(HeadCol(i + 1))
                    End If
                Next
                Return NewCol
            End If
            ' The setting is a list of flag,name pairs. For example, "True,A,False,B" reads as the
            ' pairs (True,A) and (False,B), so only A is kept, and only if its Visible is 1; the
            ' output follows the ini order.
            ValueArray = Split(ColStr, ",")
            For i = 0 To UBound(ValueArray)
                If i Mod 2 = 0 Then
                    ' Only even indexes start a pair, and the column name that follows is looked
                    ' up in HeadCol; -1 means no match.
                    ColIndex = GetCtlIndex(HeadCol, ValueArray(i + 1))
                    If ColIndex > -1 Then
                        If HeadCol(ColIndex)("Visible") = 1 _
                        And ValueArray(i) = "True" Then
                            NewCol.Add(HeadCol(ColIndex))
                        End If
                    End If
                End If
            Next
            Return NewCol
        Catch ee As Exception
            ' After the message, the function falls through and returns Nothing.
            MsgBox(ee.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Leaves the opened workbook visible in xlApp; any error is ignored.
    ''' </summary>
    Public Function OpenExcel(ByVal FPath As String) As Integer
        Try
            xlApp = New Excel.ApplicationClass
            xlApp.Workbooks.Open(FPath)
            xlApp.Visible = True
        Catch ee As Exception
        End Try
    End Function
    Public Function ExportExcelByDG(ByVal dgv As DataGridView, ByVal IsOnlyVisible As Boolean) As Boolean
        ' This local xlApp hides the field, so DisposeExcel never touches this instance; it is
        ' closed and quit by this function instead.
        Dim xlApp As New Excel.Application
        Try
            ' Starts at 0 and grows to the largest DisplayIndex among the columns.
            Dim maxdisplayindex As Integer
            Dim i, j, n As Integer

            Dim saveasDlg As New SaveFileDialog
            saveasDlg.Filter = "Excel文件（*.xls)|*.xls|文本文件(制表符分隔)(*.txt)|*.txt|所有文件(*.*)|*.*"

            saveasDlg.ShowDialog()
            Dim SaveName As String = saveasDlg.FileName.ToString()
            If SaveName.Trim.Length = 0 Then
                xlApp.Quit()
                Exit Function
            End If

            xlApp.Workbooks.Open(GetAppPath() & "\book1.xls")
            n = 1
            For j = 0 To dgv.ColumnCount - 1
                If dgv.Columns(j).DisplayIndex > maxdisplayindex Then
                    maxdisplayindex = dgv.Columns(j).DisplayIndex
                End If
            Next
            ' Scanning display positions from 0 to the maximum writes columns in on-screen order.
            ' For example, with A at DisplayIndex 1 and B at 0, B goes to sheet column 1 and A to
            ' column 2.
            For i = 0 To maxdisplayindex
                For j = 0 To dgv.ColumnCount - 1
                    If dgv.Columns(j).DisplayIndex = i Then
                        ' Visible-only export packs columns next to each other through n;
                        ' otherwise all columns are packed the same way through n.
                        If IsOnlyVisible = True Then
                            If dgv.Columns(j).Visible = True Then
                                xlApp.Cells(1, n) = dgv.Columns(j).HeaderText
                                ' Grid row k goes to sheet row k + 2, below the header.
                                For k As Integer = 0 To dgv.RowCount - 1
                                    xlApp.Cells(k + 2, n) = Convert.ToString(dgv.Rows(k).Cells(j).Value)
                                Next
                                n = n + 1
                            End If
                        Else
                            xlApp.Cells(1, n) = dgv.Columns(j).HeaderText
                            For k As Integer = 0 To dgv.RowCount - 1
                                xlApp.Cells(k + 2, n) = Convert.ToString(dgv.Rows(k).Cells(j).Value)
                            Next
                            n = n + 1
                        End If
                    End If
                Next
            Next
            xlApp.Visible = False
            xlApp.DisplayAlerts = True
            If saveasDlg.FilterIndex = 2 Then
                xlApp.ActiveWorkbook.SaveAs(saveasDlg.FileName.ToString(), Excel.XlFileFormat.xlText)
            Else
                xlApp.ActiveWorkbook.SaveAs(saveasDlg.FileName.ToString())
            End If
            ' The workbook is closed only after SaveAs, so the written data is kept in the saved
            ' file.
            xlApp.Workbooks.Close()
            xlApp.Quit()
            xlApp = Nothing
            Return True
        Catch ee As Exception
            ' Cleanup failures are swallowed so that the original exception reaches the caller.
            Try
                xlApp.DisplayAlerts = False
                xlApp.Workbooks.Close()
                xlApp.Quit()
            Catch
            End Try
            Throw ee
        End Try
    End Function
End Class
