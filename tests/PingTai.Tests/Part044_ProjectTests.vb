Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 044 on the SQL Server stand-in: the bills and cards of templates 10120, 10121, 10125, 10129
''' opened by ClsPub.ShowEdit from their rows (44_projects_receipts_help.sql), CalsaVan.ProjectManage
''' loaded by name, the user's entries and toolbar clicks.
''' </summary>
<Collection("Database")>
Public Class Part044_ProjectTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        ' xUnit builds a new instance of the class for each test, so the filter names are loaded
        ' again before every test opens its bill.
        LoadFilterNames()
    End Sub

    ''' <summary>
    ''' Writes name/value pairs into one grid row: cells(0) is a column name, cells(1) its value,
    ''' and so on. An odd count of arguments would index past the end. A row is added first when the
    ''' target is the last row, so SetLine(f, 0, ...) on a grid holding one row adds a second row
    ''' before writing row 0.
    ''' </summary>
    Private Shared Sub SetLine(f As BaseTextDG, row As Integer, ParamArray cells As Object())
        If row >= f.DG.Rows.Count - 1 Then f.DG.Rows.Add()
        For i As Integer = 0 To cells.Length - 1 Step 2
            f.DG.Rows(row).Cells(CStr(cells(i))).Value = cells(i + 1)
        Next
    End Sub

    <Fact>
    Public Sub TaskAllocation_TakesThePlanOfTheParentTask_ChildHoursMustMatchIt_AndTheParentStopsBeingLowestLevel()
        ' Task T04 goes under parent 919112 so that the second allocation line can pick it
        ' (FEFPRWBH_FEFPRWBHID = 4). The Finally block deletes it again.
        BaseFunction.ExecNoReturn("insert into SSXMRWDY(FID,FNo,FHName,FParentID) values(4,'T04','土建',919112)")
        Dim f = OpenEdit(Of BaseTextDG)(10120, 0)
        Try
            ' Project P001 (its top allocation is RWFP001); the parent task T02 is picked.
            f.SetHeadCtlText("FHXMBH", "P001") : f.SetHeadCtlText("FHXMBH_FHXMBHID", "1")
            f.SetHeadCtlText("FHRWBH", "T02") : f.SetHeadCtlText("FHRWBH_FHRWBHID", "2")
            ' Leaving the task field makes the form take the plan of T02. That fills a planned
            ' workload of 80 and a start of 2026-02-01, and it locks the workload field against
            ' edits.
            ModalDriver.Leave(f.GB.GetHeadControl("FHRWBH"))
            Assert.Equal(80, Val(f.GetHeadText("FHJHGZL")))
            Assert.Equal("2026-02-01", CDate(f.GetHeadText("FHJHKSSJ")).ToString("yyyy-MM-dd"))
            Assert.True(CType(f.GB.GetHeadControl("FHJHGZL"), TextBox).ReadOnly)
            SetLine(f, 0, "FEFPRWBH_FEFPRWBHID", 3, "FEKSSJ", "2026-02-01", "FEJSSJ", "2026-02-28", "FEJHGS", 30)
            SetLine(f, 1, "FEFPRWBH_FEFPRWBHID", 4, "FEKSSJ", "2026-03-01", "FEJSSJ", "2026-03-31", "FEJHGS", 40)
            ' The child hours 30 + 40 = 70 do not equal the parent's 80, so the save is refused.
            Assert.Equal({"子项任务计划工时(小时)之和不等于计划工作量(小时)，不允许保存"}, Click(f.TS, "Save"))
            f.DG.Rows(1).Cells("FEJSSJ").Value = "2026-04-30"
            f.DG.Rows(1).Cells("FEJHGS").Value = 50
            Assert.Equal({"第2行结束时间不能晚于父项计划结束时间"}, Click(f.TS, "Save"))
            f.DG.Rows(1).Cells("FEJSSJ").Value = "2026-03-31"
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            ' The new lines are the lowest level; T02's line in RWFP001 no longer is.
            Assert.Equal(2, BaseFunction.ExecReturnRowCount("select * from SSXMRWFPEntry where FEID=" & f.m_FID & " and FELowLevel=1"))
            ' FEID = 1 is the top allocation RWFP001, and its line for task T02 has lost the
            ' lowest-level flag.
            Assert.Equal("0", BaseFunction.ExecReturnName("select FELowLevel from SSXMRWFPEntry where FEID=1 and FEFPRWBHID=2", "FELowLevel"))
        Finally
            ' The saved bill's FID is read before the form closes. The cleanup then deletes that
            ' bill, marks RWFP001's lines lowest level again and removes T04, so later tests see
            ' the seeded rows.
            Dim fid = f.m_FID
            ModalDriver.Boxes(Sub() f.Close())
            BaseFunction.ExecNoReturn("delete from SSXMRWFPEntry where FEID=" & fid & " delete from SSXMRWFP where FID=" & fid & vbCrLf &
                "update SSXMRWFPEntry set FELowLevel=1 where FEID=1 delete from SSXMRWDY where FID=4")
        End Try
    End Sub

    <Fact>
    Public Sub WorkLog_RatesTheLinesFromThePerson_ChecksTheTasksAreTheirs_AndTakesOneLogADay()
        ' The signed-in employee is set to 919211, the same person typed into FHUserID below.
        PelbeNorEnum.g_FHEmpNoID = 919211
        Dim f = OpenEdit(Of BaseTextDG)(10121, 0), g As BaseTextDG = Nothing
        Try
            f.SetHeadCtlText("FHUserID", "919211")
            ' 验收 (T03) of P001 is nobody's task yet.
            SetLine(f, 0, "FEXMBH_FEXMBHID", 1, "FERWBH_FERWBHID", 3, "FEGZYS", 6)
            Assert.Equal({"第1行任务与项目不匹配,保存失败"}, Click(f.TS, "Save"))
            f.DG.Rows(0).Cells("FERWBH_FERWBHID").Value = 1
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Dim line = BaseFunction.GetDataTable("select FESX,FEAmount from SSGZRZEntry where FEID=" & f.m_FID, "T").Rows(0)
            ' The person's rate of 50 is copied into the line, and the amount is 6 hours × 50 =
            ' 300.
            Assert.Equal(50D, CDec(line("FESX")))
            Assert.Equal(300D, CDec(line("FEAmount")))
            ' A second log for the same person on the same day is refused on save.
            g = OpenEdit(Of BaseTextDG)(10121, 0)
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
        ' A GUID in the file name keeps each run's temp file apart from any other run's file.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "pt044-" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(file, "项目文档 v1")
        Dim f = OpenEdit(Of BaseText)(10125, 0)
        Try
            ' PickFile answers the file dialog that the FHXZWJ button opens with this path; no
            ' message box may appear meanwhile.
            Assert.Empty(ModalDriver.Boxes(Sub() ModalDriver.PickFile(file, Sub() CType(f.GB.GetHeadControl("FHXZWJ"), Button).PerformClick())))
            ' WriteAllText writes UTF-8 without a BOM, so the four Chinese characters take 12
            ' bytes and " v1" takes 3, and the field reads "15byte".
            Assert.Equal(New IO.FileInfo(file).Length & "byte", f.GetHeadText("FHWJDX"))
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Dim bytes = CType(BaseFunction.GetDataTable("select FHFile from SSWenDangBody where FID=" & f.m_FID, "T").Rows(0)(0), Byte())
            Assert.Equal(IO.File.ReadAllBytes(file), bytes)
            ' Only the end of the stored name is checked against the picked file's name.
            Assert.EndsWith(IO.Path.GetFileName(file), BaseFunction.ExecReturnName("select FHName from SSWenDang where FID=" & f.m_FID, "FHName"))
        Finally
            Dim fid = f.m_FID
            ModalDriver.Boxes(Sub() f.Close())
            IO.File.Delete(file)
            BaseFunction.ExecNoReturn("delete from SSWenDang where FID=" & fid & " delete from SSWenDangBody where FID=" & fid)
        End Try
    End Sub
End Class
