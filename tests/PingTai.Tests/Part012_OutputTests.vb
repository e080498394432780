Imports System.IO
Imports System.Threading
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XWPF.UserModel
Imports Pelbenor.PingTai.SelvaBex

''' <summary>
''' 012 SelvaBex: Excel export and template print, Word template fill, the column settings form, through 012's
''' classes as 003/005/007/023 call them. Excel and Word are the stand-ins in stubs/Excel and stubs/Word, which
''' work on real files; a print lands as a file in $PINGTAI_PRINT_DIR. Files are read back with NPOI.
''' </summary>
Public Class Part012_OutputTests

    ' Head columns as PackageHeadTextEx gives them (BsTemplate rows as Hashtables): {MapName, HeadText, ColType, FDec}.
    Private Shared Function HeadCol(ParamArray cols()() As Object) As Collection
        ' The fixed columns of BsTemplate that the code under test reads: HeadText is matched
        ' against template markers and FDec is the number of decimals.
        Dim dt As New DataTable
        dt.Columns.Add("MapName", GetType(String))
        dt.Columns.Add("HeadText", GetType(String))
        For Each n As String In {"ColType", "FDec", "Visible", "FEditType"}
            dt.Columns.Add(n, GetType(Integer))
        Next
        For Each c In cols
            ' Each given column is made visible (1) with an edit type of 0.
            dt.Rows.Add(c(0), c(1), c(2), c(3), 1, 0)
        Next
        Return BaseFunction.PackageDatableToCollection(dt)
    End Function

    ' A fresh folder as the program's folder (GetAppPath), with its print folder.
    Private Shared Function NewAppDir() As String
        ' Each test gets its own folder, so print files from different tests never mix and Printed
        ' sees only this test's pages.
        Dim d As String = Path.Combine(Path.GetTempPath(), "pt012_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        ' The program's folder and the print folder are both process-wide, so every test sets them
        ' before it calls 012.
        PelbeNorEnum.g_AppPath = d
        Environment.SetEnvironmentVariable("PINGTAI_PRINT_DIR", Path.Combine(d, "print"))
        Return d
    End Function

    Private Shared Function Printed(dir As String) As String()
        Dim files = Directory.GetFiles(Path.Combine(dir, "print"))
        ' Pages are compared by index, so the files are sorted by name.
        Array.Sort(files)
        Return files
    End Function

    ' 012 reports failures in message boxes, which wait for a click: the call runs on its own thread and the test
    ' fails when it has not come back in time.
    Private Shared Sub RunWithin(seconds As Integer, action As Action)
        Dim err As Exception = Nothing
        ' The action runs on its own STA thread, the apartment that WinForms and COM-style objects
        ' expect. An exception is caught there and kept for the test thread.
        Dim t As New Thread(Sub()
                                Try
                                    action()
                                Catch ex As Exception
                                    err = ex
                                End Try
                            End Sub)
        ' As a background thread, a call stuck on an open message box does not keep the test
        ' process from ending after Join gives up.
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(seconds * 1000), "012 did not come back (a message box is probably open)")
        ' The inner exception is kept, so the failure shows where 012 threw.
        If err IsNot Nothing Then Throw New Exception("012 threw: " & err.Message, err)
    End Sub

    Private Shared Sub SaveXls(file As String, ParamArray cells()() As Object)
        Dim wb As New HSSFWorkbook
        Dim sh = wb.CreateSheet("Sheet1")
        For Each c In cells
            ' c = {row, column, text} (0-based)
            Dim row = If(sh.GetRow(c(0)), sh.CreateRow(c(0)))
            row.CreateCell(c(1)).SetCellValue(CStr(c(2)))
        Next
        Using fs As New FileStream(file, FileMode.Create)
            wb.Write(fs)
        End Using
    End Sub

    Private Shared Function OpenXls(file As String) As ISheet
        Using fs As New FileStream(file, FileMode.Open, FileAccess.Read)
            ' Only the first sheet is read back, since the templates and outputs here have one
            ' sheet.
            Return WorkbookFactory.Create(fs).GetSheetAt(0)
        End Using
    End Function

    Private Shared Function Text(sh As ISheet, r As Integer, c As Integer) As String
        Dim row = sh.GetRow(r)
        ' A missing row or cell reads as "", so the asserts can check blank spots directly.
        If row Is Nothing OrElse row.GetCell(c) Is Nothing Then Return ""
        ' The text is formatted as the cell displays, so a date cell reads yyyy-MM-dd and a
        ' decimal 10 reads "10".
        Return New DataFormatter(Globalization.CultureInfo.InvariantCulture).FormatCellValue(row.GetCell(c))
    End Function

    Private Shared Function Sheet() As DataSet
        Dim ds As New DataSet
        Dim t = ds.Tables.Add("T")
        t.Columns.Add("FNo", GetType(String))
        t.Columns.Add("FName", GetType(String))
        t.Columns.Add("FQty", GetType(Decimal))
        t.Columns.Add("FDate", GetType(Date))
        ' 3.456 with FDec 2 is expected to become 3.46. The time of day is expected to be dropped
        ' from the date cell.
        t.Rows.Add("A-01", "螺丝", 3.456D, #3/5/2024 10:20:00 AM#)
        ' A DBNull date must leave its cell empty rather than fail the export.
        t.Rows.Add("B-02", "螺母", 10D, DBNull.Value)
        Return ds
    End Function

    <Fact>
    Public Sub Export_writes_a_workbook_with_the_grid_rows()
        Dim dir = NewAppDir()
        SaveXls(Path.Combine(dir, "book1.xls"))
        Dim cols = HeadCol({"FNo", "单号", PelbeNorEnum.ColumnType.Text, 0},
                           {"FQty", "数量", PelbeNorEnum.ColumnType.Decimal, 2},
                           {"FDate", "日期", PelbeNorEnum.ColumnType.DateTime, 0})
        Dim target As String = dir & "\export.xls"
        RunWithin(60, Sub()
                          ' As 007's tree list calls it (TreeDgCtl.ExportDataToExcel), with a file name.
                          Dim Ep As New ExportToExcel
                          Ep.m_FSaveKey = "TreeDgCtl7"
                          ' With the last argument True, every head column is exported in the
                          ' given order, and m_FSaveKey is not used to pick columns.
                          Ep.ExportToExcel(Sheet(), cols, target, True)
                          Ep.DisposeExcel()
                      End Sub)

        Dim sh = OpenXls(Path.Combine(dir, "export.xls"))
        Assert.Equal({"单号", "数量", "日期"}, {Text(sh, 0, 0), Text(sh, 0, 1), Text(sh, 0, 2)})
        Assert.Equal("A-01", Text(sh, 1, 0))
        ' The stored number itself is rounded to 3.46, not only its display, because the check
        ' compares to six places.
        Assert.Equal(3.46, sh.GetRow(1).GetCell(1).NumericCellValue, 6)
        Assert.Equal(#3/5/2024#, sh.GetRow(1).GetCell(2).DateCellValue.Value)
        Assert.Equal("2024-03-05", Text(sh, 1, 2))
        ' The second row's date is DBNull, so its cell is blank.
        Assert.Equal({"B-02", "10", ""}, {Text(sh, 2, 0), Text(sh, 2, 1), Text(sh, 2, 2)})
        ' There are exactly one header row and two data rows, and nothing after them.
        Assert.Null(sh.GetRow(3))
    End Sub

    <Fact>
    Public Sub Export_without_Direct_takes_the_saved_columns_in_their_saved_order()
        Dim dir = NewAppDir()
        SaveXls(Path.Combine(dir, "book1.xls"))
        ' What frmPrintSetup saves: pairs of check state and MapName.
        File.WriteAllText(Path.Combine(dir, "ColVisibleSetting.ini"),
                          "[ColVisible]" & vbCrLf & "List9=True,FQty,False,FNo,True,FName" & vbCrLf, System.Text.Encoding.Default)
        Dim cols = HeadCol({"FNo", "单号", PelbeNorEnum.ColumnType.Text, 0},
                           {"FName", "品名", PelbeNorEnum.ColumnType.Text, 0},
                           {"FQty", "数量", PelbeNorEnum.ColumnType.Decimal, 2})
        RunWithin(60, Sub()
                          Dim Ep As New ExportToExcel
                          Ep.m_FSaveKey = "List9"
                          Ep.Expor2xls(Sheet(), cols, dir & "\cols.xls", False)
                          Ep.DisposeExcel()
                      End Sub)

        Dim sh = OpenXls(Path.Combine(dir, "cols.xls"))
        ' The third header is empty because the unchecked FNo takes no column.
        Assert.Equal({"数量", "品名", ""}, {Text(sh, 0, 0), Text(sh, 0, 1), Text(sh, 0, 2)})
        Assert.Equal({"3.46", "螺丝"}, {Text(sh, 1, 0), Text(sh, 1, 1)})
    End Sub

    <Fact>
    Public Sub Template_print_fills_the_cells_and_grows_a_single_detail_row()
        Dim dir = NewAppDir()
        Dim tpl = Path.Combine(dir, "bill.xls")
        ' Markers name a column's HeadText: #x# takes the value and ￥x￥ the amount in capital
        ' numerals. Row 3 is the only detail row, with 合计 below it.
        SaveXls(tpl, {0, 0, "#单号#"}, {0, 2, "#PrintDate#"}, {1, 0, "￥金额￥"},
                {3, 0, "#品名#"}, {3, 1, "#数量#"}, {4, 0, "合计"})
        Dim head As New DataTable
        head.Columns.Add("FBillNo", GetType(String))
        head.Columns.Add("FAmount", GetType(Decimal))
        head.Rows.Add("D-001", 1234.56D)
        Dim body As New DataTable
        body.Columns.Add("FName", GetType(String))
        body.Columns.Add("FQty", GetType(Decimal))
        body.Rows.Add("螺丝", 2D)
        body.Rows.Add("螺母", 3.5D)
        body.Rows.Add("垫片", 10D)
        ' A fixed system time makes the #PrintDate# cell predictable.
        PelbeNorEnum.g_SystemTime = #3/5/2024#
        ' Starting at -9 means a call that never returns a value fails the check for 0.
        Dim result As Integer = -9
        RunWithin(60, Sub()
                          ' As 003's bill editor and 007's lists call it.
                          Dim temp As New TaoDaExcelEx
                          result = temp.PrintByExcel(head, body,
                                                     HeadCol({"FBillNo", "单号", 1, 0}, {"FAmount", "金额", 2, 2}),
                                                     HeadCol({"FName", "品名", 1, 0}, {"FQty", "数量", 2, 2}),
                                                     dir & "\bill.xls", False)
                      End Sub)

        Assert.Equal(0, result)
        Dim pages = Printed(dir)
        ' One detail row in the template means a single page that grows to hold all rows.
        Assert.Single(pages)
        Dim sh = OpenXls(pages(0))
        Assert.Equal("D-001", Text(sh, 0, 0))
        Assert.Equal("2024-03-05", Text(sh, 0, 2))
        ' 1234.56 written in capital numerals.
        Assert.Equal("壹仟贰佰叁拾肆元伍角陆分", Text(sh, 1, 0))
        Assert.Equal({"螺丝", "2", "螺母", "3.5", "垫片", "10"},
                     {Text(sh, 3, 0), Text(sh, 3, 1), Text(sh, 4, 0), Text(sh, 4, 1), Text(sh, 5, 0), Text(sh, 5, 1)})
        ' Three body rows fill the one template detail row plus two inserted rows, so 合计 moves
        ' down two rows, to index 6.
        Assert.Equal("合计", Text(sh, 6, 0))
        ' The template itself is left as it was.
        Assert.Equal("#单号#", Text(OpenXls(tpl), 0, 0))
    End Sub

    <Fact>
    Public Sub Template_print_with_several_detail_rows_prints_a_page_each_with_its_subtotal()
        Dim dir = NewAppDir()
        Dim tpl = Path.Combine(dir, "list.xls")
        ' Two detail rows give pages of two body rows each. #PrintPage# is the page number, and
        ' ￥￥数量￥￥ is that page's sum of 数量.
        SaveXls(tpl, {0, 0, "#PrintPage#"}, {2, 0, "#品名#"}, {2, 1, "#数量#"}, {3, 0, "#品名#"}, {3, 1, "#数量#"},
                {4, 1, "￥￥数量￥￥"})
        Dim body As New DataTable
        body.Columns.Add("FName", GetType(String))
        body.Columns.Add("FQty", GetType(Decimal))
        body.Rows.Add("螺丝", 10D)
        body.Rows.Add("螺母", 20D)
        body.Rows.Add("垫片", 30.5D)
        RunWithin(60, Sub()
                          Dim Excel As New TaoDaExcelEx
                          Excel.PrintByExcel(body, body, HeadCol({"FName", "名称", 1, 0}),
                                             HeadCol({"FName", "品名", 1, 0}, {"FQty", "数量", 2, 2}), tpl, False)
                      End Sub)

        Dim pages = Printed(dir)
        ' Three rows at two a page make two pages.
        Assert.Equal(2, pages.Length)
        Dim p1 = OpenXls(pages(0)), p2 = OpenXls(pages(1))
        ' Page 1's subtotal is 10 + 20 = 30. Page 2 holds only 30.5, so its second detail row
        ' stays blank.
        Assert.Equal({"1", "螺丝", "10", "螺母", "20", "30"},
                     {Text(p1, 0, 0), Text(p1, 2, 0), Text(p1, 2, 1), Text(p1, 3, 0), Text(p1, 3, 1), Text(p1, 4, 1)})
        Assert.Equal({"2", "垫片", "30.5", "", "", "30.5"},
                     {Text(p2, 0, 0), Text(p2, 2, 0), Text(p2, 2, 1), Text(p2, 3, 0), Text(p2, 3, 1), Text(p2, 4, 1)})
    End Sub

    <Fact>
    Public Sub List_print_puts_PrintRows_rows_a_page_under_the_title_rows()
        Dim dir = NewAppDir()
        SaveXls(Path.Combine(dir, "list.xls"), {0, 0, "出库清单"})
        Dim cols = HeadCol({"FNo", "单号", 1, 0}, {"FQty", "数量", 2, 2})
        RunWithin(60, Sub()
                          ' As 007's list prints with QueryPrintFile/QueryPrintTitle/QueryPrintRows set.
                          Dim Report As New CReport
                          ' The template is named relative to the program's folder set by
                          ' NewAppDir.
                          Report.m_TempFileName = "list.xls"
                          ' With one title row and one data row a page, the two rows of Sheet give
                          ' two pages. Each page has the title, the header row and one data row.
                          Report.PrintDoc(Sheet(), cols, 1, 1, Nothing)
                          Report.DisposeExcel()
                      End Sub)

        Dim pages = Printed(dir)
        Assert.Equal(2, pages.Length)
        Dim p1 = OpenXls(pages(0)), p2 = OpenXls(pages(1))
        Assert.Equal({"出库清单", "单号", "数量", "A-01", "3.46", ""},
                     {Text(p1, 0, 0), Text(p1, 1, 0), Text(p1, 1, 1), Text(p1, 2, 0), Text(p1, 2, 1), Text(p1, 3, 0)})
        ' The head row is repeated on every page.
        Assert.Equal({"出库清单", "单号", "B-02", "10"}, {Text(p2, 0, 0), Text(p2, 1, 0), Text(p2, 2, 0), Text(p2, 2, 1)})
    End Sub

    <Fact>
    Public Sub Word_template_fill_replaces_the_markers_of_a_docx()
        Dim dir = NewAppDir()
        Dim doc As New XWPFDocument
        ' The marker is split over two runs, as Word often stores typed text.
        Dim p1 = doc.CreateParagraph()
        p1.CreateRun().SetText("客户：#客")
        Dim bold = p1.CreateRun()
        bold.SetText("户名#")
        ' Only the second run is bold, so the fill has to match the marker across runs with
        ' different formatting.
        bold.IsBold = True
        ' The same amount appears twice: ￥金额￥ is written in capital numerals, so 1234.5 ends in
        ' 伍角整, and #金额# is the plain number.
        doc.CreateParagraph().CreateRun().SetText("金额：￥金额￥（#金额#）")
        ' A marker inside a table cell must be replaced too.
        doc.CreateTable(1, 1).GetRow(0).GetCell(0).Paragraphs(0).CreateRun().SetText("日期 #PrintDate#")
        doc.CreateParagraph().CreateRun().SetText("时间 #PrintTime#")
        Using fs As New FileStream(Path.Combine(dir, "card.docx"), FileMode.Create)
            doc.Write(fs)
        End Using
        Dim dt As New DataTable
        dt.Columns.Add("FCust", GetType(String))
        dt.Columns.Add("FAmount", GetType(Decimal))
        dt.Rows.Add("华美公司", 1234.5D)
        ' #PrintDate# takes the date part and #PrintTime# the date with a 24-hour time.
        PelbeNorEnum.g_SystemTime = #3/5/2024 2:05:09 PM#

        RunWithin(60, Sub()
                          ' As 007's card editor prints (BaseText.PrintFile, preview).
                          Dim m_PrintObj As New TaoDaWord
                          ' The calls follow the order a card editor uses: template, OpenWord,
                          ' OpenDoc, FillDate, PrintPreview, then QuitWord. The preview ends as
                          ' one file in the print folder.
                          m_PrintObj.m_TemLateName = "card.docx"
                          m_PrintObj.OpenWord()
                          m_PrintObj.OpenDoc(True)
                          m_PrintObj.FillDate(dt, HeadCol({"FCust", "客户名", 1, 0}, {"FAmount", "金额", 2, 2}))
                          m_PrintObj.PrintPreview()
                          m_PrintObj.QuitWord()
                      End Sub)

        Dim pages = Printed(dir)
        Assert.Single(pages)
        Using fs As New FileStream(pages(0), FileMode.Open, FileAccess.Read)
            Dim filled As New XWPFDocument(fs)
            Assert.Equal("客户：华美公司", filled.Paragraphs(0).Text)
            Assert.Equal("金额：壹仟贰佰叁拾肆元伍角整（1234.5）", filled.Paragraphs(1).Text)
            Assert.Equal("日期 2024-03-05", filled.Tables(0).GetRow(0).GetCell(0).GetText())
            Assert.Equal("时间 2024-03-05 14:05:09", filled.Paragraphs(2).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Column_settings_saved_in_frmPrintSetup_are_read_back_when_it_opens_again()
        Dim dir = NewAppDir()
        Dim cols = HeadCol({"FNo", "单号", 1, 0}, {"FName", "品名", 1, 0}, {"FQty", "数量", 2, 2})
        RunWithin(60, Sub()
                          ' As 023's bill format editor opens it (BillFormFormat, "BiaoTi").
                          Dim f As New frmPrintSetup
                          f.HeadCol = cols
                          f.m_FSaveKey = "Bill12"
                          f.Show()
                          ' Nothing is saved under Bill12 in the fresh folder, so the list starts
                          ' in HeadCol order: 单号, 品名, 数量.
                          Dim lv = CType(f.Controls.Find("lvHead", True)(0), ListView)
                          lv.Items(0).Checked = True
                          lv.Items(2).Checked = True
                          ' Move 数量 up one place, then save.
                          lv.Items(2).Focused = True
                          CType(f.Controls.Find("Button1", True)(0), Button).PerformClick()
                          CType(f.Controls.Find("Button3", True)(0), Button).PerformClick()
                      End Sub)

        ' Both lists are filled on the worker thread and read only after Join has returned.
        Dim names As New List(Of String), checks As New List(Of Boolean)
        RunWithin(60, Sub()
                          Dim f As New frmPrintSetup
                          f.HeadCol = cols
                          f.m_FSaveKey = "Bill12"
                          f.Show()
                          For Each it As ListViewItem In CType(f.Controls.Find("lvHead", True)(0), ListView).Items
                              names.Add(it.Text)
                              checks.Add(it.Checked)
                          Next
                          f.Close()
                      End Sub)
        ' 数量 keeps its check when it moves up, and 品名, never checked, ends last and unchecked.
        Assert.Equal({"单号", "数量", "品名"}, names)
        Assert.Equal({True, True, False}, checks)
    End Sub
End Class
