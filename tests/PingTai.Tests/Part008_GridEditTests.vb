Imports Pelbenor.PingTai.DataGridEdit

''' <summary>
''' 008 DataGridEdit: the bill grid GalriFen built from BsTemplate
''' rows handed in as DataSets (as 007 hands them over), with the transaction row (BsTransaction)
''' beside them; no database. Template id -9008 is negative, so no data-right rows are read.
''' </summary>
Public Class Part008_GridEditTests

    ''' <summary>
    ''' Part008_HeadPanelTests builds its panels from the same id, Template and Transaction.
    ''' </summary>
    Friend Const TempID As Integer = -9008

    ' A BsTemplate table (the columns of 025's schema) with one row per field:
    ' {MapName, HeadText, ColType, FDec, FMustInput}.
    Friend Shared Function Template(ParamArray fields()() As Object) As DataSet
        ' Template and Transaction both name their table DefaultTable, and the tests reach it only
        ' through Tables(0).
        Dim dt As New DataTable("DefaultTable")
        For Each n As String In {"MapName", "HeadText", "DValue", "SelItemCls", "SelFieldName", "FAction", "FDispName",
                                 "FGroupBoxName", "FHFormat", "FHProperty", "FHGuanLian", "FNo"}
            ' The text columns get a default, so a new row fills the fields below leaves set
            ' instead of leaving them DBNull.
            dt.Columns.Add(n, GetType(String)).DefaultValue = ""
        Next
        For Each n As String In {"FID", "FType", "FPage", "FIndex", "ColType", "Visible", "FVisibleEdit", "FReadOnly", "FDec",
                                 "NeedSave", "SelParentID", "FEditType", "FIsSum", "FParentID", "FMustInput", "CtlTop", "CtlLeft",
                                 "CtlHeight", "CtlWidth", "LabelTop", "LabelLeft", "LabelHeight", "LabelWidth", "FMutiLine",
                                 "FIsFilter", "FUsedPinYin"}
            ' The integer columns default to 0, so FReadOnly, FIsSum, FEditType, SelParentID and
            ' the Ctl/Label positions stay 0 unless a test changes the returned rows.
            dt.Columns.Add(n, GetType(Integer)).DefaultValue = 0
        Next
        ' Each field array becomes one row, with FID i+1 and FIndex i, so the argument order is
        ' the column order the grid builds (FEItemNo … FEID in the first test).
        For i As Integer = 0 To fields.Length - 1
            Dim r As DataRow = dt.NewRow()
            r("FID") = i + 1 : r("FType") = TempID : r("FIndex") = i
            ' Each field array must have five items in the order MapName, HeadText, ColType, FDec,
            ' FMustInput; a shorter one throws here.
            r("MapName") = fields(i)(0) : r("HeadText") = fields(i)(1) : r("ColType") = fields(i)(2)
            r("FDec") = fields(i)(3) : r("FMustInput") = fields(i)(4)
            ' Every field is visible, visible in edit and saved; a test that needs otherwise
            ' changes the rows afterwards, as the record-grid test does with NeedSave and the
            ' lookup test with SelItemCls and SelFieldName.
            r("Visible") = 1 : r("FVisibleEdit") = 1 : r("NeedSave") = 1
            dt.Rows.Add(r)
        Next
        Dim ds As New DataSet
        ds.Tables.Add(dt)
        Return ds
    End Function

    ' The BsTransaction row of a bill with head and entry table.
    Friend Shared Function Transaction() As DataSet
        Dim dt As New DataTable("DefaultTable")
        ' Columns added without a type are String, so FHeadTable and FEntryTable hold table names.
        dt.Columns.Add("FID", GetType(Integer)) : dt.Columns.Add("FType", GetType(Integer))
        dt.Columns.Add("FHeadTable") : dt.Columns.Add("FEntryTable") : dt.Columns.Add("FFormHeight", GetType(Integer))
        ' One row holds the id, BillType.Text, head table TestBill, entry table TestBillEntry and
        ' form height 0; the grid takes TestBillEntry as m_TableName, as the first test asserts.
        dt.Rows.Add(TempID, PelbeNorEnum.BillType.Text, "TestBill", "TestBillEntry", 0)
        Dim ds As New DataSet
        ds.Tables.Add(dt)
        Return ds
    End Function

    ' Builds the grid on a form and runs work on it; a message box (the code's error report)
    ' is closed and fails the test. The grid is filled before its form is shown: filling a shown
    ' grid leaves the first cell's editor with its text from before the fill (009 FillGridDataEx
    ' under Mono), and the next EndDGEdit writes that back.
    Private Shared Sub OnEntryGrid(work As Action(Of GalriFen))
        Using host As New Form
            ' Boxes runs the work and hands back the texts of any message boxes, so Assert.Empty
            ' fails the test on the first error reported while building or working.
            Assert.Empty(ModalDriver.Boxes(
                Sub()
                    Dim dg As New GalriFen With {.Dock = DockStyle.Fill, .m_TempID = Part008_GridEditTests.TempID}
                    host.Controls.Add(dg)
                    ' Both DataSets and m_TempID are set before InitRun, which builds the columns
                    ' from them; m_DataTable comes after, once those columns exist.
                    dg.m_BsTransactionDs = Transaction()
                    dg.m_BsTemplateDs = Template({"FEItemNo", "货号", PelbeNorEnum.ColumnType.Text, 0, 0},
                                                 {"FEQty", "数量", PelbeNorEnum.ColumnType.Amount, 2, 0},
                                                 {"FEPrice", "单价", PelbeNorEnum.ColumnType.Amount, 2, 0},
                                                 {"FEAmount", "金额", PelbeNorEnum.ColumnType.Amount, 2, 0},
                                                 {"FEID", "单据", PelbeNorEnum.ColumnType.identity, 0, 0})
                    dg.InitRun()
                    dg.m_DataTable = Entries()
                    host.Show()
                    ' The work runs with the form shown, so CurrentCell and cell edits behave as
                    ' they do for a user.
                    work(dg)
                End Sub))
        End Using
    End Sub

    ''' <summary>
    ''' The second entry has FEQty 4.125, which FDec 2 turns into 4.13 in sums and SQL; both FEID
    ''' values are 0, and the insert SQL replaces them with the bill id.
    ''' </summary>
    Private Shared Function Entries() As DataTable
        Dim data As New DataTable
        data.Columns.Add("FEItemNo") : data.Columns.Add("FEQty", GetType(Double))
        data.Columns.Add("FEPrice", GetType(Double)) : data.Columns.Add("FEAmount", GetType(Double)) : data.Columns.Add("FEID", GetType(Integer))
        data.Rows.Add("A01", 2, 1.5, 3, 0)
        data.Rows.Add("B02", 4.125, 2, 8.25, 0)
        Return data
    End Function

    <Fact>
    Public Sub Bill_grid_from_template_rows_shows_the_entries_and_sums_a_column()
        OnEntryGrid(Sub(dg)
            Assert.Equal("TestBillEntry", dg.m_TableName)
            ' The columns follow the template rows' FIndex, that is, Template's argument order.
            Assert.Equal({"FEItemNo", "FEQty", "FEPrice", "FEAmount", "FEID"}, dg.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name).ToArray())
            Assert.Equal("数量", dg.Columns("FEQty").HeaderText)
            Assert.False(dg.Columns("FEID").Visible)
            Assert.Equal(3, dg.RowCount)   ' the two entries and the empty input row
            Assert.Equal("B02", dg.GetGridCellValue(1, "FEItemNo"))
            ' 2 + 4.13 = 6.13, so the sum adds the rounded value; the raw values would give 6.125.
            Assert.Equal(6.13, dg.SumOneColumnData("FEQty"), 6)   ' 4.125 shows as 4.13 (FDec 2)
            ' 3 + 8.25 = 11.25, with no rounding involved.
            Assert.Equal(11.25, dg.SumOneColumnData("FEAmount"), 6)
        End Sub)
    End Sub

    <Fact>
    Public Sub Formula_column_is_computed_when_an_input_cell_changes()
        OnEntryGrid(Sub(dg)
            ' BsFormu rows as GalriFen reads them (select a.*, b.FDec from BsFormu ...): a change of
            ' FEQty computes FEAmount from the row's FEQty and FEPrice.
            Dim formu As New DataTable
            ' FHName is the column whose change fires the formula, FHValueField lists the columns
            ' it reads, FHFormu is the expression with bracketed names, FHMapName is the column it
            ' fills and FDec rounds the result.
            For Each n As String In {"FHName", "FHValueField", "FHFormu", "FHMapName", "FHXSZXGC"}
                formu.Columns.Add(n)
            Next
            formu.Columns.Add("FDec", GetType(Integer))
            formu.Rows.Add("FEQty", "FEQty,FEPrice", "[FEQty]*[FEPrice]", "FEAmount", "0", 2)
            ' The formulas are handed over after the fill, so the rows keep their given values
            ' until a cell changes.
            dg.m_FormulaDt = formu

            ' The current cell is put on row 1 before FEQty changes, so the changed cell is in the
            ' current row.
            dg.CurrentCell = dg.Rows(1).Cells("FEPrice")
            dg.Rows(1).Cells("FEQty").Value = "3"

            ' 3 × row 1's FEPrice of 2 = 6, which replaces its stored 8.25.
            Assert.Equal(6.0, CDbl(dg.Rows(1).Cells("FEAmount").Value))
            Assert.Equal(3.0, CDbl(dg.Rows(0).Cells("FEAmount").Value))   ' other rows keep theirs
        End Sub)
    End Sub

    <Fact>
    Public Sub Entry_insert_SQL_stamps_the_bill_id_and_leaves_out_the_empty_last_row()
        OnEntryGrid(Sub(dg)
            ' 77 is the bill id that the entry rows are stamped with.
            Dim sql As String = dg.GetInsertSQL(77)

            ' The SQL is split on CRLF, and only the lines starting with insert are kept; two of
            ' them means one per entry and none for the blank input row.
            Dim inserts = sql.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.StartsWith("insert")).ToList()
            Assert.Equal(2, inserts.Count)
            ' The column list follows the template order and includes FEID, so the bill id is
            ' written on each entry.
            Assert.Equal("insert into TestBillEntry(FEItemNo,FEQty,FEPrice,FEAmount,FEID)", inserts(0))
            ' The numbers go in unquoted, and FEID carries '77' in place of the row's 0.
            Assert.Contains(" Values('A01',2,1.5,3,'77')", sql)
            ' 4.125 is written as 4.13 by FDec 2, the same rounding the shown value has.
            Assert.Contains(" Values('B02',4.13,2,8.25,'77')", sql)
        End Sub)
    End Sub

    <Fact>
    Public Sub Record_grid_SQL_updates_stored_rows_and_inserts_new_ones()
        Using host As New Form
            Assert.Empty(ModalDriver.Boxes(
                Sub()
                    ' m_TableName is given here, and the SQL names TestItem rather than the
                    ' transaction's TestBillEntry.
                    Dim dg As New GalriFen With {.Dock = DockStyle.Fill, .m_TempID = TempID, .m_TableName = "TestItem"}
                    host.Controls.Add(dg)
                    dg.m_BsTransactionDs = Transaction()
                    dg.m_BsTemplateDs = Template({"FID", "FID", PelbeNorEnum.ColumnType.identity, 0, 0},
                                                 {"FInDb", "FInDb", PelbeNorEnum.ColumnType.identity, 0, 0},
                                                 {"FName", "名称", PelbeNorEnum.ColumnType.Text, 0, 0})
                    For Each r As DataRow In dg.m_BsTemplateDs.Tables(0).Rows
                        ' Only FName keeps NeedSave 1, so FID and FInDb appear in neither the SET
                        ' list nor the insert columns.
                        If r("MapName").ToString <> "FName" Then r("NeedSave") = 0
                    Next
                    dg.InitRun()
                    Dim data As New DataTable
                    data.Columns.Add("FID", GetType(Integer)) : data.Columns.Add("FInDb", GetType(Integer)) : data.Columns.Add("FName")
                    ' FInDb 1 with FID 5 marks a stored row, which gets an update by FID; FInDb 0
                    ' marks a new one, which gets an insert.
                    data.Rows.Add(5, 1, "O'Brien")
                    data.Rows.Add(0, 0, "新")
                    dg.m_DataTable = data
                    host.Show()

                    Dim sql As String = dg.GetInsertUpdateSQL()

                    ' The update comes first, then the insert, each ending in CRLF; the apostrophe
                    ' in O'Brien is doubled, and the blank input row adds nothing.
                    Assert.Equal("update TestItem set FName='O''Brien' where FID=5" & vbCrLf &
                                 "insert into TestItem(FName)" & vbCrLf & " Values('新')" & vbCrLf, sql)
                End Sub))
        End Using
    End Sub
