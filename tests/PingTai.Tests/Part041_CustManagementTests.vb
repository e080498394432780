Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 041 PelbeNor.CustManagement as the framework loads it from the template rows: customers assigned to
''' salespeople, the customer info list opening the tabbed card, contact records setting the customer's
''' stage, service and work contact sheets keeping their history, contracts carried over.
''' </summary>
<Collection("Database")>
Public Class Part041_CustManagementTests
    Inherits CallCentreTestBase

    ' Message boxes closed while modal forms were worked on (Answer).
    Private ReadOnly m_Shown As New List(Of String)

    Public Sub New(db As DatabaseFixture)
    End Sub

    ' Runs work on the form of type T that open() shows (ModalDriver.InModal), keeping the message
    ' boxes closed meanwhile in m_Shown.
    Private Sub Answer(Of T As Form)(work As Action(Of T), open As Action)
        m_Shown.AddRange(ModalDriver.InModal(open, work))
    End Sub

    Private Shared Function Row(list As BaseDGView, fno As String) As DataGridViewRow
        Return list.DgView.DG.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("FNo").Value) = fno)
    End Function

    <Fact>
    Public Sub TwoCustomersAssignedToASalespersonAreReadBack()
        BaseFunction.ExecNoReturn("delete from SSCustFenPei insert into SSCustFenPei(FHKHID,FHYWYBHID) values(1,3)")
        Dim list = OpenForm(Of BaseDGView)(10148)
        list.DgView.DG.ClearSelection()
        Row(list, "C001").Selected = True
        Row(list, "C003").Selected = True
        ' 分配业务员 asks for the salespeople in the grid editor 10150; its Save hands them back.
        Answer(Of BaseDG)(Sub(ed)
                              ' The salesperson typed into the first line of the grid.
                              Dim r = ed.DG.Rows(0)
                              r.Cells("FHYWYBH").Value = "E002"
                              r.Cells("FHYWYBH_FHYWYBHID").Value = 2
                              ModalDriver.Click(ed.TS, "Save")
                              Assert.True(ed.IsDisposed OrElse Not ed.Visible)
                          End Sub,
                          Sub() ModalDriver.Click(list.DgView.TS, "Create"))
        Assert.Empty(m_Shown)
        ' The customers' earlier assignment (C001 to E003) is replaced.
        Dim t = BaseFunction.GetDataTable("select FHKHID,FHYWYBHID,FBiller from SSCustFenPei order by FHKHID", "T")
        Assert.Equal({"1|2|Admin", "3|2|Admin"}, t.Rows.Cast(Of DataRow)().Select(Function(x) String.Join("|", x.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub CustomerInfoDoubleClickOpensTheTabbedCardOfThatCustomer()
        Dim list = OpenForm(Of BaseDGView)(10149)
        list.DgView.DG.CurrentCell = Row(list, "C003").Cells("FNo")
        Dim name As String = Nothing
        ' The customer list of 10151 opens; whichever row is edited there, the card shows the double-clicked customer
        ' with its mobile number (no incoming call's number overwrites it).
        Answer(Of BaseDGView)(Sub(custList)
                                  Assert.Equal("MyCustInfo", custList.Name)
                                  custList.DgView.DG.CurrentCell = custList.DgView.DG.Rows(0).Cells("FNo")
                                  Answer(Of BaseTextTab)(Sub(card) name = card.GetHeadText("FHName") & "|" & card.GetHeadText("FHPh"),
                                                         Sub() ModalDriver.Click(custList.DgView.TS, "Edit"))
                              End Sub,
                              Sub() GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list.DgView.DG, {EventArgs.Empty}))
        Assert.Empty(m_Shown)
        Assert.Equal("北方机械厂|13700000003", name)
    End Sub
    <Fact>
    Public Sub NewContactFromTheCustomersTabTakesItsStageAndSavingSetsTheCustomersStage()
        BaseFunction.ExecNoReturn("delete from PelbeNorCustCont update bscust set FHKHZTID=2 where FID=1")
        Dim card As BaseTextTab = Nothing
        ModalDriver.Watch(Sub() card = New ClsPub().ShowBaseTextTab(Nothing, False, "Card10151", 10151, New Hashtable From {
            {"BsTransactionDs", BaseFunction.GetBsTransaction(10151)}, {"FID", 1}}))
        Dim contacts = CType(card.CsTab.GetControlCSGridView(0), DgViewCtl)
        Dim prefilled As String() = Nothing
        Answer(Of BaseText)(Sub(f)
                                prefilled = {f.GetHeadText("FHCustNo_FHName"), f.GetHeadText("FHZhuangTai"), f.GetHeadText("FHZhuangTai_FHZTName")}
                                f.SetHeadCtlText("FNo", "L2")
                                f.SetHeadCtlText("FHZhuangTai", "03")
                                f.SetHeadCtlText("FHCont", "签了合同")
                                ModalDriver.Click(f.TS, "Save")
                            End Sub,
                            Sub() ModalDriver.Click(contacts.TS, "Add"))
        ' The customer (from the card) and its stage 意向 came in; the saved contact moved the customer to 成交.
        Assert.Equal({"华东贸易公司", "02", "意向"}, prefilled)
        Assert.Empty(m_Shown)
        Assert.Equal("3", BaseFunction.ExecReturnName("select FHKHZTID from bscust where FID=1", "FHKHZTID"))
    End Sub

    <Fact>
    Public Sub ServiceSheetKeepsEachEntryWithItsStatusAboveTheEarlierOnes()
        Dim f = OpenEdit(Of BaseText)(1072, 0)
        f.SetHeadCtlText("FNo", "FW1")
        f.SetHeadCtlText("FHCustNo", "C001")
        CType(f.GB.Controls.Find("FHSta", True).Single(), ComboBox).SelectedItem = "待处理"
        For Each entry In {"电话回访", "上门维修"}
            f.SetHeadCtlText("FHBenCi", entry)
            Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
            Assert.Equal("", f.GetHeadText("FHBenCi"))
        Next
        Dim remark = BaseFunction.ExecReturnName("select FHRemark from SSKeHuFuWu where FNo='FW1'", "FHRemark")
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d 待处理\r\n  上门维修\r\n\r\n\d{4}.* 待处理\r\n  电话回访", remark)
    End Sub

    <Fact>
    Public Sub WorkContactSheetPrependsFeedbackAndAnswerToTheirHistories()
        Dim f = OpenEdit(Of BaseText)(10196, 0)
        f.SetHeadCtlText("FNo", "GZ1")
        f.SetHeadCtlText("FHFanKui", "发货慢")
        Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
        f.SetHeadCtlText("FHFanKui", "又慢了")
        f.SetHeadCtlText("FHAnswer", "已催仓库")
        Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
        Dim t = BaseFunction.GetDataTable("select FHLiShi,FHAnswerLiShi,FHFanKui from SSGongZuoLXD where FNo='GZ1'", "T")
        Assert.Matches("^Admin  \d{4}-.*\r\n  又慢了\r\n\r\nAdmin  \d{4}-.*\r\n  发货慢$", CStr(t.Rows(0)("FHLiShi")))
        Assert.Matches("^Admin  \d{4}-.*\r\n  已催仓库$", CStr(t.Rows(0)("FHAnswerLiShi")))
        Assert.Equal("", f.GetHeadText("FHFanKui"))
    End Sub

    <Fact>
    Public Sub ContractCarriedOverIsANewContractAMonthLaterAndClosesTheSource()
        BaseFunction.ExecNoReturn("delete from SSHeTongGuanLi insert into SSHeTongGuanLi(FID,FNo,FHKeHu,FHBDate,FHEDate,FHGuiDangDate,FHHTDate,FHHTZTID,FHClosedID) " &
            "values(51,'HT001','华东贸易公司','2026-01-31','2026-12-31','2026-01-31','2026-01-15',921420,54)")
        Dim f = OpenEdit(Of BaseText)(10193, 51)
        Assert.Empty(ModalDriver.Click(f.TS, "JieZhuan"))
        Assert.Equal("HT001_1", f.GetHeadText("FNo"))
        Assert.Equal("2026-02-28", f.GetHeadText("FHBDate"))
        Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
        Dim t = BaseFunction.GetDataTable("select FNo,FHKeHu,FHHTZTID,FHClosedID from SSHeTongGuanLi order by FNo", "T")
        Assert.Equal({"HT001|华东贸易公司|10073|55", "HT001_1|华东贸易公司|921420|54"}, t.Rows.Cast(Of DataRow)().Select(Function(x) String.Join("|", x.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub ContractCarriedOverThenDroppedForANewOne_LeavesTheSourceOpen()
        BaseFunction.ExecNoReturn("delete from SSHeTongGuanLi insert into SSHeTongGuanLi(FID,FNo,FHKeHu,FHHTZTID,FHClosedID) values(51,'HT001','华东贸易公司',921420,54)")
        Dim f = OpenEdit(Of BaseText)(10193, 51)
        Assert.Empty(ModalDriver.Click(f.TS, "JieZhuan"))
        ' 新增 drops the copy unsaved; the contract typed next is not carried from HT001.
        ModalDriver.Click(f.TS, "Add", DialogResult.No)
        f.SetHeadCtlText("FNo", "HT002")
        f.SetHeadCtlText("FHKeHu", "华南贸易公司")
        Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
        Dim t = BaseFunction.GetDataTable("select FNo,FHClosedID from SSHeTongGuanLi order by FNo", "T")
        Assert.Equal({"HT001|54", "HT002|54"}, t.Rows.Cast(Of DataRow)().Select(Function(x) String.Join("|", x.ItemArray)).ToArray())
    End Sub
End Class
