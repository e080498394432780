Imports Pelbenor.PingTai.SyroDor
Imports PelbeNor.XianJinZhang

''' <summary>
''' 034 cash journal (PelbeNor.XianJinZhang: QueryTrans on the lists, LiuShuiZhang on the cards) from
''' the business menu 现金. Sample rows: account 1001 (人民币, opening balance 1000), 1002 (美元,
''' rate 7.2), 客户甲 with an open delivery of 500 and a prepayment of 300, 供应商甲 with an open
''' receipt of 400 and an advance of 100, all in January 2026.
''' </summary>
<Collection("Database")>
Public Class Part034_CashTests
    Inherits SignedInTests

    ''' <summary>
    ''' The constructor takes the fixture only so that xUnit hands the shared "Database" collection
    ''' fixture to this class. Nothing from it is kept.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
    End Sub

    ' The user types into a head field and leaves it.
    Private Shared Sub Enter(card As BaseText, field As String, text As String)
        ' Only setting Text would not run the card's leave handling, which fills dependent fields.
        ' For example, entering account "1001" fills its name "现金".
        Dim ctl = card.GB.GetHeadControl(field)
        ctl.Text = text
        ' OnLeave is protected on Control, so reflection raises it here, as if focus had left the
        ' field after typing.
        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl, {EventArgs.Empty})
    End Sub

    Private Shared Sub Choose(card As BaseText, field As String, item As String)
        Dim cb = CType(card.GB.GetHeadControl(field), ComboBox)
        ' If the item is not among the combo's items, IndexOf gives -1, and the combo is left with
        ' no selection instead of throwing.
        cb.SelectedIndex = cb.Items.IndexOf(item)
    End Sub

    Private Shared Function LastBalance(account As Integer) As Decimal
        ' This takes the balance of the account's entry with the highest FID, so it follows entry
        ' order, not date. Val reads the leading number of the returned text, so text that is not
        ' a number counts as 0.
        Return CDec(Val(BaseFunction.ExecReturnName("select top 1 FHYuE from BsShouKuanDan where FHZhanDianNoID=" & account & " order by FID desc", "FHYuE")))
    End Function

    <Fact>
    Public Sub JournalEntry_ContinuesTheAccountsBalance()
        ' The stored balance of account 918431 (code 1001) is read before any entry is added, so
        ' the card's carried-over balance and the saved row can be compared with it.
        Dim opening = LastBalance(918431)
        WithMenu(918031, Sub(list As BaseDGView)
                             Dim saved As List(Of String) = Nothing
                             ' Add opens the card modally. The lambda runs while the card is
                             ' shown, and its dialogs are collected.
                             ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Add"),
                                 Sub(card)
                                     Choose(card, "FHShouZhiType_FName", "收入")
                                     Enter(card, "FHZhanDianNo", "1001")
                                     Assert.Equal("现金", card.GetHeadText("FHZhanDianNo_FHZhanDianName"))
                                     ' FHYuE1 is the balance before this entry, taken from the
                                     ' account's last stored balance. FHYuE adds the income, so an
                                     ' opening of 1000 with 200 income shows 1200.
                                     Assert.Equal(opening, CDec(Val(card.GetHeadText("FHYuE1"))))
                                     card.GB.GetHeadControl("FHShouRu").Text = "200"
                                     Assert.Equal(opening + 200, CDec(Val(card.GetHeadText("FHYuE"))))
                                     card.SetHeadCtlText("FHRemark", "034-4")
                                     saved = ModalDriver.Click(card.TS, "Save")
                                 End Sub)
                             ' Only the absence of an exception text is checked here; the exact
                             ' save message is not.
                             Assert.DoesNotContain(saved, Function(s) s.Contains("Exception"))
                             ' An entry with both income and expense is refused and not written.
                             Dim refused As List(Of String) = Nothing
                             ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Add"),
                                 Sub(card)
                                     Choose(card, "FHShouZhiType_FName", "收入")
                                     Enter(card, "FHZhanDianNo", "1001")
                                     card.GB.GetHeadControl("FHShouRu").Text = "5"
                                     card.GB.GetHeadControl("FHZhiChu").Text = "5"
                                     card.SetHeadCtlText("FHRemark", "034-4 refused")
                                     refused = ModalDriver.Click(card.TS, "Save")
                                 End Sub)
                             ' Entering income and expense together gives exactly this one
                             ' message. The second lambda also ends without a stored row.
                             Assert.Equal({"收入和支出必需且只能录入一个！"}, refused)
                         End Sub)
        Dim row = BaseFunction.GetDataTable("select * from BsShouKuanDan where FHRemark='034-4'", "T").Rows(0)
        ' The card turned code 1001 into account id 918431 and 收入 into type 918131. Both balances
        ' were stored as the card showed them.
        Assert.Equal({918431D, 918131D, 200D, opening, opening + 200}, {CDec(row("FHZhanDianNoID")), CDec(row("FHShouZhiTypeID")), CDec(row("FHShouRu")), CDec(row("FHYuE1")), CDec(row("FHYuE"))})
        Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from BsShouKuanDan where FHRemark='034-4 refused'"))
    End Sub

    <Fact>
    Public Sub Transfer_WritesBothAccountsAtTheExchangeRate()
        ' 918432 is account 1002, the foreign-currency account with rate 7.2. Its balance is read
        ' so the outgoing side can be checked.
        Dim opening = LastBalance(918431), openingOut = LastBalance(918432)
        WithMenu(918032, Sub(list As BaseDGView)
                             ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Add"),
                                 Sub(card)
                                     Choose(card, "FHShouZhiType_FName", "转账")
                                     ' After 转账 is chosen, the outgoing account can be typed in,
                                     ' while income is read-only because the card derives it.
                                     Assert.False(CType(card.GB.GetHeadControl("FHZHChu"), TextBox).ReadOnly)
                                     Assert.True(CType(card.GB.GetHeadControl("FHShouRu"), TextBox).ReadOnly)
                                     card.SetHeadCtlText("FNo", "ZZ034")
                                     card.SetHeadCtlText("FHRemark", "034-4 transfer")
                                     Enter(card, "FHZhanDianNo", "1001")
                                     Enter(card, "FHZHChu", "1002")
                                     ' The rate appears only after leaving the outgoing-account
                                     ' field with 1002.
                                     Assert.Equal(7.2, Val(card.GetHeadText("FHHuiLv")))
                                     card.GB.GetHeadControl("FHZhiChu").Text = "100"
                                     ' The expense of 100 in account 1002 times the rate 7.2 gives
                                     ' 720 as income in account 1001.
                                     Assert.Equal(720.0, Val(card.GetHeadText("FHShouRu")))
                                     Assert.Equal(opening + 720, CDec(Val(card.GetHeadText("FHYuE"))))
                                     Assert.Equal(openingOut - 100, CDec(Val(card.GetHeadText("FHYuEChu"))))
                                     ' Saved as a pair; the card goes on to a new entry, asking first about the
                                     ' changed (already stored) figures: 否 leaves them.
                                     Assert.Equal({"保存成功", "数据已修改，是否需要保存"}, ModalDriver.Click(card.TS, "Save", DialogResult.No))
                                     Assert.True(card.m_IsNewRecord)
                                     ' After saving, the card is a blank new record, so the
                                     ' outgoing account is empty.
                                     Assert.Equal("", card.GetHeadText("FHZHChu"))
                                 End Sub)
                         End Sub)
        Dim rows = BaseFunction.GetDataTable("select * from BsShouKuanDan where FHRemark='034-4 transfer' order by FID", "T").Rows
        ' One transfer is stored as two rows. Ordered by FID, the receiving side comes first.
        Assert.Equal(2, rows.Count)
        ' The receiving row keeps the typed number, has income 720 and no expense, and continues
        ' account 918431's balance. Both rows carry source type 1067.
        Assert.Equal({"ZZ034", "918431", "720", "0", (opening + 720).ToString("0"), "1067"}, {rows(0)("FNo"), rows(0)("FHZhanDianNoID"), CDec(rows(0)("FHShouRu")).ToString("0"), CDec(rows(0)("FHZhiChu")).ToString("0"), CDec(rows(0)("FHYuE")).ToString("0"), rows(0)("FHSourTypeID")}.Select(Function(o) o.ToString).ToArray())
        ' The paying row gets the number with "_1" appended, has expense 100 and no income, and
        ' lowers account 918432 by 100.
        Assert.Equal({"ZZ034_1", "918432", "0", "100", (openingOut - 100).ToString("0"), "1067"}, {rows(1)("FNo"), rows(1)("FHZhanDianNoID"), CDec(rows(1)("FHShouRu")).ToString("0"), CDec(rows(1)("FHZhiChu")).ToString("0"), CDec(rows(1)("FHYuE")).ToString("0"), rows(1)("FHSourTypeID")}.Select(Function(o) o.ToString).ToArray())
    End Sub

    <Fact>
    Public Sub JournalList_DeleteRecomputesLaterBalances_EditOfATransferRowOpensItsSource()
        ' A throwaway account gets a chain of balances: 0→100 (T1), 100→150 (T2), 150→120 (T3). It
        ' also gets T1_2, a type-1067 row whose FHSourID points at T1 and whose balances are not
        ' set.
        BaseFunction.ExecNoReturn("insert into BsAccNo(FID,FNo,FHName,FHBiBieID) values(918980,'T034','测试户',918421)" & vbCrLf &
            "insert into BsShouKuanDan(FID,FNo,FHZhanDianNoID,FHShouZhiTypeID,FHShouRu,FHZhiChu,FHYuE1,FHYuE) values(918981,'T1',918980,918131,100,0,0,100)" & vbCrLf &
            "insert into BsShouKuanDan(FID,FNo,FHZhanDianNoID,FHShouZhiTypeID,FHShouRu,FHZhiChu,FHYuE1,FHYuE) values(918982,'T2',918980,918131,50,0,100,150)" & vbCrLf &
            "insert into BsShouKuanDan(FID,FNo,FHZhanDianNoID,FHShouZhiTypeID,FHShouRu,FHZhiChu,FHYuE1,FHYuE) values(918983,'T3',918980,918132,0,30,150,120)" & vbCrLf &
            "insert into BsShouKuanDan(FID,FNo,FHZhanDianNoID,FHShouZhiTypeID,FHZhiChu,FHSourTypeID,FHSourID) values(918984,'T1_2',918980,10049,10,1067,918981)")
        ' The Finally block removes the account and all its entries, whatever the asserts do.
        Try
            WithMenu(918031, Sub(list As BaseDGView)
                                 SelectRow(list, "FNo", "T2")
                                 ' Yes answers the delete confirmation. The single box shows that
                                 ' no further message followed.
                                 Dim boxes = ModalDriver.Click(list.DgView.TS, "Delete", DialogResult.Yes)
                                 Assert.Single(boxes)
                                 Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from BsShouKuanDan where FID=918982"))
                                 ' The transfer's second row edits the entry it came from.
                                 SelectRow(list, "FNo", "T1_2")
                                 ' T1_2 has source type 1067 and source 918981, so Edit opens T1's
                                 ' card, not T1_2's.
                                 ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Edit"),
                                     Sub(card)
                                         Assert.Equal(918981, card.m_FID)
                                         Assert.Equal("T1", card.GetHeadText("FNo"))
                                     End Sub)
                             End Sub)
            Dim t3 = BaseFunction.GetDataTable("select * from BsShouKuanDan where FID=918983", "T").Rows(0)
            ' With T2 gone, T3's previous balance becomes T1's 100, so its balance is recomputed
            ' as 100 - 30 = 70.
            Assert.Equal({100D, 70D}, {CDec(t3("FHYuE1")), CDec(t3("FHYuE"))})
        Finally
            BaseFunction.ExecNoReturn("delete from BsShouKuanDan where FHZhanDianNoID=918980" & vbCrLf & "delete from BsAccNo where FID=918980")
        End Try
    End Sub

    <Fact>
    Public Sub JournalList_EditOfAnAccountsFirstEntryRecomputesItAndLaterBalances()
        ' The two dated entries start the account at 0. E1 goes 0→100 and E2 goes 100→150.
        BaseFunction.ExecNoReturn("insert into BsAccNo(FID,FNo,FHName,FHBiBieID) values(918990,'T0342','测试户二',918421)" & vbCrLf &
            "insert into BsShouKuanDan(FID,FNo,FHDate,FHZhanDianNoID,FHShouZhiTypeID,FHShouRu,FHZhiChu,FHYuE1,FHYuE) values(918991,'E1','2026-01-05',918990,918131,100,0,0,100)" & vbCrLf &
            "insert into BsShouKuanDan(FID,FNo,FHDate,FHZhanDianNoID,FHShouZhiTypeID,FHShouRu,FHZhiChu,FHYuE1,FHYuE) values(918992,'E2','2026-01-06',918990,918131,50,0,100,150)")
        Try
            ' The account's first entry is opened from the list and its income raised from 100 to 200.
            WithMenu(918031, Sub(list As BaseDGView)
                                 SelectRow(list, "FNo", "E1")
                                 ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Edit"),
                                     Sub(card)
                                         Assert.Equal(918991, card.m_FID)
                                         card.GB.GetHeadControl("FHShouRu").Text = "200"
                                         ' This save must rewrite E1 and also update the entries
                                         ' after it.
                                         Assert.DoesNotContain(ModalDriver.Click(card.TS, "Save"), Function(s) s.Contains("Exception"))
                                     End Sub)
                             End Sub)
            ' Its balance is 200, and the next entry continues from it: 200 + 50 = 250.
            Dim e1 = BaseFunction.GetDataTable("select * from BsShouKuanDan where FID=918991", "T").Rows(0)
            Dim e2 = BaseFunction.GetDataTable("select * from BsShouKuanDan where FID=918992", "T").Rows(0)
            ' E1 has no earlier entry, so its opening stays 0 and its balance becomes 200.
            Assert.Equal({0D, 200D, 200D, 250D}, {CDec(e1("FHYuE1")), CDec(e1("FHYuE")), CDec(e2("FHYuE1")), CDec(e2("FHYuE"))})
        Finally
            BaseFunction.ExecNoReturn("delete from BsShouKuanDan where FHZhanDianNoID=918990" & vbCrLf & "delete from BsAccNo where FID=918990")
        End Try
    End Sub

    ' The generating run for January 2026 from the list's 自动生成, then the selected row offset with 自动核销.
    Private Shared Sub CreateAndOffset(menuFID As Integer, sourceNo As String)
        ' The generating run and the offset happen in one list, so the row the run creates can be
        ' selected and offset right away.
        WithMenu(menuFID, Sub(list As BaseDGView)
                                        Dim boxes = ModalDriver.InModal(Of frmMonthSelect)(ModalDriver.Clicking(list.DgView.TS, "AutoCreate"),
                                            Sub(f)
                                                ' Any day of January 2026 picks the month; Button1
                                                ' confirms it.
                                                CType(f.Controls("DateTimePicker1"), DateTimePicker).Value = New Date(2026, 1, 20)
                                                CType(f.Controls("Button1"), Button).PerformClick()
                                            End Sub)
                                        ' InModal returns the boxes shown after the month dialog
                                        ' closes. Generation reports success once.
                                        Assert.Equal({"生成成功"}, boxes)
                                        ' The generated row is found by the number of the document
                                        ' it came from.
                                        SelectRow(list, "FHSourNo", sourceNo)
                                        Assert.Equal({"核销完成"}, ModalDriver.Click(list.DgView.TS, "AutoHeXiao"))
                                    End Sub)
    End Sub

    <Fact>
    Public Sub Receivables_CreatedForTheMonthAndOffsetAgainstThePrepayment()
        CreateAndOffset(918033, "CK0001")
        Dim r = BaseFunction.GetDataTable("select * from SSYingShouKuan where FHSourID=918461", "T").Rows(0)
        ' The open delivery 918461 gives a receivable for customer 918451 of 500. After offsetting
        ' the 300 prepayment, 300 is received and 200 is still open (500 = 300 + 200).
        Assert.Equal({918451D, 500D, 300D, 200D}, {CDec(r("FHKHBHID")), CDec(r("FHYSK")), CDec(r("FHYSKuan")), CDec(r("FHWSK"))})
        Dim p = BaseFunction.GetDataTable("select * from SSYuFuKuan where FID=918465", "T").Rows(0)
        ' Prepayment 918465 is used for its full 300, leaving 0.
        Assert.Equal({300D, 0D}, {CDec(p("FHYYK")), CDec(p("FHWYK"))})
    End Sub

    <Fact>
    Public Sub Payables_CreatedForTheMonthAndOffsetAgainstTheAdvance()
        CreateAndOffset(918034, "RK0001")
        Dim r = BaseFunction.GetDataTable("select * from SSYingFuKuan where FHSourID=918462", "T").Rows(0)
        ' The open receipt 918462 gives a payable to supplier 918452 of 400. The 100 advance
        ' settles part of it, leaving 300.
        Assert.Equal({918452D, 400D, 100D, 300D}, {CDec(r("FHGYSBHID")), CDec(r("FHYZK")), CDec(r("FHYYK")), CDec(r("FHWYK"))})
        Dim p = BaseFunction.GetDataTable("select * from SSYuZhiKuan where FID=918466", "T").Rows(0)
        ' Advance 918466 is used in full: 100 used, 0 remaining.
        Assert.Equal({100D, 0D}, {CDec(p("FHYYK")), CDec(p("FHWYK"))})
    End Sub
End Class
