' Fills an Excel template with values from a header table and a detail table, then prints or
' previews it, one page per block of detail rows. PrintByExcel scans the template for placeholder
' cells and resolves each one through GetMapNameByText into a Hashtable built by PackagePrintData.
' For each page it refreshes those entries' values and hands them to PrintExelFile, which writes
' them into the same open workbook and prints it. GetCellValue formats values by column type, and
' InsertRow grows the sheet when the template has only one detail row. The Excel instance is
' created and closed in PrintByExcel, so PrintExelFile must be given it while it is still open.
Imports System.IO
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai


Public Class TaoDaExcelEx

  ''' <summary>
  ''' Returns 1 for an empty template name, 2 for a missing template file, 5 when no placeholder is
  ''' found, -1 after showing any exception, and otherwise the default 0. HeadColHead and
  ''' HeadColBody hold Hashtables read by their HeadText, MapName, ColType and FDec keys. Header
  ''' values always come from DtHead row 0.
  ''' </summary>
  Public Function PrintByExcel(ByVal DtHead As DataTable, ByVal DtBody As DataTable, ByVal HeadColHead As Collection, ByVal HeadColBody As Collection, ByVal PrintFile As String, ByVal FPrintPrev As Boolean) As Integer
    Dim xlApp As Excel.Application
    Dim i As Integer, j As Integer
    Dim k As Integer, m As Integer, n As Integer, o As Integer, p As Integer
    Dim strMu As String, Sht As Excel.Worksheet
    Dim FRow As Integer, FCol As Integer
    Dim FPrintData As Collection

    Dim FRowCount As Integer, FColCount As Integer
    Dim PrintDataCol As Collection
    Dim hsText As Hashtable
    Dim FDtRowIndex As Integer
    Dim FPage As Integer, MinBodyRowIndex As Integer, maxBodyRowIndex As Integer
    Dim TempRow As Integer, TempRowCount As Integer, SumString As String, SumTotal As Double
    Try

      If PrintFile = "" Then
        ShowMsgBox("必须明确打印模板名称", MsgBoxStyle.OkOnly)
        Return 1
      End If
      If Not System.IO.File.Exists(PrintFile) Then
        ShowMsgBox("打印模板不存在:" & PrintFile, MsgBoxStyle.OkOnly)
        Return 2
      End If

      xlApp = New Excel.ApplicationClass()
      ' Cells and ActiveSheet below refer to the active sheet of this just-opened template.
      xlApp.Workbooks.Open(PrintFile)


      '取得二个Excel的行列数
      FRowCount = xlApp.ActiveSheet.UsedRange.Rows.Count
      FColCount = xlApp.ActiveSheet.UsedRange.Columns.Count
      PrintDataCol = New Collection
      SumString = ""
      '组表头数据
      MinBodyRowIndex = -1
      maxBodyRowIndex = -1
      ' Only rows 1 to 54 are scanned, across the used-range column count, so a placeholder below
      ' row 54 stays as literal text.
      For FRow = 1 To 54
        For FCol = 1 To FColCount
          If xlApp.Cells(FRow, FCol).value Is Nothing = False Then
            strMu = xlApp.Cells(FRow, FCol).value.ToString.Trim
            hsText = Nothing
            If strMu.Trim <> "" Then
                If strMu = "#PrintDate#" Then
                    ' The print date and time are taken from g_SystemTime once, during the scan.
                    ' #PrintPage# starts as "0" and is overwritten with the page number on each
                    ' page.
                    PrintDataCol.Add(PackagePrintData(FRow, FCol, 0, 0, "#PrintDate#", 1, 0, Format(g_SystemTime, "yyyy-MM-dd")))
                ElseIf strMu = "#PrintTime#" Then
                    PrintDataCol.Add(PackagePrintData(FRow, FCol, 0, 0, "#PrintTime#", 1, 0, Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss")))
                ElseIf strMu = "#PrintPage#" Then
                    PrintDataCol.Add(PackagePrintData(FRow, FCol, 0, 0, "#PrintPage#", 1, 0, "0"))
                ElseIf strMu.Substring(0, 1) = "#" And strMu.Substring(strMu.Length - 1, 1) = "#" Then
                    '从表头查找专用两单元格 #合同编号# 头 
                    hsText = GetMapNameByText(strMu, HeadColHead)
                    ' A #...# cell is looked up in HeadColHead, then HeadColBody, then DtHead
                    ' columns, then DtBody columns, and the first match wins. A third
                    ' PackagePrintData argument of 1 marks a detail cell whose value is filled per
                    ' page rather than now.
                    If Not hsText Is Nothing Then
                        PrintDataCol.Add(PackagePrintData(FRow, FCol, 0, 0, hsText("MapName"), hsText("ColType"), hsText("FDec"), GetCellValue(DtHead.Rows(0).Item(hsText("MapName")).ToString, hsText("ColType"), hsText("FDec"))))
                    Else
                        hsText = GetMapNameByText(strMu, HeadColBody)
                        If Not hsText Is Nothing Then
                            '找到对应列
                            If MinBodyRowIndex = -1 Then
                                MinBodyRowIndex = FRow
                            End If
                            ' MinBodyRowIndex and maxBodyRowIndex are the first and last template
                            ' rows holding detail placeholders. When they are equal, the template
                            ' has one detail row and the whole detail table is listed on a single
                            ' page.
                            maxBodyRowIndex = FRow
                            '记录下#抬头，明细#在哪一行开始。
                            PrintDataCol.Add(PackagePrintData(FRow, FCol, 1, 0, hsText("MapName"), hsText("ColType"), hsText("FDec"), ""))
                        Else
                            ' The DataTable lookup returns no FDec, which is why 0 is passed here
                            ' and for the DtBody match.
                            hsText = GetMapNameByText(strMu, DtHead)
                            If Not hsText Is Nothing Then
                                PrintDataCol.Add(PackagePrintData(FRow, FCol, 0, 0, hsText("MapName"), hsText("ColType"), 0, hsText("FValue")))
                            Else
                                hsText = GetMapNameByText(strMu, DtBody)
                                If Not hsText Is Nothing Then
                                    If MinBodyRowIndex = -1 Then
                                        MinBodyRowIndex = FRow
                                    End If
                                    maxBodyRowIndex = FRow
                                    PrintDataCol.Add(PackagePrintData(FRow, FCol, 1, 0, hsText("MapName"), hsText("ColType"), 0, ""))
                                End If
                            End If
                        End If
                    End If
                ElseIf strMu.Substring(0, 1) = "￥" And strMu.Substring(strMu.Length - 1, 1) = "￥" Then
                    ' A ￥￥...￥￥ cell is a subtotal. Its entry keeps the full wrapped text as
                    ' MapName so the subtotal step can find it by that wrapping. SumString gets
                    ' the underlying column, so only one column is summed, and the last ￥￥ cell
                    ' scanned decides which one.
                    If strMu.Substring(0, 2) = "￥￥" And strMu.Substring(strMu.Length - 2, 2) = "￥￥" Then
                        '找到表头，表体的相应列，加入一条副本数据
                        hsText = GetMapNameByText(strMu, HeadColBody)
                        If Not hsText Is Nothing Then
                            PrintDataCol.Add(PackagePrintData(FRow, FCol, 0, 0, strMu, hsText("ColType"), hsText("FDec"), ""))
                            SumString = hsText("MapName")
                        Else
                            '单元格模板在表体中定义了吗？
                            hsText = GetMapNameByText(strMu, DtBody)
                            If Not hsText Is Nothing Then
                                PrintDataCol.Add(PackagePrintData(FRow, FCol, 0, 0, strMu, hsText("ColType"), 0, ""))
                                SumString = hsText("MapName")
                            End If
                        End If
                    Else
                        ' A single ￥...￥ cell shows the amount via ConvertToCapsString. Header
                        ' values are converted now, while detail entries get DaXie 1 so
                        ' GetCellValue converts each row later. The DtBody fallback forces ColType
                        ' 2 and two decimals.
                        hsText = GetMapNameByText(strMu, HeadColHead)
                        If Not hsText Is Nothing Then
                            PrintDataCol.Add(PackagePrintData(FRow, FCol, 0, 0, hsText("MapName"), hsText("ColType"), hsText("FDec"), ConvertToCapsString(DtHead.Rows(0).Item(hsText("MapName")))))
                        Else
                            hsText = GetMapNameByText(strMu, HeadColBody)
                            If Not hsText Is Nothing Then
                                PrintDataCol.Add(PackagePrintData(FRow, FCol, 1, 1, hsText("MapName"), hsText("ColType"), hsText("FDec"), ""))
                            Else
                                hsText = GetMapNameByText(strMu, DtHead)
                                If Not hsText Is Nothing Then
                                    PrintDataCol.Add(PackagePrintData(FRow, FCol, 0, 0, hsText("MapName"), hsText("ColType"), 0, ConvertToCapsString(hsText("FValue"))))
                                Else
                                    hsText = GetMapNameByText(strMu, DtBody)
                                    If Not hsText Is Nothing Then
                                        PrintDataCol.Add(PackagePrintData(FRow, FCol, 1, 1, hsText("MapName"), 2, 2, ""))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If  '结尾为￥符号
            End If '字符串部位空
          End If ' 单元格的值部为空
        Next
      Next

      '从这里开始要判断打印了多少页。


      If PrintDataCol.Count = 0 Then
        Return 5
      End If

      ' TempRow is the template row currently being filled (-1 before the page's first detail
      ' cell). TempRowCount is the DtBody row index for it and carries over between pages.
      TempRow = -1
      TempRowCount = 0
      FPage = 1
      ' Each pass prints one page, and the end of the pass moves FDtRowIndex forward. Example: 3
      ' detail rows in the template and 7 data rows give pages with rows 0–2, 3–5, and 6 plus two
      ' blank rows. After the third page the index reaches 9, which ends the loop.
      For FDtRowIndex = 0 To DtBody.Rows.Count() - 1
        ' Entries are in scan order, row by row and left to right. A change of FRow therefore
        ' means the next data row.
        For i = 1 To PrintDataCol.Count
          hsText = PrintDataCol(i)
          If PrintDataCol(i)("MapName") = "#PrintPage#" Then
            PrintDataCol(i)("FValue") = FPage.ToString()
          End If
          ' The "FPage" key is 1 only for detail entries.
          If PrintDataCol(i)("FPage") = 1 Then
            '第一行数据新
            If TempRow = -1 Then
              TempRow = PrintDataCol(i)("FRow")
              PrintDataCol(i)("FValue") = GetCellValue(GetDsValue(DtBody, TempRowCount, hsText("MapName")), hsText("ColType"), hsText("FDec"), hsText("DaXie"))
            Else
              If TempRow = PrintDataCol(i)("FRow") Then
                '同行数据
                If TempRowCount <= DtBody.Rows.Count() - 1 Then
                  PrintDataCol(i)("FValue") = GetCellValue(GetDsValue(DtBody, TempRowCount, hsText("MapName")), hsText("ColType"), hsText("FDec"), hsText("DaXie"))
                Else
                  ' Once the data runs out, remaining detail cells are blanked, which clears
                  ' values left on the sheet by the previous page.
                  PrintDataCol(i)("FValue") = ""
                End If
              Else
                '另一行数据
                TempRow = PrintDataCol(i)("FRow")
                '求下一行数据
                If SumString <> "" Then
                  ' Before moving to the next data row, the row just shown adds its sum-column
                  ' value, rounded to 4 decimals, to SumTotal.
                  If TempRowCount <= DtBody.Rows.Count() - 1 Then
                    SumTotal = SumTotal + GetCellValue(DtBody.Rows(TempRowCount)(SumString).ToString, 2, 4)
                  End If
                End If
                TempRowCount = TempRowCount + 1
                If TempRowCount <= DtBody.Rows.Count() - 1 Then
                  PrintDataCol(i)("FValue") = GetCellValue(GetDsValue(DtBody, TempRowCount, hsText("MapName")), hsText("ColType"), hsText("FDec"), hsText("DaXie"))
                Else
                  PrintDataCol(i)("FValue") = ""
                End If
              End If
            End If
          End If
        Next
        ' This adds the page's last shown row to the total. With a one-row template, every later
        ' row is added too, because PrintExelFile lists them all on this page.
        If SumString <> "" Then
          If TempRowCount <= DtBody.Rows.Count() - 1 Then
            SumTotal = SumTotal + GetCellValue(DtBody.Rows(TempRowCount)(SumString).ToString, 2, 4)
          End If
          If (MinBodyRowIndex <> -1) And (MinBodyRowIndex = maxBodyRowIndex) Then
            For k = TempRowCount + 1 To DtBody.Rows.Count() - 1
              SumTotal = SumTotal + GetCellValue(DtBody.Rows(k)(SumString).ToString, 2, 4)
            Next
          End If
        End If
        If SumString <> "" Then
          '下面来填充小计
          For i = 1 To PrintDataCol.Count
            ' Only entries wrapped in ￥￥, which are the subtotal cells, receive SumTotal.
            If PrintDataCol(i)("MapName").Substring(0, 2) = "￥￥" And PrintDataCol(i)("MapName").Substring(PrintDataCol(i)("MapName").Length - 2, 2) = "￥￥" Then
              PrintDataCol(i)("FValue") = SumTotal
            End If
          Next
        End If
        ' If the template has no detail cells, the index jumps to the end so just one page is
        ' printed.
        If TempRow = -1 Then
          FDtRowIndex = DtBody.Rows.Count() - 1
        Else
          FDtRowIndex = TempRowCount
        End If
        ' TempRowCount moves past the last shown row so the next page starts on unused data, and
        ' SumTotal restarts, making the subtotal per page.
        TempRowCount = TempRowCount + 1
        TempRow = -1
        SumTotal = 0

        ' Each page is written over the same open sheet, replacing the previous page's values.
        PrintExelFile(PrintDataCol, PrintFile, FPrintPrev, xlApp, MinBodyRowIndex, maxBodyRowIndex, DtBody)
        If (MinBodyRowIndex <> -1) And (MinBodyRowIndex = maxBodyRowIndex) Then
          '明细只有一行的话，则只打印一页。
          Exit For
        End If
        FPage = FPage + 1
      Next

    Catch ex As Exception
      ' This also catches exceptions rethrown by PrintExelFile.
      ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
      Return -1
    Finally
      If Not xlApp Is Nothing Then
        ' Alerts are turned off so closing the edited template raises no save prompt.
        xlApp.DisplayAlerts = False
        xlApp.Workbooks.Close()
        xlApp.Quit()
        xlApp = Nothing
      End If
    End Try
  End Function


  ''' <summary>
  ''' For each entry, the text is compared with HeadText wrapped as #…#, ￥…￥ and ￥￥…￥￥. The first
  ''' entry matching any form is returned, and with no match the function returns Nothing.
  ''' </summary>
  Private Function GetMapNameByText(ByVal FText As String, ByVal FCol As Collection) As Hashtable
    Dim i As Integer
    If FCol Is Nothing Then
      Return Nothing
    End If
    If FCol.Count = 0 Then
      Return Nothing
    End If
    For i = 1 To FCol.Count
      If "#" & FCol(i)("HeadText") & "#" = FText Then
        Return FCol(i)
      End If
      If "￥" & FCol(i)("HeadText") & "￥" = FText Then
        Return FCol(i)
      End If
      If "￥￥" & FCol(i)("HeadText") & "￥￥" = FText Then
        Return FCol(i)
      End If
    Next
  End Function

  ''' <summary>
  ''' Every # and ￥ in the text is removed, including inner ones, before the column-name check. The
  ''' table needs at least one row because the value is read from row 0. The result has no FDec key
  ''' and always has ColType 1.
  ''' </summary>
  Private Function GetMapNameByText(ByVal FText As String, ByVal Dt As DataTable) As Hashtable
    If Dt Is Nothing Then
      Return Nothing
    End If
    If Dt.Rows.Count = 0 Then
      Return Nothing
    End If
    FText = FText.Trim.Replace("#", "")
    FText = FText.Replace("￥", "")
    If Dt.Columns.Contains(FText) Then
      Dim hs As Hashtable
      hs = New Hashtable
      hs.Add("MapName", FText)
      hs.Add("FValue", Dt.Rows(0).Item(FText).ToString)
      hs.Add("ColType", 1)
      Return hs
    End If
  End Function

  ''' <summary>
  ''' Returns 1, 2 or 3 after the same template and data checks, and otherwise 0. Exceptions are
  ''' rethrown to the caller.
  ''' </summary>
  Public Function PrintExelFile(ByVal DataCol As Collection, ByVal PrintFile As String, ByVal FPrintPrev As Boolean, ByVal xlApp As Excel.Application, ByVal MinBodyRowIndex As Integer, ByVal maxBodyRowIndex As Integer, ByVal DtBody As DataTable) As Integer
    Dim j As Integer, i As Integer

    Try

      If PrintFile = "" Then
        ShowMsgBox("必须明确打印模板名称", MsgBoxStyle.OkOnly)
        Return 1
      End If
      If Not System.IO.File.Exists(PrintFile) Then
        ShowMsgBox("打印模板不存在:" & PrintFile, MsgBoxStyle.OkOnly)
        Return 2
      End If
      If DataCol Is Nothing Then
        Return 3
      End If
      If DataCol.Count = 0 Then
        Return 3
      End If

      For j = 1 To DataCol.Count
        xlApp.Cells(DataCol(j).Item("FRow"), DataCol(j).Item("FCol")).value = DataCol(j).Item("FValue")
      Next

      ' With a one-row template, all values are written first. DtBody.Rows.Count - 1 rows are then
      ' inserted below the detail row, pushing cells such as the subtotal down. Each detail column
      ' is then filled downward, so 4 data rows insert 3 rows and fill FRow to FRow+3.
      If (MinBodyRowIndex <> -1) And MinBodyRowIndex = maxBodyRowIndex Then
        InsertRow(xlApp, DtBody.Rows.Count - 1, MinBodyRowIndex + 1)
        For j = 1 To DataCol.Count
          If DataCol(j).Item("FRow") = MinBodyRowIndex Then
            For i = 0 To DtBody.Rows.Count - 1
              xlApp.Cells(DataCol(j).Item("FRow") + i, DataCol(j).Item("FCol")).value = (GetCellValue(GetDsValue(DtBody, i, DataCol(j).Item("MapName")), DataCol(j).Item("ColType"), DataCol(j).Item("FDec"), DataCol(j).Item("DaXie")))
            Next
          End If
        Next
      End If

      If FPrintPrev = False Then
        xlApp.ActiveWorkbook.PrintOut()
        ' The method waits two seconds after sending to the printer before returning, and only
        ' then are the next page's values written.
        System.Threading.Thread.Sleep(2000)
      Else
        ' Excel is shown only while the preview is open and hidden again afterwards.
        xlApp.Visible = True
        xlApp.ActiveWorkbook.PrintPreview()
        xlApp.Visible = False
      End If

    Catch ex As Exception
      Throw ex
    End Try
  End Function


  ''' <summary>
  ''' A Nothing value yields "". ColType 2 or 4 is numeric, ColType 6 is a date, and any other type
  ''' is returned unchanged.
  ''' </summary>
  Private Function GetCellValue(ByVal FValue As String, ByVal ColType As Integer, ByVal Dec As Integer, Optional ByVal DaXie As Integer = 0) As String
    If FValue Is Nothing Then
      Return ""
    End If
    If (ColType = 2) Or (ColType = 4) Then
      If DaXie = 0 Then
        ' Val reads the leading numeric part and gives 0 for text without one, so "12.5kg" with
        ' Dec 2 is passed to RoundDec as 12.5.
        Return RoundDec(Val(FValue), Dec)
      Else
        Return ConvertToCapsString(CDec(Val(RoundDec(Val(FValue), Dec))))
      End If
    ElseIf ColType = 6 Then
      If FValue = "" Then
        Return FValue
      Else
        ' CDate throws on text it cannot read as a date, and the exception reaches the caller.
        Return Format(CDate(FValue), "yyyy-MM-dd")
      End If
    Else
      Return FValue
    End If
  End Function


  ''' <summary>
  ''' "FPage" is a detail flag (1 for per-page detail cells, 0 otherwise), not a page number.
  ''' "DaXie" set to 1 asks GetCellValue to apply ConvertToCapsString.
  ''' </summary>
  Public Function PackagePrintData(ByVal FRow As Integer, ByVal FCol As Integer, ByVal FPage As Integer, ByVal DaXie As Integer, ByVal MapName As String, ByVal ColType As Integer, ByVal FDec As Integer, ByVal FValue As String) As Hashtable
    'FRow：行,FCol：列,MapName:映射名称,ColType:列类型,FDec：小数点,FValue：值 
    Try
      Dim s As Hashtable
      s = New Hashtable
      s.Add("FRow", FRow)
      s.Add("FCol", FCol)
      s.Add("FPage", FPage)
      s.Add("DaXie", DaXie)
      s.Add("MapName", MapName)
      s.Add("ColType", ColType)
      s.Add("FDec", FDec)
      s.Add("FValue", FValue)

      Return s
    Catch ex As Exception
      ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Each insert goes at the same row index, pushing earlier inserted rows down. The function
  ''' returns Rows when it is positive and 0 otherwise.
  ''' </summary>
  Private Function InsertRow(ByVal xApp As Excel.Application, ByVal Rows As Integer, ByVal InsertLocation As Integer) As Integer
    Dim i As Integer
    Try
      If Rows > 0 Then
        For i = 0 To Rows - 1
          xApp.ActiveSheet.Rows(InsertLocation).Insert()
        Next
      End If
      Return i
    Catch ex As Exception
      ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
      Return 0
    End Try
  End Function

End Class