End Class

''' <summary>
''' 008 CSGroupBox over the SQL Server stand-in (the panel reads BsSystemProfile as it lays out its
''' fields): filled from a data row and read back; a lookup field (SelItemCls -105, the
''' bssubmessage lists) fills its linked fields from the row it finds.
''' </summary>
<Collection("Database")>
Public Class Part008_HeadPanelTests
    Private ReadOnly m_Db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        m_Db = db
    End Sub

    <Fact>
    Public Sub Head_panel_from_template_rows_fills_from_a_data_row_and_hands_back_its_values()
        Using host As New Form
            ' A fixed size lets the layout place the fields where the tests expect them.
            Dim gb As New CSGroupBox With {.Width = 830, .Height = 120, .m_TempID = Part008_GridEditTests.TempID}
            host.Controls.Add(gb)
            host.Show()
            gb.m_BsTransactionDs = Part008_GridEditTests.Transaction()
            gb.m_BsTemplateDs = Part008_GridEditTests.Template({"FNo", "单号", PelbeNorEnum.ColumnType.TextBoxString, 0, 1},
                                                               {"FHName", "名称", PelbeNorEnum.ColumnType.TextBoxString, 0, 0},
                                                               {"FHQty", "数量", PelbeNorEnum.ColumnType.TextBoxDecimal, 2, 0},
                                                               {"FHDate", "日期", PelbeNorEnum.ColumnType.DatePick, 0, 0},
                                                               {"FHOk", "审核", PelbeNorEnum.ColumnType.CheckBox, 0, 0})
            gb.m_SQL = "select a.* from TestBill a where 1=1"
            ' Run lays out the fields from the template rows and reads BsSystemProfile from the
            ' database.
            Assert.Empty(ModalDriver.Boxes(Sub() gb.Run()))   ' no error reported

            Assert.IsType(Of TextBox)(gb.GetHeadControl("FHName"))
            Assert.IsType(Of DateTimePicker)(gb.GetHeadControl("FHDate"))
            Assert.IsType(Of CheckBox)(gb.GetHeadControl("FHOk"))
            ' FNo has FMustInput 1, so its label, found as Label$ plus the MapName, ends in an
            ' asterisk.
            Assert.Equal("单号*", gb.GetHeadControl("Label$FNo").Text)
            Assert.True(gb.m_IsNewRecord)

            Dim row As New DataTable
            row.Columns.Add("FID", GetType(Integer)) : row.Columns.Add("FNo") : row.Columns.Add("FHName")
            row.Columns.Add("FHQty", GetType(Double)) : row.Columns.Add("FHDate", GetType(Date)) : row.Columns.Add("FHOk", GetType(Integer))
            row.Rows.Add(12, "A001", "螺丝", 3.14159, New Date(2024, 3, 5), 1)
            Dim ds As New DataSet
            ds.Tables.Add(row)
            ' FillData loads row 0 of the DataSet; m_FID and m_FNo come from its FID and FNo
            ' columns.
            gb.FillData(ds, 0)

            Assert.Equal(12, gb.m_FID)
            Assert.Equal("A001", gb.m_FNo)
            Assert.Equal("螺丝", gb.GetHeadText("FHName"))
            ' FHQty's FDec of 2 shows 3.14159 as 3.14.
            Assert.Equal("3.14", gb.GetHeadText("FHQty"))
            ' The date reads back as yyyy-MM-dd, and the checked box reads back as 1.
            Assert.Equal("2024-03-05", gb.GetHeadText("FHDate"))
            Assert.Equal("1", gb.GetHeadText("FHOk"))
            ' PackageAllHeadData keys the panel's values by MapName.
            Dim all As Hashtable = gb.PackageAllHeadData()
            Assert.Equal("A001", all("FNo"))

            ' Locking makes the text boxes ReadOnly and disables the date picker instead.
            gb.lockbill(True)
            Assert.True(CType(gb.GetHeadControl("FHName"), TextBox).ReadOnly)
            Assert.False(gb.GetHeadControl("FHDate").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Layout_mode_drags_a_field_and_snaps_it_to_the_grid()
        Using host As New Form
            ' m_EditControl True puts the panel in layout mode, where fields can be dragged.
            Dim gb As New CSGroupBox With {.Width = 830, .Height = 120, .m_TempID = Part008_GridEditTests.TempID, .m_EditControl = True}
            host.Controls.Add(gb)
            host.Show()
            gb.m_BsTransactionDs = Part008_GridEditTests.Transaction()
            gb.m_BsTemplateDs = Part008_GridEditTests.Template({"FHName", "名称", PelbeNorEnum.ColumnType.TextBoxString, 0, 0})
            gb.m_SQL = "select a.* from TestBill a where 1=1"
            Assert.Empty(ModalDriver.Boxes(Sub() gb.Run()))
            Dim txt As Control = gb.GetHeadControl("FHName")
            Assert.Equal(New Point(72, 14), txt.Location)   ' first cell of the default layout

            ' A click selects the field (ResizeControls); a drag from inside it moves it.
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(txt, New Object() {EventArgs.Empty})
            ' The mouse goes down at 5,5 and moves to 42,15, a move of 37,10, so 72,14 becomes
            ' 109,24.
            Mouse(txt, "OnMouseDown", 5, 5)
            Mouse(txt, "OnMouseMove", 42, 15)
            ' Mouse up ends the drag, and the field is placed there.
            Mouse(txt, "OnMouseUp", 42, 15)

            Assert.Equal(New Point(112, 21), txt.Location)   ' 109,24 snapped to 8 px across, 7 px down
        End Using
    End Sub

    <Fact>
    Public Sub Lookup_field_fills_its_linked_fields_from_the_found_row()
        Dim tpl As DataSet = Part008_GridEditTests.Template({"FNo", "单号", PelbeNorEnum.ColumnType.TextBoxString, 0, 0},
                                                           {"FHStatus", "状态", PelbeNorEnum.ColumnType.TextBoxString, 0, 0},
                                                           {"FHStatus_FHStatusName", "状态名", PelbeNorEnum.ColumnType.TextBoxString, 0, 0},
                                                           {"FHStatus_FHStatusID", "状态ID", PelbeNorEnum.ColumnType.TextBoxInt, 0, 0})
        ' Status list 385 (bssubmessage): the field holds the FNo, the linked fields FName and FID.
        For Each r As DataRow In tpl.Tables(0).Rows
            ' StartsWith matches the code field and both linked fields, so all three read list
            ' -105 under parent 385.
            If r("MapName").ToString.StartsWith("FHStatus") Then
                r("SelItemCls") = "-105" : r("SelParentID") = 385
            End If
        Next
        ' SelFieldName chooses the column of the found row: the code field matches on FNo, and the
        ' linked fields take FName and FID.
        tpl.Tables(0).Rows(1)("SelFieldName") = "FNo"
        tpl.Tables(0).Rows(2)("SelFieldName") = "FName"
        tpl.Tables(0).Rows(3)("SelFieldName") = "FID"
        Using host As New Form
            Dim gb As New CSGroupBox With {.Width = 830, .Height = 120, .m_TempID = Part008_GridEditTests.TempID}
            host.Controls.Add(gb)
            host.Show()
            gb.m_BsTransactionDs = Part008_GridEditTests.Transaction()
            gb.m_BsTemplateDs = tpl
            gb.m_SQL = "select a.* from TestBill a where 1=1"
            Assert.Empty(ModalDriver.Boxes(Sub() gb.Run()))   ' no error reported

            ' Setting the code runs the lookup, and the linked fields show the name and FID of the
            ' list row whose FNo is 2, as stored in the test database.
            gb.SetHeadCtlText("FHStatus", "2")
            Assert.Equal("已审核", gb.GetHeadText("FHStatus_FHStatusName"))
            Assert.Equal("51", gb.GetHeadText("FHStatus_FHStatusID"))

            gb.SetHeadCtlText("FHStatus", "9")   ' no such item: the linked fields are cleared
            Assert.Equal("", gb.GetHeadText("FHStatus_FHStatusName"))
        End Using
    End Sub
End Class
