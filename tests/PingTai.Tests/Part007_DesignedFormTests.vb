Imports System.IO
Imports NPOI.SS.UserModel
Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' Forms made in the designer (-103 and the field editor) used as the program opens them, over the
''' SQL Server stand-in: a list's filter, settings (042) and quick find; its print, preview and
''' export through the Excel stand-in, the written files read back; a second bill after 新增 numbers its
''' lines from 1.
''' </summary>
<Collection("Database")>
Public Class Part007_DesignedFormTests
    Inherits SignedInTests
    ''' <summary>
    ''' Filter names captured when the test starts. Dispose writes them back into
    ''' PelbeNorEnum.g_FilterDS_LuoJi, so a test that changes that shared global leaves it as it
    ''' found it.
    ''' </summary>
    Private ReadOnly m_LuoJi As DataSet
    ''' <summary>
    ''' A folder for this test instance only. Its name is the temp path plus a 32-digit GUID, so
    ''' runs never share files. Dispose deletes it with everything written into it.
    ''' </summary>
    Private ReadOnly m_Dir As String

    Public Sub New(db As DatabaseFixture)
        ' Signs in as 管理员. The audit test later expects FHChecker1 to hold this same name.
        MyBase.New("管理员", "")
        m_LuoJi = LoadFilterNames()
        ' A program folder of its own for the settings files; prints land in its print folder.
        m_Dir = Path.Combine(Path.GetTempPath(), "pt007d-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Dir)
        ' This runs before GoodsList repoints g_AppPath at m_Dir, so book1.xls is still read from
        ' the real program folder and copied into the new one.
        File.Copy(Path.Combine(PelbeNorEnum.g_AppPath, "book1.xls"), Path.Combine(m_Dir, "book1.xls"))
        ' The print tests read their output back from m_Dir\print: the two files of the list test
        ' and the single file of the bill test.
        Environment.SetEnvironmentVariable("PINGTAI_PRINT_DIR", Path.Combine(m_Dir, "print"))
    End Sub

    Public Overrides Sub Dispose()
        ' Restored before the folder is deleted, so the global is reset even if the delete throws.
        PelbeNorEnum.g_FilterDS_LuoJi = m_LuoJi
        Directory.Delete(m_Dir, True)
        MyBase.Dispose()
    End Sub

    ' A card form (list + card) defined in the designer with a number field, and three goods.
    Private Function GoodsList(table As String) As BaseDGView
        ' DefineForm returns the template id, which is used for the number field, OpenForm and the
        ' table's rows.
        Dim id As Integer = Part006_DesignerTests.DefineForm("卡片", "货品", table)
        Part006_DesignerTests.AddNumberField(id, 0, "数量", "FHQty")
        ' Three goods with quantities 3, 5 and 7. The filter, find, print and export checks look
        ' for G2/乙/5 and G3/丙/7.
        BaseFunction.ExecNoReturn("insert into " & table & "(FID,FNo,FHName,FHQty) values(1,'G1','甲',3) insert into " & table & "(FID,FNo,FHName,FHQty) values(2,'G2','乙',5)" &
                                  " insert into " & table & "(FID,FNo,FHName,FHQty) values(3,'G3','丙',7)")
        ' Set before the list opens, so the settings files it writes go under m_Dir rather than
        ' the real program folder.
        PelbeNorEnum.g_AppPath = m_Dir
        Dim list = OpenForm(Of BaseDGView)(id)
        ' Refresh loads the three rows. An empty result means no message box was shown.
        Assert.Empty(Click(list.DgView.TS, "Reflesh"))
        Return list
    End Function

    Private Shared Function FNos(list As BaseDGView) As String()
        ' The numbers are sorted, so the checks compare sets and ignore the grid's row order.
        Return list.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FNo"))).OrderBy(Function(x) x).ToArray()
    End Function

    <Fact>
    Public Sub List_FilterAndTheQuickFindSetInItsSettings()
        Dim list = GoodsList("PT7Find")
        Try
            Assert.Equal({"G1", "G2", "G3"}, FNos(list))
            Part007_FormTests.FilterBy(list, "名称", "FHName", 1, "乙")
            ' FilterBy on 名称 with relation 1 and value 乙 leaves only G2.
            Assert.Equal({"G2"}, FNos(list))
            ' 设置: 数量 hidden, quick find on 名称.
            Assert.Empty(ModalDriver.RunModal(Of FormConfig.FrmSetUp, List(Of String))(
                Sub(f)
                    ' Each item of lvHead is a column. Unchecking 数量 is what hides FHQty, as
                    ' checked below.
                    Dim columns = CType(f.Controls.Find("lvHead", True)(0), ListView).Items.Cast(Of ListViewItem)
                    columns.Single(Function(c) c.Text = "数量").Checked = False
                    CType(f.Controls.Find("CheckBox1", True)(0), CheckBox).Checked = True
                    Dim field = CType(f.Controls.Find("CoboQuitFind", True)(0), ComboBox)
                    ' Items are matched by their display text through GetItemText. If no item
                    ' shows 名称, FindIndex gives -1 and nothing is selected.
                    field.SelectedIndex = field.Items.Cast(Of Object).ToList().FindIndex(Function(o) field.GetItemText(o) = "名称")
                    ' Button3 ends the dialog. RunModal runs the first lambda on the dialog once
                    ' the Setup click opens it, and returns the boxes shown, which must be none.
                    CType(f.Controls.Find("Button3", True)(0), Button).PerformClick()
                End Sub,
                Function() Click(list.DgView.TS, "Setup")))
            Assert.False(list.DgView.DG.Columns("FHQty").Visible)
            Dim find = CType(list.DgView.TS.Items("QuitFindItem"), ToolStripTextBox)
            Assert.True(find.Visible)
            Assert.Equal("名称", list.DgView.TS.Items("QuitFindText").Text)
            find.Text = "丙"
            ' OnKeyDown is protected, so Enter is delivered by reflection. Boxes collects any
            ' message boxes shown while it runs.
            Assert.Empty(ModalDriver.Boxes(Sub() GetType(ToolStripTextBox).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(find, {New KeyEventArgs(Keys.Enter)})))
            ' Only G3 remains, so the find on 丙 is not combined with the earlier 乙 filter.
            Assert.Equal({"G3"}, FNos(list))
        Finally
            list.Close()
        End Try
    End Sub

    <Fact>
    Public Sub List_FilterWithTheLogicCellLeftAsTheDialogOpensIt()
        Dim list = GoodsList("PT7Logic")
        Try
            ModalDriver.RunModal(Of Filter)(
                Sub(dlg)
                    Dim grid = CType(dlg.Controls.Find("DG", True)(0), DataGridEdit.GalriFen)
                    ' This precondition makes the test the case it names: the dialog opens with
                    ' its current cell on the logic column FLuoJi.
                    Assert.Equal("FLuoJi", grid.Columns(grid.CurrentCell.ColumnIndex).Name)
                    ' The user leaves the logic cell the dialog opens on, then fills field, relation and value.
                    grid.CurrentCell = grid.Rows(0).Cells("FValue")
                    ' Field, name and type go in as cell text, the way a user types them. The
                    ' relation at 248 is set directly as a cell value.
                    grid.SetGridCellText(0, "HeadText", "名称")
                    grid.SetGridCellText(0, "MapName", "FHName")
                    grid.SetGridCellText(0, "ColType", "1")
                    grid.Rows(0).Cells("FRe").Value = "等于"
                    grid.SetGridCellText(0, "FValue", "乙")
                    ' PackageData turns the grid into the filter that the list then applies,
                    ' leaving G2.
                    dlg.PackageData()
                End Sub,
                Sub() Click(list.DgView.TS, "Filter"))
            Assert.Equal({"G2"}, FNos(list))
        Finally
            list.Close()
        End Try
    End Sub

    Private Shared Function Cells(file As String) As String()
        Using fs As New FileStream(file, FileMode.Open, FileAccess.Read)
            Dim sh = WorkbookFactory.Create(fs).GetSheetAt(0)
            Dim fmt As New DataFormatter(Globalization.CultureInfo.InvariantCulture)
            ' Gives one string per row up to LastRowNum, which is zero-based, hence +1. A missing
            ' row gives "". Present cells are joined with "|" and blank cells are skipped. For
            ' example, a template row with 螺丝 and 3 reads "螺丝|3". The invariant culture keeps
            ' numbers such as 5 free of local formatting.
            Return Enumerable.Range(0, sh.LastRowNum + 1).Select(Function(r) If(sh.GetRow(r) Is Nothing, "", String.Join("|", sh.GetRow(r).Cells.Select(Function(c) fmt.FormatCellValue(c))))).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub List_PrintPreviewAndExportWriteTheRows()
        Dim list = GoodsList("PT7Print")
        Try
            Assert.Empty(Click(list.DgView.TS, "Print"))
            Assert.Empty(Click(list.DgView.TS, "PrintPreView"))
            ' Sorted by name, the print comes first and the preview second, as the _preview.xls
            ' check expects.
            Dim pages = Directory.GetFiles(Path.Combine(m_Dir, "print")).OrderBy(Function(x) x).ToArray()
            Assert.Equal(2, pages.Length)
            Assert.EndsWith("_preview.xls", pages(1))
            For Each page In pages
                Dim rows = Cells(page)
                Assert.Contains("编号", rows(0))
                Assert.Contains("数量", rows(0))
                ' Four non-empty rows: one header row and the three goods.
                Assert.Equal(4, rows.Count(Function(r) r <> ""))
                Assert.Contains(rows, Function(r) r.Contains("G2") AndAlso r.Contains("乙") AndAlso r.Contains("5"))
            Next
            Dim target = Path.Combine(m_Dir, "goods.xls")
            ' PickFile answers the save dialog that Export opens with target.
            ModalDriver.PickFile(target, Sub() Assert.Empty(Click(list.DgView.TS, "Export")))
            Dim exported = Cells(target)
            Assert.Contains("编号", exported(0))
            Assert.Contains(exported, Function(r) r.Contains("G3") AndAlso r.Contains("丙") AndAlso r.Contains("7"))
        Finally
            list.Close()
        End Try
    End Sub

    ' A reserved approval field (保留字段 审核人一/二, the column name fixed by the editor).
    Friend Shared Sub AddChecker(id As Integer, kind As String)
        ' The map name is empty because the editor fixes the column for a reserved kind. prepare
        ' picks the kind by its text in ComboFieldType.
        Part006_DesignerTests.AddField(id, 0, kind, "", 0,
            Sub(f)
                Dim reserved = CType(f.Controls.Find("ComboFieldType", True)(0), ComboBox)
                reserved.SelectedIndex = reserved.Items.IndexOf(kind)
            End Sub)
    End Sub

    ' A bill defined in the designer: head field 审核人一 (its status comes with it), lines 品名 and 数量.
    Friend Shared Function DesignedBill(table As String, Optional more As Action(Of BaseText) = Nothing) As Integer
        ' more acts on the designer's form. The print test uses it to set the template name
        ' FTaoDa.
        Dim id As Integer = Part006_DesignerTests.DefineForm("单据", "出库", table, more)
        AddChecker(id, "审核人一")
        Part006_DesignerTests.AddField(id, 1, "品名", "FEPm", 0)
        Part006_DesignerTests.AddNumberField(id, 1, "数量", "FEQty")
        Return id
    End Function

    ' The bill's list as its menu opens it; work runs in the bill that its 新增 opens.
    Friend Shared Sub InNewBill(id As Integer, work As Action(Of BaseTextDG))
        Dim list = OpenForm(Of BaseDGView)(id)
        Try
            ' work runs inside the bill that Add opens modally. The list is closed in Finally even
            ' if work fails.
            Assert.Empty(ModalDriver.RunModal(Of BaseTextDG, List(Of String))(work, Function() Click(list.DgView.TS, "Add")))
        Finally
            list.Close()
        End Try
    End Sub

    ' One line typed into a new bill, saved.
    Friend Shared Sub SaveOneLine(bill As BaseTextDG, fno As String, item As String, qty As Integer)
        bill.SetHeadCtlText("FNo", fno)
        Part040_EventFunctionTests.TypeIntoCell(bill.DG, 0, "FEPm", item)
        Part040_EventFunctionTests.TypeIntoCell(bill.DG, 0, "FEQty", qty.ToString)
        ' The bill needs a number and one line before Save reports 保存成功.
        Assert.Equal({"保存成功"}, Click(bill.TS, "Save"))
    End Sub

    <Fact>
    Public Sub Bill_FromAListWithButtonsOfItsOwn_HasItsButtons_AndImportsLinesFromATextFile()
        Dim id As Integer = DesignedBill("PT7Imp")
        Part007_FormTests.Buttons(id, 1, "Add,Reflesh,Exits")
        Part007_FormTests.Buttons(id, 2, "Save,DaoRuText,Exits")
        Part040_EventFunctionTests.EventRow(id, "ImportsFromTextFile", "AEvButtonClick", "DaoRuText", "", "FEPm,FEQty", "select a.FEPm,a.FEQty from #Temp a order by a.FEQty")
        Dim file As String = Path.Combine(m_Dir, "lines.txt")
        IO.File.WriteAllText(file, "螺母,6;螺丝,4")
        InNewBill(id, Sub(bill)
                          Assert.Equal({"Save", "DaoRuText", "Exits"}, bill.TS.Items.Cast(Of ToolStripItem).Where(Function(b) b.Available).Select(Function(b) b.Name).ToArray())
                          ModalDriver.PickFile(file, Sub() Click(bill.TS, "DaoRuText"))
                          ' The user then goes to the second line.
                          ModalDriver.Watch(Sub() bill.DG.CurrentCell = bill.DG.Rows(1).Cells("FEPm"))
                          ' CDec makes the quantity read as 4 or 6 whatever type the cell holds.
                          Assert.Equal({"螺丝|4", "螺母|6"}, bill.DG.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells("FEPm").Value & "|" & CDec(r.Cells("FEQty").Value)).ToArray())
                      End Sub)
    End Sub

    <Fact>
    Public Sub Bill_SecondOneMadeAfterAdd_NumbersItsFirstLine1()
        Dim id As Integer = DesignedBill("PT7Two")
        InNewBill(id, Sub(bill)
                          SaveOneLine(bill, "N1", "螺母", 2)
                          Assert.Empty(Click(bill.TS, "Add"))
                          SaveOneLine(bill, "N2", "螺丝", 3)
                      End Sub)
        ' The entry table is the head table's name plus "Entry". Both bills have FEIndex 1, so the
        ' second bill does not continue the first one's numbering.
        Assert.Equal({"N1|1", "N2|1"}, BaseFunction.GetDataSet("select h.FNo,e.FEIndex from PT7Two h,PT7TwoEntry e where e.FEID=h.FID order by h.FNo").Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub Bill_EventFunctionOnALineField_AuditUnauditAndPrintWithItsTemplate()
        Dim id As Integer = DesignedBill("PT7Out", Sub(f) f.SetHeadCtlText("FTaoDa", "PT7Out.xls"))
        ' The print template in the program's folder (where 040's functions load from too): the bill
        ' number, then one line of the lines.
        Dim template = Path.Combine(PelbeNorEnum.g_AppPath, "PrintFileTemplate", "PT7Out.xls")
        Directory.CreateDirectory(Path.GetDirectoryName(template))
        Dim book As New NPOI.HSSF.UserModel.HSSFWorkbook
        Dim sheet = book.CreateSheet("Sheet1")
        sheet.CreateRow(0).CreateCell(0).SetCellValue("#编号#")
        sheet.CreateRow(2).CreateCell(0).SetCellValue("#品名#")
        sheet.GetRow(2).CreateCell(1).SetCellValue("#数量#")
        Using fs As New FileStream(template, FileMode.Create)
            book.Write(fs)
        End Using
        ' An event function on the line field 品名: the quantity comes from the stock of the item typed.
        BaseFunction.ExecNoReturn("create table PT7Stock(FName varchar(50), FQty int) insert into PT7Stock values('螺丝',3)")
        Part040_EventFunctionTests.EventRow(id, "FillRowDataBySQL", "AEvDGCellValidatedEnd", "FEPm", "FEPm", "FEQty", "select FQty FEQty from PT7Stock where FName='#FEPm#'")
        ' Reads FHStatusID and FHChecker1 of the bill's only row as strings.
        Dim status = Function() BaseFunction.GetDataSet("select FHStatusID,FHChecker1 from PT7Out").Tables(0).Rows(0).ItemArray.Select(Function(v) v.ToString).ToArray()
        Try
            InNewBill(id, Sub(bill)
                              bill.SetHeadCtlText("FNo", "CK01")
                              Part040_EventFunctionTests.TypeIntoCell(bill.DG, 0, "FEPm", "螺丝")
                              Assert.Equal(3D, CDec(bill.DG.GetGridCellValue(0, "FEQty")))
                              Assert.Equal({"保存成功"}, Click(bill.TS, "Save"))
                              Assert.Equal({"审核成功"}, Click(bill.TS, "Check"))
                              ' After 审核 the status is 51 with the signed-in name as checker.
                              ' After 反审核 it is 50 and the checker is empty.
                              Assert.Equal({"51", "管理员"}, status())
                              Assert.Equal({"反审核成功"}, Click(bill.TS, "UnCheck"))
                              Assert.Equal({"50", ""}, status())
                              Assert.Empty(Click(bill.TS, "Print"))
                          End Sub)
        Finally
            File.Delete(template)
        End Try
        ' Single requires that the bill's print wrote exactly one file. Its row 0 holds the number
        ' and its row 2 holds the line.
        Dim page = Cells(Directory.GetFiles(Path.Combine(m_Dir, "print")).Single())
        Assert.Equal("CK01", page(0))
        Assert.Equal("螺丝|3", page(2))
    End Sub
End Class
