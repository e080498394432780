Imports WinAppMain

''' <summary>
''' 025 after the login: the main window's menu built by AddManu from the seeded menu, a click on it
''' opening its MDI child, the exit item removing the session's bsdenglu row, the window shown after a
''' plain login (frmMain_Load: status bar and main screen), and the due reminders
''' turned into messages (SenTiXingMsgEx) on the SQL Server stand-in.
''' </summary>
<Collection("Database")>
Public Class Part025_StartTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub Menu_click_opens_its_MDI_child_and_exit_removes_the_session_row()
        PelbeNorEnum.g_LoginType = "PingTai"
        Dim f = MainWindow(False, "PingTai")
        Try
            Dim item = FindItem(f.Menu.MenuItems, "-19")
            Assert.Equal("主界面", item.Text)
            ModalDriver.Watch(Sub() item.PerformClick())
            Assert.Equal({"CalsaVan.DortaTra.frmMainForm"}, f.MdiChildren.Select(Function(c) c.GetType().FullName).ToArray())
            ModalDriver.Watch(Sub() FindItem(f.Menu.MenuItems, "Exits").PerformClick())
            Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from bsdenglu where fid=" & PelbeNorEnum.g_ZhanDianID))
        Finally
            CloseMainWindow(f)
        End Try
    End Sub

    <Fact>
    Public Sub MainWindow_ShownAfterAPlainLogin_LoadsItsStatusBarAndMainScreen()
        Dim f = MainWindow(True)   ' frmMain_Load shows any error in a message box
        Try
            Assert.StartsWith("用户:Admin", CType(f.Controls.Find("StsBar", True)(0), StatusBar).Panels("User").Text)
            ' The main screen, then the FastOpenManu menus (the seed names 003's cashier bill).
            Assert.Equal("CalsaVan.DortaTra.frmMainForm", f.MdiChildren(0).GetType().FullName)
        Finally
            CloseMainWindow(f)
        End Try
    End Sub

    <Fact>
    Public Sub Due_daily_reminder_becomes_one_unread_message_for_its_user()
        PelbeNorEnum.g_UserFID = 25101
        PelbeNorEnum.g_SystemTime = Now
        BaseFunction.ExecNoReturn("insert into PelbeNorDingQiTiXing(FID,FNo,FBiller,FHItem,FHPinLvID,FHGRJieshouID,FHClosedID) values(25101,'R1','Admin','交日报',10043,25101,54)")
        Try
            Dim send = GetType(frmMain).Assembly.GetType("WinAppMain.MainModule").GetMethod("SenTiXingMsgEx")
            ModalDriver.Watch(Sub() send.Invoke(Nothing, Nothing))
            ModalDriver.Watch(Sub() send.Invoke(Nothing, Nothing))
            Dim t = BaseFunction.GetDataTable("select FNo,FHMsg,FBiller,FHBillID,FHTempID,FHTiXingID,FHadRead from BsMsg where FHAccManID=25101", "T")
            Assert.Equal(1, t.Rows.Count)
            Dim r = t.Rows(0)
            Assert.Equal("DQTXR1", r("FNo"))
            Assert.Equal("交日报", r("FHMsg"))
            Assert.Equal("Admin", r("FBiller"))
            Assert.Equal(25101, CInt(r("FHBillID")))
            Assert.Equal(10084, CInt(r("FHTempID")))
            Assert.Equal(25101, CInt(r("FHTiXingID")))
            Assert.Equal(0, CInt(r("FHadRead")))
        Finally
            BaseFunction.ExecNoReturn("delete from BsMsg where FHAccManID=25101" & vbCrLf & "delete from PelbeNorDingQiTiXing where FID=25101")
        End Try
    End Sub
End Class
