' Adds validation and field handling to two bill templates by handling the events of a
' BaseTextDGEvent passed to init. Template 10120 splits a project's parent task into child-task
' rows. Its save click checks the planned hours, the row dates and that no task is assigned twice,
' and SaveBefor queues SQL that updates each entry's FELowLevel flag. Template 10121 is a daily
' work log. Its save click fills the rates and amounts, checks each row against leaf tasks whose
' responsible person is the head user, and allows one log per day. The head-field handlers copy
' plan values and switch plan fields on or off for 10120.
Imports System.Windows.Forms
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor
Public Class BillTrans
    ''' <summary>
    ''' Source of every event handled below and the only state the class keeps; nothing is handled
    ''' until init assigns it.
    ''' </summary>
    WithEvents m_Trans As BaseTextDGEvent
    ''' <summary>
    ''' The argument must convert to BaseTextDGEvent; assigning it through the WithEvents field
    ''' attaches all the Handles methods below.
    ''' </summary>
    Public Sub init(ByVal o As Object)
        m_Trans = o
    End Sub
    ''' <summary>
    ''' Checks run only for a toolbar item named "save" (any case). Each failed check sets bCancel
    ''' and shows a message; most checks return at once.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try
            
            ' Ending the grid edit first commits the cell being typed in, so the sum row and the
            ' cell reads below see its value.
            If m_Trans.m_Bill.m_TempID = 10120 AndAlso e.ClickedItem.Name.ToLower = "save" Then
                m_Trans.m_Bill.DG.EndDGEdit()
                ' Head planned workload must equal the sum-row FEJHGS total exactly, e.g. a head
                ' of 40 with rows of 16 and 20 (sum 36) is rejected.
                If Val(m_Trans.m_Bill.GetHeadText("FHJHGZL")) <> m_Trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEJHGS") Then
                    ShowMsgBox("子项任务计划工时(小时)之和不等于计划工作量(小时)，不允许保存", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                    bCancel = True
                    Return
                End If
                ' Formatting to yyyy-MM-dd drops the time, so the parent start and end are
                ' midnight of their days.
                Dim sFHJHKSSJ As Date = Format(CDate(m_Trans.m_Bill.GetHeadText("FHJHKSSJ")), "yyyy-MM-dd")
                Dim sFHJHJSSJ As Date = Format(CDate(m_Trans.m_Bill.GetHeadText("FHJHJSSJ")), "yyyy-MM-dd")
                Dim sKS As String
                Dim sJS As String
                ' The loop stops at RowCount - 2, so the last grid row is never checked here or in
                ' the loops below.
                For i As Integer = 0 To m_Trans.m_Bill.DG.RowCount - 2
                    sKS = m_Trans.m_Bill.DG.GetGridCellValue(i, "FEKSSJ")
                    sJS = m_Trans.m_Bill.DG.GetGridCellValue(i, "FEJSSJ")
                    If sKS = "" Then
                        ShowMsgBox("第" & i + 1 & "行必须输入开始时间", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                        bCancel = True
                        Return
                    End If
                    If sJS = "" Then
                        ShowMsgBox("第" & i + 1 & "行必须输入结束时间", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                        bCancel = True
                        Return
                    End If
                    If CDate(sKS) > CDate(sJS) Then
                        ShowMsgBox("第" & i + 1 & "行开始时间不能晚于结束时间", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                        bCancel = True
                        Return
                    End If
                    ' The string sKS is converted to a Date for this comparison. A parent start at
                    ' midnight lets a row start at any time on that day or later.
                    If sFHJHKSSJ > sKS Then
                        ShowMsgBox("第" & i + 1 & "行开始时间不能早于父项计划开始时间", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                        bCancel = True
                        Return
                    End If
                    ' Only the date part of the row end is compared, so a row ending late on the
                    ' parent's end day still passes.
                    If sFHJHJSSJ < CDate(sJS).Date Then
                        ShowMsgBox("第" & i + 1 & "行结束时间不能晚于父项计划结束时间", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                        bCancel = True
                        Return
                    End If
                Next

                Dim SqlExec As String
                ' A new bill is not yet stored, so it needs no fid exclusion. An existing bill
                ' excludes its own fid, or it would match itself.
                If m_Trans.m_Bill.m_IsNewRecord Then
                    SqlExec = "select a.* from SSXMRWFP a ,SSXMRWFPEntry b where a.fid=b.feid and a.FHXMBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHXMBH_FHXMBHID")) & _
                    " and a.FHRWBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHRWBH_FHRWBHID"))
                Else
                    SqlExec = "select a.* from SSXMRWFP a ,SSXMRWFPEntry b where a.fid=b.feid and a.FHXMBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHXMBH_FHXMBHID")) & _
                                    " and a.FHRWBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHRWBH_FHRWBHID")) & " and a.fid<>" & m_Trans.m_Bill.m_FID
                End If
                Dim dTable As DataTable = GetDataTable(SqlExec, "DefaultTable")
                ' Any other bill in the same project with the same parent task and at least one
                ' entry blocks the save. The message shows that bill's FNo.
                If dTable.Rows.Count > 0 Then
                    ShowMsgBox("每个任务在每个项目中只能分配一次，父项任务与单据编号:" & dTable.Rows(0)("FNo") & "分配的任务重复", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                    bCancel = True
                    Return
                End If

                '子项任务不能重复分配
                For i As Integer = 0 To m_Trans.m_Bill.DG.RowCount - 2
                    ' Per row, a child task counts as a duplicate if any other bill in the same
                    ' project already has an entry for it.
                    If m_Trans.m_Bill.m_IsNewRecord Then
                        SqlExec = "select a.* from SSXMRWFP a ,SSXMRWFPEntry b where a.fid=b.feid and a.FHXMBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHXMBH_FHXMBHID")) & _
                        " and b.FEFPRWBHID=" & Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEFPRWBH_FEFPRWBHID"))
                    Else
                        SqlExec = "select a.* from SSXMRWFP a ,SSXMRWFPEntry b where a.fid=b.feid and a.FHXMBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHXMBH_FHXMBHID")) & _
                        " and b.FEFPRWBHID=" & Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEFPRWBH_FEFPRWBHID")) & " and a.fid<>" & m_Trans.m_Bill.m_FID
                    End If

                    dTable = GetDataTable(SqlExec, "DefaultTable")
                    If dTable.Rows.Count > 0 Then
                        ShowMsgBox("每个任务在每个项目中只能分配一次，" & "第" & i + 1 & "行任务与单据编号:" & dTable.Rows(0)("FNo") & "分配的任务重复", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                        bCancel = True
                        Return
                    End If
                Next
            End If
            ' Work-log save for template 10121.
            If m_Trans.m_Bill.m_TempID = 10121 AndAlso e.ClickedItem.Name.ToLower = "save" Then
                Dim sql As String = "select * from bszhiyuan where fid=" & Val(m_Trans.m_Bill.GetHeadText("FHUserID"))
                ' Default rate FHSX of the head user from bszhiyuan, taken through Val, so a
                ' missing value becomes "0".
                Dim sValue As String = Val(ExecReturnName(sql, "FHSX")).ToString
                For i As Integer = 0 To m_Trans.m_Bill.DG.RowCount - 2
                    If Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FESX")) = 0 Then
                        m_Trans.m_Bill.DG.SetGridCellText(i, "FESX", sValue)
                    End If
                    ' Rows with no rate take the default. Then amount = FEGZYS × FESX, e.g. 8 × 50
                    ' = 400.
                    m_Trans.m_Bill.DG.SetGridCellText(i, "FEAmount", (Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEGZYS")) * Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FESX"))).ToString)
                Next

                ' Candidate tasks are those on assignment entries flagged FELowLevel = 1 whose
                ' responsible person is the head user, each paired with its project.
                sql = "select * from (select a.*,c.FEZRRID,b.FHXMBHID from SSXMRWDY a,SSXMRWFP b,SSXMRWFPEntry c where a.fid=c.FEFPRWBHID and c.FELowLevel=1 and c.feid=b.fid) a where a.FEZRRID=" & Val(m_Trans.m_Bill.GetHeadText("FHUserID"))
                Dim ndata As DataTable = GetDataTable(sql, "DefaultTable")
                Dim iRW, iXM As Integer
                For i As Integer = 0 To m_Trans.m_Bill.DG.RowCount - 2
                    iRW = Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FERWBH_FERWBHID"))
                    iXM = Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEXMBH_FEXMBHID"))
                    ' The first row with a missing task or project ends the check, so rows after
                    ' it are not validated.
                    If iRW = 0 OrElse iXM = 0 Then
                        Exit For
                    End If
                    Dim bfind As Boolean = False
                    For k As Integer = 0 To ndata.Rows.Count - 1
                        If iRW = ndata.Rows(k)("FID") And iXM = ndata.Rows(k)("FHXMBHID") Then
                            bfind = True
                            Exit For
                        End If
                    Next
                    ' A row whose task/project pair is not among the candidates cancels the save
                    ' and ends the loop. The one-log-per-day query below still runs.
                    If bfind = False Then
                        bCancel = True
                        ShowMsgBox("第" & i + 1 & "行任务与项目不匹配,保存失败", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                        Exit For
                    End If
                Next

                ' Existing logs are counted by work date and the global g_FHEmpNoID, not the head
                ' FHUserID. An existing bill excludes its own fid.
                If m_Trans.m_Bill.m_IsNewRecord Then
                    sql = "select * from SSGZRZ where FHGZRQ='" & Format(CDate(m_Trans.m_Bill.GetHeadText("FHGZRQ")), "yyyy-MM-dd") & "' and FHUserID=" & PelbeNorEnum.g_FHEmpNoID
                Else
                    sql = "select * from SSGZRZ where FHGZRQ='" & Format(CDate(m_Trans.m_Bill.GetHeadText("FHGZRQ")), "yyyy-MM-dd") & "' and FHUserID=" & PelbeNorEnum.g_FHEmpNoID & " and fid<>" & m_Trans.m_Bill.m_FID
                End If
                If ExecReturnRowCount(sql) > 0 Then
                    bCancel = True
                    ShowMsgBox("本日已经录入了工作日志,不能重复录入，保存失败", Microsoft.VisualBasic.MsgBoxStyle.Critical)
                    Return
                End If
            End If
        Catch ex As Exception
            ' Any exception during these checks cancels the save rather than letting it go ahead.
            bCancel = True
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub m_Trans_AEvDGCellValueChangedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGCellValueChangedEnd
        Try
            ' Runs only when an FEJHGS cell changes and a project is chosen. It keeps the head
            ' workload equal to the grid total, which the save check needs.
            If m_Trans.m_Bill.m_TempID = 10120 AndAlso m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name = "FEJHGS" AndAlso Val(m_Trans.m_Bill.GetHeadText("FHXMBH_FHXMBHID")) <> 0 Then
                Dim c1 As Control = m_Trans.m_Bill.GB.GetHeadControl("FHJHGZL")
                ' A locked head field keeps the value taken from the parent assignment, so the
                ' save check then makes the rows match it. If the control is not a TextBox, the
                ' cast throws and a message is shown.
                If Not DirectCast(c1, TextBox).ReadOnly Then
                    m_Trans.m_Bill.SetHeadCtlText("FHJHGZL", m_Trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEJHGS"))
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            ' Type 0 skips the plan lookup and only applies the unlock rule for stored bills with
            ' no parent task. Errors on load are discarded.
            If m_Trans.m_Bill.m_TempID = 10120 Then
                FillRenWuDate(0)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub m_Trans_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextboxLeaveEnd
        Try
            If m_Trans.m_Bill.m_TempID = 10120 Then
                ' Changing either the parent task or the project refreshes the copied plan and the
                ' lock state of the fields.
                If sender.name = "FHRWBH" Then
                    FillRenWuDate(1)
                End If

                If sender.name = "FHXMBH" Then
                    FillRenWuDate(1)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Ftype 1 reloads head plan values from the database and decides which head fields can be
    ''' edited; Ftype 0 only runs the stored-bill rule.
    ''' </summary>
    Private Sub FillRenWuDate(ByVal Ftype As Integer)
        Try
            ' The parent task's plan comes from the entry that assigned it as a child task in this
            ' project. With no such entry, the head keeps its current values.
            If Ftype = 1 Then
                Dim SqlExec As String = "select b.* from SSXMRWFP a ,SSXMRWFPEntry b where a.fid=b.feid and a.FHXMBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHXMBH_FHXMBHID")) & _
                " and b.FEFPRWBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHRWBH_FHRWBHID"))
                Dim dTable As DataTable = GetDataTable(SqlExec, "DefaultTable")
                If dTable.Rows.Count > 0 Then
                    m_Trans.m_Bill.SetHeadCtlText("FHJHKSSJ", dTable.Rows(0)("FEKSSJ"))
                    m_Trans.m_Bill.SetHeadCtlText("FHJHJSSJ", dTable.Rows(0)("FEJSSJ"))
                    m_Trans.m_Bill.SetHeadCtlText("FHJHGZL", dTable.Rows(0)("FEJHGS"))
                End If
            End If
            ' A stored bill with no parent task is the project's top-level bill: its plan stays
            ' editable and it cannot take a parent task.
            If m_Trans.m_Bill.m_IsNewRecord = False AndAlso Val(m_Trans.m_Bill.GetHeadText("FHRWBH_FHRWBHID")) = 0 Then
                m_Trans.m_Bill.SetHeadCtlEnable("FHJHKSSJ", True)
                m_Trans.m_Bill.SetHeadCtlEnable("FHJHJSSJ", True)
                m_Trans.m_Bill.SetHeadCtlEnable("FHJHGZL", True)
                m_Trans.m_Bill.SetHeadCtlEnable("FHRWBH", False)
            End If
            ' If another bill in the project already has parent task 0, this bill must pick a
            ' parent task and take its plan from it. If not, this bill becomes the top-level one,
            ' so the parent task is cleared and disabled.
            If Ftype = 1 Then
                Dim SqlExec As String
                If m_Trans.m_Bill.m_IsNewRecord Then
                    SqlExec = "select * from SSXMRWFP where FHXMBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHXMBH_FHXMBHID")) & _
                      " and FHRWBHID=0 "
                Else
                    SqlExec = "select * from SSXMRWFP where FHXMBHID=" & Val(m_Trans.m_Bill.GetHeadText("FHXMBH_FHXMBHID")) & _
                       " and FHRWBHID=0 and fid<>" & m_Trans.m_Bill.m_FID
                End If
                If ExecReturnRowCount(SqlExec) > 0 Then
                    m_Trans.m_Bill.SetHeadCtlEnable("FHJHKSSJ", False)
                    m_Trans.m_Bill.SetHeadCtlEnable("FHJHJSSJ", False)
                    m_Trans.m_Bill.SetHeadCtlEnable("FHJHGZL", False)
                    m_Trans.m_Bill.SetHeadCtlEnable("FHRWBH", True)
                Else
                    m_Trans.m_Bill.SetHeadCtlEnable("FHJHKSSJ", True)
                    m_Trans.m_Bill.SetHeadCtlEnable("FHJHJSSJ", True)
                    m_Trans.m_Bill.SetHeadCtlEnable("FHJHGZL", True)
                    m_Trans.m_Bill.SetHeadCtlText("FHRWBH_FHName", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHRWBH_FHRWBHID", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHRWBH", "")
                    m_Trans.m_Bill.SetHeadCtlEnable("FHRWBH", False)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' A new bill starts with the plan fields editable whatever state the previous bill left them
    ''' in.
    ''' </summary>
    Private Sub m_Trans_AEvNewBillEnd() Handles m_Trans.AEvNewBillEnd
        Try

            m_Trans.m_Bill.SetHeadCtlEnable("FHJHKSSJ", True)
            m_Trans.m_Bill.SetHeadCtlEnable("FHJHJSSJ", True)
            m_Trans.m_Bill.SetHeadCtlEnable("FHJHGZL", True)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        Try
            ' Builds a three-statement SQL batch for template 10120 that keeps FELowLevel = 1 only
            ' on entries whose task is not split further in the same project.
            If m_Trans.m_Bill.m_TempID = 10120 Then
                ' First statement: the entry in another bill of this project that assigned this
                ' bill's parent task gets 0, because this bill now splits that task.
                Dim s As String = "update b set b.FELowLevel=0 from  SSXMRWFP a , SSXMRWFPEntry b,SSXMRWFP c  where a.FHRWBHID=b.FEFPRWBHID "
                s += vbCrLf & "and a.FHXMBHID=c.FHXMBHID and b.feid=c.fid and a.fid=" & m_Trans.m_Bill.m_FID
                ' The order matters: every entry of this bill is first set to 1, then the next
                ' statement sets back to 0 those already split by another bill.
                s += vbCrLf & "update SSXMRWFPEntry set FELowLevel=1 where feid=" & m_Trans.m_Bill.m_FID
                ' Third statement: entries of this bill whose child task is the parent task of a
                ' bill in the same project get 0.
                s += vbCrLf & "update a set a.FELowLevel=0 from  SSXMRWFPEntry a ,SSXMRWFP b,SSXMRWFP c where a.feid=b.fid and a.FEFPRWBHID=c.FHRWBHID"
                s += vbCrLf & "and b.FHXMBHID=c.FHXMBHID and a.feid=" & m_Trans.m_Bill.m_FID
                ' The batch is stored in m_SaveSqlAfter on the bill. The work-log check reads
                ' FELowLevel = 1, so only unsplit tasks can be logged.
                m_Trans.m_Bill.m_SaveSqlAfter = s
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
