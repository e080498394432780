Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 016 Pelbenor.SaleSystem on the SQL Server stand-in, from the menus: receipt (1006) Excel import,
''' default store and number prefix; pinyin entry, store prices and the stock move of a transfer
''' (1085); supplier prices of a purchase order (1023); BOM explosion (10087); barcodes (10101).
''' </summary>
<Collection("Database")>
Public Class Part016_SaleTests
    ''' <summary>
    ''' Taking the fixture puts this class in the "Database" collection, whose tests xUnit runs one
    ''' at a time against the same database; nothing from it is kept.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
    End Sub

    Private Shared Sub Type(dg As DataGridView, row As Integer, col As String, value As Object)
        ' Passes straight to the distribution tests' helper, so cells here are filled exactly as
        ' there.
        Part002_DistributionTests.Type(dg, row, col, value)
    End Sub

    ' Cells of a line, joined by "|" (numbers without trailing zeros).
    Private Shared Function Cells(dg As DataGridView, row As Integer, ParamArray cols As String()) As String
        ' Each named cell of the row becomes one field. A numeric value that is not a string
        ' prints with up to four decimals and no trailing zeros, so 5.0000 gives "5" and 3.80
        ' gives "3.8". Strings pass unchanged even when they look numeric, so codes such as "2001"
        ' or "01" keep their form. A cell with no value joins as an empty field, which is how
        ' "奶油|" shows a blank price.
        Return String.Join("|", cols.Select(Function(c)
                                                Dim v = dg.Rows(row).Cells(c).Value
                                                Return If(IsNumeric(v) AndAlso TypeOf v IsNot String, CDec(v).ToString("0.####"), CStr(v))
                                            End Function))
    End Function

    Private Shared Function Head(f As BaseTextDG, ParamArray names As String()) As String
        ' Gives the same "|"-joined form as Cells, but for head fields read through GetHeadText.
        Return String.Join("|", names.Select(Function(n) f.GetHeadText(n)))
    End Function

    Private Shared Function Stock(item As Integer, store As Integer) As String
        ' Reads the stock row of one item in one store. The caller gets "qty|amount" with at most
        ' two decimals, for example "100.5|402", or "none" when the store has no row for the item.
        Dim t = BaseFunction.GetDataTable("select FQty,FAmount from ststoreqty where FID=" & item & " and FStID=" & store, "T")
        Return If(t.Rows.Count = 0, "none", CDec(t.Rows(0)("FQty")).ToString("0.##") & "|" & CDec(t.Rows(0)("FAmount")).ToString("0.##"))
    End Function

    ' Pumps the message loop (timers tick) until done holds, at most 10 s; a message box fails the test.
    Private Shared Sub WaitFor(done As Func(Of Boolean))
        ' The deadline is fixed once before the loop, so the wait lasts at most ten seconds
        ' however often the condition is checked.
        Dim until = Now.AddSeconds(10)
        ModalDriver.Watch(Sub()
                              Do Until done() OrElse Now > until
                                  ' DoEvents lets timer ticks and form events run on this same
                                  ' thread; the short sleep keeps the loop from spinning.
                                  Application.DoEvents()
                                  Threading.Thread.Sleep(20)
                              Loop
                          End Sub)
        ' done is asked once more after the loop, so a wait that ended at the deadline still
        ' passes if the condition came true at the last moment.
        Assert.True(done(), "timed out")
    End Sub

    <Fact>
    Public Sub Receipt_TwoLinesImportedFromExcel()
        ' A fresh name in the temp folder for each run keeps runs from sharing a workbook; the
        ' Finally below deletes it.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "pingtai-1006-" & Guid.NewGuid().ToString("N") & ".xlsx")
        Using wb As New NPOI.XSSF.UserModel.XSSFWorkbook()
            Dim sheet = wb.CreateSheet("入库")
            ' A header row comes first, then three rows: two with delivery number D001 and one
            ' with an empty delivery number. The assertion below expects only the two D001 rows to
            ' become lines.
            Dim data = {({"送货单号", "货号"}), ({"D001", "1001"}), ({"D001", "2001"}), ({"", "2002"})}
            For r As Integer = 0 To data.Length - 1
                Dim row = sheet.CreateRow(r)
                ' Every cell is written as text, including the item codes.
                For c As Integer = 0 To 1 : row.CreateCell(c).SetCellValue(data(r)(c)) : Next
            Next
            ' The workbook is written out before the Using ends, so the file is complete when the
            ' import reads it.
            Using s As New IO.FileStream(file, IO.FileMode.Create) : wb.Write(s) : End Using
        End Using
        Try
            Using desk As New SalesDesk
                ' This is the list form of the menu; Edit then opens the new-bill form from it and
                ' runs the checks inside.
                Dim list = CType(desk.Open(917020), BaseDGView)
                SalesDesk.Edit(Of BaseTextDG)(list, "Add", Sub(f)
                                                              ' PickFile gets the workbook path together with the
                                                              ' click on the DaoRu toolbar item, so the import
                                                              ' started by that click reads this file.
                                                              ModalDriver.PickFile(file, ModalDriver.Clicking(f.TS, "DaoRu"))
                                                              ' The grid's blank new row is skipped, and each real
                                                              ' line becomes "delivery no|item|name|item id|qty".
                                                              ' The sheet has no quantity column, yet the expected
                                                              ' lines carry a quantity of 1.
                                                              Dim lines = f.DG.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) Cells(f.DG, r.Index, "FHNo", "FEItemNo", "FEItemNo_FEItemName", "FEItemNo_FEItemNoID", "FEQty")).ToArray()
                                                              Assert.Equal({"D001|1001|奶油蛋糕|917201|1", "D001|2001|面粉|917203|1"}, lines)
                                                          End Sub)
            End Using
        Finally
            ' Runs even when an assertion fails, so no temp workbook is left behind.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub Receipt_GetsTheStoreOfTheBranchAndItsNumberPrefix()
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917020), BaseDGView)
            Dim fno As String = Nothing
            SalesDesk.Edit(Of BaseTextDG)(list, "Add", Sub(f)
                                                          ' Before any typing, the new receipt's head already
                                                          ' holds store 01, with the name 总仓 and id 917401.
                                                          Assert.Equal("01|总仓|917401", Head(f, "FHSelStNo", "FHSelStNo_FHName", "FHSelStNo_FHSelStNoID"))
                                                          Type(f.DG, 0, "FEItemNo", "2001")
                                                          Type(f.DG, 0, "FEQty", 5)
                                                          ' The line's own store is copied from the head's
                                                          ' store once the item is entered.
                                                          Assert.Equal("面粉|01|917401", Cells(f.DG, 0, "FEItemNo_FEItemName", "FEStNo", "FEStNo_FEStNoID"))
                                                          ' Click returns the texts of the message boxes the
                                                          ' save raised; exactly one, the success message, is
                                                          ' expected.
                                                          Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
                                                          ' The bill number is read inside the callback, while
                                                          ' the form is still open.
                                                          fno = f.GetHeadText("FNo")
                                                      End Sub)
            Assert.StartsWith("ZC", fno)
            ' Exactly one joined head-and-line row must match the saved number, the head store,
            ' item 917203, quantity 5 and the line store.
            Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from StInStore a,StInStoreEntry b where a.FID=b.FEID and a.FNo='" & fno & "' and a.FHSelStNoID=917401 and b.FEItemNoID=917203 and b.FEQty=5 and b.FEStNoID=917401"))
        End Using
    End Sub

    ' "t" typed after "b" in the item cell of the first line: the stock pick lists 白糖 (BT) in store 01, the user takes it.
    Private Shared Sub TypePinyin(f As BaseTextDG)
        ' The first line's item cell must be current before editing starts, so that the editing
        ' control below is that cell's box.
        f.DG.CurrentCell = f.DG.Rows(0).Cells("FEItemNo")
        ' BeginEdit is called only when the cell is not already in edit mode, so EditingControl is
        ' set either way.
        If Not f.DG.IsCurrentCellInEditMode Then f.DG.BeginEdit(True)
        Dim box = f.DG.EditingControl
        ' Setting Text raises no key event, so the lookup is started only by the key press below,
        ' with "b" already in the box.
        box.Text = "b"
        ' RunModal performs the key press, then runs the checks on the ItemSelect dialog it brings
        ' up.
        ModalDriver.RunModal(Of Pelbenor.PingTai.ElsaNix.ItemSelect)(
            Sub(d)
                Dim g = CType(d.Controls.Find("DG", True)(0), DataGridView)
                ' Exactly one candidate is listed, not counting the new row.
                Assert.Equal(1, g.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
                ' OnDoubleClick is protected on Control, hence the reflection. Raising it on the
                ' list takes the single candidate as a user's double click would.
                GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {EventArgs.Empty})
            End Sub,
            Sub() GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New KeyPressEventArgs("t"c)}))
    End Sub

    <Fact>
    Public Sub TransferAndReceipt_ItemPickedByItsPinyinInitials()
        Using desk As New SalesDesk
            SalesDesk.Edit(Of BaseTextDG)(CType(desk.Open(917022), BaseDGView), "Add", Sub(f)
                                                                                          TypePinyin(f)
                                                                                          ' The line gets quantity 10 and price 6, and the
                                                                                          ' amount is their product: 10 × 6 = 60.
                                                                                          Assert.Equal("2004|白糖|917206|10|6|60", Cells(f.DG, 0, "FEItemNo", "FEItemNo_FEItemName", "FEItemNo_FEItemNoID", "FEQty", "FEPrice", "FEAmount"))
                                                                                          ' The out store in the transfer head is filled with
                                                                                          ' store 01 as well.
                                                                                          Assert.Equal("01|917401", Head(f, "FHStDiaoChu", "FHStDiaoChu_FHStDiaoChuID"))
                                                                                      End Sub)
            ' The receipt takes item, unit and store into the line.
            SalesDesk.Edit(Of BaseTextDG)(CType(desk.Open(917020), BaseDGView), "Add", Sub(f)
                                                                                          TypePinyin(f)
                                                                                          ' On a receipt, the same pick also fills the unit
                                                                                          ' and the line's store.
                                                                                          Assert.Equal("2004|白糖|kg|917206|01|917401", Cells(f.DG, 0, "FEItemNo", "FEItemNo_FEItemName", "FEItemNo_FEUnit", "FEItemNo_FEItemNoID", "FEStNo", "FEStNo_FEStNoID"))
                                                                                      End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Transfer_TakesTheStorePrice_AndMovesTheStockByItsChange()
        ' Holds the quantity and amount of item 917203 in store 01 before the transfer, as
        ' decimals; the expected price and stock below are worked out from them.
        Dim before = Stock(917203, 917401).Split("|"c).Select(Function(x) CDec(x)).ToArray()
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917022), BaseDGView)
            Dim fid As Integer
            SalesDesk.Edit(Of BaseTextDG)(list, "Add", Sub(f)
                                                          ' Leave follows each head entry, so the form handles
                                                          ' the typed store code as it does when the user
                                                          ' moves out of the box.
                                                          f.SetHeadCtlText("FHStDiaoChu", "01") : ModalDriver.Leave(f, "FHStDiaoChu")
                                                          f.SetHeadCtlText("FHStDiaoRu", "01") : ModalDriver.Leave(f, "FHStDiaoRu")
                                                          Type(f.DG, 0, "FEItemNo", "2001")
                                                          Type(f.DG, 0, "FEQty", 10)
                                                          ' The store price is amount over quantity. With 100
                                                          ' in stock worth 400 it is 4, so the line shows
                                                          ' price 4, amount 40 for ten units and sale price 4.
                                                          Dim price = before(1) / before(0)
                                                          Assert.Equal(String.Join("|", price.ToString("0.##"), (price * 10).ToString("0.##"), price.ToString("0.##")), Cells(f.DG, 0, "FEPrice", "FEAmount", "FESalePrice"))
                                                          ' Out store and in store are both 01 here, so the
                                                          ' save is refused with a single message and nothing
                                                          ' moves.
                                                          Assert.Equal({"调出仓库和调入仓库不能相同"}, ModalDriver.Click(f.TS, "Save"))
                                                          f.SetHeadCtlText("FHStDiaoRu", "02") : ModalDriver.Leave(f, "FHStDiaoRu")
                                                          Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
                                                          ' Keeps the saved bill's id, used after the form
                                                          ' closes to pick its row in the list.
                                                          fid = f.m_FID
                                                      End Sub)
            ' Ten units left store 01, and store 02 (id 917402) holds exactly ten, which assumes
            ' it had no stock of the item before.
            Assert.Equal((before(0) - 10).ToString("0.##"), Stock(917203, 917401).Split("|"c)(0))
            Assert.Equal("10", Stock(917203, 917402).Split("|"c)(0))
            ' The line changed from 10 to 15: only the difference moves.
            SelectRow(list, fid)
            SalesDesk.Edit(Of BaseTextDG)(list, "Edit", Sub(f)
                                                           Type(f.DG, 0, "FEQty", 15)
                                                           Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
                                                       End Sub)
            ' After the line changed from 10 to 15, store 01 is down by 15 in all and store 02
            ' holds 15. The re-save moved only the extra 5, not another 15.
            Assert.Equal((before(0) - 15).ToString("0.##"), Stock(917203, 917401).Split("|"c)(0))
            Assert.Equal("15", Stock(917203, 917402).Split("|"c)(0))
        End Using
    End Sub

    <Fact>
    Public Sub PurchaseOrder_TakesTheSuppliersPriceOfTheDateAndLocksIt()
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917021), BaseDGView)
            SalesDesk.Edit(Of BaseTextDG)(list, "Add", Sub(f)
                                                          ' Supplier S01 is set first, so the item entered
                                                          ' next can be priced from that supplier.
                                                          f.SetHeadCtlText("FHBsSuppno", "S01") : ModalDriver.Leave(f, "FHBsSuppno")
                                                          Type(f.DG, 0, "FEItemNo", "2001")
                                                          ' Flour gets the supplier's price of 3.8.
                                                          Assert.Equal("面粉|3.8", Cells(f.DG, 0, "FEItemNo_FEItemName", "FEPrice"))
                                                          ' A price taken from the supplier is locked against
                                                          ' typing.
                                                          Assert.True(f.DG.Rows(0).Cells("FEPrice").ReadOnly)
                                                          ' A line inserted above (增行) with an item the supplier has no price for stays open for a typed price.
                                                          ModalDriver.Click(f.TS, "AddRow")
                                                          ' AddRow put a blank line above the flour line, so
                                                          ' the new item goes into row 0 and flour moves to
                                                          ' row 1.
                                                          Type(f.DG, 0, "FEItemNo", "2002")
                                                          ' The supplier has no price for 2002, so the price
                                                          ' stays empty and the cell stays open.
                                                          Assert.Equal("奶油|", Cells(f.DG, 0, "FEItemNo_FEItemName", "FEPrice"))
                                                          Assert.False(f.DG.Rows(0).Cells("FEPrice").ReadOnly)
                                                          ' The earlier line keeps its price after being
                                                          ' pushed down.
                                                          Assert.Equal("面粉|3.8", Cells(f.DG, 1, "FEItemNo_FEItemName", "FEPrice"))
                                                      End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub BomExplosion_ProductAndQuantityGiveTheLinesOfItsBom()
        Using desk As New SalesDesk
            ' This menu opens the entry form itself, not a list.
            Dim f = CType(desk.Open(917023), BaseTextDG)
            ' The first line's item cell is made current before the head is filled, as when a user
            ' stands in the grid.
            ModalDriver.Watch(Sub() f.DG.CurrentCell = f.DG.Rows(0).Cells("FEItemNo"))
            ' Product 1001 and quantity 25 are entered in the head; leaving each box lets the form
            ' react to it.
            f.SetHeadCtlText("FHItem", "1001") : ModalDriver.Leave(f, "FHItem")
            f.SetHeadCtlText("FHQty", "25") : ModalDriver.Leave(f, "FHQty")
            Dim lines = f.DG.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) Cells(f.DG, r.Index, "FEItemNo", "FEQty", "FEPrice", "FEAmount")).ToArray()
            ' The lines scale the product's BOM by 25: quantities 5, 2.5 and 1.25, that is 0.2,
            ' 0.1 and 0.05 per product. Each amount is quantity times price: 5 × 4 = 20, 2.5 × 30
            ' = 75 and 1.25 × 6 = 7.5.
            Assert.Equal({"2001|5|4|20", "2002|2.5|30|75", "2004|1.25|6|7.5"}, lines)
            ' The user moves on in the grid: the first line keeps its item.
            ModalDriver.Watch(Sub() f.DG.CurrentCell = f.DG.Rows(2).Cells("FEQty"))
            ' Moving the current cell to the third line must not clear or change the first line's
            ' item.
            Assert.Equal("2001", f.DG.Rows(0).Cells("FEItemNo").Value)
        End Using
    End Sub

    <Fact>
    Public Sub Barcodes_ScannedInAndOut_AndOnlyAnUnshippedStockInIsDeletedWithItsStock()
        ' Sums the stock of item 917202 in store 01. Val reads the returned text as a number, so
        ' empty text counts as 0.
        Dim qty = Function() CDec(Val(BaseFunction.ExecReturnName("select sum(FQty) FQty from ststoreqty where FID=917202 and FStID=917401", "FQty")))
        ' Later checks compare against this baseline, so any earlier stock of the item does not
        ' matter.
        Dim q0 = qty()
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917024), BaseDGView)
            ' The list toolbar offers the three barcode actions under their keys.
            Assert.Equal({"条码入库", "条码出库", "条码调拨"}, {"RuKu", "ChuKu", "DiaoBo"}.Select(Function(k) list.DgView.TS.Items(k).Text).ToArray())
            SalesDesk.Edit(Of BaseText)(list, "RuKu", Sub(f)
                                                         Assert.Equal("条码入库", f.Text)
                                                         f.SetHeadCtlText("FHStNo", "01") : ModalDriver.Leave(f, "FHStNo")
                                                         ' Each serial is typed into the FNo box and the form
                                                         ' stores it by itself, so the test waits for the row
                                                         ' instead of pressing Save.
                                                         For Each sn In {"SN1002A001", "SN1002A002"}
                                                             f.SetHeadCtlText("FNo", sn)
                                                             ' The saved row must record item 917202 and store 01
                                                             ' for that serial.
                                                             WaitFor(Function() BaseFunction.ExecReturnRowCount("select * from TMRuKu where FNo='" & sn & "' and FHItemNoID=917202 and FHStNoID=917401") = 1)
                                                         Next
                                                     End Sub)
            ' Each serial stocked in adds one unit.
            Assert.Equal(q0 + 2, qty())
            SalesDesk.Edit(Of BaseText)(list, "ChuKu", Sub(f)
                                                          f.SetHeadCtlText("FHStNoChu", "01") : ModalDriver.Leave(f, "FHStNoChu")
                                                          f.SetHeadCtlText("FNo", "SN1002A001")
                                                          ' Stocking out marks the serial's stock-in row with
                                                          ' FHYiChuKu = 1 and keeps the row.
                                                          WaitFor(Function() BaseFunction.ExecReturnRowCount("select * from TMRuKu where FNo='SN1002A001' and FHYiChuKu=1") = 1)
                                                      End Sub)
            ' One of the two units has left, so stock is one above the baseline.
            Assert.Equal(q0 + 1, qty())
            ' The shipped serial cannot be deleted; the one still in stock is, and leaves the stock.
            Dim rowOf = Function(sn As String) CInt(BaseFunction.ExecReturnName("select FID from TMRuKu where FNo='" & sn & "'", "FID"))
            SelectRow(list, rowOf("SN1002A001"))
            ' Deleting the shipped serial is refused. Contains is used because the refusal need
            ' not be the only message shown.
            Assert.Contains(ModalDriver.Click(list.DgView.TS, "Delete"), Function(m) m.Contains("此条码已经出库不能删除"))
            ' The refused delete left the stock unchanged.
            Assert.Equal(q0 + 1, qty())
            SelectRow(list, rowOf("SN1002A002"))
            ' The only message is the prompt for one bill; after it, the row is gone and its unit
            ' has left the stock.
            Assert.Equal({"总共将删除: 1 张单据.点<是>确认删除,点<否>取消删除"}, ModalDriver.Click(list.DgView.TS, "Delete"))
            Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from TMRuKu where FNo='SN1002A002'"))
            Assert.Equal(q0, qty())
        End Using
    End Sub

    <Fact>
    Public Sub Barcodes_StoreChangedBetweenScansOfOneItem_StockGoesToTheNewStore()
        Try
            Using desk As New SalesDesk
                Dim list = CType(desk.Open(917024), BaseDGView)
                ' One serial of the bread into store 01, then the user switches to store 02 and scans another serial of it.
                SalesDesk.Edit(Of BaseText)(list, "RuKu", Sub(f)
                                                             ' Each entry gives the store code to select, the
                                                             ' serial to scan and the store id the saved row must
                                                             ' carry.
                                                             For Each scan In {({"01", "SN1002A011", "917401"}), ({"02", "SN1002A012", "917402"})}
                                                                 ' The store is changed between the two scans of the
                                                                 ' same item.
                                                                 f.SetHeadCtlText("FHStNo", scan(0)) : ModalDriver.Leave(f, "FHStNo")
                                                                 f.SetHeadCtlText("FNo", scan(1))
                                                                 ' The second serial must be saved against the new
                                                                 ' store, not the store of the first scan.
                                                                 WaitFor(Function() BaseFunction.ExecReturnRowCount("select * from TMRuKu where FNo='" & scan(1) & "' and FHItemNoID=917202 and FHStNoID=" & scan(2)) = 1)
                                                             Next
                                                         End Sub)
            End Using
            ' Store 02 now holds the second serial.
            Assert.Equal("1|0", Stock(917202, 917402))
        Finally
            ' The update runs before the deletes because its subquery counts the first serial's
            ' row in store 01. It takes back exactly the unit this test added there, or nothing if
            ' that row is missing. Then store 02's row and both serial rows are removed.
            BaseFunction.ExecNoReturn("update ststoreqty set FQty=FQty-(select count(*) from TMRuKu where FNo='SN1002A011' and FHStNoID=917401) where FID=917202 and FStID=917401" & vbCrLf &
                                      "delete from ststoreqty where FID=917202 and FStID=917402" & vbCrLf &
                                      "delete from TMRuKu where FNo in ('SN1002A011','SN1002A012')")
        End Try
    End Sub
End Class
