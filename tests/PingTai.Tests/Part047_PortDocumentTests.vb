Imports Pelbenor.PingTai.SyroDor
Imports NPOI.XSSF.UserModel
Imports WinAppMain

''' <summary>
''' 047 on the SQL Server stand-in: the main screen (022) with ElneRio.MainFormTrans loaded from the
''' BsSystemProfile rows, and the container grid editor 100011 with ElneRio.BaseEditTans loaded from
''' its BsTransaction row (44_projects_receipts_help.sql).
''' </summary>
<Collection("Database")>
Public Class Part047_PortDocumentTests
    Inherits SignedInTests

    ''' <summary>
    ''' Besides the sign-in done by the base constructor, the default filter relation and logic
    ''' lists are loaded into the shared filter dataset before each test.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
        LoadFilterNames()
    End Sub

    <Fact>
    Public Sub MainScreen_DoubleClickOnAnUploadMessageOpensItsReport()
        PelbeNorEnum.g_UserFID = 1
        ' The main screen as frmMain opens it from its menu (here without the MDI frame): menu
        ' data, shown, then INit; it loads its plug-in class when it is shown.
        Dim main = MainWindow(False)
        Dim screen As New CalsaVan.DortaTra.frmMainForm
        Try
            ' The menu dataset is a private field of frmMain, so it is read by reflection from a
            ' main window that was built but not shown. It is handed to the screen before Show and
            ' INit.
            screen.m_ManuDs = CType(GetType(frmMain).GetField("m_ManuDs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(main), DataSet)
            ModalDriver.Watch(Sub() screen.Show())
            ModalDriver.Watch(Sub() screen.INit())
            Dim grid = CType(screen.Controls.Find("DGMSG", True)(0), DataGridView)
            ' First throws if no message row starts with that prefix, so the test fails when no
            ' such message is loaded.
            Dim row = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("FHMsg").Value).StartsWith("新上传装卸预报表"))
            grid.CurrentCell = row.Cells("FHMsg")
            ' OnDoubleClick is protected on Control, so invoking it by reflection raises the
            ' grid's DoubleClick event on the cell made current just above.
            Dim raise = GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ModalDriver.Watch(Sub() raise.Invoke(grid, {EventArgs.Empty}))
            ' Single requires exactly one BaseDGView to be open, which is the form the
            ' double-click opened.
            Dim report = Application.OpenForms.OfType(Of BaseDGView)().Single()
            Assert.Equal(1010051, report.m_TempID)
            report.Close()
        Finally
            ' Closing in Finally leaves no forms open for later tests, even when an assertion
            ' fails.
            screen.Close()
            CloseMainWindow(main)
        End Try
    End Sub

    <Fact>
    Public Sub Containers_ExcelImportLooksUpTheStatusAndWarnsOfKnownNumbers_ThenSaves()
        ' A record numbered HG002 exists before the import, so the import sees it as a known
        ' number. FID 900 keeps it out of the saved-rows query.
        BaseFunction.ExecNoReturn("insert into HuoGui(FID,FHNO) values(900,'HG002')")
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "pt047-" & Guid.NewGuid().ToString("N") & ".xlsx")
        Dim book As New XSSFWorkbook
        Dim sheet = book.CreateSheet("S")
        ' A header row, then three data rows: HG001 is new, HG002 matches the inserted record, and
        ' the last has an empty code.
        Dim lines = {({"识别码", "入库状态"}), ({"HG001", "已入库"}), ({"HG002", "未入库"}), ({"", "已入库"})}
        For i As Integer = 0 To lines.Length - 1
            Dim r = sheet.CreateRow(i)
            r.CreateCell(0).SetCellValue(lines(i)(0)) : r.CreateCell(1).SetCellValue(lines(i)(1))
        Next
        Using s As New IO.FileStream(file, IO.FileMode.Create)
            book.Write(s)
        End Using
        ' Template 100011 with fid 0 opens the editor on a new record, not as a dialog.
        ModalDriver.Watch(Sub() Call New ClsPub().ShowEdit(100011, 0, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        Dim f = Application.OpenForms.OfType(Of BaseDG)().Single(Function(x) x.Name = "BaseEdit100011")
        Try
            ' The message box texts shown while DaoRu is clicked and the file prompt gets the temp
            ' file are collected.
            Dim shown = ModalDriver.Boxes(Sub() ModalDriver.PickFile(file, ModalDriver.Clicking(f.TS, "DaoRu")))
            Assert.Equal({"以下识别码重复，请检查。<HG002>"}, shown)
            Dim rows = f.DG.m_DataTable.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r("FHNO"), r("FHRuStatus"), r("FHRuStatus_FHRuStatusID"), r("FBiller"))).ToArray()
            ' The empty-code row adds no grid row, so two rows remain, each with its status ID
            ' filled in and Admin as biller.
            Assert.Equal({"HG001|01|919523|Admin", "HG002|02|919524|Admin"}, rows)
            Click(f.TS, "Save")
            Dim saved = BaseFunction.GetDataTable("select FHNO,FHRuStatusID,FHXiuRen,FHXiuDate from HuoGui where FID<>900 order by FHNO", "T").Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
            Dim today = Now.ToString("yyyy-MM-dd")
            Assert.Equal({"HG001|919523|Admin|" & today, "HG002|919524|Admin|" & today}, saved)
        Finally
            ModalDriver.Boxes(Sub() f.Close())
            IO.File.Delete(file)
            ' All HuoGui rows are removed and the HuoGui counter in BsMaxID is reset, so later
            ' tests start from the same IDs.
            BaseFunction.ExecNoReturn("delete from HuoGui update BsMaxID set FID=0 where FTable='HuoGui'")
        End Try
    End Sub
End Class
