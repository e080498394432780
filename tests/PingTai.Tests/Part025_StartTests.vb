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
    Public Sub FastOpenManu_menu_with_no_bill_opens_its_module_at_start()
        Dim before = BaseFunction.GetSystemProfile("FastOpenManu")
        BaseFunction.ExecParam("update BsSystemProfile set FValue=@v where FKey='FastOpenManu'", "@v", "104501")   ' 邮件 (920001)
        Dim f As frmMain = Nothing
        Try
            f = MainWindow(True)
            Assert.Contains("Pelbenor.PingTai.GarneVan.MailListForm", f.MdiChildren.Select(Function(c) c.GetType().FullName))
        Finally
            If f IsNot Nothing Then CloseMainWindow(f)
            BaseFunction.ExecParam("update BsSystemProfile set FValue=@v where FKey='FastOpenManu'", "@v", before)
        End Try
    End Sub

    <Fact>
    Public Sub Upgrade_menu_runs_every_batch_of_the_listed_script_the_last_one_with_no_go_after_it()
        ' 数据库升级 runs the scripts that FileList.txt (in the program folder) names, each split at its "go" lines.
        Dim script = "pt_upgrade_" & Guid.NewGuid().ToString("N") & ".sql"
        Dim list = IO.Path.Combine(Application.StartupPath, "FileList.txt")
        IO.File.WriteAllText(list, script & vbCrLf)
        IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, script),
            "insert into BsMsg(FNo,FHAccManID) values('UP1',25102)" & vbCrLf & "go" & vbCrLf & "insert into BsMsg(FNo,FHAccManID) values('UP2',25102)" & vbCrLf)
        Dim f = MainWindow(False)
        Try
            Assert.Equal({"升级成功"}, ModalDriver.Boxes(Sub() FindItem(f.Menu.MenuItems, "-14").PerformClick()))
            Assert.Equal({"UP1", "UP2"}, BaseFunction.GetDataTable("select FNo from BsMsg where FHAccManID=25102 order by FNo", "T").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FNo"))).ToArray())
        Finally
            CloseMainWindow(f)
            IO.File.Delete(list) : IO.File.Delete(IO.Path.Combine(Application.StartupPath, script))
            BaseFunction.ExecNoReturn("delete from BsMsg where FHAccManID=25102" & vbCrLf & "delete from BsSystemProfile where FKey='UpdateFile'")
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
