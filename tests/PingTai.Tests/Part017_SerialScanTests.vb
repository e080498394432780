Imports WinAppMain
Imports Pelbenor.PingTai.DataGridEdit

''' <summary>
''' 017 (PelbeNor.StroreSn): the serial-number scan station frmSN opened from its menu 序列号扫描
''' (sysmanu naming SnManu) in the main window, its scan loop running on its timer.
''' </summary>
<Collection("Database")>
Public Class Part017_SerialScanTests
    Implements IDisposable
    ''' <summary>
    ''' Built in the constructor and closed in Dispose; xUnit makes a new instance per test, so each
    ''' test gets its own main window and station.
    ''' </summary>
    Private ReadOnly m_Main As frmMain
    ''' <summary>
    ''' Holds the station form, found among the main window's MDI children by its full type name.
    ''' </summary>
    Private ReadOnly m_Sn As Form

    Public Sub New(db As DatabaseFixture)
        ' A signed-in session is needed before the main window is built.
        ShopSession.SignIn()
        ' The main window of a plain login, shown, then the menu item.
        m_Main = MainWindow(True)
        ' The menu item is looked up by "916132" among the main menu's items and clicked under
        ' Watch.
        ModalDriver.Watch(Sub() FindItem(m_Main.Menu.MenuItems, "916132").PerformClick())
        ' Single fails the setup unless exactly one such child was opened.
        m_Sn = m_Main.MdiChildren.Single(Function(c) c.GetType().FullName = "PelbeNor.StroreSn.frmSN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMainWindow(m_Main)
    End Sub

    Private Function Head(name As String) As Control
        ' Searches all nested controls and takes the first one with that name.
        Return m_Sn.Controls.Find(name, True)(0)
    End Function

    Private Function Grid(name As String) As GalriFen
        Return CType(m_Sn.Controls.Find(name, True)(0), GalriFen)
    End Function

    ' A serial scanned into the scan box, taken by the station's timer (at most a few ticks).
    Private Sub Scan(sn As String)
        ' The station's timer takes the serial from the box and clears it; the loop waits for the
        ' empty box for at most eight seconds.
        Head("FHFHSMSN").Text = sn
        Dim until = Now.AddSeconds(8)
        ModalDriver.Watch(Sub()
                              Do While Head("FHFHSMSN").Text <> "" And Now < until
                                  Application.DoEvents()
                                  Threading.Thread.Sleep(20)
                              Loop
                          End Sub)
        ' A box that is still filled means the timer never took the scan.
        Assert.Equal("", Head("FHFHSMSN").Text)
    End Sub

    Private Shared Function Scans(sn As String, type As Integer) As DataTable
        ' Returns the station's records of one serial: type 0 holds accepted scans, and type 1
        ' holds refused ones with the reason in FHReMark.
        Return BaseFunction.GetDataTable("select * from SnJianCe where FHSN='" & sn & "' and FHType=" & type, "S")
    End Function

    <Fact>
    Public Sub Scan_RefusesSerialsOutsideTheOrdersOrRepeated_AndSavesAGoodOne()
        Scan("99999999")
        Assert.Equal("无此生产序列号", Scans("99999999", 1).Rows(0)("FHReMark"))
        Scan("10000042")
        Assert.Equal(1, Scans("10000042", 0).Rows.Count)
        Assert.Equal("GD001", Head("FHGongDan").Text)
        Assert.Equal("10000001", Head("FHQiSn").Text)
        ' The newest accepted serial sits in the last row of DG, at the produced count minus one,
        ' so a count of 5 gives row 4.
        Assert.Equal("10000042", Grid("DG").GetGridCellValue(CInt(Head("FHSCQty").Text) - 1, "FHSn"))
        Scan("10000042")
        ' A second scan of the same serial adds no accepted row, only a refused one.
        Assert.Equal(1, Scans("10000042", 0).Rows.Count)
        Assert.Equal("序列号输入重复", Scans("10000042", 1).Rows(0)("FHReMark"))
        ' A serial of the wrong length, once the next tick shows it is complete.
        Scan("123")
        Assert.Equal("序列号长度不符合要求", Scans("123", 1).Rows(0)("FHReMark"))
        ' Refusals are listed in DG1, with the newest at the count in FHChongFu minus one.
        Assert.Equal("序列号长度不符合要求", Grid("DG1").GetGridCellValue(CInt(Head("FHChongFu").Text) - 1, "FHReMark"))
    End Sub

    <Fact>
    Public Sub WorkOrderPicked_FillsTheOrderAndItsScans()
        ' Seeds an accepted scan for the order, so the pick has existing scans to load.
        BaseFunction.ExecNoReturn("insert into SnJianCe(FBiller,FHGongDanID,FHSN,FHType) values('Admin',916097,'10000090',0)")
        Dim box = Head("FHGongDan")
        ' The dialog is opened by a double click on the order box. Row GD001 is made current and
        ' TsSelect takes it, and InDialog returns the messages shown, none here.
        Dim shown = InDialog(Of Pelbenor.PingTai.ElsaNix.frmGroupSelectItem)(
            Sub(d)
                Dim dg = CType(d.Controls.Find("DG", True)(0), DataGridView)
                dg.CurrentCell = dg.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("FHGTWO").Value) = "GD001").Cells("FHGTWO")
                CType(d.Controls.Find("TS", True)(0), ToolStrip).Items("TsSelect").PerformClick()
            End Sub,
            Sub() GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty}))
        Assert.Empty(shown)
        Assert.Equal({"GD001", "X1", "10000100", "100"}, {box.Text, Head("FHJiZhong").Text, Head("FHZhiSn").Text, Head("FHQty").Text})
        Dim good = CInt(BaseFunction.ExecReturnName("select count(*) n from SnJianCe where FHType=0 and FHGongDanID=916097", "n"))
        Assert.Equal(good.ToString, Head("FHYIShengChan").Text)
        ' The produced count equals the accepted scans for the order, and the count still to make
        ' is 100 minus it, so 3 scans give 97.
        Assert.Equal((100 - good).ToString, Head("FHWeiSheng").Text)
        ' The seeded serial must be among the accepted rows loaded into DG.
        Assert.Contains("10000090", Enumerable.Range(0, good).Select(Function(i) Grid("DG").GetGridCellValue(i, "FHSn")))
    End Sub

    <Fact>
    Public Sub GoodScanDeleted_IsRemovedAndTheCountFollows()
        Scan("10000077")
        Dim dg = Grid("DG")
        Dim row = Enumerable.Range(0, dg.Rows.Count).First(Function(i) dg.GetGridCellValue(i, "FHSn") = "10000077")
        dg.CurrentCell = dg.Rows(row).Cells("FHSn")
        ' The menu a right click on the grid shows.
        Dim menu = dg.ContextMenuStrip
        ' Shows the grid's context menu as a right click would; its delete item is found by its
        ' Tag.
        menu.Show(dg, New Point(20, 30))
        Dim item = menu.Items.Cast(Of ToolStripItem).First(Function(i) CStr(i.Tag) = "Delete")
        ' 删除 from the grid's menu, answered 是; the menu is gone.
        ModalDriver.Boxes(Sub() ModalDriver.Press(menu, item), DialogResult.Yes)
        Assert.False(menu.Visible)
        Assert.Equal(0, Scans("10000077", 0).Rows.Count)
        Dim good = BaseFunction.ExecReturnName("select count(*) n from SnJianCe where FHType=0 and FHGongDanID=916097", "n")
        ' The produced count shown must match the accepted scans left in the database.
        Assert.Equal(good, Head("FHSCQty").Text)
    End Sub
End Class
