' Records notifications in the BsMsg table according to rules kept in BsMsgTrans. SaveMsg loads
' the rules that match a template, an event and the current user. It runs each rule's filter
' query, with placeholders filled in by ReplaceStr, to decide whether the rule applies. It then
' sends to one recipient through SendMsg, to users holding a right grant through
' SendRightGrantUserMsg, or to every user through SendAllUserMsg. Every route ends in SendMsg,
' which builds one SQL batch per recipient and runs it through BaseFunction.ExecNoReturn.
Imports Pelbenor.PingTai.BaseFunction
Public Class Msg
    ''' <summary>
    ''' Short form for a plain message with no bill link: bill ID, template ID and overwrite flag
    ''' are all passed as 0.
    ''' </summary>
    Public Function SendMsg(ByVal FMsg As String, ByVal FRec As Integer) As Integer
        SendMsg(FMsg, FRec, 0, 0, 0)
    End Function
    Public Function SendMsg(ByVal FMsg As String, ByVal FRec As Integer, ByVal FHBillID As Integer, ByVal FHTempID As Integer, ByVal FHFuGai As Integer) As Integer
        dim FTableCls as String
        ' A fresh key from GetID is written into FNo, so each recipient's row gets its own number.
        FTableCls = BaseFunction.GetID("BsMsg")
        dim FSql as String 
        FSql = "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID)"
        ' Single quotes in the message and the user name are doubled so they cannot end the SQL
        ' string literal early. The date is stored as yyyy-MM-dd text, and FParentID is always 0.
        FSql = FSql & vbCrLf & "values('" & FTableCls & "','" & FMsg.Trim().Replace("'", "''") & "','" & Format(Now(), "yyyy-MM-dd") & "','" & Replace(BaseFunction.GetUserName(), "'", "''") & "',0," & FRec & "," & FHBillID & "," & FHTempID & ")"
        ' When the overwrite flag is 1, an update is put in front of the insert in the same batch.
        ' It marks this recipient's earlier messages for the same bill and template as read, and
        ' because it runs first the new row is left out of it.
        If FHFuGai = 1 Then
            FSql = "update BsMsg set FHadRead=1 where FHBillID=" & FHBillID & " and FHTempID=" & FHTempID & " and FHAccManID=" & FRec & vbCrLf & FSql
        End If
        BaseFunction.ExecNoReturn(FSql)
    End Function
    ''' <summary>
    ''' Dispatches every rule that matches the given template and event for the bill with key FID.
    ''' FBillType and FBillNo are only used to build the appended message text.
    ''' </summary>
    Public Sub SaveMsg(ByVal FID As Integer, ByVal FTempID As Integer, ByVal FHEventID As Integer, ByVal FBillNo As String, ByVal FBillType As String, ByVal HT As Hashtable)
        Dim FDeliSon As System.Data.DataSet
        Dim FDeliSon2 As System.Data.DataSet
        Dim y As Integer
        Dim FSql As String
        Try
            If HT Is Nothing Then HT = New Hashtable
            ' A rule counts as matching when its sender is the current user or 0, so a sender of 0
            ' applies to everyone.
            FSql = "select * from BsMsgTrans where FHClosedID=54 and fhtempid=" & FTempID & " and (fhsenderid=" & BaseFunction.GetUserFID() & " or fhsenderid=0)  and FHEventID=" & FHEventID & ""
            FDeliSon = BaseFunction.GetDataSet(FSql, "DefaultTable")
            If FDeliSon.Tables(0).Rows.Count > 0 Then
                For y = 0 To FDeliSon.Tables(0).Rows.Count - 1
                    ' A trimmed filter longer than 10 characters is run as a query. A shorter or
                    ' blank filter makes the rule fire without any check.
                    If FDeliSon.Tables(0).Rows(y).Item("FHFilter").ToString.Trim.Length > 10 Then
                        ' The rule fires only when the filled-in filter returns at least one row.
                        ' For example, a filter on #FID# that finds no row for this bill sends
                        ' nothing.
                        FDeliSon2 = BaseFunction.GetDataSet(ReplaceStr(FDeliSon.Tables(0).Rows(y).Item("FHFilter"), FID), "DefaultTable")
                        If FDeliSon2.Tables.Count > 0 Then
                            If FDeliSon2.Tables(0).Rows.Count > 0 Then
                                ' On the filtered path, a rule with a blank message sends nothing.
                                If FDeliSon.Tables(0).Rows(y).Item("FHMsg").trim <> "" Then
                                    ' With a nonzero template, ":type  编号:number" is appended to
                                    ' the rule text. With template 0, the raw text is sent and the
                                    ' FHRecMan branch is never tried.
                                    If FTempID <> 0 Then
                                        ' Recipients are chosen in this order: a nonzero FHRecID
                                        ' sends to that user alone; otherwise a non-blank FHRecMan
                                        ' selects users by right grant; otherwise every user
                                        ' receives it.
                                        If FDeliSon.Tables(0).Rows(y).Item("FHRecID") <> 0 Then
                                            SendMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg") & ":" & FBillType & "  编号:" & FBillNo, FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"))
                                        ElseIf FDeliSon.Tables(0).Rows(y).Item("FHRecMan") <> "" Then
                                            ' The code that GetTextNo derives from FHRecMan
                                            ' becomes FType. Only "01" and "02" lead to any
                                            ' messages.
                                            SendRightGrantUserMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg") & ":" & FBillType & "  编号:" & FBillNo, FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"), BaseFunction.GetTextNo(FDeliSon.Tables(0).Rows(y).Item("FHRecMan"), " "), FDeliSon.Tables(0).Rows(y).Item("FHUnSendBiller"))
                                        Else
                                            SendAllUserMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg") & ":" & FBillType & "  编号:" & FBillNo, FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"), FDeliSon.Tables(0).Rows(y).Item("FHUnSendBiller"))
                                        End If
                                    Else
                                        If FDeliSon.Tables(0).Rows(y).Item("FHRecID") <> 0 Then
                                            SendMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg"), FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"))
                                        Else
                                            SendAllUserMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg"), FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"), FDeliSon.Tables(0).Rows(y).Item("FHUnSendBiller"))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' On the unfiltered path a blank message is still sent. The grant and
                        ' single-recipient branches then store just the appended suffix, or an
                        ' empty text.
                        If FDeliSon.Tables(0).Rows(y).Item("FHMsg").trim <> "" Then
                            If FDeliSon.Tables(0).Rows(y).Item("FHRecID") <> 0 Then
                                SendMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg") & ":" & FBillType & "  编号:" & FBillNo, FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"))
                            ElseIf FDeliSon.Tables(0).Rows(y).Item("FHRecMan") <> "" Then
                                SendRightGrantUserMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg") & ":" & FBillType & "  编号:" & FBillNo, FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"), BaseFunction.GetTextNo(FDeliSon.Tables(0).Rows(y).Item("FHRecMan"), " "), FDeliSon.Tables(0).Rows(y).Item("FHUnSendBiller"))
                            Else
                                SendAllUserMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg") & ":" & FBillType & "  编号:" & FBillNo, FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"), FDeliSon.Tables(0).Rows(y).Item("FHUnSendBiller"))
                            End If
                        Else
                            If FDeliSon.Tables(0).Rows(y).Item("FHRecID") <> 0 Then
                                SendMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg"), FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"))
                            ElseIf FDeliSon.Tables(0).Rows(y).Item("FHRecMan") <> "" Then
                                SendRightGrantUserMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg") & ":" & FBillType & "  编号:" & FBillNo, FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"), BaseFunction.GetTextNo(FDeliSon.Tables(0).Rows(y).Item("FHRecMan"), " "), FDeliSon.Tables(0).Rows(y).Item("FHUnSendBiller"))
                            Else
                                SendAllUserMsg(FDeliSon.Tables(0).Rows(y).Item("FHMsg"), FDeliSon.Tables(0).Rows(y).Item("FHRecID"), FID, FDeliSon.Tables(0).Rows(y).Item("FHTempID"), FDeliSon.Tables(0).Rows(y).Item("FHFuGai"), FDeliSon.Tables(0).Rows(y).Item("FHUnSendBiller"))
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure is shown to the user and the remaining rules are skipped. Messages
            ' already inserted for earlier rules stay in the table.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Substitutes the user name, the user ID and the bill key, in that order, then applies global
    ''' parameters with 0L. For example, "where FID=#FID#" with FID 15 becomes "where FID=15".
    ''' </summary>
    Private Function ReplaceStr(ByVal FSQL As String, ByVal FID As Integer) As String
        Try
            FSQL = Replace(FSQL, "#billername#", BaseFunction.GetUserName)
            FSQL = Replace(FSQL, "#billerid#", BaseFunction.GetUserFID)
            Return BaseFunction.ReplaceglobalPar(Replace(FSQL, "#FID#", FID.ToString), 0L)
        Catch ex As Exception
            ' Rethrowing lets SaveMsg's handler report the error instead of running an unfilled
            ' filter.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Sends one message per row of bsuser, and each SendMsg call is a separate batch. FRec is not
    ''' read here.
    ''' </summary>
    Private Sub SendAllUserMsg(ByVal FMsg As String, ByVal FRec As Integer, ByVal FHBillID As Integer, ByVal FHTempID As Integer, ByVal FHFuGai As Integer, ByVal FHUnSendBiller As Integer)
        Dim FTable As DataTable
        Dim I As Integer
        FTable = BaseFunction.GetDataTable("select * from bsuser", "DefaultTable")
        For I = 0 To FTable.Rows.Count - 1
            ' When FHUnSendBiller is 1, the current user is skipped, so the person who triggered
            ' the rule gets no copy.
            If FHUnSendBiller = 1 And FTable.Rows(I).Item("FID") = BaseFunction.GetUserFID Then Continue For
            SendMsg(FMsg, FTable.Rows(I).Item("FID"), FHBillID, FHTempID, FHFuGai)
        Next
    End Sub
    Private Sub SendRightGrantUserMsg(ByVal FMsg As String, ByVal FRec As Integer, ByVal FHBillID As Integer, ByVal FHTempID As Integer, ByVal FHFuGai As Integer, ByVal FType As String, ByVal FHUnSendBiller As Integer)
        Dim FTable As DataTable
        Dim I As Integer
        Dim FStr As String
        ' The right ID is the template ID followed by a suffix. For example, template 12 with type
        ' "01" looks for '12_001', and type "02" looks for '12_005'. DISTINCT keeps a user holding
        ' several grants to a single message.
        If FType = "01" Then
            FStr = "SELECT distinct b.FID FROM BSRIGHTGRANT a,bsuser b WHERE a.fuserid=b.fno and FRIGHTID='" & FHTempID & "_001'"
        ElseIf FType = "02" Then
            FStr = "SELECT distinct b.FID  FROM BSRIGHTGRANT a,bsuser b WHERE a.fuserid=b.fno and  FRIGHTID='" & FHTempID & "_005'"
        Else
            Exit Sub
        End If
        FTable = BaseFunction.GetDataTable(FStr, "DefaultTable")
        For I = 0 To FTable.Rows.Count - 1
            ' Uses the same skip of the current user as SendAllUserMsg.
            If FHUnSendBiller = 1 And FTable.Rows(I).Item("FID") = BaseFunction.GetUserFID Then Continue For
            SendMsg(FMsg, FTable.Rows(I).Item("FID"), FHBillID, FHTempID, FHFuGai)
        Next
    End Sub
End Class
