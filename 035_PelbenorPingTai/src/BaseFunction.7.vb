' Shared helpers used across the application. They restore grid column widths and visibility from
' INI files in the startup folder, and compute the current week's first and last day. Thin data
' wrappers create a new DBAcess for each call and pass it the SQL with g_ConnString or a given
' connection string; lookups such as ExecReturnName and ExecReturnRowCount are built on these, and
' CheckFNo, GetID, GetMaxID and the profile getters are built on those. GetID loads bill-number
' prefixes into the shared g_BillNoFrontDs on first use and reuses them afterwards. The rest
' covers message boxes titled with GetCustName, an IME toggle, MAC and IPv4 lookup, and quote
' characters for SQL literals.
Imports System.Data.SqlClient

Imports Interop.MSScriptControl
Imports Pelbenor.PingTai.DatabaseAccess
Imports Pelbenor.PingTai.PelbeNorEnum
Imports System.Net.Sockets


Partial Public Class BaseFunction

    'API类型定义

    Public Shared Sub SetColWidth(ByVal DG As DataGridView, _
                                        ByVal FKey As String, _
                                        Optional ByVal FSection As String = "ColWidth")
        ' Any exception is swallowed, so a missing INI file or a bad entry leaves the grid's
        ' widths unchanged.
        Try
            Dim FSplit() As Object
            Dim MarkIndex As Integer
            Dim dgColumn As Object
            Dim ColFileStr As String
            Dim InifileStr As String
            InifileStr = Application.StartupPath & "\DataGridColWidth.ini"
            ColFileStr = GetIniFileInfo(InifileStr, "Colwidth", FKey)
            If Trim(ColFileStr) = "" Then Exit Sub
            FSplit = Split(ColFileStr, ",")
            For Each dgColumn In DG.Columns
                ' MarkIndex is incremented before use, so the first column reads FSplit(1) and
                ' element 0 of the comma list is never applied. For example, "x,120,80" gives
                ' column 1 width 120 and column 2 width 80.
                MarkIndex = MarkIndex + 1
                If MarkIndex <= UBound(FSplit) Then
                    ' Only columns that are already visible (width > 0) are changed, and only to
                    ' positive values. Val returns 0 for non-numeric text, so such entries are
                    ' ignored and hidden columns stay hidden.
                    If (dgColumn.Width > 0) And (Val(FSplit(MarkIndex)) > 0) Then
                        dgColumn.Width = Val(FSplit(MarkIndex))
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub SetColVisible(ByVal DG As DataGrid, _
                                    ByVal FKey As String, _
                                    ByVal HeadCol As Collection, _
                                    Optional ByVal FSection As String = "ColVisible")

        ' j is a 1-based index into the HeadCol collection, one per grid column. MarkIndex is a
        ' 0-based index into the INI list and advances only for columns whose template Visible is
        ' 1. With Visible flags 1,0,1 and the INI value "True,False", column 1 is shown at width
        ' 100, column 2 is hidden by the template, and column 3 takes entry 1 and is hidden.
        Try
            Dim FSplit() As Object
            Dim MarkIndex As Integer
            Dim j As Integer
            Dim dgColumn As DataGridColumnStyle
            Dim ColFileStr As String
            Dim InifileStr As String
            InifileStr = Application.StartupPath & "\ColVisibleSetting.ini"
            ColFileStr = GetIniFileInfo(InifileStr, "ColVisible", FKey)

            If Trim(ColFileStr) = "" Then Exit Sub
            FSplit = Split(ColFileStr, ",")
            For Each dgColumn In DG.TableStyles(0).GridColumnStyles
                j = j + 1

                If HeadCol(j)("Visible") = 1 Then
                    If MarkIndex <= UBound(FSplit) Then
                        ' An entry that is neither exactly "False" nor exactly "True" leaves the
                        ' column untouched, but it still consumes its slot in the list.
                        If FSplit(MarkIndex) = "False" Then
                            dgColumn.Width = 0
                            dgColumn.HeaderText = ""
                        ElseIf FSplit(MarkIndex) = "True" Then
                            dgColumn.Width = 100
                            dgColumn.HeaderText = HeadCol(j).Item("HeadText")
                        End If
                    Else
                        ' When the INI list is shorter than the number of template-visible
                        ' columns, the remaining ones are shown at width 100 with their template
                        ' header.
                        dgColumn.Width = 100
                        dgColumn.HeaderText = HeadCol(j).Item("HeadText")
                    End If
                    MarkIndex = MarkIndex + 1
                Else
                    ' Columns hidden by the template stay hidden whatever the INI file says.
                    dgColumn.Width = 0
                    dgColumn.HeaderText = ""
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' op = 0 gives Monday of the current Monday-to-Sunday week; any other value gives Sunday. The
    ''' weekday comes from Now, while the offsets are applied to g_SystemTime. On a Wednesday (i =
    ''' 3) the results are -2 and +4 days; on a Sunday (i = 0) they are -6 days and the same day.
    ''' </summary>
    Public Shared Function GetWeekBeginEndDate(ByVal op As Integer) As String
        Dim MarkDate As String
        Dim i As Integer = Now.DayOfWeek
        Select Case i
            Case 0
                If op = 0 Then
                    MarkDate = Format(g_SystemTime.AddDays(-6), "yyyy-MM-dd")
                Else
                    MarkDate = Format(g_SystemTime, "yyyy-MM-dd")
                End If
            Case Else
                If op = 0 Then
                    MarkDate = Format(g_SystemTime.AddDays(1 - i), "yyyy-MM-dd")
                Else
                    MarkDate = Format(g_SystemTime.AddDays(7 - i), "yyyy-MM-dd")
                End If
        End Select
        Return MarkDate
    End Function

    ''' <summary>
    ''' The two-argument form uses g_ConnString. Overloading works because the other GetDataSet
    ''' requires all three arguments.
    ''' </summary>
    Public Shared Function GetDataSet(ByVal SQL As String, _
                                      Optional ByVal TableName As String = "DefaultTable") As DataSet
        Dim Da As New DBAcess
        Dim Ds As New DataSet
        Ds = Da.GetDataSet(g_ConnString, SQL, TableName)
        Return Ds
    End Function

    ''' <summary>
    ''' Returns the first table of the result. There is no check for a Nothing DataSet here, unlike
    ''' ExecReturnRowCount.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SQL As String, _
                                  Optional ByVal TableName As String = "DefaultTable") As DataTable
        Dim Da As New DBAcess
        Dim Ds As DataSet
        Ds = Da.GetDataSet(g_ConnString, SQL, TableName)
        Return Ds.Tables(0)
    End Function


    ''' <summary>
    ''' Same as the default overload, but runs against the connection string passed in Dsn instead
    ''' of g_ConnString.
    ''' </summary>
    Public Shared Function GetDataSet(ByVal SQL As String, _
                                      ByVal Dsn As String, _
                                      ByVal TableName As String) As DataSet
        Dim Da As New DBAcess
        Dim Ds As New DataSet
        Ds = Da.GetDataSet(Dsn, SQL, TableName)
        Return Ds
    End Function

    ''' <summary>
    ''' TimeOut is handed through to DBAcess.ExecCommandTimeOut unchanged; 1000 is used when the
    ''' caller gives none.
    ''' </summary>
    Public Shared Function ExecCommandTimeOut(ByVal SQL As String, Optional ByVal TimeOut As Integer = 1000) As DataSet
        Dim Da As New DBAcess
        Dim Ds As New DataSet
        Ds = Da.ExecCommandTimeOut(g_ConnString, SQL, TimeOut)
        Return Ds
    End Function


    Public Shared Sub ExecNoReturn(ByVal SQL As String)
        Dim Da As New DBAcess
        Da.ExecNoReturn(g_ConnString, SQL)
    End Sub

    Public Shared Sub ExecNoReturn(ByVal SQL As String, ByVal Dsn As String)
        Dim Da As New DBAcess
        Da.ExecNoReturn(Dsn, SQL)
    End Sub

    ''' <summary>
    ''' Returns the FieldName value that DBAcess.GetNumberName produces for the query.
    ''' CheckItemUsed, GetSystemProfile, GetSysItem and GetMaxID all rely on this.
    ''' </summary>
    Public Shared Function ExecReturnName(ByVal SQL As String, ByVal FieldName As String) As String
        Dim Da As New DBAcess
        Dim Ds As New DataSet
        ExecReturnName = Da.GetNumberName(g_ConnString, SQL, FieldName)
    End Function

    ''' <summary>
    ''' FNameFieldName is both input and output. On entry it names a column; on return it holds that
    ''' column's value from the first row. For example, passing "FName" leaves the caller's variable
    ''' holding row 0's FName. No rows or a Nothing DataSet sets both results to "".
    ''' </summary>
    Public Shared Function ExecReturnNoName(ByVal SQL As String, ByVal FNoFieldName As String, ByRef FNameFieldName As String) As String
        Dim Da As New DBAcess
        Dim Ds As New DataSet
        Ds = Da.GetDataSet(g_ConnString, SQL, "")
        If Ds Is Nothing = False Then
            If Ds.Tables(0).Rows.Count > 0 Then
                FNameFieldName = Ds.Tables(0).Rows(0).Item(FNameFieldName)
                Return Ds.Tables(0).Rows(0).Item(FNoFieldName)
            Else
                FNameFieldName = ""
                Return ""
            End If
        Else
            FNameFieldName = ""
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns -1 when the DataSet is Nothing, so failure can be told apart from zero rows.
    ''' Otherwise it counts the rows of the whole fetched result.
    ''' </summary>
    Public Shared Function ExecReturnRowCount(ByVal SQL As String) As Integer
        Dim Da As New DBAcess
        Dim Ds As New DataSet
        Ds = Da.GetDataSet(g_ConnString, SQL, "")
        If Ds Is Nothing Then
            Return -1
        Else
            Return Ds.Tables(0).Rows.Count
        End If

    End Function

    ''' <summary>
    ''' The table name is inserted as given. FNo is trimmed and has its quotes doubled. Because the
    ''' result comes from ExecReturnRowCount, it can be 0, a positive count, or -1.
    ''' </summary>
    Public Shared Function CheckFNo(ByVal FTableName As String, ByVal FNo As String) As Integer
        Dim iCount As Integer
        Dim strSql As String = "SELECT * FROM " & FTableName & " where fno= '" & FNo.Trim().Replace("'", "''") & "'"
        iCount = ExecReturnRowCount(strSql)
        Return iCount
    End Function
    ''' <summary>
    ''' The two optional update statements are passed on to DBAcess.UpdateDataSet together with the
    ''' select SQL and the DataSet.
    ''' </summary>
    Public Shared Sub SaveData(ByVal SQL As String, _
                               ByVal Ds As DataSet, _
                                Optional ByVal UpDateSQL As String = "", _
                               Optional ByVal UpDateSQL1 As String = "")
        Dim Da As New DBAcess
        Da.UpdateDataSet(g_ConnString, SQL, Ds, UpDateSQL, UpDateSQL1)
    End Sub

    Public Shared Function GetConn() As Object
        Dim Da As New DBAcess
        Return Da.GetConn(g_ConnString)
    End Function

    ''' <summary>
    ''' Only the "User" key is handled. The function returns True when a BsUser row with that
    ''' fnumber has a non-empty FName. Every other path, including an exception (which shows its
    ''' text), returns the default False.
    ''' </summary>
    Public Shared Function CheckItemUsed(ByVal FNumber As String, _
                                         ByVal FKey As String, _
                                         Optional ByVal FShowMsg As Boolean = True) As Boolean
        Dim StrSql As String
        Dim FName As String
        Try
            Select Case FKey
                Case "User"
                    StrSql = "select * from BsUser where fnumber='" & Replace(Trim(FNumber), "'", "''") & "'"
                    FName = ExecReturnName(StrSql, "FName")
                    If FName <> "" Then
                        CheckItemUsed = True
                        If FShowMsg Then
                            MsgBox("此用户已经使用，不能修改", MsgBoxStyle.OkOnly, GetCustName)
                        End If
                        Exit Function
                    End If
            End Select
        Catch ex As Exception
            MsgBox(ex.ToString() & ex.Source, MsgBoxStyle.OkOnly, GetCustName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the default 0 on success and -1 when the delete throws.
    ''' </summary>
    Public Shared Function DeleteGroup(ByVal FID As Integer) As Integer
        Try
            Dim StrSql As String
            StrSql = "delete from tgroup where fid=" & FID
            ExecNoReturn(StrSql)
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, GetCustName)
            DeleteGroup = -1
        End Try
    End Function

    ''' <summary>
    ''' Bill numbers have the form prefix + yyyyMMdd + 4-digit sequence. The prefix is looked up by
    ''' FHeadTable = sTableName in g_BillNoFrontDs, which is loaded only while it is still Nothing.
    ''' A "-1" from GetDsRowIndexValue means no prefix.
    ''' </summary>
    Public Shared Function GetID(ByVal sTableName As String) As String
        Dim FBillNoHead As String
        Dim FMaxNo As String
        Dim FDsfDs As DataSet, iMarkid As Integer
        Dim FDateStr As String
        Dim FBillNoSetMode As String, FDate As Date
        Dim strSql As String, sBillNoFront As String
        sBillNoFront = ""
        If g_BillNoFrontDs Is Nothing Then
            g_BillNoFrontDs = GetDataSet("select FBillID,FHValue,b.FHeadTable from SysItem a,bstransaction b where a.FHKEY='BillNoFront' and a.FHValue<>'' and a.FBillID<>0 and a.FBillID=b.fid ", "DefaultTable")
        End If
        sBillNoFront = GetDsRowIndexValue(g_BillNoFrontDs.Tables(0), "FHeadTable", sTableName, "FHValue")
        If sBillNoFront = "-1" Then
            sBillNoFront = ""
        End If

        '获取单据单号的规则
        '按年月日生成
        strSql = "select top 1 FNo,convert(varchar(4),year(getdate()))+" + _
        "case when month(getdate())<10 then '0'+convert(varchar(2),month(getdate())) else convert(varchar(2),month(getdate())) end+" + _
        "(case when day(getdate())<10 then '0'+convert(varchar(2),day(getdate())) else convert(varchar(2),day(getdate())) end) FDateStr from " _
        & sTableName & " where fno like '%'+" + _
        vbCrLf + "convert(varchar(4),year(getdate()))+" + _
        vbCrLf + "case when month(getdate())<10 then '0'+convert(varchar(2),month(getdate())) else convert(varchar(2),month(getdate())) end+" + _
        vbCrLf + "(case when day(getdate())<10 then '0'+convert(varchar(2),day(getdate())) else convert(varchar(2),day(getdate())) end)+'%' " + _
        " order by  substring(fno,len(fno)-11,len(fno)) desc"

        '计算该单据单号是否按年月日生成

        FDsfDs = GetDataSet(strSql, "DefaultTable")
        ' The query returns the FNo containing today's server date, ordered by its last 12
        ' characters (date plus sequence) descending, so row 0 holds today's highest number. When
        ' there is none, the day's first number is prefix + date + "0001", using the server's
        ' getdate.
        If FDsfDs.Tables(0).Rows.Count = 0 Then
            '无该单据单号时
            strSql = "select getdate() FDate "
            FDsfDs = GetDataSet(strSql, "DefaultTable")
            GetID = sBillNoFront & FDsfDs.Tables(0).Rows(0).Item("FDate").Year & _
                    Format(FDsfDs.Tables(0).Rows(0).Item("FDate").Month, "00") & _
                    Format(FDsfDs.Tables(0).Rows(0).Item("FDate").Day, "00") & "0001"
            Exit Function
        End If
        '该单据单号最后一个不太于当前年月日的单号
        FMaxNo = FDsfDs.Tables(0).Rows(0).Item("FNo")
        '查询最大单据单号的日期日前,
        If FMaxNo.IndexOf(FDsfDs.Tables(0).Rows(0).Item("FDateStr")) > 0 Then
            ' After this step FMaxNo is the date followed by the sequence.
            FMaxNo = FMaxNo.Substring(FMaxNo.IndexOf(FDsfDs.Tables(0).Rows(0).Item("FDateStr")))
        End If
        '单号组成:前缀日期序号(8位)
        FDateStr = FMaxNo.Substring(0, 8)
        FMaxNo = FMaxNo.Replace(FDateStr, "")
        ' Tries up to 1000 successors and returns the first one not already in the table. For
        ' example, if the highest is "0007", it tries "0008", then "0009", and so on. Past 9999,
        ' Format yields five digits.
        For iMarkid = 1 To 1000
            GetID = sBillNoFront & FDateStr & Format(CInt(FMaxNo) + iMarkid, "0000")

            If ExecReturnRowCount("select * from " & sTableName & " where fno='" & GetID & "'") = 0 Then Exit Function
        Next
        ' "-1" means all 1000 candidates already existed.
        GetID = "-1"
    End Function

    ''' <summary>
    ''' Returns FValue of the BsSystemProfile row for FKey, as read by ExecReturnName.
    ''' </summary>
    Public Shared Function GetSystemProfile(ByVal FKey As String) As String
        Dim StrSql As String
        StrSql = "select * from BsSystemProfile where FKey='" & Replace(FKey, "'", "''") & "'"
        GetSystemProfile = ExecReturnName(StrSql, "FValue")
    End Function

    ''' <summary>
    ''' Reads FHRealValue for FHKey limited to FBillID = FTempID, with FTempID defaulting to 0.
    ''' </summary>
    Public Shared Function GetSysItem(ByVal FHKey As String, Optional ByVal FTempID As Integer = 0) As String
        Dim StrSql As String
        StrSql = "select * from SysItem where FHKey='" & Replace(FHKey, "'", "''") & "' and FBillID=" & FTempID
        GetSysItem = ExecReturnName(StrSql, "FHRealValue")
    End Function

    ''' <summary>
    ''' The delete and insert run as one batch, so afterwards FKey has exactly the one row just
    ''' written. No return value is assigned, so callers receive Nothing.
    ''' </summary>
    Public Shared Function SetSystemProfile(ByVal FKey As String, ByVal FValue As String, Optional ByVal FRemark As String = "") As String
        Dim StrSql As String
        StrSql = "delete from BsSystemProfile where FKey='" & Replace(FKey, "'", "''") & "'"
        StrSql = StrSql & vbCrLf & "insert into  BsSystemProfile(FKey,FValue,FRemark) values( '" & Replace(FKey, "'", "''") & "','" & Replace(FValue, "'", "''") & "','" & Replace(FRemark, "'", "''") & "')"
        ExecNoReturn(StrSql)
    End Function

    ''' <summary>
    ''' Reserves FNumber ids. The select comes before the update in the same batch, so the FID read
    ''' is the value before this reservation. With FID 100 and FNumber 5, it returns 101, the table
    ''' holds 105, and 101–105 belong to the caller. If no row exists, Val("") gives 0 and the
    ''' result is 1.
    ''' </summary>
    Public Shared Function GetMaxID(ByVal FTableName As String, ByVal FNumber As Integer) As Integer
        Dim FID As Integer
        Dim StrSql, StrSqlUp As String
        StrSql = "select * from BsMaxID where FTable='" & FTableName.Trim.Replace("'", "''") & "'"
        StrSqlUp = "update bsmaxid set FID=FID+" & FNumber & "  where FTable='" & FTableName.Trim.Replace("'", "''") & "'"
        StrSql = StrSql & vbCrLf & StrSqlUp
        FID = Val(ExecReturnName(StrSql, "FID")) + 1
        Return FID
    End Function
    Public Shared Function GetBsTransaction(ByVal FType As Integer) As DataSet
        Dim strSql As String
        strSql = "select * from Bstransaction where FID=" & FType
        GetBsTransaction = GetDataSet(strSql)
    End Function

    Public Shared Function GetBsTemplate(ByVal FType As Integer) As DataSet
        Dim strSql As String
        ' Orders template rows by page, then Visible descending (visible columns first), then
        ' FIndex and FID.
        strSql = "select * from BsTemplate where ftype= " & FType & " order by  fpage,Visible desc, FIndex,FID"
        GetBsTemplate = GetDataSet(strSql)
    End Function

    ''' <summary>
    ''' Returns the quote character for building a SQL literal for the column at 1-based collection
    ''' index i. Numeric, currency and money types get none; every other type, including unknown
    ''' ones, is quoted.
    ''' </summary>
    Public Shared Function GetDataTyepStr(ByVal Col As Collection, ByVal i As Integer) As String
        Select Case Col(i).Item("ColType")
            Case ColumnType.BarCode, ColumnType.ClntDate, _
                ColumnType.DateTime, ColumnType.ViewDate
                Return "'"
            Case ColumnType.Number, ColumnType.Curr, ColumnType.Money
                Return ""
            Case Else
                Return "'"
        End Select
    End Function

    ''' <summary>
    ''' String, DateTime and Char columns are quoted; all other types, such as numbers and booleans,
    ''' are written bare.
    ''' </summary>
    Public Shared Function GetTypeString(ByVal Field As DataColumn) As String
        If Field.DataType.FullName = "System.String" Then
            GetTypeString = "'"
        ElseIf Field.DataType.FullName = "System.DateTime" Then
            GetTypeString = "'"
        ElseIf Field.DataType.FullName = "System.Char" Then
            GetTypeString = "'"
        Else
            GetTypeString = ""
        End If
    End Function

    ''' <summary>
    ''' Any answer other than Yes is reported as No.
    ''' </summary>
    Public Shared Function ShowDelMsg() As MsgBoxResult
        Dim i As MsgBoxResult
        i = MsgBox("是否删除", MsgBoxStyle.YesNo, GetCustName)
        If i = MsgBoxResult.Yes Then
            Return MsgBoxResult.Yes
        Else
            Return MsgBoxResult.No
        End If
    End Function

    Public Shared Function ShowMsgBox(ByVal Msg As String, Optional ByVal MR As MsgBoxStyle = MsgBoxStyle.OkOnly) As MsgBoxResult
        Return MsgBox(Msg, MR, GetCustName)
    End Function

    Public Shared Function ShowMsgSaveSuccess() As MsgBoxResult
        Return MsgBox("保存成功", MsgBoxStyle.OkOnly, GetCustName)
    End Function

    Public Shared Function ShowMsgDeleteSuccess() As MsgBoxResult
        Return MsgBox("删除成功", MsgBoxStyle.OkOnly, GetCustName)
    End Function

    ''' <summary>
    ''' obj is late-bound and must expose a window Handle. When the IME is open and bit value 8 of
    ''' its conversion status is set, the shape-toggle hotkey is simulated on that window.
    ''' </summary>
    Public Shared Sub ShuRuFa(ByVal obj As Object)
        Dim handle As IntPtr
        Dim bo As Boolean, status As Integer, statuse As Integer
        handle = ImmGetContext(obj.Handle)
        If ImmGetOpenStatus(handle) Then
            status = 0
            statuse = 0
            bo = ImmGetConversionStatus(handle, status, statuse)
            If bo Then
                If (status And 8) > 0 Then
                    ImmSimulateHotKey(obj.Handle, IME_CHOTKEY_SHAPE_TOGGLE)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' SendARP fills the 64-bit mac with the address bytes. The hex text is left-padded to 12
    ''' digits so every 2-character slice exists.
    ''' </summary>
    Public Shared Function GetClintMACAddress(ByVal ipAddress As String) As String
        Dim remoteIP, hostIP As Integer
        Dim mac As Long
        '定义远地mac; 
        Dim length As Integer
        Dim result As Integer
        Dim strMacAddress As String
        remoteIP = Pelbenor.PingTai.BaseFunction.inet_addr(ipAddress)
        '转化ip为integer 
        hostIP = Pelbenor.PingTai.BaseFunction.inet_addr("")
        '本机ip为空时，程序会自动获取; 
        '如果是连接局域网上机器的话，也可以直接填写IP 
        mac = 0
        length = 6
        result = Pelbenor.PingTai.BaseFunction.SendARP(remoteIP, 0, mac, length)
        '发送arp协议包; 
        strMacAddress = mac.ToString("X")
        '把mac地址转化为16进制; 
        If strMacAddress = "0" Then
            ' "Localhost" is returned whenever mac is still 0 after the call.
            Return "Localhost"
        Else
            ' Pairs are prepended, which reverses the byte order of the hex text. For example,
            ' "FFEEDDCCBBAA" becomes "AA:BB:CC:DD:EE:FF", so the lowest byte of mac comes first.
            Do While (strMacAddress.Length < 12)
                strMacAddress = strMacAddress.Insert(0, "0")
            Loop
            Dim tem As String = ""
            Dim i As Integer = 0
            Do While i <= 10
                If (i Mod 2 = 0) Then
                    If (tem <> "") Then
                        tem = ":" & tem
                    End If
                    tem = tem.Insert(0, strMacAddress.Substring(i, 2))
                End If
                i = (i + 1)
            Loop
            Return tem
        End If
    End Function

    Public Shared Function GetIP(ByVal hostname As String) As String

        ' Dns.GetHostEntry throws for a name it cannot resolve; nothing here catches that.
        Dim dnsHostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(hostname)

        Dim addressList As Array = dnsHostEntry.AddressList

        For Each a As System.Net.IPAddress In addressList

            Dim tmp() As String = a.ToString().Split(".")

            ' Only an address whose text splits into four dot-separated parts (an IPv4 address) is
            ' returned, the first one found. "" is returned when there is none.
            If tmp.Length = 4 Then
                Return (a.ToString())
            End If

        Next

        Return ""

    End Function
    ''' <summary>
    ''' Same type-to-quote mapping as the Collection overload, but i is a zero-based row index into
    ''' the template table.
    ''' </summary>
    Public Shared Function GetDataTyepStr(ByVal Dt As DataTable, ByVal i As Integer) As String
        Select Case Dt.Rows(i).Item("ColType")
            Case ColumnType.BarCode, ColumnType.ClntDate, _
                ColumnType.DateTime, ColumnType.ViewDate
                Return "'"
            Case ColumnType.Number, ColumnType.Curr, ColumnType.Money
                Return ""
            Case Else
                Return "'"
        End Select

    End Function
End Class
