Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 039 on the SQL Server stand-in: the project profit report 1001107 opened by ClsPub.ShowFrom with
''' TalveLio.QueryTrans loaded by name, its quick find used as a user does; the Gantt chart form of a
''' project drawn from Pro_CalsaVanMutiTaskExpand (44_projects_receipts_help.sql).
''' </summary>
<Collection("Database")>
Public Class Part039_ProfitGanttTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        LoadFilterNames()
    End Sub

    Public Overrides Sub Dispose()
        BaseFunction.ExecNoReturn("delete from SSGZRZEntry delete from SSGZRZ")
        MyBase.Dispose()
    End Sub

    ' A day's log of project P001: hours on a task.
    Private Shared Sub Log(task As Integer, hours As Integer, rate As Integer)
        BaseFunction.ExecNoReturn("insert into SSGZRZ(FID,FNo,FHGZRQ,FHUserID) select isnull(max(FID),0)+1,'L',getdate(),1 from SSGZRZ" & vbCrLf &
            "insert into SSGZRZEntry(FEID,FEIndex,FEXMBHID,FERWBHID,FEGZYS,FEJBSJ,FESX,FEAmount) select max(FID),1,1," & task & "," & hours & ",0," & rate & "," & hours * rate & " from SSGZRZ")
    End Sub

    <Fact>
    Public Sub ProfitQuery_QuickFindOnAProjectNumberShowsItsIncomeCostsAndWages()
        Log(1, 6, 50)
        Dim f = OpenForm(Of BaseDGView)(1001107)
        Try
            ' The quick-find field chosen in the list settings (042 writes these keys).
            Dim ini = BaseFunction.GetAppPath() & "\ColVisibleSetting.ini", key = f.DgView.Name & "1001107"
            BaseFunction.SaveSettingIniFile(ini, key, "ShowQuitFind", "True")
            BaseFunction.SaveSettingIniFile(ini, key, "ShowQuitFindItem", "项目编号")
            BaseFunction.SaveSettingIniFile(ini, key, "ShowQuitFindLuoJi", "等于")
            f.DgView.SetQuitFind()
            Dim box = CType(f.DgView.TS.Items("QuitFindItem"), ToolStripTextBox)
            ' Shown, and back on the strip after the window was too narrow for it, the box is as wide as
            ' its item, so it takes a click and typing.
            Assert.True(box.Visible AndAlso box.TextBox.Width = box.Width)
            f.Width = 300 : Application.DoEvents() : f.Width = 1400 : Application.DoEvents()
            Assert.True(Not box.IsOnOverflow AndAlso box.TextBox.Width = box.Width)
            box.Text = "P001"
            Dim keyDown = GetType(ToolStripControlHost).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ModalDriver.Watch(Sub() keyDown.Invoke(box, {New KeyEventArgs(Keys.Enter)}))
            Dim r = f.DgView.DG.Rows(0)
            Assert.Equal({"P001", "码头扩建", "华东船务"}, {r.Cells("FHXMBH").Value, r.Cells("FHXMMC").Value, r.Cells("FHKHMC").Value})
            Assert.Equal(P001Figures, Figures(Function(c) r.Cells(c).Value))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ProfitQuery_RefreshListsTheProjects()
        Dim f = OpenForm(Of BaseDGView)(1001107)
        Try
            Assert.Contains("P001|码头扩建|华东船务", Rows(f).Select(Function(r) String.Join("|", r("FHXMBH"), r("FHXMMC"), r("FHKHMC"))))
        Finally
            f.Close()
        End Try
    End Sub

    ' P001 with a 6 h log at 50 (金额 300): income 20000; material 3000 and other costs 1500 (two expense
    ' bills); 6 h; wages 300; costs with the wages 4800; profit 15200.
    Private Shared ReadOnly P001Figures As Decimal() = {20000D, 3000D, 1500D, 6D, 300D, 4800D, 15200D}
    Private Shared Function Figures(cell As Func(Of String, Object)) As Decimal()
        Return {"FHSRZE", "FHCLF", "FHCBF", "FHZGZSJ", "FHGZ", "FHXMZFY", "FHXMSYKS"}.Select(Function(c) CDec(cell(c))).ToArray()
    End Function

    <Fact>
    Public Sub ProfitQuery_FilterByProjectNumberOrByAFigureListsThatProjectOnlyWithItsFigures()
        Log(1, 6, 50)
        Dim f = OpenForm(Of BaseDGView)(1001107)
        Try
            Part007_FormTests.FilterBy(f, "项目编号", "FHXMBH", 1, "P001")
            Assert.Equal({"P001"}, f.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FHXMBH"))).ToArray())
            Dim row As DataRow = f.DgView.m_Ds.Tables(0).Rows(0)
            Assert.Equal(P001Figures, Figures(Function(c) row(c)))
            ' A condition on a figure: only P001 has an income over 10000.
            Part007_FormTests.FilterBy(f, "收入总额", "FHSRZE", 2, "10000", "大于")
            Assert.Equal({"P001"}, f.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FHXMBH"))).ToArray())
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Gantt_AProjectWithTwoTasksDrawsItsOwnRowAndOneRowOfBarsATask()
        ' 设计 is over and all its 40 h are logged: one bar, done. 施工 is half way through its
        ' plan with 20 of its 80 h logged: planned and actual bars.
        Dim n = Now.Date
        BaseFunction.ExecNoReturn("update SSXMGL set FHKSSJ='" & n.AddDays(-60).ToString("yyyy-MM-dd") & "',FHJSSJ='" & n.AddDays(60).ToString("yyyy-MM-dd") & "' where FID=1" & vbCrLf &
            "update SSXMRWFPEntry set FEKSSJ='" & n.AddDays(-60).ToString("yyyy-MM-dd") & "',FEJSSJ='" & n.AddDays(-30).ToString("yyyy-MM-dd") & "' where FEID=1 and FEIndex=1" & vbCrLf &
            "update SSXMRWFPEntry set FEKSSJ='" & n.AddDays(-20).ToString("yyyy-MM-dd") & "',FEJSSJ='" & n.AddDays(20).ToString("yyyy-MM-dd") & "' where FEID=1 and FEIndex=2")
        Log(1, 40, 50)
        Log(2, 20, 40)
        Try
            Using g As New TalveLio.Gantt, bmp = g.SaveAsBitmap_Detail(1)
                Dim bars As New Dictionary(Of Integer, String) From {{Color.Blue.ToArgb, "planned"}, {Color.Aqua.ToArgb, "actual"}, {Color.GreenYellow.ToArgb, "done"}}
                ' The drawn rows, top down: the kinds of bar each band of pixel rows holds.
                Dim bands As New List(Of SortedSet(Of String)), inBand As Boolean
                For y As Integer = 0 To bmp.Height - 1
                    Dim kinds As New SortedSet(Of String)
                    For x As Integer = 0 To bmp.Width - 1 Step 2
                        Dim k As String = Nothing
                        If bars.TryGetValue(bmp.GetPixel(x, y).ToArgb, k) Then kinds.Add(k)
                    Next
                    If kinds.Count = 0 Then inBand = False : Continue For
                    If Not inBand Then bands.Add(New SortedSet(Of String)) : inBand = True
                    bands.Last().UnionWith(kinds)
                Next
                Assert.Equal({"planned", "done", "actual planned"}, bands.Select(Function(b) String.Join(" ", b)).ToArray())
            End Using
        Finally
            BaseFunction.ExecNoReturn("update SSXMGL set FHKSSJ='2026-01-05',FHJSSJ='2026-03-31' where FID=1" & vbCrLf &
                "update SSXMRWFPEntry set FEKSSJ='2026-01-05',FEJSSJ='2026-01-31' where FEID=1 and FEIndex=1" & vbCrLf &
                "update SSXMRWFPEntry set FEKSSJ='2026-02-01',FEJSSJ='2026-03-31' where FEID=1 and FEIndex=2")
        End Try
    End Sub
End Class
