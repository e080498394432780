Imports Pelbenor.PingTai.SyroDor
Imports WinAppMain

''' <summary>
''' The program after a plain Admin login (the session globals frmLogin sets, then frmMain as Sub Main
''' starts it: AddManu and the main window's Load): its menu 业务 > 销售配送 opens the forms of the
''' sales, distribution and kit modules as a click does. Used by the Part002/016/024/033/037 tests.
''' </summary>
Friend Class SalesDesk
    Implements IDisposable
    ''' <summary>
    ''' The main window built for this session; Dispose closes it after the other forms.
    ''' </summary>
    Public ReadOnly Main As frmMain

    Public Sub New()
        ProgramSession.SignIn()
        ' Branch 0 and branch accounting off are set for every desk, whatever an earlier test left
        ' behind.
        PelbeNorEnum.g_BranchID = 0 : PelbeNorEnum.g_BranchAccount = False
        Main = MainWindow(True)
    End Sub

    ' The menu item (tgroup FID) clicked; the form it opened.
    Public Function Open(menuID As Integer) As Form
        ' The menu id is passed as text. The opened form is returned as a plain Form, and callers
        ' cast lists to BaseDGView.
        Return OpenFromMenu(Main, menuID.ToString)
    End Function

    ' A list toolbar button (Add, Edit) clicked: work runs on the modal editor it opens, which is then
    ' closed. A message box outside work fails the test.
    Public Shared Sub Edit(Of T As Form)(list As BaseDGView, button As String, work As Action(Of T))
        Assert.Empty(ModalDriver.ClickInto(list.DgView.TS, button, work))
    End Sub

    ' The account type of the data file (BsSystemProfile AccountType, which frmMain reads at start).
    Public Shared Sub SetAccountType(value As String)
        ' An empty value is what Dispose writes back, so each desk leaves the data file with no
        ' account type.
        BaseFunction.ExecNoReturn("update BsSystemProfile set FValue='" & value & "' where FKey='AccountType'")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToArray takes a snapshot first, because closing forms changes OpenForms during the loop.
        ' MDI children are left to close with the main window.
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot Main AndAlso Not x.IsMdiChild AndAlso x.Visible).ToArray()
            f.Close()
        Next
        CloseMainWindow(Main)
        ' Both the stored profile and the global are reset, so an account type set by one test
        ' does not carry into the next.
        SetAccountType("")
        PelbeNorEnum.g_AccountType = ""
    End Sub
End Class

