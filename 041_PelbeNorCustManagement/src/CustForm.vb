' Three handler classes attach to a form's event source through init and act on form load, toolbar
' clicks and the pre-save event, each branch chosen by the form's m_TempID. Most branches follow
' one pattern. Text typed into an entry field gets a header with user name (or status name) and
' timestamp, is put in front of a history field, and the entry field is cleared. The history is
' then written to the database, either right away with ExecNoReturn or through an UPDATE left in
' m_SaveSqlAfter. No Handles clause fires until init has assigned the WithEvents field.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
'客户服务轮循单 联系情况  目前是2017年2月  
Public Class SSGongZuoLXD
    ''' <summary>
    ''' Event source for the form; assigning it in init attaches every Handles clause below.
    ''' </summary>
    Dim WithEvents m_Trans As BaseTextEvent


    Sub init(ByVal o As Object)
        ' CType throws if o is not a BaseTextEvent, so callers must pass the form's event object.
        m_Trans = CType(o, BaseTextEvent)
    End Sub


    '记录回复内容(工作联系单，疑难问题)
    Private Sub m_Trans_AEvButtonClick(ByVal sender As System.Object, _
                    ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, _
                    ByRef bCancel As Boolean) _
                    Handles m_Trans.AEvButtonClick
        ' Runs only for template 10196 when Save is clicked on a locked bill; setting bCancel
        ' stops the normal save, and this handler writes the two history columns itself.
        Try
            Dim strT As String
            Dim strNow As String
            If m_Trans.m_Bill.m_TempID <> 10196 Then Exit Sub
            If e.ClickedItem.Name.ToLower <> "save" Then Exit Sub
            If m_Trans.m_Bill.m_LockBill = False Then Exit Sub
            bCancel = True
            ' If either control is missing the handler leaves with bCancel already True, so the
            ' click does nothing.
            If GetCtlIndex(m_Trans.m_Bill.m_HeadCol, "FHFanKui") = -1 Or GetCtlIndex(m_Trans.m_Bill.m_HeadCol, "FHLiShi") = -1 Then Exit Sub
            If m_Trans.m_Bill.GetHeadText("FHFanKui").Trim <> "" Then
                strNow = Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss")
                ' Newest entry goes first: user A at time T entering "X" over history "H" gives "A
                ' T", CRLF, "  X", CRLF, CRLF, "H".
                strT = GetUserName() + "  " + strNow + vbCrLf + "  " + m_Trans.m_Bill.GetHeadText("FHFanKui") + vbCrLf + vbCrLf + _
                        m_Trans.m_Bill.GetHeadText("FHLiShi")
                m_Trans.m_Bill.SetHeadCtlText("FHLiShi", strT)
                m_Trans.m_Bill.SetHeadCtlText("FHFanKui", "")
            End If

            ' Same pattern for the answer field into FHAnswerLiShi; these two controls are not
            ' checked for existence.
            If m_Trans.m_Bill.GetHeadText("FHAnswer").Trim <> "" Then
                strNow = Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss")
                strT = GetUserName() + "  " + strNow + vbCrLf + "  " + m_Trans.m_Bill.GetHeadText("FHAnswer") + vbCrLf + vbCrLf + _
                        m_Trans.m_Bill.GetHeadText("FHAnswerLiShi")
                m_Trans.m_Bill.SetHeadCtlText("FHAnswerLiShi", strT)
                m_Trans.m_Bill.SetHeadCtlText("FHAnswer", "")
            End If

            ' Each value is trimmed and single quotes are doubled so it fits inside an SQL string
            ' literal; only the two history columns of row m_FID change.
            ExecNoReturn("update SSGongZuoLXD set FHLiShi='" + m_Trans.m_Bill.GetHeadText("FHLiShi").Trim.Replace("'", "''") + "',FHAnswerLiShi='" + m_Trans.m_Bill.GetHeadText("FHAnswerLiShi").Trim.Replace("'", "''") + "' where fid=" & m_Trans.m_Bill.m_FID)
            ShowMsgSaveSuccess()
            ' The record was just written here, so the bill is marked unchanged.
            m_Trans.m_Bill.m_ValueChanged = False

        Catch ex As Exception
            ' bCancel is set again so an error never lets the default save run.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            bCancel = True
        End Try

    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() _
                   Handles m_Trans.AEvFormLoadEnd
        ' Both entry fields are enabled on load, so users can add feedback and answers even on a
        ' locked bill and save them through the click handler above.
        If m_Trans.m_Bill.m_TempID = 10196 Then
            m_Trans.m_Bill.SetHeadCtlEnable("FHFanKui", True)
            m_Trans.m_Bill.SetHeadCtlEnable("FHAnswer", True)
        End If
    End Sub


    '记录回复内容(工作联系单，疑难问题)
    Private Sub m_Trans_AEvSaveBefor(ByVal sender As System.Object, _
                    ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, _
                    ByRef bCancel As Boolean) _
                    Handles m_Trans.AEvSaveBefor
        ' Handles the normal save path of template 10196: same prepend logic, but the UPDATE is
        ' left in m_SaveSqlAfter instead of being executed.
        Try
            Dim strT As String
            Dim strNow As String
            If m_Trans.m_Bill.m_TempID <> 10196 Then Return
            If e.ClickedItem.Name.ToLower <> "save" Then Return
            ' Unlike the click handler, a missing control here does not cancel; the save simply
            ' proceeds without history handling.
            If GetCtlIndex(m_Trans.m_Bill.m_HeadCol, "FHFanKui") = -1 Or GetCtlIndex(m_Trans.m_Bill.m_HeadCol, "FHLiShi") = -1 Then Exit Sub
            If m_Trans.m_Bill.GetHeadText("FHFanKui").Trim <> "" Then
                strNow = Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss")
                strT = GetUserName() + "  " + strNow + vbCrLf + "  " + m_Trans.m_Bill.GetHeadText("FHFanKui") + vbCrLf + vbCrLf + _
                        m_Trans.m_Bill.GetHeadText("FHLiShi")
                m_Trans.m_Bill.SetHeadCtlText("FHLiShi", strT)
                m_Trans.m_Bill.SetHeadCtlText("FHFanKui", "")
            End If

            If m_Trans.m_Bill.GetHeadText("FHAnswer").Trim <> "" Then
                strNow = Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss")
                strT = GetUserName() + "  " + strNow + vbCrLf + "  " + m_Trans.m_Bill.GetHeadText("FHAnswer") + vbCrLf + vbCrLf + _
                        m_Trans.m_Bill.GetHeadText("FHAnswerLiShi")
                m_Trans.m_Bill.SetHeadCtlText("FHAnswerLiShi", strT)
                m_Trans.m_Bill.SetHeadCtlText("FHAnswer", "")
            End If

            ' Replaces whatever m_SaveSqlAfter held before.
            m_Trans.m_Bill.m_SaveSqlAfter = "update SSGongZuoLXD set FHLiShi='" + m_Trans.m_Bill.GetHeadText("FHLiShi").Trim.Replace("'", "''") + "',FHAnswerLiShi='" + m_Trans.m_Bill.GetHeadText("FHAnswerLiShi").Trim.Replace("'", "''") + "' where fid=" & m_Trans.m_Bill.m_FID
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            bCancel = True
        End Try

    End Sub
End Class

Public Class TextEdit
    Dim WithEvents m_Trans As BaseTextEvent
    Sub init(ByVal o As Object)
        ' CType throws unless o is a BaseTextEvent.
        m_Trans = CType(o, BaseTextEvent)
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() _
                   Handles m_Trans.AEvFormLoadEnd
        Try
            Dim dt As DataTable
            Dim i As Integer
            Dim strsql As String

            ' For a new template 10003 record opened with the PelbeNorPreFillData parameter,
            ' copies the customer's current status node (BsCust.FHKHZTID joined to CrmJieDian)
            ' into the four status fields.
            If m_Trans.m_Bill.m_TempID = 10003 Then
                If Not (m_Trans.m_Bill.m_ParCol Is Nothing) Then
                    If m_Trans.m_Bill.m_ParCol.Contains("PelbeNorPreFillData") = True Then
                        If m_Trans.m_Bill.m_IsNewRecord = True Then
                            ' Val turns empty or non-numeric customer ID text into 0, so the query
                            ' still runs.
                            dt = GetDataTable("select  t2.* from BsCust a inner join CrmJieDian t2 on a.FHKHZTID=t2.FID" + _
                                            " where a.fid=" & Val(m_Trans.m_Bill.GetHeadText("FHCustNo_FHCustNoID")), "DefaultTable")
                            If dt.Rows.Count > 0 Then
                                m_Trans.m_Bill.SetHeadCtlText("FHZhuangTai", GetDsValue(dt, 0, "FNo"))
                                m_Trans.m_Bill.SetHeadCtlText("FHZhuangTai_FHDaiBanS", GetDsValue(dt, 0, "FHDaiBan"))
                                m_Trans.m_Bill.SetHeadCtlText("FHZhuangTai_FHZhuangTaiID", GetDsValue(dt, 0, "FID"))
                                m_Trans.m_Bill.SetHeadCtlText("FHZhuangTai_FHZTName", GetDsValue(dt, 0, "FHName"))
                            End If
                        End If
                    End If
                End If
            End If
            ' 5-14 临时，保存联系情况到历史
            If m_Trans.m_Bill.m_TempID = 1001 And m_Trans.m_Bill.m_IsNewRecord = False Then
                ' For an existing template 1001 record whose FHLiShi control is editable, reloads
                ' the history text from bscust; Exit Sub ends the handler when FHLXQK is absent.
                If GetCtlIndex(m_Trans.m_Bill.m_HeadCol, "FHLXQK") = -1 Then Exit Sub
                i = GetCtlIndex(m_Trans.m_Bill.m_HeadCol, "FHLiShi")
                If i <> -1 Then
                    ' The column value is compared late-bound against 1.
                    If m_Trans.m_Bill.m_HeadCol(i)("FVisibleEdit") = 1 Then
                        strsql = "select FHLiShi from bscust where fid=" & m_Trans.m_Bill.m_FID
                        m_Trans.m_Bill.SetHeadCtlText("FHLiShi", ExecReturnName(strsql, "FHLiShi"))
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub m_Trans_AEvHeadTextChanged(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs, _
                    ByRef bCancel As Boolean) _
                    Handles m_Trans.AEvHeadTextChanged
        ' Empty handler; only the exception display is in place.
        Try
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub m_Trans_AEvSaveBefor(ByVal sender As System.Object, _
                    ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, _
                    ByRef bCancel As Boolean) _
                    Handles m_Trans.AEvSaveBefor
        Try
            Dim strT As String
            Dim strNow As String
            If m_Trans.m_Bill.m_TempID = 10003 Then
                ' Template 10003: the batch sets the customer's FHKHZTID to the status of its
                ' latest contact record, ordered by FHDate and then by highest fid. If no record
                ' exists it uses 0. Example: rows (day 1, fid 5, status 7) and (day 1, fid 9,
                ' status 3) give 3.
                strT = "declare @Stid int" + vbCrLf
                strT += "select top 1 @Stid=FHZhuangTaiID from PelbeNorCustCont where  FHCustNoID=" & Val(m_Trans.m_Bill.GetHeadText("FHCustNo_FHCustNoID")) & " order by FHDate desc,fid desc" + vbCrLf
                strT += "if @Stid is null set @Stid=0" + vbCrLf
                strT += "update bscust set FHKHZTID=@Stid where fid=" & Val(m_Trans.m_Bill.GetHeadText("FHCustNo_FHCustNoID"))
                m_Trans.m_Bill.m_SaveSqlAfter = strT
            End If
            ' 5-14 临时，保存联系情况到历史
            If m_Trans.m_Bill.m_TempID = 1001 And e.ClickedItem.Name.ToLower = "save" Then
                ' Template 1001 Save needs both the contact-entry and history controls; otherwise
                ' the handler ends without queueing SQL.
                If GetCtlIndex(m_Trans.m_Bill.m_HeadCol, "FHLXQK") = -1 Then Exit Sub
                If GetCtlIndex(m_Trans.m_Bill.m_HeadCol, "FHLiShi") = -1 Then Exit Sub
                If m_Trans.m_Bill.GetHeadText("FHLXQK").Trim <> "" Then
                    ' This branch uses the local clock Now() rather than g_SystemTime.
                    strNow = Format(Now(), "yyyy-MM-dd HH:mm:ss")
                    strT = GetUserName() + "  " + strNow + vbCrLf + "  " + m_Trans.m_Bill.GetHeadText("FHLXQK") + vbCrLf + vbCrLf + _
                            m_Trans.m_Bill.GetHeadText("FHLiShi")
                    m_Trans.m_Bill.SetHeadCtlText("FHLiShi", strT)
                    m_Trans.m_Bill.SetHeadCtlText("FHLXQK", "")
                End If
                ' Queued even when FHLXQK was empty, rewriting the stored history with the form's
                ' current text.
                m_Trans.m_Bill.m_SaveSqlAfter = "update bscust set FHLiShi='" + m_Trans.m_Bill.GetHeadText("FHLiShi").Trim.Replace("'", "''") + "' where fid=" & m_Trans.m_Bill.m_FID
            End If

            ' Template 1072 heads the entry with timestamp and FHSta_FName instead of the user
            ' name. No extra SQL is queued, so FHRemark is saved by the normal save.
            If m_Trans.m_Bill.m_TempID = 1072 Then
                If m_Trans.m_Bill.GetHeadText("FHBenCi").Trim <> "" Then
                    strNow = Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss")
                    strT = strNow + " " + m_Trans.m_Bill.GetHeadText("FHSta_FName") + vbCrLf + "  " + m_Trans.m_Bill.GetHeadText("FHBenCi") + vbCrLf + vbCrLf + _
                            m_Trans.m_Bill.GetHeadText("FHRemark")
                    m_Trans.m_Bill.SetHeadCtlText("FHRemark", strT)
                    m_Trans.m_Bill.SetHeadCtlText("FHBenCi", "")
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            bCancel = True
        End Try

    End Sub
End Class
Public Class TextTab
    ''' <summary>
    ''' Event source for a tabbed form, attached when Init assigns it.
    ''' </summary>
    Dim WithEvents m_trans As BaseTextTabEvent

    Public Sub Init(ByVal o As Object)
        m_trans = CType(o, BaseTextTabEvent)
    End Sub


    ''' <summary>
    ''' Empty handler; clicks pass through unchanged.
    ''' </summary>
    Private Sub m_trans_AEvButtonClick(ByVal sender As System.Object, _
                    ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, _
                    ByRef bCancel As Boolean) _
                    Handles m_trans.AEvButtonClick

    End Sub


    Private Sub m_trans_AEvFormLoadEnd() _
                   Handles m_trans.AEvFormLoadEnd
        Try
            ' Template 10151. When opened with ParentTempid, a positive FCustID loads that
            ' customer. Otherwise a blank record is created, seeded with LaiDianNum as the phone
            ' and FParentID as the parent. Exit Sub skips the trailing FillData(0), which runs
            ' only without that parameter.
            If m_trans.m_Bill.m_TempID = 10151 Then       '编辑
                If m_trans.m_Bill.m_ParCol Is Nothing = False Then
                    If m_trans.m_Bill.m_ParCol.Contains("ParentTempid") = True Then
                        If m_trans.m_Bill.m_ParCol("FCustID") > 0 Then
                            m_trans.m_Bill.FillData(m_trans.m_Bill.m_ParCol("FCustID"))
                        Else
                            m_trans.m_Bill.FillData(0)
                            m_trans.m_Bill.GB.SetHeadCtlText("FHPh", m_trans.m_Bill.m_ParCol("LaiDianNum"))
                            m_trans.m_Bill.m_ParentID = m_trans.m_Bill.m_ParCol("FParentID")
                            m_trans.m_Bill.SetHeadCtlText("FParentID", m_trans.m_Bill.m_ParentID)
                        End If
                        Exit Sub
                    End If
                End If
                m_trans.m_Bill.FillData(0)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub m_trans_AEvSaveBefor(ByVal sender As System.Object, _
                    ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, _
                    ByRef bCancel As Boolean) _
                    Handles m_trans.AEvSaveBefor
        Try
            Dim strNow As String
            Dim strT As String
            ' Only template 10151 Save with non-empty FHLXQK changes anything; an empty entry
            ' leaves the history as is.
            If m_trans.m_Bill.m_TempID <> 10151 Then Exit Sub    '客退客户转成潜在客户的处理
            If e.ClickedItem.Name.ToLower() <> "save" Then Exit Sub
            If m_trans.m_Bill.GetHeadText("FHLXQK").Trim = "" Then Exit Sub
            strNow = Format(Now(), "yyyy-MM-dd HH:mm:ss")
            ' Same newest-first layout as above, timestamped with Now().
            strT = GetUserName() + "  " + strNow + vbCrLf + "  " + m_trans.m_Bill.GetHeadText("FHLXQK") + vbCrLf + vbCrLf + _
                    m_trans.m_Bill.GetHeadText("FHLiShi")
            m_trans.m_Bill.SetHeadCtlText("FHLiShi", strT)
            m_trans.m_Bill.SetHeadCtlText("FHLXQK", "")
        Catch ex As Exception
            ' bCancel is not set here, so the save continues after an error is shown.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Sub
End Class
