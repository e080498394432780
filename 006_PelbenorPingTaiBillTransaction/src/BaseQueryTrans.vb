' Customizes a shared list window for several template IDs, read from m_Trans.m_Bill.m_TempID. At
' form load it adds toolbar buttons and narrows or replaces the list query. Button clicks then run
' SQL against those rows: deleting log rows, marking messages read, opening a message's bill, or
' exporting rows as insert statements. Init must run first, because every handler reaches the
' window through m_Trans. The handlers share the window's m_SQLOrg, m_SQL and grid, so the query
' text set at load is what later refreshes run.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.RalteZa
Imports Pelbenor.PingTai.FlowCtl
Public Class BaseQueryTrans
    ''' <summary>
    ''' WithEvents ties the Handles clauses below to whatever object is assigned here, so no handler
    ''' fires until Init sets it.
    ''' </summary>
    Dim WithEvents m_Trans As BaseDGViewEvent

    Public Sub Init(ByVal obj As Object)
        ' CType throws InvalidCastException when obj is not a BaseDGViewEvent, so Init fails
        ' rather than leaving the handlers detached.
        m_Trans = CType(obj, BaseDGViewEvent)
    End Sub

    ''' <summary>
    ''' Each block checks the template ID before the button name, so the same button name could act
    ''' differently under other templates.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        If m_Trans.m_Bill.m_TempID = 1114 Then
            If e.ClickedItem.Name = "DeleteLog" Then
                ' Sets the ByRef flag before the dialog so the raising code is told this click is
                ' handled here.
                bCancel = True
                Dim aFilter As New Filter1114

                aFilter.ShowDialog()
                If aFilter.m_Ok Then
                    ' The dialog's date is formatted as yyyy-MM-dd and compared with FCDate, so
                    ' only rows with FCDate after that value are removed.
                    Dim aSql As String = "delete from bslog where FCDate>'" & Format(aFilter.m_Date, "yyyy-MM-dd") & "'"

                    ExecNoReturn(aSql)
                    ShowMsgBox("删除成功")
                    m_Trans.m_Bill.Reflash()
                End If
            End If
        End If
        If m_Trans.m_Bill.m_TempID = 2 Then '消息模版
            If e.ClickedItem.Name = "Bill" Then '打开单据
                Dim aHTempID As Integer
                Dim aHBillID As Integer
                aHTempID = Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHTempID"))
                aHBillID = Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHBillID"))
                ' Val turns an empty or non-numeric cell into 0, and either ID being 0 aborts
                ' before ShowEdit.
                If aHBillID = 0 Or aHTempID = 0 Then
                    Exit Sub
                End If
                m_Trans.m_Bill.ShowEdit(aHTempID, aHBillID)
            ElseIf e.ClickedItem.Name = "FHadRead" Then '已读
                Dim aSql As String = ""

                If m_Trans.m_Bill.DG.SelectedRows Is Nothing Then
                    Exit Sub
                End If
                For i As Integer = 0 To m_Trans.m_Bill.DG.SelectedRows.Count - 1
                    ' Builds one batch with one update per selected row, separated by line breaks.
                    ' For example, rows with FID 5 and 9 give two update lines sent in a single
                    ' ExecNoReturn call.
                    aSql = aSql & vbCrLf & "update BsMsg set FHadRead=1 where  FID=" & Val(m_Trans.m_Bill.DG.SelectedRows(i).Cells("FID").Value)
                Next
                ExecNoReturn(aSql)
                m_Trans.m_Bill.Reflash()
            End If
        End If
        If m_Trans.m_Bill.m_TempID = 1143 Then
            If e.ClickedItem.Name = "ExSql" Then
                Dim aDs As DataSet

                ' Reads the PTBaseFunctionExec rows for the TempID parameter in fid order, turns
                ' them into insert statements and shows the text.
                aDs = GetDataSet("select * from PTBaseFunctionExec where FHTempID=" & Val(m_Trans.m_Bill.m_ParCol("TempID")) & " order by fid", "DefaultTable")
                ShowHelpText(CreateInsertSqlbyDs(aDs, "PTBaseFunctionExec"), True)
            End If
        End If
    End Sub

    Private Sub m_Trans_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGDoubleClick
        If m_Trans.m_Bill.m_TempID = 1058 Then
            ' Stops the default double-click action for this template; at load the same template
            ' also hides its Add and Edit buttons.
            bCancel = True
        End If
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If m_Trans.m_Bill.m_TempID = 2 Then '消息模版
                m_Trans.m_Bill.AddButton("已读", "FHadRead")
                m_Trans.m_Bill.AddButton("单据", "Bill")
                InitMsgData()
            End If
            If m_Trans.m_Bill.m_TempID = 1114 Then
                m_Trans.m_Bill.AddButton("删除日志", "DeleteLog")
            End If
            If m_Trans.m_Bill.m_TempID = 1058 Then
                m_Trans.m_Bill.SetButtonVisible("Add", False)
                m_Trans.m_Bill.SetButtonVisible("Edit", False)
                m_Trans.m_Bill.Reflash()
            End If
            If m_Trans.m_Bill.m_TempID = 1143 Then
                If m_Trans.m_Bill.m_ParCol IsNot Nothing Then
                    If m_Trans.m_Bill.m_ParCol.Contains("TempID") Then
                        ' The TempID clause is appended to m_SQLOrg and copied to m_SQL, so later
                        ' refreshes keep this restriction.
                        m_Trans.m_Bill.m_SQLOrg = m_Trans.m_Bill.m_SQLOrg & "and a.FHTempID=" & Val(m_Trans.m_Bill.m_ParCol("TempID"))
                        m_Trans.m_Bill.m_SQL = m_Trans.m_Bill.m_SQLOrg
                        m_Trans.m_Bill.FillDataToGrid(GetDataSet(m_Trans.m_Bill.m_SQLOrg & "and a.FHTempID=" & Val(m_Trans.m_Bill.m_ParCol("TempID")) & " order by a.fid", "DefaultTable"))
                    End If
                    If m_Trans.m_Bill.m_ParCol.Contains("FHFuncNoID") Then
                        ' If both keys are present, this second fill replaces the grid, and
                        ' because m_SQLOrg already carries the TempID clause, it filters on both.
                        m_Trans.m_Bill.FillDataToGrid(GetDataSet(m_Trans.m_Bill.m_SQLOrg & "and a.FHFuncNoID=" & Val(m_Trans.m_Bill.m_ParCol("FHFuncNoID")) & " order by a.fid", "DefaultTable"))
                    End If
                End If
                m_Trans.m_Bill.AddButton("导出SQL", "ExSql")
            End If
            ' AndAlso stops before Contains when m_ParCol is Nothing, so this block is skipped and
            ' does not throw.
            If m_Trans.m_Bill.m_TempID = -117 AndAlso m_Trans.m_Bill.m_ParCol IsNot Nothing AndAlso m_Trans.m_Bill.m_ParCol.Contains("FHBillID") Then
                ' The attachments of the bill that opened the list (its FHTempID/FHBillID), on every query.
                m_Trans.m_Bill.m_FilterStringInside = " and a.FHTempID=" & Val(m_Trans.m_Bill.m_ParCol("FHTempID")) & " and a.FHBillID=" & Val(m_Trans.m_Bill.m_ParCol("FHBillID")) & " "
                m_Trans.m_Bill.m_SQLOrg = m_Trans.m_Bill.m_SQLOrg & m_Trans.m_Bill.m_FilterStringInside
                m_Trans.m_Bill.m_SQL = m_Trans.m_Bill.m_SQLOrg
                m_Trans.m_Bill.Reflash()
            End If
        Catch ex As Exception
            ' Any error during load setup is shown as a message box with the full exception text
            ' instead of being rethrown.
            ShowMsgBox(ex.ToString)
        End Try


    End Sub
    Private Sub InitMsgData()
        Try
            Dim aSql As String

            ' Lists at most 10000 unread messages addressed to the current user or to recipient 0,
            ' skipping those whose FHSendDate is still in the future.
            aSql = "select top 10000 1 FInDb,t1.FNo FHAccMan,a.FNo,a.FHMsg,t1.FName FHAccMan_FHFHAccName,a.FHCDate,a.FHDate,a.FID,a.FBiller,a.FParentID,t1.FID FHAccMan_FHAccManID,a.FHBillID,a.FHTempID" & _
                " from BsMsg a left join BsUser t1 on a.FHAccManID=t1.FID" & _
                 " WHERE 1=1 and a.FHadRead=0 and (fhaccmanid=" & g_UserFID & " or fhaccmanid=0) and (FHSendDate is null or FHSendDate<=getdate()) order by a.fid"
            m_Trans.m_Bill.m_SQL = aSql
            m_Trans.m_Bill.FillDataToGrid(GetDataSet(aSql, "DefaultTable"))
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub m_Trans_AEvShowFilterEnd(ByVal Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles m_Trans.AEvShowFilterEnd
        If m_Trans.m_Bill.m_TempID = 2 Then '消息
            ' Replaces the standard filter result for template 2 with the message-specific query
            ' below.
            bCancel = True
            ShowMsgAfterFilter(Ht)
        End If
    End Sub
    Private Function ShowMsgAfterFilter(ByVal Ht As System.Collections.Hashtable) As String
        Try
            Dim aSql As String
            ' Every user except Admin gets the recipient condition added, so non-admins see only
            ' their own or unaddressed messages.
            If GetUserID() <> "Admin" Then
                If Ht("Filter") Is Nothing Then
                    Ht("Filter") = New Collection
                End If
                Dim aHt As New Hashtable
                ' The first condition matches the recipient number to the current user ID and is
                ' joined with " And ".
                aHt("HeadText") = "接收人编号" : aHt("FRe") = "等于" : aHt("FValue") = GetUserID() : aHt("MapName") = "FHAccMan" : aHt("ColType") = 1 : aHt("SelFieldName") = "FNo" : aHt("FKuoHao") = "" : aHt("FFanKuoHao") = "" : aHt("FLuoJi") = " And "
                Ht("Filter").Add(aHt)
                aHt = New Hashtable
                aHt("FLuoJi") = " Or "
                ' The second condition is joined with " Or " and matches recipient ID 0, matching
                ' the rule used in InitMsgData.
                aHt("HeadText") = "接收人编号" : aHt("FRe") = "等于" : aHt("FValue") = CInt(0) : aHt("MapName") = "FHAccMan_FHAccManID" : aHt("ColType") = 2 : aHt("SelFieldName") = "" : aHt("FKuoHao") = "" : aHt("FFanKuoHao") = ""
                Ht("Filter").Add(aHt)
            End If

            ' The filter table, now holding the user's conditions plus the two added above, is
            ' turned into SQL for template 2.
            aSql = GetSelectSQLByTemplateIDEx(2, 0, Ht)
            m_Trans.m_Bill.m_SQL = aSql
            ' The result is assigned to the grid's DataTable directly instead of going through
            ' FillDataToGrid.
            m_Trans.m_Bill.DG.m_DataTable = GetDataSet(aSql, "DefaultTable").Tables(0)

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return ""
        End Try
    End Function
End Class
