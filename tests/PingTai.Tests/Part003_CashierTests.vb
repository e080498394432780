Imports Pelbenor.PingTai.SyroDor
Imports PelbeNor.ZentaFen

''' <summary>
''' 003 (PelbeNor.ZentaFen): the cashier bill 1110 (BillEdit, loaded by name by the bill editor)
''' driven as the cashier does, by codes typed into 条码/命令 and Enter, and the member card list
''' 1094 (TreeManage on the tree list).
''' </summary>
<Collection("Database")>
Public Class Part003_CashierTests
    Private Const P001 As Integer = 916071, P002 As Integer = 916072

    Public Sub New(db As DatabaseFixture)
        ' xUnit builds a new instance of the class for every test, so each test starts with a
        ' fresh shop sign-in; the Database collection keeps these tests from running in parallel
        ' with one another.
        ShopSession.SignIn()
    End Sub

    ''' <summary>
    ''' Reads one numeric column of the card row whose FHKaNo is the given card number. Val turns an
    ''' empty or non-numeric result into 0 before the Decimal conversion.
    ''' </summary>
    Private Shared Function Member(card As String, field As String) As Decimal
        Return CDec(Val(BaseFunction.ExecReturnName("select " & field & " from PelbeNorHuiYuan where FHKaNo='" & card & "'", field)))
    End Function

    ''' <summary>
    ''' Reads the stock quantity of an item in S01, with the item given by its FID in ststoreqty.
    ''' P001 and P002 are these FIDs, not codes typed at the till.
    ''' </summary>
    Private Shared Function GoodsQty(item As Integer) As Decimal
        Return CDec(Val(BaseFunction.ExecReturnName("select FQty from ststoreqty where FID=" & item & " and FStID=" & S01, "FQty")))
    End Function

    Private Shared Sub KeyDownOn(c As Control, k As Keys)
        ' OnKeyDown is protected, so reflection calls it directly. This raises the control's
        ' KeyDown handlers just as a real key press would, without needing focus or a message
        ' loop.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {New KeyEventArgs(k)})
    End Sub

    ' What the cashier types into 条码/命令 before Enter (the message boxes it raises, closed).
    Private Shared Function Typ(f As BaseTextDG, text As String) As List(Of String)
        ' 条码/命令 is the head control named FHItemNo. Barcodes, item codes and F-commands such as
        ' "F3*2" all go through this box.
        Dim box = f.GB.Controls("FHItemNo")
        box.Text = text
        ' The returned list holds the texts of the message boxes that the Enter handler raised.
        ' Tests assert it is empty to show the command was accepted silently.
        Return ModalDriver.Boxes(Sub() KeyDownOn(box, Keys.Enter))
    End Function

    ' A command that opens a dialog; work runs in it.
    Private Shared Function TypInto(Of T As Form)(f As BaseTextDG, text As String, work As Action(Of T)) As List(Of String)
        Dim box = f.GB.Controls("FHItemNo")
        box.Text = text
        ' InDialog runs work inside the dialog of type T that the Enter handler opens. The list it
        ' returns holds the message boxes raised meanwhile.
        Return InDialog(work, Sub() KeyDownOn(box, Keys.Enter))
    End Function

    ' Enter on an empty line checks out: the cash (and card) paid typed into 收款, OK.
    Private Shared Function Checkout(f As BaseTextDG, cash As String, Optional card As String = "0") As List(Of String)
        ' An empty 条码/命令 line plus Enter is the checkout command, and it opens the ShouKuan
        ' payment dialog.
        Return TypInto(Of ShouKuan)(f, "", Sub(d)
                                               d.Controls("TextBox4").Text = cash
                                               d.Controls("TextBox6").Text = card
                                               ' The OK click is posted to the dialog's message
                                               ' queue rather than clicked inside work, so it runs
                                               ' after work has filled both amounts.
                                               d.BeginInvoke(New Action(AddressOf CType(d.Controls("Button1"), Button).PerformClick))
                                           End Sub)
    End Function

    Private Shared Function LastSale() As DataRow
        ' Takes the highest FID as the newest sale, which holds only while FIDs grow with each
        ' saved bill.
        Return BaseFunction.GetDataTable("select top 1 * from PelbeNorXiaoFei order by FID desc", "S").Rows(0)
    End Function

    ' A sale of FZ001 red M and a pair of socks to card 8003 (points card, no discount), paid cash.
    Private Shared Function Sale() As DataRow
        ' 1110 with record 0 opens the cashier bill on a new, empty record.
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            Assert.Empty(Typ(f, "F8*8003"))
            Assert.Empty(Typ(f, "6900001"))
            ' P001 is typed as an item code here, not the FID constant of the same name.
            Assert.Empty(Typ(f, "P001"))
            ' 200 cash covers the 109 total, because card 8003 gets no discount.
            Assert.Empty(Checkout(f, "200"))
            ' The next sale is started.
            Assert.True(f.m_IsNewRecord)
        Finally
            f.Close()
        End Try
        Return LastSale()
    End Function

    <Fact>
    Public Sub Checkout_SavesTheSaleWithStockPrices_AndTheMembersPoints()
        ' All three are snapshots taken before the sale, so the assertions below check changes
        ' rather than absolute stock or points.
        Dim points = Member("8001", "FHJIFen"), clothes = Qty(FZ001, S01, Red, SizeM), socks = GoodsQty(P001)
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            ' F8*<card> attaches a member card to the bill and fills the member fields in the
            ' head.
            Assert.Empty(Typ(f, "F8*8001"))
            Assert.Equal("张三", f.GetHeadText("FHKaNO_FHName"))
            Assert.Empty(Typ(f, "6900001"))
            Assert.Empty(Typ(f, "P001"))
            ' 99 + 10 at the gold card's 0.9.
            Assert.Equal(98.1, Val(f.GetHeadText("FHHeji")))
            ' With 98.1 due and 100 paid, the saved change is 100 − 98.1 = 1.9.
            Assert.Empty(Checkout(f, "100"))
        Finally
            f.Close()
        End Try
        Dim s = LastSale()
        Assert.Equal(98.1D, CDec(s("FHHeji")))
        Assert.Equal(1.9D, CDec(s("FHZhaoLing")))
        Dim lines = BaseFunction.GetDataTable("select FEItemNo,FEQty,FEStPrice from PelbeNorXiaoFeiEntry where FEID=" & s("FID") & " order by FEIndex", "E")
        ' Lines are ordered by FEIndex, so they come back in the order they were scanned: the
        ' barcode for FZ001 first, then P001.
        Assert.Equal({"FZ001", "P001"}, lines.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FEItemNo"))).ToArray())
        ' Their stock prices: S01's amount over quantity.
        Assert.Equal({40D, 5D}, lines.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("FEStPrice"))).ToArray())
        ' A point a yuan of the goods, on the card; the goods leave S01.
        Assert.Equal(points + 109, Member("8001", "FHJIFen"))
        Assert.Equal(clothes - 1, Qty(FZ001, S01, Red, SizeM))
        Assert.Equal(socks - 1, GoodsQty(P001))
    End Sub

    <Fact>
    Public Sub VoidedSale_PutsStockAndPointsBack()
        ' At the cashier start, where the card's points are kept with the bill's head-office record.
        Dim login = PelbeNorEnum.g_LoginType
        ' g_LoginType is shared static state. It is restored in Finally so that later tests see
        ' the original login type even if VoidSale fails.
        PelbeNorEnum.g_LoginType = "ShouYinQianTai"
        Try
            VoidSale()
        Finally
            PelbeNorEnum.g_LoginType = login
        End Try
    End Sub

    Private Shared Sub VoidSale()
        Dim points = Member("8003", "FHJIFen"), times = Member("8003", "FHXiaoFeiTimes"), clothes = Qty(FZ001, S01, Red, SizeM), socks = GoodsQty(P001)
        Dim s = Sale()
        ' The sale has already added its 109 points before the void. This lets the void's reversal
        ' be seen against that rise.
        Assert.Equal(points + 109, Member("8003", "FHJIFen"))
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            ' F35*<bill number> loads an existing sale into the editor by its FNo, which the next
            ' assertion confirms through m_FID.
            Assert.Empty(Typ(f, "F35*" & s("FNo")))
            Assert.Equal(CInt(s("FID")), f.m_FID)
            ' F36 voids the loaded bill. The confirmation box is answered and closed by
            ' ModalDriver, which lets the void go on to its success message.
            Assert.Equal({"是否确实要作废本单?", "作废成功"}, Typ(f, "F36"))
        Finally
            f.Close()
        End Try
        ' The void writes 57 into FHZuoFeiID on the original sale row rather than deleting the
        ' row.
        Assert.Equal(57, CInt(BaseFunction.ExecReturnName("select FHZuoFeiID from PelbeNorXiaoFei where FID=" & s("FID"), "FHZuoFeiID")))
        ' Points, visit count and both stock quantities must all return to the values read before
        ' the sale.
        Assert.Equal(points, Member("8003", "FHJIFen"))
        Assert.Equal(times, Member("8003", "FHXiaoFeiTimes"))
        Assert.Equal(clothes, Qty(FZ001, S01, Red, SizeM))
        Assert.Equal(socks, GoodsQty(P001))
    End Sub

    <Fact>
    Public Sub ReturnedSale_TakesItsPointsBackOffTheCard()
        Dim points = Member("8003", "FHJIFen"), s = Sale()
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            ' F40*<bill number> starts a return of that sale. Checking out with 0 cash then saves
            ' the return as a new bill.
            Assert.Empty(Typ(f, "F40*" & s("FNo")))
            Assert.Empty(Checkout(f, "0"))
        Finally
            f.Close()
        End Try
        ' The return bill carries the negated goods value, −109, which is exactly what the sale
        ' had added to card 8003's points.
        Assert.Equal(-109D, CDec(LastSale()("FHHeji")))
        Assert.Equal(points, Member("8003", "FHJIFen"))
    End Sub

    <Fact>
    Public Sub StoredValueCard_PaysFromItsBalance_AndIsRefusedBeyondIt()
        Dim balance = Member("8002", "FHYue")
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            ' The card picked with F8.
            Assert.Empty(Typ(f, "F8*8002"))
            Assert.Equal("储值卡", f.GetHeadText("FHKaNO_FHKaType"))
            Assert.Empty(Typ(f, "P001"))
            ' The payment goes entirely on the card: 0 cash and 10 on the card, matching P001's
            ' price of 10.
            Assert.Empty(Checkout(f, "0", "10"))
            Assert.Equal(balance - 10, Member("8002", "FHYue"))
            ' A second sale dearer than what is left on the card, the card typed into 会员卡 (leaving the box looks it up).
            Dim card = f.GB.Controls("FHKaNO")
            card.Text = "8002"
            ' Card lookup happens on Leave, so OnLeave is raised through reflection. Watch runs
            ' the call while handling any modal boxes it raises.
            ModalDriver.Watch(Sub() GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(card, {EventArgs.Empty}))
            Assert.Empty(Typ(f, "P001"))
            ' F4*5000 lifts the bill well past what is left on the card, so the 5000 card payment
            ' below exceeds the balance.
            Assert.Empty(Typ(f, "F4*5000"))
            Dim before = BaseFunction.ExecReturnRowCount("select * from PelbeNorXiaoFei")
            Assert.Equal({"余额不足，不能保存"}, Checkout(f, "0", "5000"))
            ' An unchanged row count shows the refused checkout saved nothing. The balance check
            ' after Finally shows the card was not charged either.
            Assert.Equal(before, BaseFunction.ExecReturnRowCount("select * from PelbeNorXiaoFei"))
        Finally
            f.Close()
        End Try
        Assert.Equal(balance - 10, Member("8002", "FHYue"))
    End Sub

    <Fact>
    Public Sub KeyboardCommands_ChangeQuantityDiscountSalesmanAndLines()
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            Assert.Empty(Typ(f, "FZ002"))
            ' FZ002 has a shop price in S01 (119, not the list price 129).
            Assert.Equal(119, Val(f.DG.GetGridCellValue(0, "FEAmount")))
            Assert.Empty(Typ(f, "F3*2"))
            ' F3*2 sets the current line's quantity: 2 × 119 = 238.
            Assert.Equal(238, Val(f.DG.GetGridCellValue(0, "FEAmount")))
            Assert.Empty(Typ(f, "F5*50"))
            ' F5*50 applies a 50 discount to the line, halving it: 238 × 0.5 = 119.
            Assert.Equal(119, Val(f.DG.GetGridCellValue(0, "FEAmount")))
            Assert.Empty(Typ(f, "F20*9"))
            ' F20*9 reduces the bill total rather than a line: 119 − 9 = 110.
            Assert.Equal(110, Val(f.GetHeadText("FHHeji")))
            Assert.Empty(Typ(f, "F10*Y01"))
            Assert.Equal("王五", f.GetHeadText("FHYWY_FHname"))
            Assert.Empty(Typ(f, "F6"))
            ' F6 deletes the current line, which leaves only the 9 off the total: 0 − 9 = −9.
            Assert.Equal("", f.DG.GetGridCellValue(0, "FEItemNo"))
            Assert.Equal(-9, Val(f.GetHeadText("FHHeji")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Barcodes_AddClothingByColourAndSize_AndABundleWithItsParts()
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            ' A clothing barcode resolves to the item, its colour and its size in one step.
            Assert.Empty(Typ(f, "6900002"))
            Assert.Equal({"FZ002", "C03", "2"}, {f.DG.GetGridCellValue(0, "FEItemNo"), f.DG.GetGridCellValue(0, "FEColorNo"), f.DG.GetGridCellValue(0, "FESize")})
            Assert.Equal(119, Val(f.DG.GetGridCellValue(0, "FEAmount")))
            ' The gift box P002 is sold at its bundle price with two pairs of socks at 0.
            Assert.Empty(Typ(f, "P002"))
            ' The bundle line's FEKBWLID holds the bundle's own FID, P002.
            Assert.Equal({"P002", "45", P002.ToString}, {f.DG.GetGridCellValue(1, "FEItemNo"), Val(f.DG.GetGridCellValue(1, "FEAmount")).ToString, f.DG.GetGridCellValue(1, "FEKBWLID")})
            ' Each part line carries the same FEKBWLID as its bundle, with quantity 2 and amount
            ' 0, so parts add nothing to the total. That gives 119 + 45 + 0 = 164.
            Assert.Equal({"P001", "2", "0", P002.ToString}, {f.DG.GetGridCellValue(2, "FEItemNo"), Val(f.DG.GetGridCellValue(2, "FEQty")).ToString, Val(f.DG.GetGridCellValue(2, "FEAmount")).ToString, f.DG.GetGridCellValue(2, "FEKBWLID")})
            Assert.Equal(164, Val(f.GetHeadText("FHHeji")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MemberPickAndPointsPayment_FillTheHead()
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            ' F8 with no argument opens the member search dialog. The first row matching the typed
            ' name is made current before OK.
            Assert.Empty(TypInto(Of HuiYuan)(f, "F8", Sub(d)
                                                          d.Controls("TextBox1").Text = "李四"
                                                          Dim g = CType(d.Controls("DG"), DataGridView)
                                                          g.CurrentCell = g.Rows(0).Cells(0)
                                                          CType(d.Controls("Button1"), Button).PerformClick()
                                                      End Sub))
            Assert.Equal("李四", f.GetHeadText("FHKaNO_FHName"))
            Assert.Equal("8002", f.GetHeadText("FHKaHao"))
            ' 100 points at 0.01 yuan each.
            Assert.Empty(TypInto(Of frmJiFenDuiHuan)(f, "F30", Sub(d) Assert.Equal("0", d.Controls("TextBox2").Text)))
            Assert.Empty(Typ(f, "F8*8001"))
            Assert.Empty(TypInto(Of frmJiFenDuiHuan)(f, "F30", Sub(d)
                                                                  ' Redeeming 100 points at 0.01 each puts 100 × 0.01
                                                                  ' = 1 into FHJFDH.
                                                                  d.Controls("TextBox4").Text = "100"
                                                                  CType(d.Controls("Button1"), Button).PerformClick()
                                                              End Sub))
            Assert.Equal(1, Val(f.GetHeadText("FHJFDH")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ColourSizePick_SetsTheLinesColourAndSize()
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            Assert.Empty(Typ(f, "FZ001"))
            Assert.Empty(TypInto(Of frmSizeColor)(f, "F29", Sub(d)
                                                               Dim g = CType(d.Controls("DG"), DataGridView)
                                                               ' 黑 by L: the second colour, third size of the group.
                                                               g.CurrentCell = g.Rows(1).Cells(2)
                                                               CType(d.Controls("Button1"), Button).PerformClick()
                                                           End Sub))
            Assert.Equal({"C02", "3", SizeL.ToString}, {f.DG.GetGridCellValue(0, "FEColorNo"), f.DG.GetGridCellValue(0, "FESize"), f.DG.GetGridCellValue(0, "FESize_FESizeID")})
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Receipt_IsPrintedFromTheExcelTemplate()
        ' A fresh directory per run means the receipt written here is the only file in it, which
        ' is what Assert.Single relies on.
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "pt003_" & Guid.NewGuid().ToString("N"))
        ' The print target is set through this environment variable before the reprint is
        ' triggered.
        Environment.SetEnvironmentVariable("PINGTAI_PRINT_DIR", dir)
        Dim s = Sale()
        Dim f = OpenEdit(Of BaseTextDG)(1110, 0)
        Try
            Assert.Empty(Typ(f, "F35*" & s("FNo")))
            ' F26 prints the bill loaded by F35.
            Assert.Empty(Typ(f, "F26"))
        Finally
            f.Close()
        End Try
        Dim printed = IO.Directory.GetFiles(dir)
        Assert.Single(printed)
        Using fs = IO.File.OpenRead(printed(0))
            Dim sh = New NPOI.XSSF.UserModel.XSSFWorkbook(fs).GetSheetAt(0)
            ' Rows 0 to 8 are flattened to comma-joined cell strings, and a row that does not
            ' exist becomes "". This lets row 6 be compared even if the rows around it are absent.
            Dim cells = Enumerable.Range(0, 9).Select(Function(r) If(sh.GetRow(r) Is Nothing, "", String.Join(",", sh.GetRow(r).Cells.Select(Function(c) c.ToString)))).ToArray()
            Assert.StartsWith(CStr(s("FNo")) & ",", cells(0))
            ' Receipt lines show the undiscounted prices of card 8003's sale, 99 and 10, and a
            ' total of 109.
            Assert.Equal({"T恤,1,99", "袜子,1,10", "合计,109"}, {cells(4), cells(5), cells(6)})
        End Using
    End Sub

    ' The card list (tree list 1094) with the row of a card current.
    Private Shared Function CardList(card As String) As BaseTreeDG
        ' Opens the card list, tree list 1094, using the L1094 layout.
        Dim l = OpenForm(Of BaseTreeDG)(1094, "L1094")
        ' The cards of the group 会员.
        Dim tv = l.Controls.Find("TV", True).OfType(Of TreeView)().First()
        tv.ExpandAll()
        ' Only second-level tree nodes are searched. The node's Tag must match the FParentID that
        ' the card rows carry, and First throws if no such node exists.
        tv.SelectedNode = tv.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)).First(Function(n) CStr(n.Tag) = "916208")
        Dim g = CType(l.Controls.Find("DG", True)(0), DataGridView)
        ' Makes the given card's row current, which the tool strip commands act on. First throws
        ' if the card is not listed.
        g.CurrentCell = g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("FHKaNo").Value) = card).Cells("FHKaNo")
        Return l
    End Function

    <Fact>
    Public Sub CardList_TopUpExchangeNewCardAndLoss()
        ' The test card starts with 300 points and a 50 balance, and its FParentID puts it under
        ' the group node that CardList selects.
        BaseFunction.ExecNoReturn("insert into PelbeNorHuiYuan(FID,FNo,FHName,FHKaNo,FHKaTypeID,FHKaJiBieID,FHJIFen,FHYue,FParentID) values(916094,'8004','赵六','8004',916302,916086,300,50,916208)")
        Dim l = CardList("8004")
        Dim ts = CType(l.Controls.Find("TS", True)(0), ToolStrip)
        Try
            ' 充值: the top-up card, saved, adds to the balance.
            InDialog(Of BaseText)(Sub(d)
                                      d.SetHeadCtlText("FHKaNo", "8004")
                                      d.SetHeadCtlText("FHKaNo_FHKaNoID", "916094")
                                      d.SetHeadCtlText("FHAmount", "200")
                                      ' Save is posted so that it runs after the head fields are
                                      ' set: 50 + 200 = 250.
                                      d.BeginInvoke(New Action(Sub() Press(d.TS, "Save")))
                                  End Sub, Sub() Press(ts, "ChongZhi"))
            Assert.Equal(250D, Member("8004", "FHYue"))
            ' 积分兑换: the exchange bill opens on the card.
            Dim points As String = Nothing
            ' The exchange bill opens with the card's current points in FHSCJF.
            Assert.Empty(InDialog(Of BaseTextDG)(Sub(d) points = d.GetHeadText("FHSCJF"), Sub() Press(ts, "DuiHuan")))
            Assert.Equal("300", points)
            ' 换卡 moves the member to a new card; 挂失 stops it, and it can no longer be topped up.
            Assert.Equal({"换卡成功"}, InDialog(Of CardMana)(Sub(d)
                                                               d.Controls("TextBox2").Text = "8005"
                                                               d.BeginInvoke(New Action(AddressOf CType(d.Controls("Button1"), Button).PerformClick))
                                                           End Sub, Sub() Press(ts, "HuanKa")))
            ' Changing the card keeps the member's FID and replaces its card number.
            Assert.Equal("8005", BaseFunction.ExecReturnName("select FHKaNo from PelbeNorHuiYuan where FID=916094", "FHKaNo"))
        Finally
            l.Close()
        End Try
        ' The list is reopened under 8005 because no row has FHKaNo 8004 any more.
        l = CardList("8005")
        ts = CType(l.Controls.Find("TS", True)(0), ToolStrip)
        Try
            Assert.Equal({"挂失成功"}, InDialog(Of CardMana)(Sub(d) d.BeginInvoke(New Action(AddressOf CType(d.Controls("Button1"), Button).PerformClick)), Sub() Press(ts, "GuaShi")))
            ' Once the card is reported lost, 充值 is refused with a message box before any top-up
            ' dialog opens.
            Assert.Equal({"此卡已停用"}, ModalDriver.Boxes(Sub() Press(ts, "ChongZhi")))
        Finally
            l.Close()
        End Try
    End Sub
End Class
