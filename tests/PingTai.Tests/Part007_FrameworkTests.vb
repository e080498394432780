Imports System.IO
Imports NPOI.XSSF.UserModel
Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 007, the form framework: Excel import into a grid's dataset, the base-item matrix of a bill's
''' lines, and the event-function rows of a template read from the database.
''' </summary>
Public Class Part007_FrameworkTests

    ''' <summary>
    ''' Describes one import column. HeadText is the sheet title to match, MapName the dataset
    ''' column to fill, and DValue is left empty.
    ''' </summary>
    Private Shared Function Field(headText As String, mapName As String) As Hashtable
        Dim h As New Hashtable
        h("HeadText") = headText
        h("MapName") = mapName
        h("DValue") = ""
        Return h
    End Function

    <Fact>
    Public Sub ImportFromExcel_MapsTitlesToFieldsAndSkipsEmptyRows()
        ' A fresh GUID in the name keeps parallel or repeated runs from sharing a file.
        Dim file As String = Path.Combine(Path.GetTempPath(), "pt007-" & Guid.NewGuid().ToString("N") & ".xlsx")
        Dim book As New XSSFWorkbook
        Dim sheet = book.CreateSheet("S")
        ' The titles are in a different order from importCol, and 备注 has no matching field. This
        ' tests matching by title, not by position.
        Dim r0 = sheet.CreateRow(0)
        r0.CreateCell(0).SetCellValue("数量")
        r0.CreateCell(1).SetCellValue("备注")
        r0.CreateCell(2).SetCellValue("编号")
        Dim r1 = sheet.CreateRow(1)
        r1.CreateCell(0).SetCellValue(3.5)
        r1.CreateCell(1).SetCellValue("x")
        r1.CreateCell(2).SetCellValue("A01")
        ' Row 2 has no cells and row 3 has only 编号. Two imported rows are expected, so the empty
        ' row is skipped while the partial row is kept.
        sheet.CreateRow(2)
        Dim r3 = sheet.CreateRow(3)
        r3.CreateCell(2).SetCellValue("A02")
        ' The Using closes the stream so the file is complete before the import opens it.
        Using s As New FileStream(file, FileMode.Create)
            book.Write(s)
        End Using
        Dim importCol As New Collection
        importCol.Add(Field("编号", "FENo"))
        importCol.Add(Field("数量", "FEQty"))
        Dim ds As New DataSet
        Dim dt = ds.Tables.Add("DefaultTable")
        dt.Columns.Add("FENo", GetType(String))
        dt.Columns.Add("FEQty", GetType(Decimal))
        Try
            ' The assertions read the returned dataset, not ds.
            Dim result = New ImportFromExcel().ImportFromExcel(importCol, ds, file)
            Assert.Equal(2, result.Tables(0).Rows.Count)
            Assert.Equal("A01", result.Tables(0).Rows(0)("FENo"))
            Assert.Equal(3.5D, result.Tables(0).Rows(0)("FEQty"))
            Assert.Equal("A02", result.Tables(0).Rows(1)("FENo"))
            ' Row 3 has no 数量 cell, so its FEQty stays DBNull instead of becoming 0.
            Assert.True(IsDBNull(result.Tables(0).Rows(1)("FEQty")))
        Finally
            ' The temp file is removed even when an assertion fails.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub BaseItemLines_OneGridRowPerLineWithAQuantityColumnPerItem()
        Dim ds As New DataSet
        Dim dt = ds.Tables.Add("DefaultTable")
        dt.Columns.Add("FEID", GetType(Integer))
        dt.Columns.Add("FERow", GetType(Integer))
        dt.Columns.Add("FEItem", GetType(String))
        dt.Columns.Add("FESizeID", GetType(Integer))
        dt.Columns.Add("FEQty", GetType(Decimal))
        dt.Rows.Add(7, 1, "shirt", 11, 3D)
        dt.Rows.Add(7, 1, "shirt", 12, 5D)
        dt.Rows.Add(7, 2, "coat", 11, 2D)
        ' Three input rows become two grid rows, one per line. Each FESizeID value gets a column
        ' named with that value, e.g. 11 becomes "FESizeID_11", which holds that size's FEQty.
        Dim grid = ModPub.FillDataSQLFHHeadTextFromBaseItem(ds, "FESizeID").Tables(0)
        Assert.Equal(2, grid.Rows.Count)
        Assert.Equal("shirt", grid.Rows(0)("FEItem"))
        Assert.Equal(3D, grid.Rows(0)("FESizeID_11"))
        Assert.Equal(5D, grid.Rows(0)("FESizeID_12"))
        Assert.Equal(2D, grid.Rows(1)("FESizeID_11"))
        Assert.True(IsDBNull(grid.Rows(1)("FESizeID_12")))
    End Sub
