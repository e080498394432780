Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 007 forms opened as the program opens them (ClsPub.ShowFrom / ShowEdit) on template rows each
''' test writes, against the SQL Server stand-in: what a user enters reaches the table and comes back.
''' </summary>
<Collection("Database")>
Partial Public Class Part007_FormTests
    Inherits SignedInTests

    ''' <summary>
    ''' The fixture parameter is taken only so the shared DatabaseFixture of the "Database"
    ''' collection is injected; the body keeps no reference to it.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
    End Sub

    ' A template: its BsTransaction row and one BsTemplate row per "page|MapName|HeadText|ColType".
    Friend Shared Sub Template(id As Integer, fType As Integer, head As String, entry As String, fields As String())
        ' The deletes come first in the same batch, so rerunning a test on the same id replaces
        ' the template rather than adding to it. The form name is "F" plus the id, and FParentID
        ' is fixed at 1.
        Dim sql As String = "delete from BsTransaction where FID=" & id & vbCrLf & "delete from BsTemplate where FType=" & id & vbCrLf &
            "insert into BsTransaction(FID,FNo,FType,FParentID,FFormName,FHeadTable,FEntryTable) values(" & id & ",'" & id & "'," & fType & ",1,'F" & id & "','" & head & "','" & entry & "')"
        ' FIndex is the position in the fields array, so the order of the array is the order of
        ' the template's fields.
        For i As Integer = 0 To fields.Length - 1
            ' Each entry needs at least four parts. A shorter one makes p(3) throw before anything
            ' is sent to the database.
            Dim p = fields(i).Split("|"c)
            ' Controls stack 30 units apart from a top of 5: field 0 at 5, field 1 at 35, field 2
            ' at 65. Page and ColType go in unquoted, so they must be numeric text.
            sql &= vbCrLf & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,CtlTop,CtlLeft,CtlWidth,CtlHeight) values(" &
                id & "," & p(0) & "," & i & ",'" & p(1) & "','" & p(2) & "'," & p(3) & "," & (i * 30 + 5) & ",80,120,21)"
        Next
        ' Every delete and insert runs as one batch in a single call.
        BaseFunction.ExecNoReturn(sql)
    End Sub

    ' Toolbar rows of a template: FHInQuery 1 for the list, 2 for the editor.
    Friend Shared Sub Buttons(id As Integer, inQuery As Integer, keys As String)
        ' Only the rows of this template and this FHInQuery are cleared, so the list and editor
        ' toolbars of one template can be seeded independently.
        Dim sql As String = "delete from bsbutton where FHType=" & id & " and FHInQuery=" & inQuery
        ' Keys are split on commas without trimming, so "Add, Save" would store " Save" with its
        ' leading space.
        Dim k = keys.Split(","c)
        For i As Integer = 0 To k.Length - 1
            ' FID is id*100 + inQuery*10 + index. For template 9760, editor (2), third key, that
            ' is 976000+20+2 = 976022. An index of 10 or more runs into the next FHInQuery's ids.
            ' The key is stored both as FHKey and FHName.
            sql &= vbCrLf & "insert into bsbutton(FID,FHType,FHIndex,FHKey,FHName,FHInQuery) values(" & (id * 100 + inQuery * 10 + i) & "," & id & "," & i & ",'" & k(i) & "','" & k(i) & "'," & inQuery & ")"
        Next
        BaseFunction.ExecNoReturn(sql)
    End Sub

    <Fact>
    Public Sub Card_NewRecordIsSavedAndShownWhenReopened()
        ' The table is created once and emptied on each run, so the lookup by FNo later finds only
        ' this test's row.
        BaseFunction.ExecNoReturn("if object_id('T7Card') is null create table T7Card(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf & "delete from T7Card")
        Template(9760, -6, "T7Card", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FName|名称|1"})
        Buttons(9760, 2, "Add,Save,Delete,Exits")
        ' Record id 0 opens the editor on a new record. fid is declared outside the Try so it
        ' survives for the reopening below.
        Dim f = OpenEdit(Of BaseText)(9760, 0), fid As Integer
        Try
            Assert.True(f.m_IsNewRecord)
            f.SetHeadCtlText("FNo", "C01")
            f.SetHeadCtlText("FName", "卡片")
            ' Save must yield exactly the one save-success text and nothing else.
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            ' The value is read from the table, not the form, so this proves the entry reached the
            ' database.
            Assert.Equal("卡片", BaseFunction.ExecReturnName("select FName from T7Card where FNo='C01'", "FName"))
            ' After the save, the form holds the new record's nonzero FID and has left new-record
            ' mode.
            fid = f.m_FID
            Assert.NotEqual(0, fid)
            Assert.False(f.m_IsNewRecord)
            ' Add produces nothing and clears the head fields, which FName reading back empty
            ' shows.
            Assert.Empty(Click(f.TS, "Add"))
            Assert.Equal("", f.GetHeadText("FName"))
        Finally
            ' Closing in Finally keeps a failed assertion from leaving the form open for later
            ' tests.
            f.Close()
        End Try
        ' Opened again on the saved record, the card shows what was entered.
        f = OpenEdit(Of BaseText)(9760, fid)
        Try
            Assert.False(f.m_IsNewRecord)
            Assert.Equal("C01", f.GetHeadText("FNo"))
            Assert.Equal("卡片", f.GetHeadText("FName"))
        Finally
            f.Close()
        End Try
    End Sub
    <Fact>
    Public Sub Bill_HeadAndLinesAreSavedAndReadBack()
        BaseFunction.ExecNoReturn("if object_id('T7Bill') is null create table T7Bill(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf &
            "if object_id('T7BillE') is null create table T7BillE(FEID int, FEIndex int, FEName varchar(50), FEQty decimal(18,2))" & vbCrLf & "delete from T7Bill delete from T7BillE")
        ' Page 0 fields belong to the head table T7Bill. The page 1 fields are the columns the
        ' test then finds in the grid. Only FEQty has ColType 2.
        Template(9770, -4, "T7Bill", "T7BillE", {"0|FID|内码|1", "0|FNo|单号|1", "0|FName|客户|1", "1|FEID|单据|1", "1|FEIndex|行|1", "1|FEName|品名|1", "1|FEQty|数量|2"})
        Buttons(9770, 2, "Add,Save,Delete,Exits")
        Dim f = OpenEdit(Of BaseTextDG)(9770, 0), fid As Integer
        Try
            Assert.True(f.m_IsNewRecord)
            f.SetHeadCtlText("FNo", "B01")
            f.SetHeadCtlText("FName", "客户甲")
            ' Two lines typed into the grid: the first blank row, then one more.
            f.DG.Rows(0).Cells("FEName").Value = "苹果"
            ' The test relies on the editor opening with one blank grid row already present.
            f.DG.Rows(0).Cells("FEQty").Value = 3
            ' Rows.Add returns the index of the new row, which is used to fetch it.
            Dim r = f.DG.Rows(f.DG.Rows.Add())
            r.Cells("FEName").Value = "梨"
            r.Cells("FEQty").Value = 5
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            fid = f.m_FID
            Assert.NotEqual(0, fid)
            Assert.Equal("客户甲", BaseFunction.ExecReturnName("select FName from T7Bill where FID=" & fid, "FName"))
            ' Two entry rows under FEID = fid show that both lines were linked to the head by its
            ' FID.
            Assert.Equal(2, BaseFunction.ExecReturnRowCount("select * from T7BillE where FEID=" & fid))
        Finally
            f.Close()
        End Try
        f = OpenEdit(Of BaseTextDG)(9770, fid)
        Try
            Assert.False(f.m_IsNewRecord)
            Assert.Equal("B01", f.GetHeadText("FNo"))
            Assert.Equal("苹果", f.DG.Rows(0).Cells("FEName").Value)
            ' Checking the first row's name and the second row's quantity proves line order
            ' survives the round trip. CDec makes the comparison independent of the numeric type
            ' the grid cell holds.
            Assert.Equal(5D, CDec(f.DG.Rows(1).Cells("FEQty").Value))
        Finally
            f.Close()
        End Try
    End Sub
    <Fact>
    Public Sub List_ModuleClassNamedInFTransNameGetsInitAndTheToolbarClicks()
        BaseFunction.ExecNoReturn("if object_id('T7List') is null create table T7List(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf &
            "delete from T7List insert into T7List(FID,FNo,FName) values(1,'L1','甲') insert into T7List(FID,FNo,FName) values(2,'L2','乙')")
        Template(9790, -6, "T7List", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FName|名称|1"})
        ' This points the template at Part007_ListModule in this test assembly, whose Init and
        ' handlers log each call into Calls.
        BaseFunction.ExecNoReturn("update BsTransaction set FTransPos='PingTai.Tests.dll', FTransName='PingTai.Tests.Part007_ListModule' where FID=9790")
        Buttons(9790, 1, "Add,Delete,Reflesh,Exits")
        ' Calls is shared, so it is cleared before the form opens. Otherwise entries from an
        ' earlier run would stay in the expected sequence.
        Part007_ListModule.Calls.Clear()
        Dim f = OpenForm(Of BaseDGView)(9790)
        Try
            ' No saved filter: the list stays empty until the user refreshes it.
            Assert.Null(f.DgView.m_Ds)
            Assert.Empty(Click(f.DgView.TS, "Reflesh"))
            ' The FNo values are sorted before comparing, so the assertion does not depend on the
            ' order the query returns rows.
            Assert.Equal({"L1", "L2"}, f.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FNo"))).OrderBy(Function(x) x).ToArray())
            ' The grid row count equals the data row count, so the list has no blank new row.
            Assert.Equal(2, f.DgView.DG.Rows.Count)
            BaseFunction.ExecNoReturn("insert into T7List(FID,FNo,FName) values(3,'L3','丙')")
            ' A row inserted behind the form shows up only after the next Reflesh, taking the
            ' count from 2 to 3.
            Assert.Empty(Click(f.DgView.TS, "Reflesh"))
            Assert.Equal(3, f.DgView.m_Ds.Tables(0).Rows.Count)
            ' The module cancels Delete: the rows stay.
            Assert.Empty(Click(f.DgView.TS, "Delete"))
            Assert.Equal(3, BaseFunction.ExecReturnRowCount("select * from T7List"))
            ' Init comes before FormLoadEnd, then one entry per click in click order. "Click
            ' Delete" is still logged because the handler records the click before cancelling it.
            Assert.Equal({"Init 9790", "FormLoadEnd", "Click Reflesh", "Click Reflesh", "Click Delete"}, Part007_ListModule.Calls.ToArray())
        Finally
            f.Close()
        End Try
    End Sub

    ' In the list's modal filter dialog the user writes 并且 <headText> <relation> <value> in the first
    ' line (the field picked from its list) and confirms.
    Friend Shared Sub FilterBy(list As BaseDGView, headText As String, mapName As String, colType As Integer, value As String, Optional relation As String = "等于")
        ' RunModal receives the action that fills the dialog and the action that opens it. The
        ' Filter click itself must show nothing.
        ModalDriver.RunModal(Of Filter)(
            Sub(dlg)
                ' Find searches nested controls and takes the first match. The index throws if no
                ' control is named "DG".
                Dim grid = CType(dlg.Controls.Find("DG", True)(0), DataGridEdit.GalriFen)
                ' The logic and relation cells hold the name picked from their lists.
                grid.Rows(0).Cells("FLuoJi").Value = "并且"
                grid.Rows(0).Cells("FRe").Value = relation
                grid.SetGridCellText(0, "HeadText", headText)
                grid.SetGridCellText(0, "FValue", value)
                grid.SetGridCellText(0, "MapName", mapName)
                grid.SetGridCellText(0, "ColType", colType.ToString)
                dlg.PackageData()
            End Sub,
            Sub() Assert.Empty(Click(list.DgView.TS, "Filter")))
    End Sub

    <Fact>
    Public Sub List_FilterDialogConditionLimitsTheRows()
        BaseFunction.ExecNoReturn("if object_id('T7Flt') is null create table T7Flt(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf &
            "delete from T7Flt insert into T7Flt(FID,FNo,FName) values(1,'F1','甲') insert into T7Flt(FID,FNo,FName) values(2,'F2','乙')")
        Template(9820, -6, "T7Flt", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FName|名称|1"})
        ' Only FName is marked as a filter field of this template.
        BaseFunction.ExecNoReturn("update BsTemplate set FIsFilter=1 where FType=9820 and MapName='FName'")
        Buttons(9820, 1, "Filter,Reflesh,Exits")
        ' saved is written back to g_FilterDS_LuoJi in the Finally, so what LoadFilterNames sets
        ' does not carry over into other tests.
        Dim saved = LoadFilterNames()
        ' A program folder of its own: the dialog keeps the user's choices in FilterSetting.ini there.
        PelbeNorEnum.g_AppPath = IO.Path.Combine(IO.Path.GetTempPath(), "pt007-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(PelbeNorEnum.g_AppPath)
        Dim f = OpenForm(Of BaseDGView)(9820)
        Try
            ' FName equal to 乙 matches only the second seeded row, F2.
            FilterBy(f, "名称", "FName", 1, "乙")
            Assert.Equal({"F2"}, f.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FNo"))).ToArray())
        Finally
            f.Close()
            PelbeNorEnum.g_FilterDS_LuoJi = saved
            ' The folder is deleted recursively, together with whatever the dialog wrote there.
            IO.Directory.Delete(PelbeNorEnum.g_AppPath, True)
        End Try
    End Sub

    ' 保存方案 replaces the user's earlier scheme (名称 等于 丙) and keeps the lines as the user joined them:
    ' (名称 等于 甲 或者 名称 等于 乙). Opened again, the list runs the saved scheme and shows both rows.
    <Fact>
    Public Sub List_SavedFilterSchemeKeepsTheOrAndBracketsOfItsLines()
        ' Both profile tables are cleared for template 9830. Then exactly one earlier profile row
        ' is written for the signed-in user. A reopening that still applied it would list O3
        ' instead of O1 and O2.
        BaseFunction.ExecNoReturn("if object_id('T7Or') is null create table T7Or(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf &
            "delete from T7Or insert into T7Or(FID,FNo,FName) values(1,'O1','甲') insert into T7Or(FID,FNo,FName) values(2,'O2','乙') insert into T7Or(FID,FNo,FName) values(3,'O3','丙')" & vbCrLf &
            "delete from YQSFilterProfile where FHTempID=9830 delete from YQSFilterOrderProfile where FHTempID=9830" & vbCrLf &
            "insert into YQSFilterProfile(FHeadText,FHRe,FHValue,FHMapName,FHColType,FHLuoJi,FHUserID,FHTempID,FHType) values('名称','-306','丙','FName',1,' And '," & PelbeNorEnum.g_UserFID & ",9830,0)")
        Template(9830, -6, "T7Or", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FName|名称|1"})
        Buttons(9830, 1, "Filter,Reflesh,Exits")
        Dim saved = LoadFilterNames()
        PelbeNorEnum.g_AppPath = IO.Path.Combine(IO.Path.GetTempPath(), "pt007-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(PelbeNorEnum.g_AppPath)
        Dim f = OpenForm(Of BaseDGView)(9830)
        Try
            ModalDriver.RunModal(Of Filter)(
                Sub(dlg)
                    Dim grid = CType(dlg.Controls.Find("DG", True)(0), DataGridEdit.GalriFen)
                    ' The dialog may start with a single row. This makes sure rows 0 and 1 both
                    ' exist before they are filled.
                    If grid.Rows.Count < 2 Then grid.Rows.Add()
                    ' Logic, bracket, value and closing bracket of the two lines.
                    Dim lines = {({"并且", "(", "甲", ""}), ({"或者", "", "乙", ")"})}
                    For i As Integer = 0 To 1
                        grid.Rows(i).Cells("FLuoJi").Value = lines(i)(0)
                        grid.Rows(i).Cells("FKuoHao").Value = lines(i)(1)
                        grid.Rows(i).Cells("FRe").Value = "等于"
                        grid.Rows(i).Cells("FFanKuoHao").Value = lines(i)(3)
                        grid.SetGridCellText(i, "HeadText", "名称")
                        grid.SetGridCellText(i, "FValue", lines(i)(2))
                        grid.SetGridCellText(i, "MapName", "FName")
                        grid.SetGridCellText(i, "ColType", "1")
                    Next
                    ' Button3 is found by name and clicked. Its only message must be the
                    ' save-success text.
                    Assert.Equal({"保存成功"}, Boxes(Sub() CType(dlg.Controls.Find("Button3", True)(0), Button).PerformClick()))
                End Sub,
                Sub() Assert.Empty(Click(f.DgView.TS, "Filter")))
        Finally
            f.Close()
        End Try
        ' The list is reopened without touching the filter dialog, so any rows it shows come from
        ' the saved scheme.
        f = OpenForm(Of BaseDGView)(9830)
        Try
            Assert.Equal({"O1", "O2"}, f.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FNo"))).OrderBy(Function(x) x).ToArray())
        Finally
            f.Close()
            PelbeNorEnum.g_FilterDS_LuoJi = saved
            IO.Directory.Delete(PelbeNorEnum.g_AppPath, True)
        End Try
    End Sub

    <Fact>
    Public Sub EventFunctionConfiguredForTheTemplateRunsFrom040AndCancelsTheSave()
        ' 9801 carries the function name SetFNo, and 9802 carries the event name AEvButtonClick in
        ' its FNo. The exec row links both to template 9800 at index 1. No seeded row holds "abc";
        ' that value comes from the function itself.
        BaseFunction.ExecNoReturn("if object_id('T7Ev') is null create table T7Ev(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf & "delete from T7Ev" & vbCrLf &
            "delete from PTBaseFunction where FID in (9801,9802)" & vbCrLf & "delete from PTBaseFunctionExec where FHTempID=9800" & vbCrLf &
            "insert into PTBaseFunction(FID,FNo,FName,FHFuncName) values(9801,'F9801','取单号','SetFNo')" & vbCrLf &
            "insert into PTBaseFunction(FID,FNo,FName,FHFuncName) values(9802,'AEvButtonClick','按钮','')" & vbCrLf &
            "insert into PTBaseFunctionExec(FID,FHTempID,FHFuncNoID,FHEventNoID,FHIndex) values(9811,9800,9801,9802,1)")
        Template(9800, -6, "T7Ev", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FName|名称|1"})
        Buttons(9800, 2, "Add,Save,Exits")
        Dim f = OpenEdit(Of BaseText)(9800, 0)
        Try
            f.SetHeadCtlText("FName", "x")
            ' 040's SetFNo writes the number and cancels the button: nothing is saved.
            Assert.Empty(Click(f.TS, "Save"))
            ' FNo now holds "abc" although the test typed only FName.
            Assert.Equal("abc", f.GetHeadText("FNo"))
            ' An empty table proves the cancelled click stopped the save.
            Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from T7Ev"))
        Finally
            f.Close()
        End Try
    End Sub
End Class

''' <summary>The module class a list names in FTransPos/FTransName (loaded by the framework from the DLL file).</summary>
Public Class Part007_ListModule
    ''' <summary>
    ''' Shared across instances and tests. Init, FormLoadEnd and each click append to it in the
    ''' order they happen.
    ''' </summary>
    Public Shared ReadOnly Calls As New List(Of String)
    ''' <summary>
    ''' Because the field is WithEvents, the Handles clauses below attach only once Init assigns it;
    ''' before that, no handler runs.
    ''' </summary>
    Private WithEvents m_Trans As BaseDGViewEvent

    ''' <summary>
    ''' The argument is converted to BaseDGViewEvent on assignment, which throws for any other type.
    ''' The template id is then logged, e.g. "Init 9790".
    ''' </summary>
    Public Sub Init(o As Object)
        m_Trans = o
        Calls.Add("Init " & m_Trans.m_Bill.m_TempID)
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Calls.Add("FormLoadEnd")
    End Sub

    ''' <summary>
    ''' bCancel is ByRef, so setting it reaches the code that raised the event.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(sender As Object, e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Calls.Add("Click " & e.ClickedItem.Name)
        ' Only Delete is cancelled; Reflesh and other keys pass through.
        If e.ClickedItem.Name = "Delete" Then bCancel = True
    End Sub
End Class
