' Shared helpers for forms, reports and permission checks: they fill combo boxes from lookup
' tables, build report SQL from a template plus a filter dataset, add a total row to a dataset,
' write BsLog audit rows, ping a host, and check operation and row-level rights. GetReportSql
' relies on GetFilterValeForRpt and ReplaceglobalPar to fill placeholders before it appends
' outside filters and ordering. The right checks read global user state (g_UserID, g_UserName,
' g_DbType). In 单机版 mode they first require a bsdenglu row for the station and log the attempt.
' CheckRightEx returns its right-list and grant datasets ByRef, so callers can reuse them across
' checks that share a prefix. CheckRightRowEdit and CheckRightRowFilter turn row-right settings
' into an edit verdict or into filter entries.
Imports System.Data.SqlClient
Imports Pelbenor.PingTai.PelbeNorEnum
Imports System.Net.NetworkInformation
Imports System.Text
Imports System.Runtime.InteropServices
Partial Public Class BaseFunction

    ''' <summary>
    ''' Fills Cb with the trimmed FName of each row in one lookup group, optionally preceded by an
    ''' empty entry. Any exception is swallowed, so after a failure the combo box may be left partly
    ''' filled.
    ''' </summary>
    Public Shared Sub AddSubmessageComboItemName(ByVal FType As Integer, ByVal Cb As System.Windows.Forms.ComboBox, Optional ByVal NeedEmptRow As Boolean = True)
        Try
            Dim sql As String
            Dim objResult As DataTable
            ' FType 505 to 509 read a preloaded table named by the number, for example table "507"
            ' in g_FilterDS_LuoJi. Any other value, say 12, queries the bssubmessage rows with
            ' fparentid=12, ordered by fno.
            If FType = 505 Or FType = 506 Or FType = 507 Or FType = 508 Or FType = 509 Then
                objResult = g_FilterDS_LuoJi.Tables(FType.ToString)
            Else
                sql = "select * from bssubmessage" & _
                      " where fparentid=" & FType & " order by fno"
                objResult = GetDataTable(sql, "DefaultTable")
            End If
            ' When no table is found, the combo box keeps its old items instead of being cleared.
            If Not IsNothing(objResult) Then
                Cb.Items.Clear()
                If NeedEmptRow = True Then
                    Cb.Items.Add("")
                End If
                For row As Integer = 0 To objResult.Rows.Count - 1
                    Cb.Items.Add(Trim(objResult.Rows(row)("FName").ToString))
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub

    Public Shared Function ReplaceglobalPar(ByVal SQL As String, ByVal TempID As Long) As String

        SQL = Replace(SQL, "#@@g_UserID@@#", g_UserID.ToString)
        SQL = Replace(SQL, "#@@m_TempID@@#", TempID.ToString)
        SQL = Replace(SQL, "#@@g_BranchID@@#", g_BranchID.ToString)
        SQL = Replace(SQL, "#@@g_FHZDNoID@@#", g_FHZDNoID.ToString)
        SQL = Replace(SQL, "#@@g_FHEmpNoID@@#", g_FHEmpNoID.ToString)
        SQL = Replace(SQL, "#@@g_UserFID@@#", g_UserFID.ToString)
        SQL = Replace(SQL, "#@@g_UserName@@#", g_UserName)
        ReplaceglobalPar = SQL
    End Function
    '报表依据模板SQL 和动态过滤数据集 组成SQL 
    Public Shared Function GetReportSql(ByVal Ht As Hashtable, ByVal FilterDs As DataSet, ByVal SQL As String, ByVal TempID As Integer) As String
        Dim FilterStr As String = ""
        Dim Index As Integer
        Dim OrderStr As String = ""
        Dim TempStr As String
        ' An empty template, or a missing Ht or FilterDs, returns the SQL unchanged, so the global
        ' tokens are not replaced in those cases either.
        If SQL = "" Then Return SQL
        If Ht Is Nothing Then Return SQL

        If FilterDs Is Nothing Then Return SQL

        ' Rows with FInside = 0 add an outside filter clause and an order term. Any other row is
        ' substituted into the template: #@FRe@# receives the bare value and #FRe# receives the
        ' filter text plus a space.
        For Index = 0 To FilterDs.Tables(0).Rows.Count - 1 Step 1
            If FilterDs.Tables(0).Rows(Index)("FInside") = 0 Then
                FilterStr = FilterStr & GetFilterStrForRpt(FilterDs.Tables(0).Rows(Index)("FRe"), FilterDs.Tables(0).Rows(Index)("MapName"), Ht)
                ' The first non-empty order term starts the clause and later terms are appended
                ' with commas. For example, terms "a" then "b" give " order by a,b".
                If OrderStr = "" Then
                    TempStr = GetOrderStrForRpt(FilterDs.Tables(0).Rows(Index)("FRe"), FilterDs.Tables(0).Rows(Index)("MapName"), Ht)
                    If TempStr <> "" Then OrderStr = " order by " & TempStr
                Else
                    TempStr = GetOrderStrForRpt(FilterDs.Tables(0).Rows(Index)("FRe"), FilterDs.Tables(0).Rows(Index)("MapName"), Ht)
                    If TempStr <> "" Then OrderStr = OrderStr & "," & TempStr
                End If
            Else
                SQL = Replace(SQL, "#@" & FilterDs.Tables(0).Rows(Index)("FRe").ToString.Trim & "@#", GetFilterValeForRpt(FilterDs.Tables(0).Rows(Index), Ht))
                SQL = Replace(SQL, "#" & FilterDs.Tables(0).Rows(Index)("FRe").ToString.Trim & "#", GetFilterStrForRpt(FilterDs.Tables(0).Rows(Index)("FRe"), FilterDs.Tables(0).Rows(Index)("MapName"), Ht) & " ")
            End If
        Next
        ' Global tokens are replaced after the filter substitutions, so a filter value that
        ' contains a #@@...@@# token is also expanded.
        SQL = ReplaceglobalPar(SQL, TempID)
        ' The outside filters and the order clause go on their own lines after the template, so
        ' the template must end where that text can follow.
        Return SQL & vbCrLf & FilterStr & vbCrLf & OrderStr
    End Function

    '通过DataRow 的维度 ，获取过滤字段 的值
    Public Shared Function GetFilterValeForRpt(ByVal DR As DataRow, ByVal Ht As Hashtable) As String
        Dim TempValue As String
        Dim Obj2 As Object
        Dim CustIndex As Integer
        Dim Coll As Collection
        ' The value comes from the "Filter" collection in Ht: GetCtlIndex finds the entry for DR's
        ' MapName and its FValue is taken. A missing Ht, a missing key or an empty collection
        ' gives "". Errors in this lookup are outside the Try and reach the caller.
        If Ht Is Nothing Then
            TempValue = ""
        Else
            If Ht.Contains("Filter") Then
                Coll = Ht("Filter")
                If Coll.Count = 0 Then
                    TempValue = ""
                Else
                    CustIndex = GetCtlIndex(Coll, DR("MapName"))
                    TempValue = Coll(CustIndex)("FValue")
                End If
            Else
                TempValue = ""
            End If

        End If
        ' For 时间 and all other text types, single quotes are doubled so the value can sit inside a
        ' SQL literal. For 基础资料, 流水关联 and 数量 the value goes through Val instead, so "12abc"
        ' becomes "12" and non-numeric text becomes "0".
        Try
            Obj2 = DR("ColType")
            If Obj2 = PelbeNorEnum.ColumnType.时间 Then
                GetFilterValeForRpt = Replace(TempValue, "'", "''")
            ElseIf Obj2 = PelbeNorEnum.ColumnType.基础资料 Or Obj2 = PelbeNorEnum.ColumnType.流水关联 Or Obj2 = PelbeNorEnum.ColumnType.数量 Then
                GetFilterValeForRpt = Val(TempValue).ToString.Trim
            Else
                GetFilterValeForRpt = Replace(TempValue, "'", "''")
            End If
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Sends one ICMP echo with a 10-byte ASCII payload and DontFragment set, and waits up to 1000
    ''' ms. Exceptions from Send, for example for an unresolvable host name, reach the caller.
    ''' </summary>
    Public Shared Function Ping(ByVal ip As String) As Boolean

        ' Create a new Ping instance.
        Dim pingSender As New Ping

        ' Configure optional parameters.
        Dim options As New PingOptions()

        ' Use the default Ttl value which is 128,
        ' but change the fragmentation behavior.
        options.DontFragment = True

        ' Create a buffer of data to be transmitted.
        Dim data As String = "Test Data!"
        Dim buffer As Byte() = System.Text.Encoding.ASCII.GetBytes(data)

        ' Wait 1 second for a reply.
        Dim timeout As Integer = 1000

        ' Send the ping and store the reply.
        Dim reply As PingReply = pingSender.Send(ip, _
                                 timeout, buffer, options)
        ' Timeouts, unreachable hosts and every other non-success status return False rather than
        ' throwing.
        If reply.Status = IPStatus.Success Then
            Return True

        End If
        Return False


    End Function

    ''' <summary>
    ''' Adds an audit row with an empty right ID for the current user, doubling single quotes in the
    ''' name and the text. On failure it shows the exception text and returns False.
    ''' </summary>
    Public Shared Function WriteLog(ByVal FText As String) As Boolean
        Try

            Dim FSQL As String
            FSQL = "insert into BsLog(FRithtID,FUserName,FText) values('','" & Replace(g_UserName, "'", "''") & "','" & Replace(FText, "'", "''") & "')"
            ExecNoReturn(FSQL)
            WriteLog = True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Return False
        End Try
    End Function
    '对数据量的所有数值型的数据列求和 
    Public Shared Sub SumQty(ByRef Ds As DataSet, ByVal HeadCol As Collection)
        Dim ri As Integer
        Dim FIsValue As Boolean
        Dim SumValue As Double
        Dim NewRow As DataRow
        Dim CustIndex As Integer
        Dim FieldDc As DataColumn
        ' Builds one total row. Columns whose HeadCol entry has FIsSum 3 get the label "合计", and
        ' columns with FIsSum 2 get the sum of their values, with DBNull counted as 0. For
        ' example, 1.5, DBNull and 2 give 3.5.
        Try
            If Ds Is Nothing Then Return
            If Ds.Tables(0).Rows.Count = 0 Then Return
            NewRow = Ds.Tables(0).NewRow
            For Each FieldDc In Ds.Tables(0).Columns
                ' Columns for which GetCtlIndex gives a negative index stay empty in the total
                ' row.
                CustIndex = GetCtlIndex(HeadCol, FieldDc.ColumnName.Trim)
                If CustIndex >= 0 Then
                    If HeadCol(CustIndex)("FIsSum") = 3 Then    '求合计
                        NewRow(FieldDc.ColumnName.Trim) = "合计"
                    ElseIf HeadCol(CustIndex)("FIsSum") = 2 Then
                        For ri = 0 To Ds.Tables(0).Rows.Count - 1
                            SumValue = SumValue + Val(IIf(IsDBNull(Ds.Tables(0).Rows(ri)(FieldDc.ColumnName)), 0, Ds.Tables(0).Rows(ri)(FieldDc.ColumnName)))
                        Next
                        NewRow(FieldDc.ColumnName.Trim) = SumValue
                        ' Reset so the next summed column starts from zero instead of carrying
                        ' this column's total.
                        SumValue = 0
                        FIsValue = True
                    End If 
                End If 
            Next
            ' The row is added only if at least one column was summed, so a setup with only the
            ' label column adds nothing. Because Ds is ByRef, the caller's table receives the row.
            If FIsValue = True Then Ds.Tables(0).Rows.Add(NewRow)
            NewRow = Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)

        End Try

    End Sub

    Public Shared Function CheckRight(ByVal RightListID As String, Optional ByVal FShowmsg As Boolean = True) As Boolean
        Dim tsql As String
        Dim dr As DataSet
        Dim Sql As String
        Dim FName As String
        Try

            ' In 单机版 mode the station must have a bsdenglu row, otherwise the check warns and
            ' denies. The attempt and the right's name are then logged to BsLog, even for Admin,
            ' who is checked only afterwards.
            If g_DbType = DataBaseType.单机版 Then
                sql = "select * from bsdenglu where fid=" & g_ZhanDianID
                If ExecReturnRowCount(sql) = 0 Then
                    MsgBox("您当前不在线，不能进行操作", , GetCustName)
                    CheckRight = False
                    Exit Function
                End If
                FName = ExecReturnName("select * from bsrightlist where fid= '" & Replace(RightListID, "'", "''") & "'", "FName")
                sql = "insert into BsLog(FRithtID,FUserName,FText) values('" & Replace(RightListID, "'", "''") & "','" & Replace(g_UserName, "'", "''") & "','" & Replace(FName, "'", "''") & "')"
                ExecNoReturn(sql)

            End If
            If g_UserID = "Admin" Then
                CheckRight = True
                Exit Function
            End If
            ' Access is granted if the user has a direct grant for RightListID, or if the role
            ' found through bsuser.fhjiaoseid and bsjiaose.fno has one in bsrightgrantjiaose.
            tsql = "select * from bsrightgrant where fuserid='" & Replace(g_UserID, "'", "''") & "' and frightid='" & Replace(RightListID, "'", "''") & "'"

            tsql = tsql & "union " & vbCrLf
            tsql = tsql & "select * from bsrightgrantjiaose where fuserid=(" & vbCrLf
            tsql = tsql & "select fno from bsjiaose" & " " _
                    & " where fid=(select fhjiaoseid from bsuser where fno='" & Replace(g_UserID, "'", "''") & "'))" & _
                    "  and frightid = '" & Replace(RightListID, "'", "''") & "'" & vbCrLf

            dr = GetDataSet(tsql, "Ds")
            If dr.Tables(0).Rows.Count > 0 Then
                CheckRight = True
                Exit Function
            Else
                ' FShowmsg suppresses only the no-right message; the offline and unexpected-error
                ' messages always show.
                If FShowmsg Then
                    MsgBox("您没有当前操作的权限", , GetCustName)
                End If
                CheckRight = False
            End If
        Catch ex As Exception
            MsgBox("权限检查发生意外错误", , GetCustName)
            CheckRight = False
        End Try
    End Function



    '''''20141012the_same_as_CheckRight
    Public Shared Function CheckRightEx(ByVal RightListID As String, ByRef ListDs As DataSet, ByRef Grds As DataSet) As Boolean
        ' Shows the no-right message and logs no extra text.
        Return CheckRightEx(RightListID, ListDs, Grds, True)
    End Function
    Public Shared Function CheckRightEx(ByVal RightListID As String, ByRef ListDs As DataSet, ByRef Grds As DataSet, ByVal ShowMsg As Boolean) As Boolean
        Return CheckRightEx(RightListID, ListDs, Grds, ShowMsg, "")
    End Function
    ''' <summary>
    ''' Works like CheckRight, but it matches RightListID against grants loaded for its whole prefix
    ''' before the first "_". A RightListID with no underscore makes IndexOf return -1, so
    ''' Strings.Left throws and the catch reports an error and denies.
    ''' </summary>
    Public Shared Function CheckRightEx(ByVal RightListID As String, ByRef ListDs As DataSet, ByRef Grds As DataSet, ByVal ShowMsg As Boolean, ByVal LogText As String) As Boolean
        Dim tsql As String
        Dim FName As String
        Try
            FName = ""
            If g_DbType = DataBaseType.单机版 Then
                tsql = " select * from bsdenglu where fid=" & g_ZhanDianID
                If ExecReturnRowCount(tsql) = 0 Then
                    MsgBox("您当前不在线，不能进行操作", , GetCustName)
                    CheckRightEx = False
                    Exit Function
                End If
                Dim RowIndex As Integer
                If ListDs Is Nothing Then
                    FName = Strings.Left(RightListID, RightListID.IndexOf("_"))
                    ' SQL Server's substring starting at 0 with length charindex('_') returns the
                    ' characters before the first underscore. For example, 'Sale_Add' gives
                    ' 'Sale', so every right in that group is loaded once.
                    ListDs = GetDataSet("select * from bsrightlist where charindex('_',fid)>=1  and substring(fid,0,charindex('_',fid))='" & Replace(FName, "'", "''") & "'", "DefaultTable")
                End If
                If g_UserID = "Admin" Then
                    CheckRightEx = True
                    Exit Function
                End If
                If ListDs.Tables(0).Rows.Count = 0 And g_UserID <> "Admin" Then

                    MsgBox("没有权限列表", , GetCustName)
                    CheckRightEx = False
                    Exit Function
                End If
                ' The logged name is the list entry whose FID matches exactly after trimming. If
                ' there is no match, it falls back to the prefix when the list was loaded here, or
                ' to "" when the caller supplied it; LogText is then appended.
                For RowIndex = 0 To ListDs.Tables(0).Rows.Count - 1
                    If GetDsValue(ListDs, RowIndex, "FID").trim = RightListID Then
                        FName = GetDsValue(ListDs, RowIndex, "FName")
                        Exit For
                    End If
                Next
                tsql = "insert into BsLog(FRithtID,FUserName,FText) values('" & Replace(RightListID, "'", "''") & "','" & Replace(g_UserName, "'", "''") & "','" & Replace(FName.Trim + LogText, "'", "''") + "')"
                ExecNoReturn(tsql)
            End If
            '判断管理员
            If g_UserID = "Admin" Then
                ' Outside 单机版 mode, Admin reaches this point directly, with no online check and no
                ' log.
                CheckRightEx = True
                Exit Function
            End If
            '判断购买的权限列表
            If Grds Is Nothing Then
                FName = Strings.Left(RightListID, RightListID.IndexOf("_"))
           
                ' In LIKE, "_" also matches any single character, so 'Sale_%' selects every
                ' frightid that starts with "Sale" followed by at least one character.
                tsql = "select * from bsrightgrant where fuserid='" & Replace(g_UserID, "'", "''") & "' and frightid like '" & Replace(FName, "'", "''") & "_%'" & vbCrLf

                tsql = tsql & "union " & vbCrLf
                tsql = tsql & "select * from bsrightgrantjiaose where fuserid=(" & vbCrLf
                tsql = tsql & "select fno from bsjiaose" & " " _
                        & " where fid=(select fhjiaoseid from bsuser where fno='" & Replace(g_UserID, "'", "''") & "'))" & _
                        "  and frightid like '" & Replace(FName, "'", "''") & "_%'" & vbCrLf
                ' Stored in the caller's ByRef Grds, so later calls for the same prefix skip this
                ' query.
                Grds = GetDataSet(tsql, "DefaultTable")
            End If

            If Grds.Tables(0).Rows.Count = 0 Then
                If ShowMsg Then MsgBox("您没有当前操作的权限", , GetCustName)
                CheckRightEx = False
                Exit Function
            End If
            ' A right is granted only if a loaded grant's FRightID, after trimming, equals
            ' RightListID exactly.
            For GrdIndex As Integer = 0 To Grds.Tables(0).Rows.Count - 1
                If GetDsValue(Grds, GrdIndex, "FRightID").trim = RightListID Then
                    CheckRightEx = True
                    Exit Function
                End If
            Next
            If ShowMsg Then MsgBox("您没有当前操作的权限", , GetCustName)
            CheckRightEx = False
        Catch ex As Exception
            MsgBox("权限检查发生意外错误" + ex.ToString, , GetCustName)
            CheckRightEx = False
        End Try
    End Function

   
#Region "行权限 检查"

    ''' <summary>
    ''' Decides whether the current user may edit Drow under the row rights of template FTempID.
    ''' Admin always passes, unreadable settings deny, and no settings at all allow.
    ''' </summary>
    Public Shared Function CheckRightRowEdit(ByVal Drow As DataRow, ByVal FTempID As Integer, _
                                    ByVal TempDs As DataSet, Optional ByVal DataRowDs As DataSet = Nothing, _
                                    Optional ByVal Ht As Hashtable = Nothing) As Boolean
        Dim RowRightDs As DataSet
        Dim FHMapName As String
        Dim RowIndex As Integer
        Dim TempIndex As Integer
        Try
            '判断管理员
            If g_UserID = "Admin" Then
                CheckRightRowEdit = True
                Exit Function
            End If
            If DataRowDs Is Nothing Then
                '获取行权限设置
                RowRightDs = GetRightRowData(FTempID, g_UserFID, g_JiaoSeID)
            Else
                RowRightDs = DataRowDs
            End If
            If RowRightDs Is Nothing Then
                '权限检查发生错误
                CheckRightRowEdit = False
                Exit Function
            End If
            If RowRightDs.Tables(0).Rows.Count = 0 Then
                CheckRightRowEdit = True
                Exit Function
            End If
            ' Only settings with FHEditRight 0 or RightRestrict.编辑 restrict editing. A FBiller
            ' setting requires Drow's FBiller to equal g_UserName.
            For RowIndex = 0 To RowRightDs.Tables(0).Rows.Count - 1
                FHMapName = RowRightDs.Tables(0).Rows(RowIndex)("FHMapName")
                If FHMapName = "FBiller" Then
                    If RowRightDs.Tables(0).Rows(RowIndex)("FHEditRight") = 0 Or RowRightDs.Tables(0).Rows(RowIndex)("FHEditRight") = RightRestrict.编辑 Then
                        If Drow("FBiller") <> g_UserName Then
                            CheckRightRowEdit = False
                            Exit Function
                        End If
                    End If
                Else
                    If RowRightDs.Tables(0).Rows(RowIndex)("FHEditRight") = 0 Or RowRightDs.Tables(0).Rows(RowIndex)("FHEditRight") = RightRestrict.编辑 Then
                        For TempIndex = 0 To TempDs.Tables(0).Rows.Count - 1
                            ' Other settings match template columns whose SelFieldName is "FID"
                            ' and whose GetTextNo(MapName, "_") equals FHMapName. The row is
                            ' denied when its value equals a positive FHValue: with FHValue 7, a
                            ' row holding 7 is denied, and FHValue 0 never denies.
                            If FHMapName = GetTextNo(TempDs.Tables(0).Rows(TempIndex)("MapName"), "_") And TempDs.Tables(0).Rows(TempIndex)("SelFieldName") = "FID" Then
                                If Val(Drow(TempDs.Tables(0).Rows(TempIndex)("MapName"))) = Val(GetDsValue(RowRightDs, RowIndex, "FHValue")) And Val(GetDsValue(RowRightDs, RowIndex, "FHValue")) > 0 Then
                                    '一条记录 存在这样的权限
                                    CheckRightRowEdit = False
                                    Exit Function
                                End If
                            End If
                        Next
                    End If
                End If

            Next
            CheckRightRowEdit = True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            CheckRightRowEdit = False
        End Try
    End Function
    ''' <summary>
    ''' Turns view-right settings into filter entries. A FBiller setting with FHViewRight 0 or 只看制单人
    ''' adds "制单人 等于 current user". A mapped FID column adds "不等于 FHValue". A missing or empty
    ''' DataRight gives an empty collection, while an exception gives Nothing after a message, so
    ''' callers must handle both.
    ''' </summary>
    Public Shared Function CheckRightRowFilter(ByVal TempDs As DataSet, ByVal DataRight As DataSet) As Collection
        Dim col As Collection
        Dim TempIndex As Integer
        Dim RowIndex As Integer
        Try
            col = New Collection
            If DataRight Is Nothing Then
                Return col
            End If
            If DataRight.Tables(0).Rows.Count = 0 Then
                Return col
            End If
            For RowIndex = 0 To DataRight.Tables(0).Rows.Count - 1
                If DataRight.Tables(0).Rows(RowIndex)("FHMapName") = "FBiller" Then
                    If (DataRight.Tables(0).Rows(RowIndex)("FHViewRight") = 0 Or DataRight.Tables(0).Rows(RowIndex)("FHViewRight") = RightRestrict.只看制单人) Then
                        col.Add(PackageFilter("制单人", "等于", GetUserName, "FBiller", 1, "", 0, "", " And ", "", ""), , , )
                    End If
                Else
                    If DataRight.Tables(0).Rows(RowIndex)("FHViewRight") = 0 Or DataRight.Tables(0).Rows(RowIndex)("FHViewRight") = RightRestrict.只看制单人 Then
                        For TempIndex = 0 To TempDs.Tables(0).Rows.Count - 1
                            If DataRight.Tables(0).Rows(RowIndex)("FHMapName") = GetTextNo(TempDs.Tables(0).Rows(TempIndex)("MapName"), "_") And TempDs.Tables(0).Rows(TempIndex)("SelFieldName") = "FID" Then
                                col.Add(PackageFilter(TempDs.Tables(0).Rows(TempIndex)("HeadText"), "不等于", GetDsValue(DataRight, RowIndex, "FHValue"), TempDs.Tables(0).Rows(TempIndex)("MapName"), TempDs.Tables(0).Rows(TempIndex)("ColType"), "0", 0, "", " And ", "", ""), , , )
                            End If
                        Next
                    End If
                End If
            Next
            Return col
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Return Nothing
        End Try
    End Function

#End Region



End Class
