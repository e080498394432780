Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 028 SaTran on the SQL Server stand-in: the rent and fee reports opened from their menus (业务 >
''' 租赁收费, 48_rent_fees.sql), each Filter answered in its dialog as a user does, the rows checked
''' against the sample contracts, receipts and deposits of 2026; the double click from the contracts
''' (43) to the deposits of the row's unit (33).
''' </summary>
<Collection("Database")>
Public Class Part028_ReportTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
    End Sub

    ' The rows of the list, each the values of these columns joined by | (amounts without trailing
    ' zeros, dates as yyyy-MM-dd, NULL empty).
    Private Shared Function Lines(list As BaseDGView, ParamArray cols As String()) As String()
        Return list.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", cols.Select(
            Function(c) If(TypeOf r(c) Is Decimal, CDec(r(c)).ToString("0.##"), If(TypeOf r(c) Is Date, CDate(r(c)).ToString("yyyy-MM-dd"), r(c).ToString))))).ToArray()
    End Function

    ' The list's Filter pressed; its dialog of type T filled by fill and answered with OK (or Cancel).
    Private Shared Sub Filter(Of T As Form)(list As BaseDGView, fill As Action(Of T), Optional ok As Boolean = True)
        ModalDriver.RunModal(Of T)(Sub(d)
                                       fill(d)
                                       Ctl(Of Button)(d, If(ok, "btnOK", "btnCancel")).PerformClick()
                                   End Sub, ModalDriver.Clicking(list.DgView.TS, "Filter"))
    End Sub

    Private Shared Sub Dates(d As Form, d1 As Date, d2 As Date)
        Ctl(Of DateTimePicker)(d, "dtpDate1").Value = d1
        Ctl(Of DateTimePicker)(d, "dtpDate2").Value = d2
    End Sub

    ' The year, trade group and (arrears dialog) arrears-only answers.
    Private Shared Sub YearGroup(d As Form, group As String, Optional arrearsOnly As Boolean = False)
        Ctl(Of DateTimePicker)(d, "dtpDate1").Value = New Date(2026, 5, 1)
        Ctl(Of TextBox)(d, "txtFNo").Text = group
        If TypeOf d Is SaTran.frmfilterQianfei Then Ctl(Of CheckBox)(d, "chkShowQianFei").Checked = arrearsOnly
    End Sub

    <Fact>
    Public Sub MonthlyDeposits_PivotTheCategoriesAMonth_AndACancelledFilterLeavesTheList()
        ' April has 水电 alone, May no row at all.
        BaseFunction.ExecNoReturn("insert into yajinyueEx(FYear,FMonth,FTypeID,FLAmount,FChaiQiang) values(2026,4,18,250,0)")
        Try
            For Each menu In {928101, 928102}
                WithMenu(menu, Sub(list As BaseDGView)
                                   ' January to May: the three categories (拆墙, 水电, 物业 by FNo), their total and
                                   ' 拆墙款; a category without a row is NULL and counts 0 in the total.
                                   Filter(Of SaTran.frmYuefilter)(list, Sub(d) Dates(d, New Date(2026, 1, 15), New Date(2026, 5, 15)))
                                   Dim shown = {"2026|1|1000|500|300|1800|1000", "2026|2|1000|500|600|2100|0", "2026|3|1000|300|600|1900|0", "2026|4||250||250|0", "2026|5||||0|"}
                                   Assert.Equal(shown, Lines(list, "FHYear", "FHMonth", "FHType1", "FHType2", "FHType3", "FHHeJi", "FHChaiQiang"))
                                   Dim sql = list.DgView.m_SQL
                                   Filter(Of SaTran.frmYuefilter)(list, Sub(d) Dates(d, New Date(2026, 2, 1), New Date(2026, 2, 1)), False)
                                   Assert.Equal(shown, Lines(list, "FHYear", "FHMonth", "FHType1", "FHType2", "FHType3", "FHHeJi", "FHChaiQiang"))
                                   Assert.Equal(sql, list.DgView.m_SQL)
                               End Sub)
            Next
        Finally
            BaseFunction.ExecNoReturn("delete from yajinyueEx where FYear=2026 and FMonth=4")
        End Try
    End Sub

    <Fact>
    Public Sub DepositAndManagementFeeDetail_SumsTheLedgerAMonth()
        WithMenu(928103, Sub(list As BaseDGView)
                             Filter(Of SaTran.frmMingXi)(list, Sub(d) Dates(d, New Date(2026, 1, 1), New Date(2026, 3, 31)))
                             ' January: 拆墙 1000, 水电 500, 物业 300 in; 收管理 is the month's management fees in
                             ' (fiyajin type 4), none here, whatever GuanLiFei holds for the month.
                             ' February: 物业 300 in. March: 水电 200 out, management refund (type 5) 100; in 0.
                             Assert.Equal({"2026-1|1000|0|500|0|300|0|0|0", "2026-2|0|0|0|0|300|0|0|0", "2026-3|0|0|0|200|0|0|0|100"},
                                          Lines(list, "FHDate", "FHShouCaQiang", "FHTuiChaiQiang", "FHShouShuiDian", "FHTuiShuiDian", "FHShouWuYe", "FHTuiWuYe", "FHShouGuanLi", "FHTuiGuianLi"))
                         End Sub)
    End Sub

    <Fact>
    Public Sub FeeSummary_TotalsTheReceiptsOfThePeriodByTradeGroup()
        WithMenu(928104, Sub(list As BaseDGView)
                             Filter(Of SaTran.frmYuefilter)(list, Sub(d) Dates(d, New Date(2026, 1, 6), New Date(2026, 3, 31)))
                             ' SF001 (5 January) is before the period. 服装区: SF002 (工本 10, 代收 20, 实收 1500, other fee 40,
                             ' 卫生 120, 拆墙押金 1000: 2690) and SF004 (代收 30, 实收 3000, 卫生 300: 3330; 水电 200 back).
                             ' 食品区: SF003 (实收 1500, 卫生 240, 物业押金 300: 2040).
                             Assert.Equal({"2026-01-06到2026-03-31|01|服装区|10|50|4500|40|420|0|0|1000|200|6020|200|5820",
                                           "2026-01-06到2026-03-31|02|食品区|0|0|1500|0|240|0|300|0|0|2040|0|2040"},
                                          Lines(list, "FHqiJian", "FTrandNo", "FHTrade", "FHGongBen", "FHDaiShou", "FHFHShiShou", "FHShiJiaoFei", "FHWeiSheng",
                                                "FHShuiDian", "FHWuYe", "FHCaiQiang", "FHShuiDianTui", "FHShouHeJi", "FHTuiHeji", "FHHeJi"))
                         End Sub)
    End Sub

    <Fact>
    Public Sub Arrears_ListsTheContractsNotPaidToTheirEnd()
        WithMenu(928105, Sub(list As BaseDGView)
                             Filter(Of SaTran.frmfilterQianfei)(list, Sub(d) YearGroup(d, ""))
                             ' A01's 卫生费 is paid to 31 December, its contract's end: left out. A02 is paid to April (the
                             ' waived month), B01 to June; the waiver reason is the last receipt's.
                             Assert.Equal({"A02|服装区|李四|2026-04-30|空置|6000|4000", "B01|食品区|张三|2026-06-30|无|3000|1500"},
                                          Lines(list, "FHDangKou", "FHTrade", "FHChengZu", "FHShangCi", "FName", "FHZujin", "FHQianKuan"))
                         End Sub)
    End Sub

    <Fact>
    Public Sub PaymentMatrix_FillsTheMonthsEachFeeLinePays_AndArrearsOnlyDropsThePaidAndTheirLinkedUnits()
        WithMenu(928106, Sub(list As BaseDGView)
                             Dim cols = {"FHDangHao", "FHChengZu"}.Concat(Enumerable.Range(1, 12).Select(Function(i) "FHYueFen" & i)).ToArray()
                             Filter(Of SaTran.frmfilterQianfei)(list, Sub(d) YearGroup(d, ""))
                             ' Months are filled back from each line's last month: 50 a month while the paid amount lasts,
                             ' then the rest (A02: 120 for January to March), then 免收 with the line's reason (A02 April).
                             Assert.Equal({"A01|张三|50.00|50.00|50.00|50.00|50.00|50.00|50.00|50.00|50.00|50.00|50.00|50.00",
                                           "A02|李四|20.00|50.00|50.00|空置免收||||||||", "A03|||||||||||||",
                                           "B01|张三|40.00|40.00|40.00|40.00|40.00|40.00||||||"}, Lines(list, cols))
                             ' Arrears only: A01 is paid all year, A03 has no contract, B01 is A01's linked unit (联租).
                             Filter(Of SaTran.frmfilterQianfei)(list, Sub(d) YearGroup(d, "", True))
                             Assert.Equal({"A02|李四|20.00|50.00|50.00|空置免收||||||||"}, Lines(list, cols))
                             ' A line from November to next February fills November and December of this year.
                             BaseFunction.ExecNoReturn("insert into FiShouFeiEntry(FEID,FEIndex,FEItemID,FHDangKouID,FEJiaoFei,FEJiaoFeiDDate,FEYingShou,FEShiJiaoFei) values(3,2,69,928304,'2026-11-01','2027-02-28',40,160)")
                             Try
                                 Filter(Of SaTran.frmfilterQianfei)(list, Sub(d) YearGroup(d, ""))
                                 Assert.Equal("B01|张三|40.00|40.00|40.00|40.00|40.00|40.00|||||40.00|40.00", Lines(list, cols).Last())
                             Finally
                                 BaseFunction.ExecNoReturn("delete from FiShouFeiEntry where FEID=3 and FEIndex=2")
                             End Try
                         End Sub)
    End Sub

    <Fact>
    Public Sub ArrearsPerUnit_ShowsEveryUnitOfTheGroupWithRentLessPaidAndWaived()
        WithMenu(928107, Sub(list As BaseDGView)
                             Filter(Of SaTran.frmFilterZLHY)(list, Sub(d) YearGroup(d, "01"))
                             ' 服装区 only. A01: SF001 + SF004 paid 6000 of 6000 (reason 82 is not named); A02: 6000 - 1500
                             ' paid - 500 waived; A03 has no contract: zeros, no rent.
                             Assert.Equal({"A01|张三|10|30|6000|0|0||下半年", "A02|李四|10|20|1500|500|4000|空置|空置减免", "A03||0|0|0|0|||"},
                                          Lines(list, "FHDangKou", "FHChengZu", "FHGongBen", "FHDaiShou", "FHShiShou", "FHMianAmount", "FHQianKuan", "FHMianName", "FHRemark"))
                         End Sub)
    End Sub

    <Fact>
    Public Sub Contracts_DoubleClickShowsTheDepositsOfTheRowsUnit()
        WithMenu(928108, Sub(list As BaseDGView)
                             SelectRow(list, "FHDangKou", "A01")
                             Assert.Empty(ModalDriver.InModal(Of BaseDGView)(
                                 Sub() GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list.DgView.DG, {EventArgs.Empty}),
                                 Sub(f)
                                     Assert.Equal(33, f.m_TempID)
                                     Assert.Equal({"2026-01-05|水电押金|A01|500|0", "2026-01-05|物业押金|A01|300|0", "2026-03-02|水电押金|A01|0|200"},
                                                  Lines(f, "FHDate", "FHType", "FHDangKou", "FHJinE", "FHTuiAmount"))
                                 End Sub))
                         End Sub)
    End Sub
End Class