''' <summary>
''' 002 PelbeNor.FenveTra on the SQL Server stand-in, from the menus: the item x customer distribution
''' bill (1101) built, saved and read back; the multiples-of-35 rule; the loading bill (1104) with its
''' allocation dialog, key-customer overflow and stock move; the issue bill (1043) in the two account types.
''' </summary>
<Collection("Database")>
Public Class Part002_DistributionTests
    ''' <summary>
    ''' The fixture is taken only so the database is running; SalesDesk does the sign-in.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
    End Sub

    Private Shared Function Combo(f As BaseTextDG, name As String) As ComboBox
        ' Find with searchAll True also searches the head panel's nested controls; (0) throws if
        ' no control has the name.
        Return CType(f.GB.Controls.Find(name, True)(0), ComboBox)
    End Function

    Private Shared Sub Pick(cb As ComboBox, text As String)
        ' IndexOf gives -1 for text that is not in the list, which clears the selection. Watch
        ' handles any box raised by the change.
        ModalDriver.Watch(Sub() cb.SelectedIndex = cb.Items.IndexOf(text))
    End Sub

    ' A cell typed into as the user does: entered, changed, left (CellValueChanged, CellValidated).
    Friend Shared Sub Type(dg As DataGridView, row As Integer, col As String, value As Object)
        ModalDriver.Watch(Sub()
                              ' The cell is entered, edited if it is not already, given the text,
                              ' and then left for the first other visible column. Leaving commits
                              ' the value and runs the cell's change and validation events.
                              dg.CurrentCell = dg.Rows(row).Cells(col)
                              If Not dg.IsCurrentCellInEditMode Then dg.BeginEdit(True)
                              dg.EditingControl.Text = value.ToString
                              ' First throws if col is the grid's only visible column.
                              dg.CurrentCell = dg.Rows(row).Cells(dg.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.Visible AndAlso c.Name <> col).Name)
                          End Sub)
    End Sub

    ' The grid of a distribution bill: "item|qty C01|qty C02|qty C03|total" per line.
    Private Shared Function Lines(f As BaseTextDG) As String()
        ' The new-row placeholder is skipped, and Val turns empty cells into 0, so a line reads
        ' for example "1001|10|20|5|35".
        Return f.DG.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", r.Cells("FEItemNo").Value, Val(r.Cells("FECust_917301").Value), Val(r.Cells("FECust_917302").Value), Val(r.Cells("FECust_917303").Value), Val(r.Cells("FEHeJi").Value))).ToArray()
    End Function

    <Fact>
    Public Sub Plan_OfTwoCakesForThreeCustomers_IsSavedAndReadBack()
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917017), BaseDGView)
            SalesDesk.Edit(Of BaseTextDG)(list, "Add", Sub(f)
                                                          ' Choosing the shift and the product type fills one
                                                          ' line for each item of that type: 1001 and 1003,
                                                          ' both at zero.
                                                          Pick(Combo(f, "FHBanCi_FName"), "早班")
                                                          Pick(Combo(f, "FHProType_FName"), "蛋糕")
                                                          Assert.Equal({"1001|0|0|0|0", "1003|0|0|0|0"}, Lines(f))
                                                          Type(f.DG, 0, "FECust_917301", 10)
                                                          Type(f.DG, 0, "FECust_917302", 20)
                                                          Type(f.DG, 0, "FECust_917303", 5)
                                                          Type(f.DG, 1, "FECust_917302", 70)
                                                          ' FEHeJi is the line's sum across the customers: 10
                                                          ' + 20 + 5 = 35.
                                                          Assert.Equal({"1001|10|20|5|35", "1003|0|70|0|70"}, Lines(f))
                                                          Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
                                                      End Sub)
            ' The new bill is taken as the highest FID below 917000, which leaves out the sample
            ' bill 917751.
            Dim fid = CInt(BaseFunction.ExecReturnName("select max(FID) FID from PelbeNorHPSCD where FID<917000", "FID"))
            ' Lines go to every customer of bscust; the other modules' sample customers get zero.
            Assert.Equal("1001:917301:10:35|1001:917302:20:35|1001:917303:5:35|1003:917301:0:70|1003:917302:70:70|1003:917303:0:70",
                         String.Join("|", BaseFunction.GetDataTable("select i.FNo,e.FECustID,e.FEQty,e.FEHeJi from PelbeNorHPSCDEntry e,bsitem i where e.FEItemNoID=i.FID and e.FECustID between 917300 and 917399 and e.FEID=" & fid & " order by e.FEIndex", "T").Rows.Cast(Of DataRow)().Select(Function(r) String.Format("{0}:{1}:{2:0.##}:{3:0.##}", r(0), r(1), r(2), r(3)))))
            ' Opened again from the list, the bill shows its quantities; shift and type can no longer change.
            SelectRow(list, fid)
            SalesDesk.Edit(Of BaseTextDG)(list, "Edit", Sub(f)
                                                           Assert.Equal({"1001|10|20|5|35", "1003|0|70|0|70"}, Lines(f))
                                                           Assert.Equal("早班", Combo(f, "FHBanCi_FName").Text)
                                                           ' On reopening, the shift is shown as saved and the
                                                           ' product type can no longer be changed.
                                                           Assert.False(Combo(f, "FHProType_FName").Enabled)
                                                           ' Changed and saved again: the lines are updated in place.
                                                           Type(f.DG, 0, "FECust_917301", 45)
                                                           Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
                                                       End Sub)
            ' 45 + 20 + 5 = 70 is written to the changed line, and the bill still has six rows, so
            ' no lines were added.
            Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from PelbeNorHPSCDEntry where FEID=" & fid & " and FEItemNoID=917201 and FECustID=917301 and FEQty=45 and FEHeJi=70"))
            ' Six rows is two items times three customers.
            Assert.Equal(6, BaseFunction.ExecReturnRowCount("select * from PelbeNorHPSCDEntry where FECustID between 917300 and 917399 and FEID=" & fid))
        End Using
    End Sub
    <Fact>
    Public Sub Plan_ChangedAndSavedAgainInTheSameForm_KeepsTheChange()
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917017), BaseDGView)
            SalesDesk.Edit(Of BaseTextDG)(list, "Add", Sub(f)
                                                          Pick(Combo(f, "FHBanCi_FName"), "早班")
                                                          Pick(Combo(f, "FHProType_FName"), "蛋糕")
                                                          Type(f.DG, 0, "FECust_917301", 10)
                                                          Type(f.DG, 0, "FECust_917302", 20)
                                                          Type(f.DG, 0, "FECust_917303", 5)
                                                          Type(f.DG, 1, "FECust_917302", 70)
                                                          Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
                                                          ' Without closing the bill, C01's quantity of the first cake is changed and saved again.
                                                          Type(f.DG, 0, "FECust_917301", 45)
                                                          Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
                                                      End Sub)
            Dim fid = CInt(BaseFunction.ExecReturnName("select max(FID) FID from PelbeNorHPSCD where FID<917000", "FID"))
            ' The new bill holds the changed quantity.
            Dim qty = CDec(BaseFunction.ExecReturnName("select FEQty from PelbeNorHPSCDEntry where FEID=" & fid & " and FEItemNoID=917201 and FECustID=917301", "FEQty"))
            ' The bill is deleted before the assert, so it does not stay behind if the assert
            ' fails.
            BaseFunction.ExecNoReturn("delete from PelbeNorHPSCDEntry where FEID=" & fid & " delete from PelbeNorHPSCD where FID=" & fid)
            Assert.Equal(45D, qty)
        End Using
    End Sub

    <Fact>
    Public Sub SalesMenu_EveryItemOpensItsForm()
        Using desk As New SalesDesk
            ' Every menu under tgroup 917001 is paired with the template id that its sysmanu row
            ' names.
            For Each menu In BaseFunction.GetDataTable("select a.FID,b.FTypeID from tgroup a,sysmanu b where a.FID=b.FParentID and a.FParentID=917001 order by a.FNo", "T").Rows.Cast(Of DataRow)()
                Dim f = desk.Open(CInt(menu("FID")))
                ' m_TempID is read by late binding because the opened forms are of different
                ' types; each form must carry its menu's template id.
                Assert.Equal(CInt(menu("FTypeID")), CInt(CallByName(f, "m_TempID", CallType.Get)))
                f.Close()
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Plan_CakeNotInMultiplesOf35_IsRefused()
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917017), BaseDGView)
            Dim before = BaseFunction.ExecReturnRowCount("select * from PelbeNorHPSCD")
            SalesDesk.Edit(Of BaseTextDG)(list, "Add", Sub(f)
                                                          Pick(Combo(f, "FHBanCi_FName"), "早班")
                                                          Pick(Combo(f, "FHProType_FName"), "蛋糕")
                                                          Type(f.DG, 0, "FECust_917301", 35)
                                                          ' 36 is not a multiple of 35, so the save is refused
                                                          ' with one box.
                                                          Type(f.DG, 1, "FECust_917302", 36)
                                                          Assert.Equal({"水果蛋糕的数量不是35的倍数,不能保存，建议生产数量70或35"}, ModalDriver.Click(f.TS, "Save"))
                                                      End Sub)
            ' The row count is unchanged, so nothing was saved.
            Assert.Equal(before, BaseFunction.ExecReturnRowCount("select * from PelbeNorHPSCD"))
        End Using
    End Sub

    <Fact>
    Public Sub Loading_KeyCustomerOfTheAllocationSchemeGetsTheOverflow_AndTheLoadLeavesTheStock()
        ' 100 pieces are put into store 917401 so that the load of 40 leaves 60.
        BaseFunction.ExecNoReturn("insert into ststoreqty(FID,FStID,FBatchNo,FQty,FAmount) values(917201,917401,'',100,0)")
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917018), BaseDGView)
            ' The allocation button of the loading bill: C01 is the key customer, overflow goes to it (会批).
            SelectRow(list, 917751)
            SalesDesk.Edit(Of BaseTextDG)(list, "Edit", Sub(f) ModalDriver.RunModal(Of PelbeNor.FenveTra.frmFenPeiFangAn)(
                Sub(d)
                    Dim cust = CType(d.Controls("cbCust"), ComboBox)
                    ' C01 is chosen in the dialog and ckHuiPi is checked before OK.
                    cust.SelectedIndex = cust.Items.IndexOf("C01 一店")
                    CType(d.Controls("ckHuiPi"), CheckBox).Checked = True
                    CType(d.Controls("btnOK"), Button).PerformClick()
                End Sub, Sub() ModalDriver.Click(f.TS, "FenPei")))
            ' Both choices are stored as system profile values and read back joined with "|".
            Assert.Equal("917301|2", BaseFunction.GetSystemProfile("FenveTraPengFenPeiCustID") & "|" & BaseFunction.GetSystemProfile("FenveTraPengJunFenPei"))
            ' 40 loaded where 35 were planned: the 5 over the plan go to C01; the load is saved and leaves the stock.
            SelectRow(list, 917751)
            SalesDesk.Edit(Of BaseTextDG)(list, "Edit", Sub(f)
                                                           Assert.Equal({"1001|35|0|0|35"}, Lines(f))
                                                           ' 40 is loaded where the plan had 35. C01 takes all
                                                           ' 40, so the line total becomes 40.
                                                           Type(f.DG, 0, "FERuKu", 40)
                                                           Assert.Equal({"1001|40|0|0|40"}, Lines(f))
                                                           Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
                                                       End Sub)
            ' 100 - 40 = 60 pieces are left in the store.
            Assert.Equal(60D, CDec(BaseFunction.ExecReturnName("select FQty from ststoreqty where FID=917201 and FStID=917401", "FQty")))
            Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from PelbeNorHPSCDEntry where FEID=917751 and FECustID=917301 and FSESended=1 and FESendQty=40 and FERuKu=40"))
        End Using
    End Sub

    <Fact>
    Public Sub Loading_AllocationWithTheEmptyEntry_ClearsTheKeyCustomer()
        ' A key customer is preset so that the test can see it cleared.
        BaseFunction.SetSystemProfile("FenveTraPengFenPeiCustID", "917301", "分配方案:重点客户")
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917018), BaseDGView)
            SelectRow(list, 917751)
            SalesDesk.Edit(Of BaseTextDG)(list, "Edit", Sub(f) ModalDriver.RunModal(Of PelbeNor.FenveTra.frmFenPeiFangAn)(
                Sub(d)
                    ' Index 0 is the empty entry.
                    CType(d.Controls("cbCust"), ComboBox).SelectedIndex = 0
                    CType(d.Controls("btnOK"), Button).PerformClick()
                End Sub, Sub() ModalDriver.Click(f.TS, "FenPei")))
        End Using
        ' The cleared key customer is stored as "0", not as an empty value.
        Assert.Equal("0", BaseFunction.GetSystemProfile("FenveTraPengFenPeiCustID"))
    End Sub

    <Fact>
    Public Sub PlanAndLoadingLists_ShowTheSavedTotalOfTheLines()
        Using desk As New SalesDesk
            For Each menu In {917017, 917018}
                Dim list = CType(desk.Open(menu), BaseDGView)
                Rows(list)
                ' The sample plan: one line per customer, each with the item's total 35.
                Assert.Equal({35D, 35D, 35D}, list.DgView.DG.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Val(r.Cells("FID").Value & "") = 917751).
                                                  Select(Function(r) CDec(r.Cells("FEHeJi").Value)).ToArray())
                list.Close()
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Issue_ClinicAccount_TakesTheOutletPriceAndItsStore()
        ' The account type is set before the desk is built, because frmMain reads it at start.
        SalesDesk.SetAccountType("LianShuoMenZhen")
        ' Delete then insert keeps a single price row across runs: outlet 917801 prices item
        ' 917201 at 48.
        BaseFunction.ExecNoReturn("delete from PelbeNorFDYPPrice where FID=917799 insert into PelbeNorFDYPPrice(FID,FHMenZenID,FHItemNoID,FHPrice) values(917799,917801,917201,48)")
        Using desk As New SalesDesk
            ' The branch is set after the desk is built, because its constructor resets g_BranchID
            ' to 0.
            PelbeNorEnum.g_BranchID = 917801
            Dim list = CType(desk.Open(917019), BaseDGView)
            SalesDesk.Edit(Of BaseTextDG)(list, "Add", Sub(f)
                                                          Type(f.DG, 0, "FEItemNo", "1001")
                                                          Dim r = f.DG.Rows(0)
                                                          ' The line takes the outlet's price of 48 and the
                                                          ' outlet's store code, name and id.
                                                          Assert.Equal("48|02|门诊仓|917402", String.Join("|", Val(r.Cells("FEPrice").Value), r.Cells("FEStNo").Value, r.Cells("FEStNo_FEStName").Value, r.Cells("FEStNo_FEStNoID").Value))
                                                      End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Issue_BakeryAccount_DepartmentRequisitionIsPrefilledAndItsDifferenceGoesToTheDepartmentStock()
        SalesDesk.SetAccountType("FenveTra")
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917019), BaseDGView)
            SalesDesk.Edit(Of BaseTextDG)(list, "Add", Sub(f)
                                                          ' Setting the department code and leaving the field
                                                          ' prefills the grid with that department's
                                                          ' requisition.
                                                          f.SetHeadCtlText("FHDeptNo", "01")
                                                          ModalDriver.Leave(f, "FHDeptNo")
                                                          Assert.Equal({"2001|7|7|2", "2002|3.5|3.5|0", "2004|1.75|1.75|0"}, f.DG.Rows.Cast(Of DataGridViewRow)().Where(Function(x) Not x.IsNewRow).
                                                              Select(Function(x) String.Join("|", x.Cells("FEItemNo").Value, Val(x.Cells("FEYingLing").Value), Val(x.Cells("FEQty").Value), Val(x.Cells("FEYue").Value))).ToArray())
                                                          ' The first line's issue quantity is raised from the
                                                          ' prefilled 7 to 10 before saving.
                                                          Type(f.DG, 0, "FEQty", 10)
                                                          Assert.Equal({"保存成功"}, ModalDriver.Click(f.TS, "Save"))
                                                      End Sub)
        End Using
        ' The department stock row is read after the desk is disposed, keyed by department 917601
        ' and item 917203.
        Assert.Equal(5D, CDec(BaseFunction.ExecReturnName("select FHQty from PelbeNorDeptStore where FHDeptNoID=917601 and FHItemNoID=917203", "FHQty")))
    End Sub
End Class
