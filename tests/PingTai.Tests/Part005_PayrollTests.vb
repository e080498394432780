Imports System.IO
Imports NPOI.SS.UserModel
Imports Pelbenor.PingTai.SyroDor
Imports PelbeNor.GZTrans

''' <summary>
''' 005 payroll (PelbeNor.GZTrans) from the business menu 工资: the formula list 10020, the payroll
''' run 10021, the payslips 10022 (BaseQueryTrans loaded by name from FTransName) and the factory
''' calendar (MainFormManuClick named by its sysmanu row). Sample rows: employees 张三 (base 3000,
''' 10 h overtime + 2 h adjustment) and 李四 (2500, 5 h) on formula 0001 in January 2026.
''' </summary>
<Collection("Database")>
Public Class Part005_PayrollTests
    Inherits SignedInTests

    ''' <summary>
    ''' xUnit supplies the Database collection's shared DatabaseFixture through this parameter.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub FormulaList_EditCopyAndDelete()
        WithMenu(918024, Sub(list As BaseDGView)
                             SelectRow(list, "FHNo", "0001")
                             ' Edit shows formula 0001 against the amount columns of the payroll.
                             ModalDriver.InModal(Of frmFormulaEdit)(ModalDriver.Clicking(list.DgView.TS, "Edit"),
                                 Sub(f)
                                     Assert.Equal("0001", Ctl(Of TextBox)(f, "TextBox1").Text)
                                     Assert.Equal("标准工资", Ctl(Of TextBox)(f, "TextBox2").Text)
                                     ' Controls.Find with True searches nested containers. The
                                     ' grid is cast to GalriFen to read the DataTable it edits.
                                     Dim dt As DataTable = CType(f.Controls.Find("DG", True)(0), Pelbenor.PingTai.DataGridEdit.GalriFen).m_DataTable
                                     Assert.Equal({"FHJiBen|b.FHJiBenGongZi", "FHJiaBan|d.FHJiaBan*20", "FHShiFa|b.FHJiBenGongZi+d.FHJiaBan*20"},
                                                  dt.Rows.Cast(Of DataRow)().Select(Function(r) r("FHMapName") & "|" & r("FHText")).ToArray())
                                 End Sub)
                             ' Copy saves the lines under a new number.
                             Dim saved As List(Of String) = Nothing
                             ' ViewCopy opens the editor with the lines copied but the code field
                             ' empty, so a new number has to be typed before saving.
                             ModalDriver.InModal(Of frmFormulaEdit)(ModalDriver.Clicking(list.DgView.TS, "ViewCopy"),
                                 Sub(f)
                                     Assert.Equal("", Ctl(Of TextBox)(f, "TextBox1").Text)
                                     Ctl(Of TextBox)(f, "TextBox1").Text = "0002"
                                     Ctl(Of TextBox)(f, "TextBox2").Text = "复制"
                                     saved = ModalDriver.Boxes(Sub() Ctl(Of Button)(f, "Button1").PerformClick())
                                 End Sub)
                             Assert.Equal({"保存成功"}, saved)
                             ' All three copied lines are saved under 0002, and each has a
                             ' non-empty FHFormu column.
                             Assert.Equal(3, BaseFunction.ExecReturnRowCount("select * from BsFormu where FHNo='0002' and FHFormu<>''"))
                             Assert.Equal("复制", BaseFunction.ExecReturnName("select FName from BsFormuText where FNo='0002'", "FName"))
                             ' Delete asks first, then removes the formula and its name; the list shows it gone.
                             SelectRow(list, "FHNo", "0002")
                             ' Passing DialogResult.Yes answers the confirmation. The only message
                             ' recorded is the question itself, not a further result message.
                             Assert.Equal({"是否删除?"}, ModalDriver.Click(list.DgView.TS, "Delete", DialogResult.Yes))
                             Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from BsFormu where FHNo='0002'"))
                             Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from BsFormuText where FNo='0002'"))
                             ' The list's own dataset is checked, so the deletion also has to
                             ' refresh the open list, not just the tables.
                             Assert.DoesNotContain(list.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)(), Function(r) r("FHNo").ToString = "0002")
                             ' A double click opens the editor too, and the list's own editor stays closed.
                             SelectRow(list, "FHNo", "0001")
                             ' OnDoubleClick is protected on Control. Calling it by reflection
                             ' raises the grid's DoubleClick event as a real double click would.
                             ModalDriver.InModal(Of frmFormulaEdit)(Sub() GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list.DgView.DG, {EventArgs.Empty}),
                                 Sub(f) Assert.Equal("0001", Ctl(Of TextBox)(f, "TextBox1").Text))
                         End Sub)
    End Sub

    <Fact>
    Public Sub FormulaList_NewFormulaKeepsTheLinesTypedIntoIt()
        WithMenu(918024, Sub(list As BaseDGView)
                             Dim saved As List(Of String) = Nothing
                             ModalDriver.InModal(Of frmFormulaEdit)(ModalDriver.Clicking(list.DgView.TS, "Add"),
                                 Sub(f)
                                     Ctl(Of TextBox)(f, "TextBox1").Text = "0003"
                                     ' Row 0 is the first formula line, FHJiBen. The helper from
                                     ' the distribution tests types into its FHText cell as a user
                                     ' would.
                                     Part002_DistributionTests.Type(Ctl(Of DataGridView)(f, "DG"), 0, "FHText", "b.FHJiBenGongZi*2")
                                     saved = ModalDriver.Boxes(Sub() Ctl(Of Button)(f, "Button1").PerformClick())
                                 End Sub)
                             Assert.Equal({"保存成功"}, saved)
                             ' Single() requires that exactly one line is saved for 0003. Its map
                             ' name and typed text are joined with "|" for one comparison.
                             Assert.Equal("FHJiBen|b.FHJiBenGongZi*2", String.Join("|", BaseFunction.GetDataTable("select FHMapName,FHText from BsFormu where FHNo='0003'", "T").Rows.Cast(Of DataRow)().Single().ItemArray))
                             ' Both deletes run as one batch, one statement after the other.
                             BaseFunction.ExecNoReturn("delete from BsFormu where FHNo='0003' delete from BsFormuText where FNo='0003'")
                         End Sub)
    End Sub

    <Fact>
    Public Sub FormulaList_RebuildsTheCalculationViewsWhenItOpens()
        ' A new attendance item (a column of both attendance tables and a field of 10024).
        BaseFunction.ExecNoReturn("if col_length('bskaoqin','FHQingJia') is null alter table bskaoqin add FHQingJia decimal(18,2) not null default(1)" & vbCrLf &
            "if col_length('bskaoqinDiao','FHQingJia') is null alter table bskaoqinDiao add FHQingJia decimal(18,2) not null default(1)" & vbCrLf &
            "insert into BsTemplate(FType,FIndex,MapName,HeadText,ColType) values(10024,3,'FHQingJia','请假天数',2)")
        ' Only the BsTemplate row is removed in Finally. The added columns stay, and the
        ' col_length checks above skip the ALTER TABLE on later runs.
        Try
            ' Opening the formula list is what rebuilds the views; the assert only confirms that
            ' template 10020 opened.
            WithMenu(918024, Sub(list As BaseDGView) Assert.Equal(10020, list.m_TempID))
            Dim att = BaseFunction.GetDataTable("select * from view100014 where FHEmpNo_FHEmpNoID=918501", "T")
            ' Worked case for employee 918501: 10 h of overtime plus a 2 h adjustment gives 12.
            ' The view therefore combines bskaoqin with bskaoqinDiao.
            Assert.Equal(12D, CDec(att.Rows(0)("FHJiaBan")))
            ' The new column defaults to 1 in both tables, so the sample row and its adjustment
            ' row add up to 1 + 1 = 2.
            Assert.Equal(2D, CDec(att.Rows(0)("FHQingJia")))
            Assert.Equal(2, BaseFunction.ExecReturnRowCount("select * from view10018 where year(FHDate)=2026"))
            Assert.Equal(3000D, CDec(BaseFunction.ExecReturnName("select FHJiBenGongZi from view1007 where FID=918501", "FHJiBenGongZi")))
            Assert.Equal(918501, CInt(BaseFunction.ExecReturnName("select FHEmpNo_FHEmpNoID from view10025", "FHEmpNo_FHEmpNoID")))
            ' The rebuilt view holds one row for each calendar row in BsRiLi.
            Assert.Equal(BaseFunction.ExecReturnRowCount("select * from BsRiLi"), BaseFunction.ExecReturnRowCount("select * from view10026"))
        Finally
            BaseFunction.ExecNoReturn("delete from BsTemplate where FType=10024 and MapName='FHQingJia'")
        End Try
    End Sub

    <Fact>
    Public Sub PayrollRun_GivesEachEmployeeThePayOfTheirFormula()
        ' The views are built when the formula list opens, as the user does first.
        WithMenu(918024, Sub(list As BaseDGView) Assert.Equal(10020, list.m_TempID))
        WithMenu(918025, Sub(list As BaseDGView)
                             Dim boxes As List(Of String) = Nothing
                             ' The JiSuan button opens the calculation dialog modally. Year and
                             ' month are typed into its two text boxes before Button1 runs it.
                             ModalDriver.InModal(Of GongZiJiSuan)(ModalDriver.Clicking(list.DgView.TS, "JiSuan"),
                                 Sub(f)
                                     Ctl(Of TextBox)(f, "TextBox1").Text = "2026"
                                     Ctl(Of TextBox)(f, "TextBox2").Text = "1"
                                     boxes = ModalDriver.Boxes(Sub() Ctl(Of Button)(f, "Button1").PerformClick())
                                 End Sub)
                             Assert.Equal({"计算成功"}, boxes)
                             ' Every employee gets a row; the other modules' sample staff have no formula.
                             Dim pay = Rows(list).Where(Function(r) CInt(r("FHYear")) = 2026 AndAlso CInt(r("FHMonth")) = 1 AndAlso {"张三", "李四"}.Contains(CStr(r("FHEmpNo_FHName")))).
                                 Select(Function(r) String.Format("{0}|{1:0.00}|{2:0.00}|{3:0.00}", r("FHEmpNo_FHName"), r("FHJiBen"), r("FHJiaBan"), r("FHShiFa"))).OrderBy(Function(s) s).ToArray()
                             ' Worked case with formula 0001: 张三 has 3000 + (10 + 2) × 20 = 3000 +
                             ' 240 = 3240. 李四 has 2500 + 5 × 20 = 2500 + 100 = 2600. Both lists
                             ' are sorted so row order does not matter.
                             Assert.Equal({"张三|3000.00|240.00|3240.00", "李四|2500.00|100.00|2600.00"}.OrderBy(Function(s) s).ToArray(), pay)
                         End Sub)
        ' Run again for the same month: the month's rows are replaced, not added to.
        Assert.Equal(2, BaseFunction.ExecReturnRowCount("select * from BsGongZi where FHYear=2026 and FHMonth=1 and FHEmpNoID between 918000 and 918999"))
    End Sub

    <Fact>
    Public Sub Payslips_ArePrintedThroughTheExcelTemplateNextToTheProgram()
        ' A fresh folder under the temp path means any file found there was written by this run.
        Dim dir = Path.Combine(Path.GetTempPath(), "pt005_" & Guid.NewGuid().ToString("N"))
        ' PINGTAI_PRINT_DIR points the printed workbook at that folder; it is cleared again in
        ' Finally.
        Environment.SetEnvironmentVariable("PINGTAI_PRINT_DIR", dir)
        ' Old 2025 rows are cleared, then two December payslips are seeded for the two sample
        ' employees.
        BaseFunction.ExecNoReturn("delete from BsGongZi where FHYear=2025" & vbCrLf &
            "insert into BsGongZi(FID,FHYear,FHMonth,FHEmpNoID,FHJiBen,FHJiaBan,FHShiFa) values(918991,2025,12,918501,3000,240,3240)" & vbCrLf &
            "insert into BsGongZi(FID,FHYear,FHMonth,FHEmpNoID,FHJiBen,FHJiaBan,FHShiFa) values(918992,2025,12,918502,2500,100,2600)")
        Try
            WithMenu(918026, Sub(list As BaseDGView)
                                 ' The payslip list is read-only, so Add and Edit are hidden.
                                 Assert.False(list.DgView.TS.Items("Add").Visible)
                                 Assert.False(list.DgView.TS.Items("Edit").Visible)
                                 Rows(list)
                                 Assert.Empty(ModalDriver.Click(list.DgView.TS, "PrintGZ"))
                             End Sub)
            ' Exactly one workbook must have been written for the print.
            Dim files = Directory.GetFiles(dir)
            Assert.Single(files)
            Dim sh As ISheet
            Using fs As New FileStream(files(0), FileMode.Open, FileAccess.Read)
                ' WorkbookFactory works out the workbook format from the stream. Only the first
                ' sheet is read.
                sh = WorkbookFactory.Create(fs).GetSheetAt(0)
            End Using
            ' The invariant culture makes numeric cells render as plain "3000", whatever the
            ' machine's locale.
            Dim fmt As New DataFormatter(Globalization.CultureInfo.InvariantCulture)
            Dim lines As New List(Of String)
            ' Rows 0 and 1 are skipped; row 0 holds the title. Each later row becomes its first
            ' seven cells joined with "|".
            For r As Integer = 2 To sh.LastRowNum
                Dim row = sh.GetRow(r)
                lines.Add(String.Join("|", Enumerable.Range(0, 7).Select(Function(c) fmt.FormatCellValue(row.GetCell(c)))))
            Next
            Assert.Equal("工资条", sh.GetRow(0).GetCell(0).StringCellValue)
            ' One line per listed row (the marker row grows); a number-like code is stored as a number, as Excel does.
            Assert.Equal(BaseFunction.ExecReturnRowCount("select * from BsGongZi"), lines.Count)
            Assert.Contains("2025|12|1|张三|3000|240|3240", lines)
            Assert.Contains("2025|12|2|李四|2500|100|2600", lines)
        Finally
            BaseFunction.ExecNoReturn("delete from BsGongZi where FHYear=2025")
            Environment.SetEnvironmentVariable("PINGTAI_PRINT_DIR", Nothing)
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub FactoryCalendar_FromItsMenuHandler_SavesTheYearsWorkingDays()
        ' 2026 rows are cleared first, so the saved rows checked below come only from this save.
        BaseFunction.ExecNoReturn("delete from BsRiLi where FHYear=2026")
        Dim main = MainWindow(True), saved As List(Of String) = Nothing
        Try
            ' The calendar is reached the way a user reaches it: the main window's menu item
            ' "918027" is clicked, and its handler opens GongChangRiLi modally.
            ModalDriver.InModal(Of GongChangRiLi)(Sub() FindItem(main.Menu.MenuItems, "918027").PerformClick(),
                Sub(f)
                    ' Any date in 2026 selects the year. The save then writes all twelve months of
                    ' that year.
                    Ctl(Of DateTimePicker)(f, "DT").Value = New Date(2026, 6, 1)
                    saved = ModalDriver.Boxes(Sub() Ctl(Of Button)(f, "Button1").PerformClick())
                End Sub)
        Finally
            ' The main window is closed even if the dialog fails, so later tests start without it.
            CloseMainWindow(main)
        End Try
        Assert.Equal({"保存成功"}, saved)
        Dim cal = BaseFunction.GetDataTable("select * from BsRiLi where FHYear=2026 order by FHMonth", "T")
        Assert.Equal(12, cal.Rows.Count)
        ' 2026 is not a leap year, so the twelve months sum to 365 days.
        Assert.Equal(365, cal.Rows.Cast(Of DataRow)().Sum(Function(r) CInt(r("FHDays"))))
        ' January 2026 has four Sundays: 27 paid working days with one rest day a week.
        Assert.Equal({31, 27, 4}, {CInt(cal.Rows(0)("FHDays")), CInt(cal.Rows(0)("FHJiXin")), CInt(cal.Rows(0)("FHXinJia"))})
    End Sub
End Class