End Class

''' <summary>
''' Unlike the other classes with database tests, this one does not inherit SignedInTests.
''' </summary>
<Collection("Database")>
Public Class Part007_EventFunctionTests
    Private ReadOnly m_Db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        m_Db = db
    End Sub

    <Fact>
    Public Sub GetEventDatable_NamesEachRowsFunctionAndEventInOrder()
        ' The exec rows go in with FHIndex 2 before FHIndex 1, yet row 0 of the result is the
        ' FHIndex 1 row, so results come back in FHIndex order. 9702 carries its event name only
        ' in FNo and 9703 only in FHFuncName; both are expected as FHEventName.
        BaseFunction.ExecNoReturn("delete from PTBaseFunction where FID in (9701,9702,9703)" & vbCrLf &
            "delete from PTBaseFunctionExec where FHTempID=9700" & vbCrLf &
            "insert into PTBaseFunction(FID,FNo,FName,FHFuncName) values(9701,'F01','取单号','SetFNo')" & vbCrLf &
            "insert into PTBaseFunction(FID,FNo,FName,FHFuncName) values(9702,'AEvButtonClick','按钮','')" & vbCrLf &
            "insert into PTBaseFunction(FID,FNo,FName,FHFuncName) values(9703,'E02','保存后','AEvSaveEnd')" & vbCrLf &
            "insert into PTBaseFunctionExec(FID,FHTempID,FHFuncNoID,FHEventNoID,FHCanShu3,FHIndex) values(9711,9700,9701,9703,'select 1',2)" & vbCrLf &
            "insert into PTBaseFunctionExec(FID,FHTempID,FHFuncNoID,FHEventNoID,FHIndex) values(9712,9700,9701,9702,1)")
        Dim dt = ModPub.GetEventDatable(9700)
        ' Only the two exec rows of template 9700 come back.
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("AEvButtonClick", dt.Rows(0)("FHEventName"))
        Assert.Equal("SetFNo", dt.Rows(0)("FHFunctionName"))
        Assert.Equal("AEvSaveEnd", dt.Rows(1)("FHEventName"))
        Assert.Equal("select 1", dt.Rows(1)("FHCanShu3"))
    End Sub

    <Fact>
    Public Sub ListFromClsPub_RefreshShowsTheTablesRecords()
        ' The fields are copied from template 1114, so this list shows the same columns as that
        ' template over BsLog.
        BaseFunction.ExecNoReturn("delete from BsTransaction where FID=9750" & vbCrLf & "delete from BsTemplate where FType=9750" & vbCrLf &
            "insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable) values(9750,'9750',-2,1,'日志','日志9750','BsLog')" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) select 9750,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave from BsTemplate where FType=1114" & vbCrLf &
            "delete from BsLog where FID in (9751,9752)" & vbCrLf &
            "insert into BsLog(FID,FUserName,FText) values(9751,'a','one')" & vbCrLf & "insert into BsLog(FID,FUserName,FText) values(9752,'b','two')")
        ' The count covers the whole of BsLog, including rows other tests wrote, because the list
        ' is expected to show every row.
        Dim expected As Integer = CInt(BaseFunction.ExecReturnName("select count(*) n from BsLog", "n"))
        Dim f = CType(New ClsPub().ShowFromNoRightCheck(Nothing, False, "L9750", 9750), BaseDGView)
        Try
            f.DgView.Reflash()
            Assert.Equal(expected, f.DgView.m_Ds.Tables(0).Rows.Count)
            ' The title is the form name, six spaces, then the record count. With 40 log rows it
            ' reads "日志9750      共查到40条记录".
            Assert.Equal("日志9750      共查到" & expected & "条记录", f.Text)
        Finally
            f.Close()
        End Try
    End Sub
End Class

<Collection("Database")>
Public Class Part007_CardPrintTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        ' Passes a user name and an empty string to the base constructor, unlike the other
        ' classes, which rely on its parameterless form.
        MyBase.New("管理员", "")
    End Sub

    ' The Word template name in a program folder of its own; prints land in its print folder.
    Private Shared Function WordTemplate(name As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "pt007c-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        PelbeNorEnum.g_AppPath = dir
        ' Prints are directed to a "print" folder inside the same temp folder, so the count below
        ' sees only this test's output.
        Environment.SetEnvironmentVariable("PINGTAI_PRINT_DIR", Path.Combine(dir, "print"))
        Dim doc As New NPOI.XWPF.UserModel.XWPFDocument
        ' The template has one paragraph holding the placeholder text #编号#.
        doc.CreateParagraph().CreateRun().SetText("#编号#")
        Using fs As New FileStream(Path.Combine(dir, name), FileMode.Create)
            doc.Write(fs)
        End Using
        ' Returns the folder, not the template's file path.
        Return dir
    End Function

    ' 预览, then 打印 on the form, which is closed after: the preview and then the print land in dir's print folder.
    Private Shared Sub PreviewThenPrint(f As Form, ts As ToolStrip, dir As String)
        Try
            Assert.Empty(Click(ts, "PrintPreView"))
            Assert.Empty(Click(ts, "Print"))
        Finally
            f.Close()
        End Try
        ' Files are sorted by full path. Exactly two must exist, and the second must not carry
        ' "_preview", so a real print followed the preview.
        Dim pages = Directory.GetFiles(Path.Combine(dir, "print")).OrderBy(Function(x) x).ToArray()
        Assert.Equal(2, pages.Length)
        Assert.DoesNotContain("_preview", pages(1))
    End Sub

    <Fact>
    Public Sub Card_PrintAfterAPreviewWithAWordTemplate_PrintsIt()
        ' DefineForm returns the new form's id. The callback names the Word template in FTaoDa
        ' before the form is saved.
        Dim id As Integer = Part006_DesignerTests.DefineForm("卡片", "货品", "PT7Card", Sub(f) f.SetHeadCtlText("FTaoDa", "PT7Card.docx"))
        ' Record 1 of the defined table is what the card opens on below.
        BaseFunction.ExecNoReturn("insert into PT7Card(FID,FNo,FHName) values(1,'K01','甲')")
        Dim dir = WordTemplate("PT7Card.docx")
        Dim card = OpenEdit(Of BaseText)(id, 1)
        PreviewThenPrint(card, card.TS, dir)
    End Sub

    ' The same in the tab editor (BaseTabToolStrip) a tree form's record opens in.
    <Fact>
    Public Sub TabEditor_PrintAfterAPreviewWithAWordTemplate_PrintsIt()
        BaseFunction.ExecNoReturn("if object_id('PT7Tab') is null create table PT7Tab(FID int primary key, FNo varchar(50), FHName varchar(50))" & vbCrLf &
            "delete from PT7Tab" & vbCrLf & "insert into PT7Tab values(1,'K01','甲')")
        ' FID gets ColType 7 here, unlike the ColType 1 used for it elsewhere.
        Part007_FormTests.Template(9795, -1, "PT7Tab", "", {"0|FID|内码|7", "0|FNo|编号|1", "0|FHName|名称|1"})
        ' 编辑方式 other than 0, -140 and -141: the record opens in the tab editor.
        BaseFunction.ExecNoReturn("update BsTransaction set FHBillTypeID=1,FTaoDa='PT7Tab.docx' where FID=9795")
        Dim dir = WordTemplate("PT7Tab.docx")
        ' Record 1 opens in the tab editor, whose toolbar drives the same preview-then-print
        ' check.
        Dim t = OpenEdit(Of BaseTabToolStrip)(9795, 1)
        PreviewThenPrint(t, t.TS, dir)
    End Sub
End Class
