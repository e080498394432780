Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' The shop as Admin finds it after login (globals frmMain sets, the seeded branch 总店 with its
''' stores S01/S02, the sample clothing of 41_clothing_pos_sn.sql), shared by the 001, 003 and 017 tests.
''' </summary>
Friend Module ShopSession
    ''' <summary>
    ''' Fixed ids of the seeded stores, items, colours and sizes. The queries and grid column names
    ''' below use them exactly as they stand, so a data file seeded with other ids would make every
    ''' lookup find nothing.
    ''' </summary>
    Public Const S01 As Integer = 916021, S02 As Integer = 916022, FZ001 As Integer = 916061, FZ002 As Integer = 916062
    Public Const Red As Integer = 916051, Black As Integer = 916052, White As Integer = 916053, SizeM As Integer = 916032, SizeL As Integer = 916033

    ' Admin signed in (ProgramSession.SignIn) with the branch of the user and the branch tables frmMain loads.
    Sub SignIn()
        ' Login globals come first; the three queries after it need the connection that SignIn
        ' sets up.
        ProgramSession.SignIn()
        ' The branch is read from Admin's bsuser row. Later lists are filtered by it:
        ' TransferList_ShowsOnlyTransfersOfTheBranchsStores depends on this value.
        PelbeNorEnum.g_BranchID = CInt(BaseFunction.ExecReturnName("select FHBranchID from bsuser where FNo='Admin'", "FHBranchID"))
        ' The sub-message rows of three parent groups, ordered by parent then number, are put
        ' where the bill screens look for them, as in a real session.
        PelbeNorEnum.g_Check_Close_ZuoFei_Ds = BaseFunction.GetDataSet("select * from bssubmessage where fparentid in (385,386,387) order by fparentid,fno")
        PelbeNorEnum.g_UseBranchManageDt = BaseFunction.GetDataTable("select FID,FHKey,FBillID,FHRealValue from SysItem where fhkey='UseBranchManage'")
    End Sub

    Function Qty(item As Integer, store As Integer, color As Integer, size As Integer) As Decimal
        ' Sums every stock row of the item, store, colour and size, and isnull turns no rows into
        ' 0, so a missing row reads as zero stock. Val then CDec gives a Decimal, so results
        ' compare directly with sums such as before - 4.
        Return CDec(Val(BaseFunction.ExecReturnName("select isnull(sum(FQty),0) q from fzstoreqty where FID=" & item & " and FStID=" & store & " and FColorID=" & color & " and FSizeID=" & size, "q")))
    End Function

    ' A head lookup filled as a pick leaves it (code, id, name).
    Sub SetStore(f As BaseTextDG, field As String, idField As String, store As Integer)
        ' The store's code goes into the visible field and its id into field_idField. For example,
        ' SetStore(f, "FHStNo", "FHStNoID", S02) sets FHStNo_FHStNoID to "916022". The name part
        ' of the pick is left unset.
        f.SetHeadCtlText(field, BaseFunction.ExecReturnName("select FNo from BsStore where FID=" & store, "FNo"))
        ' The id is written as text, the same form the head controls keep.
        f.SetHeadCtlText(field & "_" & idField, store.ToString)
    End Sub

    ' Runs open (a click that shows a modal dialog T) and, once the dialog shows, work in it; work
    ' must not block (a click that raises a box goes through BeginInvoke). The dialog is closed on
    ' the next tick if still open. Gives the texts of the message boxes raised meanwhile (closed).
    Function InDialog(Of T As Form)(work As Action(Of T), open As Action) As List(Of String)
        ' failure carries an exception out of the timer handler, which runs inside the modal loop
        ' and cannot throw to the test. seen records that work has already run once.
        Dim failure As Exception = Nothing, seen As Boolean, shown As New List(Of String)
        ' A WinForms timer ticks through the message loop, and ShowDialog keeps that loop running
        ' while open() is blocked. That is how the handler reaches the dialog.
        Dim tick As New Timer With {.Interval = 50}
        AddHandler tick.Tick, Sub()
                                  ' Boxes are collected and closed on every tick before the dialog
                                  ' is looked for. A box raised by the click or by work is
                                  ' therefore recorded and cannot stall the test.
                                  For Each b As Form In ModalDriver.MessageBoxes()
                                      shown.Add(ModalDriver.BoxText(b))
                                      b.Close()
                                  Next
                                  ' Only a visible form of type T counts; a hidden instance still
                                  ' listed in OpenForms is ignored.
                                  Dim d = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                  If d Is Nothing Then Exit Sub
                                  ' On a later tick work has already run, so a dialog that is
                                  ' still open is closed to let open() return. A dialog that
                                  ' closed itself is not found, and nothing happens.
                                  If seen Then
                                      d.Close()
                                      Exit Sub
                                  End If
                                  seen = True
                                  ' work runs exactly once. If it throws, the exception is kept
                                  ' and the dialog is closed so that ShowDialog returns instead of
                                  ' hanging.
                                  Try
                                      work(d)
                                  Catch ex As Exception
                                      failure = ex
                                      d.Close()
                                  End Try
                              End Sub
        tick.Start()
        Try
            ' open blocks until the dialog closes. Finally stops the timer even when open throws,
            ' so no later tick touches another test's forms.
            open()
        Finally
            tick.Dispose()
        End Try
        ' The exception is rethrown only after the dialog is gone, with the original as
        ' InnerException.
        If failure IsNot Nothing Then Throw New Exception("in the dialog", failure)
        ' Fails when no visible T appeared while open ran, for example when the click raised a box
        ' instead of the dialog.
        Assert.True(seen, GetType(T).Name & " was not shown")
        ' The texts are returned in the order the ticks found the boxes; tests compare them with
        ' Assert.Equal.
        Return shown
    End Function

    ' One grid line: item (when the bill has FEItemNo), colour and quantities by size id.
    Sub Line(f As BaseTextDG, row As Integer, item As Integer, color As Integer, ParamArray sizeQty() As Integer)
        ' The loop leaves at least row + 2 rows, so there is always a row after the target. If the
        ' grid keeps a new-row placeholder at its end, the target is a real row.
        While f.DG.Rows.Count <= row + 1
            f.DG.Rows.Add()
        End While
        ' The item argument is ignored on bills whose grid has no item column.
        If f.DG.Columns.Contains("FEItemNo_FEItemNoID") Then f.DG.Rows(row).Cells("FEItemNo_FEItemNoID").Value = item
        f.DG.Rows(row).Cells("FEColorNo_FEColorNoID").Value = color
        ' sizeQty is read in pairs of size id and quantity: Line(f, 0, FZ001, Red, SizeM, 4) sets
        ' FESize_916032 to 4. With no pairs only item and colour are set, which tests use when
        ' they type the quantities afterwards. An odd count makes sizeQty(i + 1) go out of range.
        For i As Integer = 0 To sizeQty.Length - 1 Step 2
            f.DG.Rows(row).Cells("FESize_" & sizeQty(i)).Value = sizeQty(i + 1)
        Next
    End Sub
End Module

''' <summary>
''' 001 (PelbeNor.LorvoNia) on the stock bills, loaded by name from their BsTransaction rows by the
''' list (BaseDGViewEvent) and the bill editor (TextDgEvent).
''' </summary>
<Collection("Database")>
Public Class Part001_StockTests
    ''' <summary>
    ''' xUnit creates the class for each test, so Admin signs in again before every test. The
    ''' fixture is taken only so the database is running and the globals are set.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
        ShopSession.SignIn()
    End Sub

    ' A transfer of 4 red M FZ001 from S01 to S02, entered as its menu opens it: the list's 新增
    ' opens the bill, which is saved with its own toolbar's 保存.
    Private Shared Function SavedTransfer() As Integer
        ' l is closed in Finally, whatever happens in the dialog.
        Dim l = OpenForm(Of BaseDGView)(10100, "L10100"), fid As Integer
        Try
            ' Save is queued with BeginInvoke so that work returns at once and the timer keeps
            ' ticking to catch the save box. fid is read in the same queued action, right after
            ' the save, while the form is still open. Exactly one box, the save message, is
            ' expected.
            Assert.Equal({"保存成功"}, InDialog(Of BaseTextDG)(Sub(f)
                                                               SetStore(f, "FHStNoChu", "FHStNoIDChu", S01)
                                                               SetStore(f, "FHStNo", "FHStNoID", S02)
                                                               Line(f, 0, FZ001, Red, SizeM, 4)
                                                               f.BeginInvoke(New Action(Sub()
                                                                                            Press(f.TS, "Save")
                                                                                            fid = f.m_FID
                                                                                        End Sub))
                                                           End Sub, Sub() Press(l.DgView.TS, "Add")))
        Finally
            l.Close()
        End Try
        ' fid stays 0 if the queued save never ran before the dialog closed.
        Return fid
    End Function

    <Fact>
    Public Sub Transfer_AuditedFromTheList_MovesStockFromOneStoreToTheOther()
        ' Quantities are read after the save, so the assertions measure only what the audits move.
        Dim fid = SavedTransfer()
        Dim before = Qty(FZ001, S01, Red, SizeM), there = Qty(FZ001, S02, Red, SizeM)
        Dim l = OpenForm(Of BaseDGView)(10100, "L10100")
        Try
            ' Dispatch (level 0) takes the goods out of S01, receipt (level 1) puts them into S02.
            SelectRow(l, fid)
            ' Click returns the boxes raised by the button; a single success message is expected.
            Assert.Equal({"审核成功"}, Click(l.DgView.TS, "Check"))
            Assert.Equal(before - 4, Qty(FZ001, S01, Red, SizeM))
            Assert.Equal(there, Qty(FZ001, S02, Red, SizeM))
            ' The row is selected again before each toolbar click, so each click acts on this bill
            ' whatever the list did to its selection.
            SelectRow(l, fid)
            Assert.Equal({"审核成功"}, Click(l.DgView.TS, "Check"))
            Assert.Equal(there + 4, Qty(FZ001, S02, Red, SizeM))
            ' Un-audit undoes the last level only.
            SelectRow(l, fid)
            Assert.Equal({"反审核成功"}, Click(l.DgView.TS, "UnCheck"))
            Assert.Equal(there, Qty(FZ001, S02, Red, SizeM))
            Assert.Equal(before - 4, Qty(FZ001, S01, Red, SizeM))
            SelectRow(l, fid)
            ' After the un-audit the second level can be applied again; its stock effect is not
            ' checked here.
            Assert.Equal({"审核成功"}, Click(l.DgView.TS, "Check"))
        Finally
            l.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Transfer_AuditedInTheBill_MovesStockAndLocksTheBill()
        Dim fid = SavedTransfer()
        Dim before = Qty(FZ001, S01, Red, SizeM), there = Qty(FZ001, S02, Red, SizeM)
        ' Opened in the editor with the saved fid, this is the existing bill; fid 0 opens a new
        ' one.
        Dim f = OpenEdit(Of BaseTextDG)(10100, fid)
        Try
            Assert.Equal({"审核成功"}, Click(f.TS, "Check"))
            Assert.Equal(before - 4, Qty(FZ001, S01, Red, SizeM))
            ' The first audit locks editing and writes the status id and the first checker to the
            ' head. The second audit fills the second checker.
            Assert.True(f.m_LockBill)
            Assert.Equal("51", f.GetHeadText("FHStatus_FHStatusID"))
            Assert.Equal("Admin", f.GetHeadText("FHChecker1"))
            Assert.Equal({"审核成功"}, Click(f.TS, "Check"))
            Assert.Equal(there + 4, Qty(FZ001, S02, Red, SizeM))
            Assert.Equal("Admin", f.GetHeadText("FHChecker2"))
        Finally
            f.Close()
        End Try
        ' The check is read from FZDiaoBoDan after the editor is closed, so the second checker is
        ' stored in the table, not only shown on screen.
        Assert.Equal("Admin", BaseFunction.ExecReturnName("select FHChecker2 from FZDiaoBoDan where FID=" & fid, "FHChecker2"))
    End Sub

    <Fact>
    Public Sub TransferList_ShowsOnlyTransfersOfTheBranchsStores()
        Dim fid = SavedTransfer()
        ' A transfer between two stores of another shop.
        BaseFunction.ExecNoReturn("insert into BsStore(FID,FNo,FHName,FHBuMenID) values(916028,'X1','外店一',916999)" & vbCrLf &
            "insert into BsStore(FID,FNo,FHName,FHBuMenID) values(916029,'X2','外店二',916999)" & vbCrLf &
            "insert into FZDiaoBoDan(FID,FNo,FHStNoIDChu,FHStNoID) values(916998,'X',916028,916029)" & vbCrLf &
            "insert into FZDiaoBoDanEntry(FEID,FEIndex,FEItemNoID,FEColorNoID,FESize,FEQty) values(916998,1,916061,916051,916032,1)")
        ' The inserted bill 916998 only uses stores outside Admin's branch, so the branch-filtered
        ' list must leave it out while showing the transfer saved above.
        Dim l = OpenForm(Of BaseDGView)(10100, "L10100")
        Try
            ' Reflash reloads the rows, so the list sees the rows inserted after the data file was
            ' seeded.
            l.DgView.Reflash()
            ' Appending "" turns a DBNull cell into "", so Val gives 0 instead of throwing.
            Dim ids = l.DgView.DG.Rows.Cast(Of DataGridViewRow).Select(Function(r) CInt(Val(r.Cells("FID").Value & ""))).ToList()
            Assert.Contains(fid, ids)
            Assert.DoesNotContain(916998, ids)
        Finally
            l.Close()
            ' Both bills and the two stores are removed whether or not the asserts pass, with
            ' entries before heads, so the shared data file stays as the other tests expect.
            BaseFunction.ExecNoReturn("delete from FZDiaoBoDanEntry where FEID in (916998," & fid & ") delete from FZDiaoBoDan where FID in (916998," & fid & ") delete from BsStore where FID in (916028,916029)")
        End Try
    End Sub

    <Fact>
    Public Sub TransferLine_SizesGivePiecesAmountsStockPriceAndSizeList()
        ' fid 0 gives a new, unsaved bill.
        Dim f = OpenEdit(Of BaseTextDG)(10100, 0)
        Try
            SetStore(f, "FHStNoChu", "FHStNoIDChu", S01)
            ' The item and colour codes typed into their cells are looked up when the cell is left.
            ' The item as its pick writes it (id, then code): XL, not in FZ001's size group, is closed.
            f.DG.CurrentCell = f.DG.Rows(0).Cells("FEXSDJ")
            f.DG.Rows(0).Cells("FEItemNo_FEItemNoID").Value = FZ001
            f.DG.Rows(0).Cells("FEItemNo").Value = "FZ001"
            Assert.True(f.DG.Rows(0).Cells("FESize_916034").ReadOnly)
            Assert.False(f.DG.Rows(0).Cells("FESize_916032").ReadOnly)
            ' The colour code typed into its cell is looked up when the cell is left.
            Part008_DefectTests.TypeInto(f.DG, 0, "FEColorNo", "C01")
            ' Watch handles any box raised while the cell is left and the colour code is looked
            ' up. Afterwards the id cell holds Red's id.
            ModalDriver.Watch(Sub() f.DG.CurrentCell = f.DG.Rows(0).Cells("FEXSDJ"))
            Assert.Equal(Red.ToString, f.DG.GetGridCellValue(0, "FEColorNo_FEColorNoID"))
            ' The stock price of S01's red FZ001 (amount over quantity).
            Dim price = BaseFunction.RoundDec(Val(BaseFunction.ExecReturnName("select sum(FAmount)/sum(FQty) p from fzstoreqty where FID=916061 and FStID=916021 and FColorID=916051", "p")), 2)
            Assert.Equal(price, Val(f.DG.Rows(0).Cells("FEStPrice").Value))
            f.DG.Rows(0).Cells("FEXSDJ").Value = 10
            f.DG.Rows(0).Cells("FESize_" & SizeM).Value = 4
            f.DG.Rows(0).Cells("FESize_" & SizeL).Value = 1
            ' 4 + 1 pieces at 10 each give a line quantity of 5 and an amount of 50. The head
            ' totals then equal the single line.
            Assert.Equal("5", f.DG.Rows(0).Cells("FEXXJ").Value.ToString)
            Assert.Equal("50", f.DG.Rows(0).Cells("FEXSJE").Value.ToString)
            Assert.Equal("5", f.GetHeadText("FHHeJi"))
            Assert.Equal(50, Val(f.GetHeadText("FHAmount")))
            ' The size list gives quantity/size for each size that has a quantity: "4/M,1/L".
            Assert.Equal("4/M,1/L", f.DG.Rows(0).Cells("FEQtySize").Value.ToString)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TransferLineDeleted_HeadAmountIsTheSumOfTheRemainingLineAmounts()
        Dim f = OpenEdit(Of BaseTextDG)(10100, 0)
        Try
            SetStore(f, "FHStNoChu", "FHStNoIDChu", S01)
            ' Two lines at 10 each, typed in: 4 red M (40) and 2 black L (20).
            Line(f, 0, FZ001, Red)
            Line(f, 1, FZ001, Black)
            Part008_DefectTests.TypeInto(f.DG, 0, "FEXSDJ", "10")
            Part008_DefectTests.TypeInto(f.DG, 0, "FESize_" & SizeM, "4")
            Part008_DefectTests.TypeInto(f.DG, 1, "FEXSDJ", "10")
            Part008_DefectTests.TypeInto(f.DG, 1, "FESize_" & SizeL, "2")
            ' Moving to row 1's colour cell leaves the last typed cell and commits it before the
            ' head is read: 40 + 20 = 60.
            ModalDriver.Watch(Sub() f.DG.CurrentCell = f.DG.Rows(1).Cells("FEColorNo"))
            Assert.Equal(60, Val(f.GetHeadText("FHAmount")))
            ' The black line is deleted: the head keeps the red line's pieces and amount.
            Click(f.TS, "Delete")
            Assert.Equal("4", f.GetHeadText("FHHeJi"))
            Assert.Equal(40, Val(f.GetHeadText("FHAmount")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ColourPick_OffersOnlyTheItemsColours()
        Dim f = OpenEdit(Of BaseTextDG)(10100, 0)
        Try
            ' The item typed here is looked up when the cell is left; the colour pick then offers
            ' only that item's colours.
            Part008_DefectTests.TypeInto(f.DG, 0, "FEItemNo", "FZ002")
            ModalDriver.Watch(Sub() f.DG.CurrentCell = f.DG.Rows(0).Cells("FEColorNo"))
            ' OnKeyDown is protected, so it is fetched by reflection to raise F7 on the editing
            ' control as a real key press would.
            Dim key = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Assert.Empty(InDialog(Of Pelbenor.PingTai.SelectItem.frmSelectItem)(
                Sub(p)
                    Dim dg = CType(p.Controls.Find("DG", True)(0), DataGrid)
                    Dim t = CType(dg.DataSource, DataTable)
                    ' The offered codes are sorted here because the list's own order is not part
                    ' of the check.
                    Assert.Equal({"C02", "C03"}, t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FNo"))).OrderBy(Function(x) x).ToArray())
                    ' The grid row is taken from C03's index in the DataTable, which relies on the
                    ' grid showing the rows in table order.
                    dg.CurrentCell = New DataGridCell(t.Rows.IndexOf(t.Select("FNo='C03'")(0)), 0)
                    Part013_PickListTests.PressSelect(p)
                End Sub,
                Sub()
                    ' F7 in the cell's editor asks for the pick list.
                    f.DG.BeginEdit(True)
                    key.Invoke(f.DG.EditingControl, {New KeyEventArgs(Keys.F7)})
                End Sub))
            ' The pick is kept when the user moves on.
            ModalDriver.Watch(Sub() f.DG.CurrentCell = f.DG.Rows(0).Cells("FEXSDJ"))
            ' The picked colour's id, code and name all survive leaving the cell.
            Assert.Equal({White.ToString, "C03", "白"}, {"FEColorNo_FEColorNoID", "FEColorNo", "FEColorNo_FEColorName"}.Select(Function(c) f.DG.GetGridCellValue(0, c)).ToArray())
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Receipt_DeletedFromTheList_TakesItsQuantitiesBackOutOfStock()
        ' fid stays 0 until the save succeeds.
        Dim before = Qty(FZ001, S01, Black, SizeL), fid As Integer
        Dim f = OpenEdit(Of BaseTextDG)(10073, 0)
        Try
            SetStore(f, "FHStNo", "FHStNoID", S01)
            ' The head item is filled as a pick leaves it, with a price of 40.
            f.SetHeadCtlText("FHItemNo", "FZ001") : f.SetHeadCtlText("FHItemNo_FHItemNoID", FZ001.ToString) : f.SetHeadCtlText("FHItemNo_FHPrice", "40")
            ' The line's item and colour typed as the user does (each looked up when the cell is left).
            Part008_DefectTests.TypeInto(f.DG, 0, "FEItemNo", "FZ001")
            Part008_DefectTests.TypeInto(f.DG, 0, "FEColorNo", "C02")
            Part008_DefectTests.TypeInto(f.DG, 0, "FESize_" & SizeL, "3")
            ' Saving the receipt alone adds the 3 pieces to stock, as the check after the form
            ' closes shows.
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            fid = f.m_FID
        Finally
            f.Close()
        End Try
        Assert.Equal(before + 3, Qty(FZ001, S01, Black, SizeL))
        Dim l = OpenForm(Of BaseDGView)(10073, "L10073")
        Try
            SelectRow(l, fid)
            ' The confirmation counts one bill. The checks below show that both the bill and its
            ' stock effect are gone.
            Assert.Equal({"总共将删除: 1 张单据.点<是>确认删除,点<否>取消删除"}, Click(l.DgView.TS, "Delete"))
        Finally
            l.Close()
        End Try
        Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from FZInStore where FID=" & fid))
        ' Deleting the receipt takes back exactly the 3 pieces it added.
        Assert.Equal(before, Qty(FZ001, S01, Black, SizeL))
    End Sub

    <Fact>
    Public Sub ReceiptLineDeleted_HeadTotalsFollow()
        Dim f = OpenEdit(Of BaseTextDG)(10073, 0)
        Try
            ' The head price is the basis of the amounts. After the delete, the 2 remaining pieces
            ' × 40 = 80.
            f.SetHeadCtlText("FHItemNo_FHPrice", "40")
            Line(f, 0, FZ001, Red, SizeM, 2)
            ' Line sets the size cells in code, and the head total 2 + 3 = 5 shows that the totals
            ' also follow values that are not typed.
            Line(f, 1, FZ001, Black, SizeL, 3)
            Assert.Equal("5", f.GetHeadText("FHHeJi"))
            ' Row 1 is made current so that Delete removes the black line.
            f.DG.CurrentCell = f.DG.Rows(1).Cells("FEColorNo")
            Click(f.TS, "Delete")
            Assert.Equal("2", f.GetHeadText("FHHeJi"))
            Assert.Equal(80, Val(f.GetHeadText("FHAmount")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ReceiptEdited_MovesStockByTheDifferenceOnly()
        Dim before = Qty(FZ002, S02, White, SizeM), fid As Integer
        Dim f = OpenEdit(Of BaseTextDG)(10090, 0)
        Try
            SetStore(f, "FHStNo", "FHStNoID", S02)
            Line(f, 0, FZ002, White, SizeM, 5)
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            fid = f.m_FID
        Finally
            f.Close()
        End Try
        Assert.Equal(before + 5, Qty(FZ002, S02, White, SizeM))
        f = OpenEdit(Of BaseTextDG)(10090, fid)
        Try
            Assert.Equal("5", f.DG.Rows(0).Cells("FESize_" & SizeM).Value.ToString)
            Assert.Equal("5", f.GetHeadText("FHHeJi"))
            ' Changed from 5 to 8. Stock then ends at before + 8, not before + 13, so the second
            ' save applies only the difference of 3.
            f.DG.Rows(0).Cells("FESize_" & SizeM).Value = 8
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
        Finally
            f.Close()
        End Try
        Assert.Equal(before + 8, Qty(FZ002, S02, White, SizeM))
        ' Saved again as reopened, the line keeps its 小计.
        f = OpenEdit(Of BaseTextDG)(10090, fid)
        Try
            ' Saved again with no change; the stored line total (max over the bill's entries) must
            ' still be 8.
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
        Finally
            f.Close()
        End Try
        Assert.Equal("8", BaseFunction.ExecReturnName("select max(FEXJQty) q from FZInStoreExEntry where FEID=" & fid, "q"))
    End Sub

    ' A saved stocktake of S02 counting lines (item, colour, size, quantity).
    Private Shared Function SavedCount(ParamArray lines()() As Integer) As Integer
        ' The form is a new stocktake. m_FID is read before Finally closes the form, because the
        ' return value is taken before Finally runs.
        Dim f = OpenEdit(Of BaseTextDG)(10222, 0)
        Try
            SetStore(f, "FHStNo", "FHStNoID", S02)
            For i As Integer = 0 To lines.Length - 1
                ' Each line is item, colour, size and quantity, passed to Line as one size pair; a
                ' line with fewer than four numbers goes out of range.
                Line(f, i, lines(i)(0), lines(i)(1), lines(i)(2), lines(i)(3))
            Next
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Return f.m_FID
        Finally
            f.Close()
        End Try
    End Function

    <Fact>
    Public Sub Stocktake_ApprovedSetsTheCountedQuantities()
        ' The stock row is reset to 9 pieces worth 540, so the counted 7 gives a known difference.
        BaseFunction.ExecNoReturn("delete from fzstoreqty where FID=916062 and FStID=916022 and FColorID=916052 and FSizeID=916033" & vbCrLf &
            "insert into fzstoreqty(FID,FStID,FSizeID,FColorID,FQty,FAmount) values(916062,916022,916033,916052,9,540)")
        Dim fid = SavedCount({FZ002, Black, SizeL, 7})
        Dim f = OpenEdit(Of BaseTextDG)(10222, fid)
        Try
            Assert.False(f.TS.Items("UnCheck").Visible)
            Assert.Equal({"审核成功"}, Click(f.TS, "Check"))
            Assert.True(f.m_LockBill)
        Finally
            f.Close()
        End Try
        ' Approval replaces the stock with the counted 7 instead of adding to it.
        Assert.Equal(7D, Qty(FZ002, S02, Black, SizeL))
        Dim e = BaseFunction.GetDataTable("select FEStoreQty,FEPanDianQty from FZPanDianEntry where FEID=" & fid & " and FESize=916033", "E").Rows(0)
        ' The entry keeps the stock as it was before the count, 9, and the difference 7 - 9 = -2.
        Assert.Equal(9D, CDec(e("FEStoreQty")))
        Assert.Equal(-2D, CDec(e("FEPanDianQty")))
    End Sub

    <Fact>
    Public Sub Stocktake_RefusedWhileATransferIsNotFullyAudited_AndForARepeatedLine()
        Dim transfer = SavedTransfer()
        Try
            Dim f = OpenEdit(Of BaseTextDG)(10222, 0)
            Try
                SetStore(f, "FHStNo", "FHStNoID", S02)
                Line(f, 0, FZ002, Black, SizeL, 1)
                ' While the transfer saved above is not fully audited, the save is refused with a
                ' single box and the bill stays new.
                Assert.Equal({"有调拨单未审核，不能操作"}, Click(f.TS, "Save"))
                Assert.True(f.m_IsNewRecord)
            Finally
                f.Close()
            End Try
        Finally
            ' The transfer is deleted in Finally, so it blocks neither the second half of this
            ' test nor later stocktakes.
            BaseFunction.ExecNoReturn("delete from FZDiaoBoDanEntry where FEID=" & transfer & " delete from FZDiaoBoDan where FID=" & transfer)
        End Try
        Dim g = OpenEdit(Of BaseTextDG)(10222, 0)
        Try
            SetStore(g, "FHStNo", "FHStNoID", S02)
            Line(g, 0, FZ002, Black, SizeL, 1)
            ' The item and colour repeat while the sizes differ, yet it still counts as a repeat;
            ' the message names rows 0 and 1.
            Line(g, 1, FZ002, Black, SizeM, 1)
            Assert.Equal({"第0行和第1行重复，不能保存"}, Click(g.TS, "Save"))
            Assert.True(g.m_IsNewRecord)
        Finally
            g.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Stocktake_DeletedFromTheList_RebuildsItsItemsStockFromTheBills()
        ' White L FZ002 in S02: 2 received, the stock row drifted to 99.
        Dim f = OpenEdit(Of BaseTextDG)(10090, 0)
        Try
            SetStore(f, "FHStNo", "FHStNoID", S02)
            Line(f, 0, FZ002, White, SizeL, 2)
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
        Finally
            f.Close()
        End Try
        ' The sum of every receipt of white L FZ002 into S02, other tests' receipts included, is
        ' the stock expected after the rebuild. It is kept as text and converted with Val at the
        ' end.
        Dim received = BaseFunction.ExecReturnName("select sum(b.FEQty) q from FZInStoreEx a,FZInStoreExEntry b where a.FID=b.FEID and a.FHStNoID=916022 and b.FEItemNoID=916062 and b.FEColorNoID=916053 and b.FESize=916033", "q")
        BaseFunction.ExecNoReturn("update fzstoreqty set FQty=99 where FID=916062 and FStID=916022 and FColorID=916053 and FSizeID=916033")
        Dim fid = SavedCount({FZ002, White, SizeL, 1})
        Dim l = OpenForm(Of BaseDGView)(10222, "L10222")
        Try
            ' The stocktake list does not offer Check.
            Assert.False(l.DgView.TS.Items("Check").Visible)
            SelectRow(l, fid)
            Click(l.DgView.TS, "Delete")
        Finally
            l.Close()
        End Try
        ' The stock equals the receipts' sum, not the drifted 99 or the counted 1, so the delete
        ' recomputes it from the bills.
        Assert.Equal(CDec(Val(received)), Qty(FZ002, S02, White, SizeL))
    End Sub

    <Fact>
    Public Sub StockList_DetailShowsTheItemsStockByColourAndSize()
        Dim l = OpenForm(Of BaseDGView)(10076, "L10076"), shown As String() = Nothing
        Try
            ' First throws if the list has no stock row of FZ001 in S01.
            Dim row = l.DgView.DG.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells("FItemNoID").Value) = FZ001 And CInt(r.Cells("FStNoID").Value) = S01)
            l.DgView.DG.CurrentCell = row.Cells("FItemNo")
            Assert.Empty(InDialog(Of PelbeNor.ZentaFen.frmSizeColor)(
                Sub(d)
                    Dim rows As New List(Of String)
                    ' Each grid row is rendered as "header:cell,cell,...": the header cell holds
                    ' the colour name, and the cells hold the quantities by size.
                    For Each r As DataGridViewRow In d.Controls.OfType(Of DataGridView)().First().Rows
                        rows.Add(CStr(r.HeaderCell.Value) & ":" & String.Join(",", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value))))
                    Next
                    shown = rows.ToArray()
                End Sub,
                Sub() Press(l.DgView.TS, "FDetail")))
        Finally
            l.Close()
        End Try
        ' Colours of FZ001 by the sizes S, M, L of its size group.
        Assert.Equal({"红:0," & Qty(FZ001, S01, Red, SizeM) & ",0", "黑:0,0," & Qty(FZ001, S01, Black, SizeL)}, shown)
    End Sub

    <Fact>
    Public Sub MonthEnd_KeepsTheMonthsClosingStock()
        Dim l = OpenForm(Of BaseDGView)(10223, "L10223")
        Try
            ' The date is set to the last day of May, and OK is clicked through BeginInvoke so
            ' that work returns before the month-end runs.
            Dim boxes = InDialog(Of PelbeNor.LorvoNia.StYueJie)(
                Sub(d)
                    d.Controls.OfType(Of DateTimePicker)().First().Value = New Date(2024, 5, 31)
                    Dim ok = d.Controls.OfType(Of Button)().First(Function(b) b.Text = "确定")
                    d.BeginInvoke(New Action(AddressOf ok.PerformClick))
                End Sub,
                Sub() Press(l.DgView.TS, "FYueJie"))
            ' A single completion box is expected.
            Assert.Equal({"月结完成"}, boxes)
        Finally
            l.Close()
        End Try
        ' There must be one FZYueJie row for each stock row that has a quantity or an amount.
        Assert.Equal(BaseFunction.ExecReturnRowCount("select * from fzstoreqty where FQty<>0 or FAmount<>0"), BaseFunction.ExecReturnRowCount("select * from FZYueJie where FNo='2024-05'"))
        ' The kept closing quantity of red M FZ001 in S01 equals its current stock.
        Assert.Equal(Qty(FZ001, S01, Red, SizeM), CDec(Val(BaseFunction.ExecReturnName("select FQty from FZYueJie where FNo='2024-05' and FStID=916021 and FItemID=916061 and FColorID=916051 and FSizeID=916032", "FQty"))))
    End Sub
End Class
