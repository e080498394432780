' Builds, but does not run, the SQL that checks or unchecks a bill, and separately reports whether
' a bill's field is filled. CheckBill and UnCheckBill read the bill's head row, refuse bills that
' are closed, voided or in the wrong status, and work out which checker field and level the
' current user may act on from BsMutiCheck. They then pass that field to one of the private SQL
' builders and write the SQL, the field name and the level back into ParCol. The caller must load
' "BsTransaction" and "BsTemplate" into ParCol before calling, and must execute
' ParCol("UpDateSQL") afterwards. CheckStatus works on its own and queries one field directly.
Imports System.Data
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports System.Windows.Forms
Imports Pelbenor.PingTai.BaseFunction
Public Class CheckFunction

    ''' <summary>
    ''' ParCol is both input and output: it must already hold the BsTransaction dataset (head table
    ''' name, FMutiCheck, FMutiCheckByOrder, FDescription) and the BsTemplate dataset, and it
    ''' receives UpDateSQL, FieldName and FLevel. Every rejection is raised as an exception carrying
    ''' the message to show.
    ''' </summary>
    Public Function CheckBill(ByVal FType As Integer, ByVal FID As Integer, Optional ByRef ParCol As Hashtable = Nothing) As Integer
        Dim flevel As Integer
        Try
            Dim FuserID As String = GetUserID()
            Dim ds, dsb, dsm, dsi As DataSet
            Dim SqlString As String
            dsm = ParCol("BsTransaction")
            dsb = ParCol("BsTemplate")
            ' Reads the single head row of the bill by fid from the table named in BsTransaction,
            ' so later GetDsValue calls read row 0 of this result.
            SqlString = "select * from " & dsm.Tables(0).Rows(0)("FHeadTable") & " where  fid=" & FID
            ds = GetDataSet(SqlString, "DefaultTable")
            ' The closed and voided tests run only when the template contains the matching control
            ' (GetCtlIndex not -1); a bill whose closed ID is 55 or whose void ID is 57 cannot be
            ' checked.
            If GetCtlIndex(dsb, "FHClosed_FHClosedID") <> -1 Then
                If GetDsValue(ds, 0, "FHClosedID").ToString = "55" Then
                    Throw New Exception("已关闭不允许审核")
                End If
            End If
            If GetCtlIndex(dsb, "FHZuoFei_FHZuoFeiID") <> -1 Then
                If GetDsValue(ds, 0, "FHZuoFeiID") = "57" Then
                    Throw New Exception("已作废不允许审核")
                End If
            End If
            ' Three modes: multi-level checking in a fixed order, multi-level checking in any
            ' order, or a single check stored in FHChecker1.
            If dsm.Tables(0).Rows(0)("FMutiCheck") = 1 Then
                If dsm.Tables(0).Rows(0)("FMutiCheckByOrder") = 1 Then
                    ' In ordered mode the level is the first empty checker field. For example,
                    ' FHChecker1 filled and FHChecker2 empty gives level 1. If every checker field
                    ' present in the template is filled, the bill counts as fully checked.
                    If GetDsValue(ds, 0, "FHChecker1") = "" Then
                        flevel = 0
                    Else
                        If GetCtlIndex(dsb, "FHChecker2") <> -1 Then
                            If GetDsValue(ds, 0, "FHChecker2") = "" Then
                                flevel = 1
                            Else
                                If GetCtlIndex(dsb, "FHChecker3") <> -1 Then
                                    If GetDsValue(ds, 0, "FHChecker3") = "" Then
                                        flevel = 2
                                    Else
                                        Throw New Exception("已审核")
                                    End If
                                Else
                                    Throw New Exception("已审核")
                                End If
                            End If
                        Else
                            Throw New Exception("已审核")
                        End If
                    End If
                    ' The user may act only if BsMutiCheck has a row for this bill type, this user
                    ' and exactly the computed level. The user ID has its apostrophes doubled
                    ' before being placed in the literal.
                    SqlString = "select * from BsMutiCheck where ftype=" + FType.ToString + " and FNo= '" + Replace(FuserID, "'", "''") + "' and FLevel=" + flevel.ToString
                    dsi = GetDataSet(SqlString, "DefaultTable")
                    If dsi.Tables(0).Rows.Count = 0 Then
                        Throw New Exception("您没有当前级别操作的权限,当前审核级别" + flevel.ToString + "级,请查看上级是否已经审核")
                    Else
                        ' FMapName from the permission row names the column that receives the
                        ' checker's name, so the column that is written comes from BsMutiCheck,
                        ' not from the computed level.
                        ParCol("UpDateSQL") = SetBillStatus(FType, FuserID, FID, dsi.Tables(0).Rows(0)("FMapName"), dsm.Tables(0).Rows(0)("FHeadTable"), dsm.Tables(0).Rows(0)("FDescription"))
                        ParCol("FieldName") = dsi.Tables(0).Rows(0)("FMapName")
                        ParCol("FLevel") = flevel
                    End If
                Else
                    ' In unordered mode the user's first BsMutiCheck row for this type decides the
                    ' field, whatever the other levels hold.
                    SqlString = "select * from BsMutiCheck where ftype=" + FType.ToString + " and FNo= '" + Replace(FuserID, "'", "''") + "'"
                    dsi = GetDataSet(SqlString, "DefaultTable")
                    If dsi.Tables(0).Rows.Count = 0 Then
                        Throw New Exception("您没有当前操作的权限")
                    End If
                    ' If the template lacks that field, nothing is written to ParCol and no
                    ' exception is raised.
                    If GetCtlIndex(dsb, dsi.Tables(0).Rows(0)("FMapName")) <> -1 Then
                        If GetDsValue(ds, 0, dsi.Tables(0).Rows(0)("FMapName")) = "" Then
                            ParCol("UpDateSQL") = SetBillStatus(FType, FuserID, FID, dsi.Tables(0).Rows(0)("FMapName"), dsm.Tables(0).Rows(0)("FHeadTable"), dsm.Tables(0).Rows(0)("FDescription"))
                            ParCol("FieldName") = dsi.Tables(0).Rows(0)("FMapName")
                            ParCol("FLevel") = GetDsValue(dsi, 0, "FLevel")
                        Else
                            Throw New Exception("已审核")
                        End If
                    End If
                End If
            Else
                ' Single-level mode refuses a bill whose status ID is already 51, the status that
                ' SetBillStatus writes.
                If GetCtlIndex(dsb, "FHStatus_FHStatusID") <> -1 Then
                    If GetDsValue(ds, 0, "FHStatusID").ToString = "51" Then
                        Throw New Exception("当前单据已审核")
                    End If
                End If
                ParCol("UpDateSQL") = SetBillStatus(FType, FuserID, FID, "FHChecker1", dsm.Tables(0).Rows(0)("FHeadTable"), dsm.Tables(0).Rows(0)("FDescription"))
                ParCol("FieldName") = "FHChecker1"
                ParCol("FLevel") = 0
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Mirrors CheckBill with the same ParCol contract, but finds the most recent check to undo and
    ''' builds SQL that blanks it.
    ''' </summary>
    Public Function UnCheckBill(ByVal FType As Integer, ByVal FID As Integer, Optional ByRef ParCol As Hashtable = Nothing) As Integer
        Try
            Dim FuserID As String = GetUserID()
            Dim ds, dsb, dsm, dsi As DataSet
            Dim flevel As Integer
            Dim SqlString As String
            Dim temstr As String

            dsm = ParCol("BsTransaction")
            dsb = ParCol("BsTemplate")
            SqlString = "select * from " & dsm.Tables(0).Rows(0)("FHeadTable") & " where  fid=" & FID
            ds = GetDataSet(SqlString, "DefaultTable")
            If GetCtlIndex(dsb, "FHClosed_FHClosedID") <> -1 Then
                If GetDsValue(ds, 0, "FHClosedID").ToString = "55" Then
                    Throw New Exception("已关闭不允许反审核")
                End If
            End If
            If GetCtlIndex(dsb, "FHZuoFei_FHZuoFeiID") <> -1 Then
                If GetDsValue(ds, 0, "FHZuoFeiID").ToString = "57" Then
                    Throw New Exception("已作废不允许反审核")
                End If
            End If
            ' A status of 50 is the value the uncheck builders write back, so a bill already in
            ' that status is refused as unchecked.
            If GetCtlIndex(dsb, "FHStatus_FHStatusID") <> -1 Then
                If GetDsValue(ds, 0, "FHStatusID").ToString = "50" Then
                    Throw New Exception("当前单据未审核")
                End If
            End If
            If dsm.Tables(0).Rows(0)("FMutiCheck") = 1 Then
                If dsm.Tables(0).Rows(0)("FMutiCheckByOrder") = 1 Then
                    ' Ordered undo works from the top down. FHChecker3 is tested first, then
                    ' FHChecker2, then FHChecker1, so the highest filled level is the one cleared.
                    If GetDsValue(ds, 0, "FHChecker3") <> "" Then
                        flevel = 2
                        temstr = "FHChecker3"
                    Else
                        If GetCtlIndex(dsb, "FHChecker2") <> -1 Then
                            If GetDsValue(ds, 0, "FHChecker2") <> "" Then
                                flevel = 1
                                temstr = "FHChecker2"
                            Else
                                If GetCtlIndex(dsb, "FHChecker1") <> -1 Then
                                    If GetDsValue(ds, 0, "FHChecker1") <> "" Then
                                        flevel = 0
                                        temstr = "FHChecker1"
                                    Else
                                        Throw New Exception("当前单据未审核")
                                    End If
                                Else
                                    Throw New Exception("审核设置错误")
                                End If
                            End If
                        Else
                            ' When the template has no FHChecker2, level 0 is chosen without
                            ' testing whether FHChecker1 is filled.
                            flevel = 0
                            temstr = "FHChecker1"
                        End If
                    End If
                    ' As in CheckBill, the user needs a BsMutiCheck row at exactly the level being
                    ' undone. The reported FLevel comes from that row.
                    SqlString = "select * from BsMutiCheck where ftype=" + FType.ToString + " and FNo= '" + Replace(FuserID, "'", "''") + "' and FLevel=" + flevel.ToString
                    dsi = GetDataSet(SqlString, "DefaultTable")
                    If dsi.Tables(0).Rows.Count = 0 Then
                        Throw New Exception("您没有当前级别的操作权限,请检查上级是否已经反审核")
                    Else
                        ParCol("UpDateSQL") = SetBillStatusUnCheck(FID, dsi.Tables(0).Rows(0)("FMapName"), dsm.Tables(0).Rows(0)("FHeadTable"), dsm.Tables(0).Rows(0)("FDescription"))
                        ParCol("FieldName") = dsi.Tables(0).Rows(0)("FMapName")
                        ParCol("FLevel") = GetDsValue(dsi, 0, "FLevel")
                    End If
                Else
                    SqlString = "select * from BsMutiCheck where ftype=" + FType.ToString + " and FNo= '" + Replace(FuserID, "'", "''") + "'"
                    dsi = GetDataSet(SqlString, "DefaultTable")
                    If dsi.Tables(0).Rows.Count = 0 Then
                        Throw New Exception("您没有当前操作的权限")
                    End If
                    ' Unordered undo is allowed only when the user's own mapped field is filled on
                    ' the bill.
                    If GetDsValue(ds, 0, dsi.Tables(0).Rows(0)("FMapName")) <> "" Then
                        ' Counts the filled checker fields. With two or more filled, only the
                        ' user's field is blanked and the status is left alone. With exactly one
                        ' filled, clearing it also resets the status to 50. Example: FHChecker1
                        ' and FHChecker3 filled gives 2, so the status stays.
                        flevel = 0
                        If GetDsValue(ds, 0, "FHChecker1") <> "" Then
                            flevel += 1
                        End If
                        If GetDsValue(ds, 0, "FHChecker2") <> "" Then
                            flevel += 1
                        End If
                        If GetDsValue(ds, 0, "FHChecker3") <> "" Then
                            flevel += 1
                        End If
                        If flevel >= 2 Then
                            ParCol("UpDateSQL") = SetBillStatusUnCheck1(FID, dsi.Tables(0).Rows(0)("FMapName"), dsm.Tables(0).Rows(0)("FHeadTable"), 2)
                            ParCol("FieldName") = dsi.Tables(0).Rows(0)("FMapName")
                            ParCol("FLevel") = GetDsValue(dsi, 0, "FLevel")
                        Else
                            ParCol("UpDateSQL") = SetBillStatusUnCheck1(FID, dsi.Tables(0).Rows(0)("FMapName"), dsm.Tables(0).Rows(0)("FHeadTable"), 1)
                            ParCol("FieldName") = dsi.Tables(0).Rows(0)("FMapName")
                            ParCol("FLevel") = GetDsValue(dsi, 0, "FLevel")
                        End If
                    Else
                        Throw New Exception("当前级别没有审核，无需反审核")
                    End If
                End If
            Else
                ' Single-level undo always clears FHChecker1, which makes SetBillStatusUnCheck
                ' reset the status as well.
                ParCol("UpDateSQL") = SetBillStatusUnCheck(FID, "FHChecker1", dsm.Tables(0).Rows(0)("FHeadTable"), dsm.Tables(0).Rows(0)("FDescription"))
                ParCol("FieldName") = "FHChecker1"
                ParCol("FLevel") = 0
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns two statements joined by a line break: an update that sets status 51 and stores the
    ''' current user name in FieldName, then a BsLog insert. FTable and FieldName are placed into
    ''' the SQL as given.
    ''' </summary>
    Private Function SetBillStatus(ByVal FType As Integer, ByVal FuserID As String, ByVal FID As Integer, ByVal FieldName As String, ByVal FTable As String, ByVal FMsg As String) As String
        Dim SqlString As String = ""
        SqlString = "update " + FTable + " set FHStatusID=51 , " + FieldName + "='" + Replace(GetUserName(), "'", "''") + "' where fid=" + FID.ToString

        ' The log text is built in SQL by appending the bill's FNo column to the message, so the
        ' insert selects from the same row that the update touches.
        SqlString = SqlString + vbCrLf + "insert into BsLog(FRithtID,FUserName,FText) select '','" + Replace(g_UserName, "'", "''") + "','" + Replace(FMsg, "'", "''") + " 审核成功，单号:'+FNo from " + FTable + " where fid=" + FID.ToString

        Return SqlString
    End Function
    Private Function SetBillStatusUnCheck(ByVal FID As Integer, ByVal FieldName As String, ByVal FTable As String, ByVal FMsg As String) As String
        Dim SqlString As String = ""
        ' Only clearing FHChecker1 resets the status to 50. Higher levels are blanked without
        ' touching the status.
        If FieldName = "FHChecker1" Then
            SqlString = "update " + FTable + " set FHStatusID=50 , " + FieldName + "=''" + " where fid=" + FID.ToString
        Else
            SqlString = "update " + FTable + " set " + FieldName + "=''" + " where fid=" + FID.ToString
        End If
        SqlString = SqlString + vbCrLf + "insert into BsLog(FRithtID,FUserName,FText) select '','" + Replace(g_UserName, "'", "''") + "','" + Replace(FMsg, "'", "''") + " 反审核成功，单号:'+FNo from " + FTable + " where fid=" + FID.ToString
        Return SqlString
    End Function
    ''' <summary>
    ''' Same update as SetBillStatusUnCheck but with no log insert, and the status reset is chosen
    ''' by FStatus (1 resets, any other value does not) instead of by the field name.
    ''' </summary>
    Private Function SetBillStatusUnCheck1(ByVal FID As Integer, ByVal FieldName As String, ByVal FTable As String, ByVal FStatus As Integer) As String
        Dim SqlString As String = ""
        If FStatus = 1 Then
            SqlString = "update " + FTable + " set FHStatusID=50 , " + FieldName + "=''" + " where fid=" + FID.ToString
        Else
            SqlString = "update " + FTable + " set " + FieldName + "=''" + " where fid=" + FID.ToString
        End If
        Return SqlString
    End Function

    ''' <summary>
    ''' Looks up the head table for FType and reads FieldName for the bill. It returns 1 if the
    ''' value is non-blank after trimming and 0 if it is blank.
    ''' </summary>
    Public Function CheckStatus(ByVal FType As Integer, ByVal FID As Integer, ByVal FieldName As String) As Integer

        Dim ds As DataSet
        Dim FTable As String
        Dim SqlString As String
        Dim FCheckStatus As String
        Try
            ds = GetBsTransaction(FType)
            FTable = ds.Tables(0).Rows(0)("FHeadTable")
            SqlString = "select " + FieldName + " from " + FTable + " where fid=" + FID.ToString
            FCheckStatus = ExecReturnName(SqlString, FieldName)
            If FCheckStatus.Trim <> "" Then
                Return 1
            Else
                Return 0
            End If
        Catch ex As Exception
            ' Any failure, such as an unknown type, a missing row or a bad field name, is reported
            ' as -1 rather than raised.
            Return -1
        End Try
    End Function
End Class
