Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 044 on the SQL Server stand-in: the bills and cards of templates 10120, 10121, 10125, 10129
''' opened by ClsPub.ShowEdit from their rows (44_projects_receipts_help.sql), CalsaVan.ProjectManage
''' loaded by name, the user's entries and toolbar clicks.
''' </summary>
<Collection("Database")>
Public Class Part044_ProjectTests
    Implements IDisposable
    Private ReadOnly m_SignOut As Action

    Public Sub New(db As DatabaseFixture)
        m_SignOut = BusinessSession.SignIn()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_SignOut()
    End Sub

    Private Shared Sub SetLine(f As BaseTextDG, row As Integer, ParamArray cells As Object())
        If row >= f.DG.Rows.Count - 1 Then f.DG.Rows.Add()
        For i As Integer = 0 To cells.Length - 1 Step 2
            f.DG.Rows(row).Cells(CStr(cells(i))).Value = cells(i + 1)
        Next
    End Sub

    <Fact>
    Public Sub TaskAllocation_TakesThePlanOfTheParentTask_ChildHoursMustMatchIt_AndTheParentStopsBeingLowestLevel()
        BaseFunction.ExecNoReturn("insert into SSXMRWDY(FID,FNo,FHName,FParentID) values(4,'T04','土建',919112)")
        Dim f As BaseTextDG = BusinessSession.OpenEdit(10120, 0)
        Try
            ' Project P001 (its top allocation is RWFP001); the parent task T02 is picked.
            f.SetHeadCtlText("FHXMBH", "P001") : f.SetHeadCtlText("FHXMBH_FHXMBHID", "1")
            f.SetHeadCtlText("FHRWBH", "T02") : f.SetHeadCtlText("FHRWBH_FHRWBHID", "2")
            BusinessSession.Leave(f.GB.GetHeadControl("FHRWBH"))
            Assert.Equal(80, Val(f.GetHeadText("FHJHGZL")))
            Assert.Equal("2026-02-01", CDate(f.GetHeadText("FHJHKSSJ")).ToString("yyyy-MM-dd"))
            Assert.True(CType(f.GB.GetHeadControl("FHJHGZL"), TextBox).ReadOnly)
            SetLine(f, 0, "FEFPRWBH_FEFPRWBHID", 3, "FEKSSJ", "2026-02-01", "FEJSSJ", "2026-02-28", "FEJHGS", 30)
            SetLine(f, 1, "FEFPRWBH_FEFPRWBHID", 4, "FEKSSJ", "2026-03-01", "FEJSSJ", "2026-03-31", "FEJHGS", 40)
            Assert.Equal({"子项任务计划工时(小时)之和不等于计划工作量(小时)，不允许保存"}, Click(f.TS, "Save"))
            f.DG.Rows(1).Cells("FEJSSJ").Value = "2026-04-30"
            f.DG.Rows(1).Cells("FEJHGS").Value = 50
            Assert.Equal({"第2行结束时间不能晚于父项计划结束时间"}, Click(f.TS, "Save"))
            f.DG.Rows(1).Cells("FEJSSJ").Value = "2026-03-31"
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            ' The new lines are the lowest level; T02's line in RWFP001 no longer is.
            Assert.Equal(2, BaseFunction.ExecReturnRowCount("select * from SSXMRWFPEntry where FEID=" & f.m_FID & " and FELowLevel=1"))
            Assert.Equal("0", BaseFunction.ExecReturnName("select FELowLevel from SSXMRWFPEntry where FEID=1 and FEFPRWBHID=2", "FELowLevel"))
        Finally
            Dim fid = f.m_FID
            ModalDriver.Boxes(Sub() f.Close())
            BaseFunction.ExecNoReturn("delete from SSXMRWFPEntry where FEID=" & fid & " delete from SSXMRWFP where FID=" & fid & vbCrLf &
                "update SSXMRWFPEntry set FELowLevel=1 where FEID=1 delete from SSXMRWDY where FID=4")
        End Try
    End Sub

    <Fact>
    Public Sub WorkLog_RatesTheLinesFromThePerson_ChecksTheTasksAreTheirs_AndTakesOneLogADay()
        PelbeNorEnum.g_FHEmpNoID = 919211
        Dim f As BaseTextDG = BusinessSession.OpenEdit(10121, 0), g As BaseTextDG = Nothing
        Try
            f.SetHeadCtlText("FHUserID", "919211")
            ' 验收 (T03) of P001 is nobody's task yet.
            SetLine(f, 0, "FEXMBH_FEXMBHID", 1, "FERWBH_FERWBHID", 3, "FEGZYS", 6)
            Assert.Equal({"第1行任务与项目不匹配,保存失败"}, Click(f.TS, "Save"))
            f.DG.Rows(0).Cells("FERWBH_FERWBHID").Value = 1
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Dim line = BaseFunction.GetDataTable("select FESX,FEAmount from SSGZRZEntry where FEID=" & f.m_FID, "T").Rows(0)
            Assert.Equal(50D, CDec(line("FESX")))
            Assert.Equal(300D, CDec(line("FEAmount")))
            g = BusinessSession.OpenEdit(10121, 0)
            g.SetHeadCtlText("FHUserID", "919211")
            SetLine(g, 0, "FEXMBH_FEXMBHID", 1, "FERWBH_FERWBHID", 1, "FEGZYS", 2)
            Assert.Equal({"本日已经录入了工作日志,不能重复录入，保存失败"}, Click(g.TS, "Save"))
        Finally
            ModalDriver.Boxes(Sub() f.Close())
            If g IsNot Nothing Then ModalDriver.Boxes(Sub() g.Close())
            BaseFunction.ExecNoReturn("delete from SSGZRZEntry delete from SSGZRZ")
        End Try
    End Sub

    <Fact>
    Public Sub Expense_OpenedFromASourceLine_HasTheSourceFilledIn()
        Dim par As New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}, {"ParentTempID", 10120}, {"BillID", 1}, {"FEntryIndex", 2}, {"BillNo", "RWFP001"}}
        Dim f As BaseText = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowEdit(10129, 0, par))
        Try
            Assert.Equal("RWFP001", f.GetHeadText("FHSourNo"))
            f.SetHeadCtlText("FHOutQty", "800")
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Dim r = BaseFunction.GetDataTable("select * from SSJYLSXMFYD where FID=" & f.m_FID, "T").Rows(0)
            Assert.Equal({"1", "2", "10120", "RWFP001"}, {r("FHSourID").ToString, r("FHSourEntryIndex").ToString, r("FHSourTypeID").ToString, r("FHSourNo").ToString})
        Finally
            Dim fid = f.m_FID
            ModalDriver.Boxes(Sub() f.Close())
            BaseFunction.ExecNoReturn("delete from SSJYLSXMFYD where FID=" & fid)
        End Try
    End Sub

    <Fact>
    Public Sub Document_TheChosenFileIsStoredInTheDatabase()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "pt044-" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(file, "项目文档 v1")
        Dim f As BaseText = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowEdit(10125, 0, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        Try
            Assert.Empty(BusinessSession.AnswerFileDialog(file, Sub() CType(f.GB.GetHeadControl("FHXZWJ"), Button).PerformClick()))
            Assert.Equal(New IO.FileInfo(file).Length & "byte", f.GetHeadText("FHWJDX"))
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Dim bytes = CType(BaseFunction.GetDataTable("select FHFile from SSWenDangBody where FID=" & f.m_FID, "T").Rows(0)(0), Byte())
            Assert.Equal(IO.File.ReadAllBytes(file), bytes)
            Assert.EndsWith(IO.Path.GetFileName(file), BaseFunction.ExecReturnName("select FHName from SSWenDang where FID=" & f.m_FID, "FHName"))
        Finally
            Dim fid = f.m_FID
            ModalDriver.Boxes(Sub() f.Close())
            IO.File.Delete(file)
            BaseFunction.ExecNoReturn("delete from SSWenDang where FID=" & fid & " delete from SSWenDangBody where FID=" & fid)
        End Try
    End Sub
End Class

''' <summary>
''' The business modules' tests: signed in as Admin the way the login and frmMain leave it, forms
''' opened from their rows, the dialogs a user would answer.
''' </summary>
Friend Module BusinessSession
    ''' <summary>Admin's session row, the program folder and the caches frmMain loads; returns the undo.</summary>
    Function SignIn() As Action
        Dim saved As Object() = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_ZhanDianID, PelbeNorEnum.g_AppPath, PelbeNorEnum.g_FHEmpNoID, PelbeNorEnum.g_LoginType, PelbeNorEnum.g_UserName}
        PelbeNorEnum.g_SystemTime = Now
        PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        BaseFunction.ExecNoReturn("insert into bsdenglu(FHUserName) values('Admin')")
        PelbeNorEnum.g_ZhanDianID = CInt(BaseFunction.ExecReturnName("select max(FID) a from bsdenglu", "a"))
        PelbeNorEnum.g_UserID = "Admin"
        PelbeNorEnum.g_UserName = "Admin"
        PelbeNorEnum.g_SelectedItemTableNameDs = BaseFunction.GetDataSet("select FID, FHeadTable from bstransaction where ftype=-1 order by fid")
        For Each t As Integer In {110, 111, 112, 113, 114}
            GetType(PelbeNorEnum).GetField("g_ButtonDs_" & t).SetValue(Nothing, BaseFunction.GetDataSet("select * from bsbutton where fhtype=-" & t & " order by FHIndex,fid"))
        Next
        PelbeNorEnum.g_FilterDS_LuoJi = BaseFunction.GetDataSet("select * from bssubmessage where fParentid=-1000105 order by fno" & vbCrLf & "select * from bssubmessage where fParentid=-1000117 order by fno")
        PelbeNorEnum.g_FilterDS_LuoJi.Tables(0).TableName = "-1000105"
        PelbeNorEnum.g_FilterDS_LuoJi.Tables(1).TableName = "-1000117"
        Return Sub()
                   PelbeNorEnum.g_UserID = saved(0) : PelbeNorEnum.g_ZhanDianID = saved(1) : PelbeNorEnum.g_AppPath = saved(2)
                   PelbeNorEnum.g_FHEmpNoID = saved(3) : PelbeNorEnum.g_LoginType = saved(4) : PelbeNorEnum.g_UserName = saved(5)
               End Sub
    End Function

    ''' <summary>The record editor of a template, as a list's Add/Edit opens it.</summary>
    Function OpenEdit(tempID As Integer, fid As Integer) As Object
        Dim f As Object = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowEdit(tempID, fid, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        Assert.NotNull(f)
        Return f
    End Function

    ''' <summary>The user leaves a head field (its Leave event, as when the focus moves on).</summary>
    Sub Leave(c As Control)
        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Runs open(); the first dialog it shows that match() accepts gets work() done in it and is
    ''' closed, the message boxes shown meanwhile are closed; returns their texts.
    ''' </summary>
    Function DriveDialog(match As Func(Of Form, Boolean), work As Action(Of Form), open As Action) As List(Of String)
        Dim done As Boolean, failure As Exception = Nothing, shown As New List(Of String)
        Dim boxes As New Timer With {.Interval = 50}, drive As New Timer With {.Interval = 50}
        AddHandler boxes.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().FullName.StartsWith("System.Windows.Forms.MessageBox")).ToArray()
                                       shown.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                                       box.Close()
                                   Next
                               End Sub
        AddHandler drive.Tick, Sub()
                                   Dim dlg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso match(x))
                                   If dlg Is Nothing OrElse done Then Exit Sub
                                   done = True
                                   drive.Stop()
                                   Try
                                       work(dlg)
                                   Catch ex As Exception
                                       failure = ex
                                   End Try
                                   If dlg.Visible Then dlg.Close()
                               End Sub
        boxes.Start() : drive.Start()
        Try
            open()
        Finally
            boxes.Dispose() : drive.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("in the dialog", failure)
        Assert.True(done, "no dialog")
        Return shown
    End Function

    ''' <summary>open() with its file dialog answered with this file (name typed, Open pressed).</summary>
    Function AnswerFileDialog(file As String, open As Action) As List(Of String)
        Return DriveDialog(Function(x) x.GetType().FullName.Contains("DialogForm"),
                           Sub(dlg)
                               Dim all = Descendants(dlg).ToList()
                               ' the file name box is the upper of the two plain combo boxes
                               all.Where(Function(c) c.GetType() Is GetType(ComboBox)).OrderBy(Function(c) c.Top).First().Text = file
                               CType(all.First(Function(c) TypeOf c Is Button AndAlso c.Text = "Open"), Button).PerformClick()
                           End Sub, open)
    End Function

    Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function
End Module
