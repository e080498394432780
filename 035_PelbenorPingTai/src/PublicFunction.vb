Imports System.Data.SqlClient
Imports System.Collections
Imports System.Runtime.InteropServices
Imports System.IO
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.BaseFunction

Public Class PublicFunction

    ''' <summary>
    ''' ShowSystemHelp passes this by reference to SendMessage with WM_COPYDATA. lpData is marshaled
    ''' as an ANSI string pointer, matching the SendMessageA alias.
    ''' </summary>
    Public Structure COPYDATASTRUCT
        Dim dwData As IntPtr        ' 用来传递变量和句柄, 发送方和接收方程序的标识符
        Dim cbData As Integer       ' 要传递的数据的大小（以字节为单位）
        <MarshalAs(UnmanagedType.LPStr)> Dim lpData As String       ' 指针, 指向要传递的数据
    End Structure

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByRef lParam As COPYDATASTRUCT) As Integer
    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Public Declare Function SetActiveWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

    ''' <summary>
    ''' This Windows message id is used by ShowSystemHelp to hand its argument string to a help
    ''' window that is already running.
    ''' </summary>
    Private Const WM_COPYDATA = &H4A


    ''' <summary>
    ''' Picks which entry of a cached template Hashtable GetBufferTemplateEx returns.
    ''' </summary>
    Public Enum ReturnDsTyep
        BstransactionDs = 1
        BstemplateDs = 2
        FilterDs = 3
        SQL = 4
    End Enum


    ''' <summary>
    ''' Runs Sql, reads FHFile from the first row as a byte array and writes it to FFileName,
    ''' creating or overwriting the file.
    ''' </summary>
    Public Shared Function DownloadFileFromDataBase(ByVal Sql As String, ByVal FFileName As String) As Integer
        Dim Cnn As New SqlConnection(GetConnString)
        Dim adpOrder As New SqlDataAdapter(Sql, Cnn)
        Dim cmbOrder As New SqlClient.SqlCommandBuilder(adpOrder)

        Dim dsOrder As New DataSet("WenJianGuanLi")
        Dim MySize As Integer
        Dim dtOrder As DataTable
        Dim drrow As DataRow
        Dim data As Byte()
        Dim myfile As FileStream
        adpOrder.Fill(dsOrder, "WenJianGuanLi")
        ' If no row matches, nothing is written and any existing file is left untouched.
        If dsOrder.Tables(0).Rows.Count = 0 Then
            Exit Function
        End If
        dtOrder = dsOrder.Tables("WenJianGuanLi")
        drrow = dtOrder.Rows(0)
        data = CType(drrow("FHFile"), Byte())
        MySize = data.GetUpperBound(0)

        myfile = New FileStream(FFileName, System.IO.FileMode.Create, IO.FileAccess.Write)
        myfile.Write(data, 0, MySize)
        myfile.Close()
    End Function



    ''' <summary>
    ''' Reads the whole file at FPath into memory, fills the table selected by Sql, appends one row
    ''' with FHDescription, FHName and FHFile, and lets the command builder generate the INSERT. An
    ''' empty FPath does nothing. Sql must select one table that has these columns, because the
    ''' builder derives its commands from that query.
    ''' </summary>
    Public Shared Function SaveFileToDataBase(ByVal Sql As String, ByVal FPath As String, ByVal FHName As String, ByVal FRemark As String) As Integer

        If FPath = "" Then
        Else

            Dim Cnn As New SqlConnection(GetConnString)
            Dim adpOrder As New SqlDataAdapter(Sql, Cnn)
            Dim cmbOrder As New SqlClient.SqlCommandBuilder(adpOrder)
            Dim dsOrder As New DataSet("WenJianGuanLi")
            ' Loads the key and column schema into the table during Fill, so the new row carries
            ' the table's constraints.
            adpOrder.MissingSchemaAction = MissingSchemaAction.AddWithKey
            Dim MySize As Integer
            Dim myfile As FileStream

            myfile = New FileStream(FPath, System.IO.FileMode.OpenOrCreate, IO.FileAccess.Read)
            Dim data(myfile.Length) As Byte

            myfile.Read(data, 0, Convert.ToInt32(myfile.Length))
            myfile.Close()


            ' Fill gives the table its columns; any rows Sql returns are loaded as Unchanged, so
            ' Update inserts only the added row.
            adpOrder.Fill(dsOrder, "WenJianGuanLi")
            Dim drrow As DataRow = dsOrder.Tables("WenJianGuanLi").NewRow
            drrow("FHDescription") = FRemark
            drrow("FHName") = FHName
            drrow("FHFile") = data
            dsOrder.Tables("WenJianGuanLi").Rows.Add(drrow)
            adpOrder.Update(dsOrder, "WenJianGuanLi")

            ' The adapter opens and closes the connection by itself around Fill and Update, so
            ' this Close finds it already closed.
            Cnn.Close()
        End If
    End Function

    '基础资料编码自动增加   解决长编码,支持按照上级产生编码直接点1,2 ,的sql语句,计算编码长度
    Public Shared Function BaseItemNoAutoCreate(ByVal FTable As String, ByVal FParentNo As String) As String

        Dim ReturnNo As String
        Dim NoLength As Integer
        Dim Sql As String
        Dim SafeParentNo As String
        ' The two settings are read once through GetSysItem, under keys 0102 and 0103, and cached
        ' in shared fields that both overloads use; -1 means not yet loaded. The length is loaded
        ' only when the first setting is 1.
        If g_BaseItemNoAutoCreate = -1 Then
            g_BaseItemNoAutoCreate = Val(GetSysItem("0102"))
            If g_BaseItemNoAutoCreate = 1 Then
                If g_BaseItemNoLength = -1 Then
                    g_BaseItemNoLength = Val(GetSysItem("0103"))
                End If
            End If
        End If
        ' When auto-numbering is off, the function returns Nothing.
        If g_BaseItemNoAutoCreate = 0 Then
            Exit Function
        End If

        ' Single quotes in the parent number are doubled so that it stays inside the SQL string
        ' literals.
        SafeParentNo = FParentNo.Replace("'", "''")
        ' Takes every code under the parent except the parent itself and keeps its last
        ' g_BaseItemNoLength characters. Numeric tails have commas removed and are converted to
        ' int, and the largest is returned. For example, with length 3 and parent "01", the codes
        ' "01001" and "01007" give 7.
        Sql = "select top 1 * from (select convert(int,replace(fno,',','')) fno from("
        Sql = Sql & vbCrLf & "select right(fno," & g_BaseItemNoLength & ") fno from " & FTable & " where  fno like '" & SafeParentNo.Trim & "%'  and fno<>'" & SafeParentNo & "') t1 where isnumeric(fno)=1 ) t2 order by fno desc"
        ReturnNo = ExecReturnName(Sql, "fno")
        ' With no child yet, the result is the parent, then length-1 zeros, then "1": length 3 and
        ' parent "01" give "01001". With length 1, ConvertToZeroString(0) adds nothing, giving
        ' "011".
        If ReturnNo = "" Then
            ReturnNo = FParentNo & ConvertToZeroString(g_BaseItemNoLength - 1) & "1"
        Else
            ' The next number is left-padded to the configured length. For example, max 7 with
            ' length 3 gives 8, padded with two zeros to "01008". A number already at least that
            ' long is appended as is: 999 becomes "011000".
            NoLength = (Val(ReturnNo) + 1).ToString.Length
            If NoLength >= g_BaseItemNoLength Then
                Return (FParentNo & (Val(ReturnNo) + 1).ToString)
            Else
                ReturnNo = FParentNo & ConvertToZeroString(g_BaseItemNoLength - NoLength) & ((CDbl(ReturnNo) + 1).ToString)

            End If
        End If
        Return ReturnNo

    End Function
    ''' <summary>
    ''' Returns FNumber consecutive codes under the parent, built with the same settings and query
    ''' as the single-code overload. FNumber &lt;= 0 returns Nothing, and a Nothing parent is
    ''' treated as "".
    ''' </summary>
    Public Shared Function BaseItemNoAutoCreate(ByVal FTable As String, ByVal FParentNo As String, ByVal FNumber As Integer) As Array

        Dim ReturnNo() As String
        Dim LastNo As String
        Dim NoLength As Integer
        Dim i As Integer
        Dim Sql As String
        Dim SafeParentNo As String
        If FNumber <= 0 Then
            Exit Function

        End If
        If g_BaseItemNoAutoCreate = -1 Then
            g_BaseItemNoAutoCreate = Val(GetSysItem("0102"))
            If g_BaseItemNoAutoCreate = 1 Then
                If g_BaseItemNoLength = -1 Then
                    g_BaseItemNoLength = Val(GetSysItem("0103"))
                End If
            End If
        End If
        ' The array is sized before the setting check, so when auto-numbering is off the caller
        ' still gets FNumber entries, all Nothing.
        ReDim ReturnNo(FNumber - 1)
        If g_BaseItemNoAutoCreate = 0 Then
            Return ReturnNo
        End If
        If FParentNo Is Nothing Then
            FParentNo = ""
        End If
        SafeParentNo = FParentNo.Replace("'", "''")
        Sql = "select top 1 * from (select convert(int,replace(fno,',','')) fno from("
        Sql = Sql & vbCrLf & "select right(fno," & g_BaseItemNoLength & ") fno from " & FTable & " where  fno like '" & SafeParentNo.Trim & "%'  and fno<>'" & SafeParentNo & "') t1 where isnumeric(fno)=1 ) t2 order by fno desc"
        LastNo = ExecReturnName(Sql, "fno")
        If LastNo = "" Then
            ' With no child yet, every code uses the same zero prefix followed by i+1. Length 3
            ' and parent "01" give "01001", "01002", "01003".
            LastNo = ConvertToZeroString(g_BaseItemNoLength - 1)
            For i = 0 To FNumber - 1
                ReturnNo(i) = FParentNo & LastNo & (i + 1).ToString
            Next
        Else
            For i = 0 To FNumber - 1
                ' Each code is padded on its own, so the padding shrinks as the numbers grow. With
                ' last number 98 and length 3, the results are "01099" and then "01100".
                NoLength = (Val(LastNo) + i + 1).ToString.Length
                If NoLength >= g_BaseItemNoLength Then
                    ReturnNo(i) = FParentNo & (Val(LastNo) + i + 1).ToString
                Else
                    ReturnNo(i) = (FParentNo & ConvertToZeroString(g_BaseItemNoLength - NoLength) & ((CDbl(LastNo) + i + 1).ToString))
                End If
            Next
        End If
        Return ReturnNo
    End Function

    ''' <summary>
    ''' Returns FNum zeros for 1 to 6. Any other value, including 0, returns Nothing, which
    ''' concatenates as an empty string.
    ''' </summary>
    Private Shared Function ConvertToZeroString(ByVal FNum As Integer) As String
        Select Case FNum
            Case 1
                Return "0"
            Case 2
                Return "00"
            Case 3
                Return "000"
            Case 4
                Return "0000"
            Case 5
                Return "00000"
            Case 6
                Return "000000"
        End Select
    End Function

    '窗体模版帮助
    Public Shared Sub ShowSystemHelp(ByVal FTempID As Integer, _
                               ByVal FGroupID As Integer, _
                               ByVal FHMapName As String, Optional ByVal Ht As Hashtable = Nothing)
        ' Builds "userid,tempid,groupid,mapname". If no window has the help title, the help exe in
        ' the application path is started with that string on its command line. Otherwise the
        ' window is brought forward and the same string is sent to it by WM_COPYDATA. Errors are
        ' only shown in a message box.
        Dim cpStruct As COPYDATASTRUCT
        Dim lngRet As Integer
        Dim DataLength As Integer
        Dim abys As Byte()
        Dim Sql As String
        Dim lngWinHand As Integer
        Try
            Sql = g_UserID & "," & FTempID.ToString() & "," & FGroupID & "," & FHMapName
            ' A null class name matches any top-level window with exactly this title; 0 means none
            ' was found.
            lngWinHand = FindWindow(vbNullString, "财神软件帮助")
            If lngWinHand = 0 Then

                Shell(GetAppPath() & "\PelbeNor.PingTai.PelbeNorHelp.exe " & Sql)
            Else

                SetForegroundWindow(lngWinHand)

                ' cbData is the byte length in the system default ANSI code page plus one for the
                ' terminating null that LPStr marshaling appends.
                abys = Text.Encoding.Default.GetBytes(Sql)

                DataLength = abys.Length

                cpStruct.dwData = New IntPtr(100)

                cpStruct.lpData = Sql

                cpStruct.cbData = DataLength + 1

                ' SendMessage returns only after the help window has handled the message.
                lngRet = SendMessage(lngWinHand, WM_COPYDATA, 0, cpStruct)

            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Loads or refreshes TempID in the cache through GetBufferTemplate, then returns the requested
    ''' entry. A DsType outside the four values returns Nothing.
    ''' </summary>
    Public Shared Function GetBufferTemplateEx(ByVal TempID As Integer, ByVal DsType As ReturnDsTyep) As Object
        Select Case DsType
            Case ReturnDsTyep.BstemplateDs
                Return g_SelectedTemplateCol(GetBufferTemplate(TempID))("BsTemplate")
            Case ReturnDsTyep.BstransactionDs
                Return g_SelectedTemplateCol(GetBufferTemplate(TempID))("BsTransaction")
            Case ReturnDsTyep.FilterDs
                Return g_SelectedTemplateCol(GetBufferTemplate(TempID))("FilterDs")
            Case ReturnDsTyep.SQL
                Return g_SelectedTemplateCol(GetBufferTemplate(TempID))("SQL")

        End Select
    End Function
    ''' <summary>
    ''' g_SelectedTemplateCol is indexed from 1 and holds up to 30 Hashtables of template data. Each
    ''' has an FIndex recency rank, where 1 is the most recent. Returns the entry's position, or -1
    ''' if an exception occurs.
    ''' </summary>
    Public Shared Function GetBufferTemplate(ByVal TempID As Integer) As Short
        Dim MaxBuffer As Integer
        Dim Ht As Hashtable
        Dim i As Short
        Dim FoundIt As Short
        Try

            MaxBuffer = 30
            For i = 1 To g_SelectedTemplateCol.Count
                ' On a hit, entries ranked ahead of this one move back by one and it becomes 1, so
                ' the ranks stay 1..Count. For example, with A=2, B=1, C=3, a hit on A gives B=2,
                ' A=1, C=3.
                If g_SelectedTemplateCol(i)("TempID") = TempID Then
                    For FoundIt = 1 To g_SelectedTemplateCol.Count
                        If FoundIt <> i AndAlso g_SelectedTemplateCol(FoundIt)("FIndex") < g_SelectedTemplateCol(i)("FIndex") Then
                            g_SelectedTemplateCol(FoundIt)("FIndex") = g_SelectedTemplateCol(FoundIt)("FIndex") + 1
                        End If
                    Next
                    g_SelectedTemplateCol(i)("FIndex") = 1
                    Return i
                End If
            Next

            ' When the cache is full, the entry ranked 30 (least recent) is reused in place. Every
            ' other entry moves back by one, and its data are reloaded for TempID.
            If g_SelectedTemplateCol.Count = MaxBuffer Then
                For FoundIt = 1 To MaxBuffer
                    If g_SelectedTemplateCol(FoundIt)("FIndex") = MaxBuffer Then
                        For i = 1 To MaxBuffer
                            If g_SelectedTemplateCol(i)("FIndex") < MaxBuffer Then
                                g_SelectedTemplateCol(i)("FIndex") = g_SelectedTemplateCol(i)("FIndex") + 1
                            End If
                        Next
                        g_SelectedTemplateCol(FoundIt)("FIndex") = 1
                        g_SelectedTemplateCol(FoundIt)("BsTransaction") = GetBsTransaction(TempID)
                        g_SelectedTemplateCol(FoundIt)("BsTemplate") = GetBsTemplate(TempID)
                        g_SelectedTemplateCol(FoundIt)("TempID") = TempID
                        g_SelectedTemplateCol(FoundIt)("FilterDs") = GetDataSet("select * from bsfilter where fid=" & TempID)
                        g_SelectedTemplateCol(FoundIt)("SQL") = ExecReturnName("select * from bssql where fid=" & TempID, "FSQL")
                        Return FoundIt
                    End If
                Next
            Else
                ' When the cache is not full, all ranks grow by one and the new entry is appended
                ' with rank 1, so Count is its position.
                For i = 1 To g_SelectedTemplateCol.Count
                    g_SelectedTemplateCol(i)("FIndex") = g_SelectedTemplateCol(i)("FIndex") + 1
                Next
                Ht = New Hashtable
                Ht.Item("FIndex") = 1
                Ht.Item("BsTransaction") = GetBsTransaction(TempID)
                Ht.Item("BsTemplate") = GetBsTemplate(TempID)
                Ht.Item("TempID") = TempID
                Ht.Item("FilterDs") = GetDataSet("select * from bsfilter where fid=" & TempID)
                Ht.Item("SQL") = ExecReturnName("select * from bssql where fid=" & TempID, "FSQL")
                g_SelectedTemplateCol.Add(Ht)
                Return g_SelectedTemplateCol.Count
            End If

        Catch ex As Exception
            ' Ranks already shifted before the failure are not restored.
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' The stock price of an item in a store: its stock amount over its stock quantity in ststoreqty
    ''' (all batches), 0 when the store holds none of it.
    ''' </summary>
    Public Shared Function GetItemStorePrice(ByVal ItemID As Integer, ByVal StoreID As Integer) As Double
        Dim Dt As DataTable = GetDataTableParam("select sum(FQty) FQty,sum(FAmount) FAmount from ststoreqty where FID=@FID and FStID=@FStID", "@FID", ItemID, "@FStID", StoreID)
        ' An empty result, a null sum or a zero quantity returns 0 before the division. For
        ' example, FQty 4 and FAmount 10 give 2.5.
        If Dt.Rows.Count = 0 OrElse IsDBNull(Dt.Rows(0)("FQty")) OrElse CDbl(Dt.Rows(0)("FQty")) = 0 Then Return 0
        Return CDbl(Dt.Rows(0)("FAmount")) / CDbl(Dt.Rows(0)("FQty"))
    End Function
End Class
