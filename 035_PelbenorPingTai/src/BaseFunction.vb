' Shared helpers that read and write INI settings, build SQL from stored templates, fill tree
' views, and turn BsTemplate rows into column definitions. INI values are written through the
' Windows profile API but read back by parsing the file text directly. Template rows are loaded
' with GetDataSet, or taken from a DataSet the caller passes in, and each row becomes a Hashtable
' keyed by column name. DValue entries of the form "getsystemprofile:<item>" are replaced by
' GetSysItem, and the result then passes through SetDataRight. Tree nodes are labelled
' "FNo(FName)", and GetTextNo splits such a label back to its number.
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Environment
Imports Pelbenor.PingTai.CalsaVanPublicFormItem.Template
Partial Public Class BaseFunction

#Region "各种API函数定义"
    ''' <summary>
    ''' Declare statements are implicitly Shared, so these entry points can be called from the
    ''' Shared helpers below. The "A" alias selects the ANSI variant, so strings are marshalled in
    ''' the system code page.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Const IME_CMODE_FULLSHAPE = 8
    ''' <summary>
    ''' Besides being an IME constant, 17 is reused below as the length of the prefix
    ''' "getsystemprofile:" (16 letters plus the colon).
    ''' </summary>
    Private Const IME_CHOTKEY_SHAPE_TOGGLE = 17
    ''' <summary>
    ''' The other IMM calls take the input-context handle that this function returns for a window
    ''' handle.
    ''' </summary>
    Public Declare Function ImmGetContext Lib "imm32.dll" (ByVal hwnd As IntPtr) As IntPtr
    Public Declare Function ImmGetOpenStatus Lib "imm32.dll" (ByVal himc As IntPtr) As Boolean
    Public Declare Function ImmSetOpenStatus Lib "imm32.dll" (ByVal himc As IntPtr, ByVal b As Boolean) As Boolean
    Public Declare Function ImmGetConversionStatus Lib "imm32.dll" (ByVal himc As IntPtr, ByRef lpdw As Integer, ByRef lpdw2 As Integer) As Boolean
    Public Declare Function ImmSimulateHotKey Lib "imm32.dll" (ByVal hwnd As IntPtr, ByVal lngHotkey As Integer) As Integer
    ''' <summary>
    ''' SendARP takes IPv4 addresses as 32-bit integers, which inet_addr produces from dotted text.
    ''' </summary>
    Declare Function SendARP Lib "Iphlpapi.dll" (ByVal dest As Int32, ByVal host As Int32, ByRef mac As Int64, ByRef length As Int32) As Int32
    Declare Function inet_addr Lib "Ws2_32.dll" (ByVal ip As String) As Integer

#End Region


    ''' <summary>
    ''' Returns the raw text after the first "=" of the key's line in the given section. It returns
    ''' "" when the file is missing, the section or key is absent, or any exception occurs, so
    ''' callers cannot tell these cases apart.
    ''' </summary>
    Public Shared Function GetIniFileInfo(ByVal iniFile As String, ByVal iniSection As String, ByVal FKey As String) As String


        Dim KeyArr As Object
        Dim sb As StreamReader
        Dim totallines As Integer
        Dim IdxInt As Integer
        Dim ReadAll As String
        Dim IdxInt2 As Integer
        Dim FindFlag As Boolean
        Dim ReturnStr As String

        Try
            If Not File.Exists(iniFile) Then
                Return ""
            End If
            ' Encoding.Default is the system ANSI code page on .NET Framework, which matches what
            ' the ANSI WritePrivateProfileString writes.
            sb = New StreamReader(iniFile, System.Text.Encoding.Default)
            ReadAll = sb.ReadToEnd()
            FindFlag = False
            ReturnStr = ""
            ' Each line is trimmed before it is compared, so stray line-break or space characters
            ' around headers and key names do not stop a match.
            KeyArr = ReadAll.Split(vbCrLf)
            totallines = UBound(KeyArr)
            For IdxInt = 0 To totallines
                ' Section and key matching is case-sensitive, unlike the Windows profile API.
                If KeyArr(IdxInt).trim = "[" + iniSection + "]" Then
                    For IdxInt2 = IdxInt + 1 To totallines
                        ' The scan of a section ends at the first line without "=" after its first
                        ' character, such as a blank line, a comment or the next header. A key
                        ' placed below a blank line inside its section is therefore not found.
                        If KeyArr(IdxInt2).indexof("=") > 0 Then
                            If KeyArr(IdxInt2).split("=")(0).trim = FKey Then
                                FindFlag = True
                                ' The value is taken from the first "=" onward and is not trimmed.
                                ' For example, "Conn=a=b" gives key "Conn" and value "a=b".
                                ReturnStr = KeyArr(IdxInt2).ToString.Substring(KeyArr(IdxInt2).indexof("=") + 1)
                                Exit For
                            End If
                        Else
                            Exit For
                        End If

                    Next
                    ' Only the first header that matches is searched; a repeated section further
                    ' down is ignored.
                    Exit For
                End If
            Next

            If FindFlag Then
                Return ReturnStr
            Else
                Return ""
            End If

        Catch ex As Exception

            Return ""
        Finally
            If sb IsNot Nothing Then
                sb.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Selects one stored SQL text from the BsSelBills row for this source/destination type pair.
    ''' Op "1" picks FHSQLBefore, "2" FHSQLAfter and "3" FHDeleteSQL. Any other Op leaves the text
    ''' empty.
    ''' </summary>
    Public Shared Function CreateCommitQtySQL(ByVal FID As Int32, ByVal FType As Integer, ByVal FSourType As Integer, ByVal FEntryTable As String, ByVal Op As String) As String
        Dim ReturnStr As String = ""
        If Op = "1" Then
            ReturnStr = ExecReturnName("select * from BsSelBills where FHSourType=" & FSourType & " and FHDestType=" & FType, "FHSQLBefore")
        ElseIf Op = "2" Then
            ReturnStr = ExecReturnName("select * from BsSelBills where FHSourType=" & FSourType & " and FHDestType=" & FType, "FHSQLAfter")
        ElseIf Op = "3" Then
            ReturnStr = ExecReturnName("select * from BsSelBills where FHSourType=" & FSourType & " and FHDestType=" & FType, "FHDeleteSQL")
        End If
        ' A Nothing result from the lookup is mapped to "", so callers always receive a string.
        If ReturnStr Is Nothing Then
            Return ""
        End If
        ' Every "#FID#" placeholder becomes the numeric id. For example, "update T set X=1 where
        ' FID=#FID#" with FID 12 gives "... where FID=12".
        ReturnStr = Replace(ReturnStr, "#FID#", FID.ToString)

        Return ReturnStr
    End Function

    Public Shared Function SaveSettingIniFile(ByVal Path As String, ByVal Section As String, ByVal Key As String, ByVal Values As String) As Boolean
        ' This writes through the Windows ANSI profile API, while GetIniFileInfo parses the file
        ' itself. Mono cannot pass a null string to it: no value is written as an empty one,
        ' which reads back as the missing key does.
        WritePrivateProfileString(Section, Key, Values & "", Path)
    End Function

    ''' <summary>
    ''' RNode is late-bound: it needs a Nodes collection and an ExpandAll method, so a TreeView or a
    ''' TreeNode both work. Each row needs FNo, FName and FID columns.
    ''' </summary>
    Public Shared Function AddTreeNode(ByVal Dt As DataTable, ByVal RNode As Object, ByVal ImageIndex As Integer) As Boolean
        Dim l_Index As Integer
        Dim Fname As String
        Dim MyNode As System.Windows.Forms.TreeNode

        Try
            If Dt.Rows.Count > 0 Then
                For l_Index = 0 To Dt.Rows.Count - 1
                    ' A label such as "A01(Steel)" is the format that GetTextNo later splits back
                    ' to "A01".
                    Fname = Trim(Dt.Rows(l_Index)("FNo")) + "(" + Trim(Dt.Rows(l_Index)("FName")) + ")"

                    MyNode = RNode.Nodes.Add(Fname)


                    ' The tag keeps the row's FID, so a selected node can be mapped back to its
                    ' record without parsing the label.
                    MyNode.Tag = Dt.Rows(l_Index)("FID")
                    MyNode.ImageIndex = ImageIndex
                    MyNode.SelectedImageIndex = ImageIndex
                Next
                RNode.ExpandAll()
            End If
        Catch ex As Exception
            ' Errors are shown to the user rather than rethrown, so nodes added before the failing
            ' row remain in the tree.
            MsgBox(ex.ToString, vbOKOnly, GetCustName)
        End Try

    End Function


    ''' <summary>
    ''' Returns one Hashtable per BsTemplate row for this type and page, in FIndex, FPage, FID
    ''' order. It returns Nothing when the query yields no dataset or no rows.
    ''' </summary>
    Public Shared Function PackageHeadTextEx(ByVal FType As Integer, ByVal FPage As Integer, Optional ByVal FVisibleEdit As Integer = 0) As Microsoft.VisualBasic.Collection
        Dim l_Index As Integer
        Dim MyDg As DataSet
        Dim ResultCols As New Microsoft.VisualBasic.Collection
        Dim MyHash As Hashtable
        Dim DC As DataColumn
        ' Any nonzero FVisibleEdit restricts the rows to those flagged FVisibleEdit=1.
        If FVisibleEdit = 0 Then
            MyDg = GetDataSet("select * from BsTemplate where ftype=" & FType & " and FPage=" & FPage & " order by FIndex,fpage,FID", "DefaultTable")
        Else
            MyDg = GetDataSet("select * from BsTemplate where ftype=" & FType & " and FPage=" & FPage & " and FVisibleEdit=1 order by FIndex,fpage,FID", "DefaultTable")
        End If

        If MyDg Is Nothing Then Exit Function

        If MyDg.Tables(0).Rows.Count = 0 Then
            Exit Function
        End If
        For l_Index = 0 To MyDg.Tables(0).Rows.Count - 1
            ' Each row is copied into a fresh Hashtable, so later edits to an entry, such as the
            ' DValue rewrite, leave the DataSet untouched.
            MyHash = New Hashtable
            For Each DC In MyDg.Tables(0).Columns
                MyHash.Add(DC.ColumnName, MyDg.Tables(0).Rows(l_Index)(DC.ColumnName))
            Next


            ' The table must have a DValue column; without it the lookup returns Nothing and
            ' ToString throws. A DBNull value gives "", which is too short to match. For example,
            ' "getsystemprofile:CompanyName" (28 characters) becomes GetSysItem("CompanyName", 0).
            If MyHash("DValue").ToString.Length > IME_CHOTKEY_SHAPE_TOGGLE Then
                If MyHash("DValue").ToString.Substring(0, IME_CHOTKEY_SHAPE_TOGGLE) = "getsystemprofile:" Then
                    MyHash("DValue") = GetSysItem(MyHash("DValue").ToString.Substring(IME_CHOTKEY_SHAPE_TOGGLE), 0)
                End If
            End If


            ResultCols.Add(MyHash, Nothing, Nothing, Nothing)
        Next
        Return SetDataRight(ResultCols)
    End Function


    ''' <summary>
    ''' The same conversion over rows already loaded by the caller, filtered by FPage in memory
    ''' instead of in SQL. An empty table gives Nothing, but a table with no row on this page still
    ''' returns an empty collection through SetDataRight.
    ''' </summary>
    Public Shared Function PackageHeadTextEx(ByVal Ds As DataSet, ByVal FPage As Integer, Optional ByVal FVisibleEdit As Integer = 0) As Microsoft.VisualBasic.Collection
        Dim l_Index As Integer
        Dim ResultCols As New Microsoft.VisualBasic.Collection
        Dim MyHash As Hashtable
        Dim DC As DataColumn

        If Ds Is Nothing Then Exit Function

        If Ds.Tables(0).Rows.Count = 0 Then
            Exit Function
        End If
        For l_Index = 0 To Ds.Tables(0).Rows.Count - 1
            If Ds.Tables(0).Rows(l_Index)("FPage") = FPage Then
                MyHash = New Hashtable
                For Each DC In Ds.Tables(0).Columns
                    MyHash.Add(DC.ColumnName, Ds.Tables(0).Rows(l_Index)(DC.ColumnName))
                Next


                If MyHash("DValue").ToString.Length > IME_CHOTKEY_SHAPE_TOGGLE Then
                    If MyHash("DValue").ToString.Substring(0, IME_CHOTKEY_SHAPE_TOGGLE) = "getsystemprofile:" Then
                        MyHash("DValue") = GetSysItem(MyHash("DValue").ToString.Substring(IME_CHOTKEY_SHAPE_TOGGLE), 0)
                    End If
                End If

                ResultCols.Add(MyHash, Nothing, Nothing, Nothing)
            End If

        Next
        Return SetDataRight(ResultCols)
    End Function

    ''' <summary>
    ''' Unlike the Ex overloads, this returns the DataSet itself, with DValue rewritten directly in
    ''' its rows.
    ''' </summary>
    Public Shared Function PackageHeadText(ByVal FType As Integer, ByVal FPage As Integer, Optional ByVal FVisibleEdit As Integer = 0) As DataSet
        Dim l_Index As Integer
        Dim MyDg As DataSet
        If FVisibleEdit = 0 Then
            MyDg = GetDataSet("select * from BsTemplate where ftype=" & FType & " and FPage=" & FPage & " order by FIndex,fpage,FID", "DefaultTable")
        Else
            MyDg = GetDataSet("select * from BsTemplate where ftype=" & FType & " and FPage=" & FPage & " and FVisibleEdit=1 order by FIndex,fpage,FID", "DefaultTable")
        End If

        If MyDg Is Nothing Then Return Nothing

        ' An empty table is returned as it is, without passing through SetDataRight.
        If MyDg.Tables(0).Rows.Count = 0 Then
            Return MyDg
        End If

        For l_Index = 0 To MyDg.Tables(0).Rows.Count - 1
            If MyDg.Tables(0).Rows(l_Index)("DValue").ToString.Length > IME_CHOTKEY_SHAPE_TOGGLE Then
                If MyDg.Tables(0).Rows(l_Index)("DValue").ToString.Substring(0, IME_CHOTKEY_SHAPE_TOGGLE) = "getsystemprofile:" Then
                    ' Writing to the row marks it Modified, which matters if this DataSet is later
                    ' saved through an adapter.
                    MyDg.Tables(0).Rows(l_Index)("DValue") = GetSysItem(MyDg.Tables(0).Rows(l_Index)("DValue").ToString.Substring(IME_CHOTKEY_SHAPE_TOGGLE), 0)
                End If
            End If
        Next

        Return SetDataRight(MyDg)
    End Function

    ''' <summary>
    ''' Covers every page of the type in one collection, still ordered by FIndex before FPage.
    ''' </summary>
    Public Shared Function PackageHeadTextEx(ByVal FType As Integer) As Microsoft.VisualBasic.Collection
        Dim l_Index As Integer
        Dim ResultCols As New Microsoft.VisualBasic.Collection
        Dim MyDg As DataSet
        Dim MyHash As Hashtable
        Dim DC As DataColumn

        MyDg = GetDataSet("select * from BsTemplate where ftype=" & FType & " order by  FIndex,fpage, FID", "DefaultTable")
        If MyDg Is Nothing Then
            Return Nothing
        End If
        If MyDg.Tables(0).Rows.Count = 0 Then
            Return Nothing
        End If
        For l_Index = 0 To MyDg.Tables(0).Rows.Count - 1
            MyHash = New Hashtable
            For Each DC In MyDg.Tables(0).Columns
                MyHash.Add(DC.ColumnName, MyDg.Tables(0).Rows(l_Index)(DC.ColumnName))
            Next


            If MyHash("DValue").ToString.Length > IME_CHOTKEY_SHAPE_TOGGLE Then
                If MyHash("DValue").ToString.Substring(0, IME_CHOTKEY_SHAPE_TOGGLE) = "getsystemprofile:" Then
                    MyHash("DValue") = GetSysItem(MyHash("DValue").ToString.Substring(IME_CHOTKEY_SHAPE_TOGGLE), 0)


                End If
            End If

            ResultCols.Add(MyHash, Nothing, Nothing, Nothing)
        Next
        Return SetDataRight(ResultCols)
    End Function

    ''' <summary>
    ''' Converts every row of a caller-supplied DataSet with no page filter, and returns Nothing for
    ''' a null or empty one.
    ''' </summary>
    Public Shared Function PackageHeadTextEx(ByVal Ds As DataSet) As Microsoft.VisualBasic.Collection
        Dim l_Index As Integer
        Dim ResultCols As New Microsoft.VisualBasic.Collection
        Dim MyHash As Hashtable
        Dim DC As DataColumn

        If Ds Is Nothing Then
            Return Nothing
        End If
        If Ds.Tables(0).Rows.Count = 0 Then
            Return Nothing
        End If
        For l_Index = 0 To Ds.Tables(0).Rows.Count - 1
            MyHash = New Hashtable
            For Each DC In Ds.Tables(0).Columns
                MyHash.Add(DC.ColumnName, Ds.Tables(0).Rows(l_Index)(DC.ColumnName))
            Next


            If MyHash("DValue").ToString.Length > IME_CHOTKEY_SHAPE_TOGGLE Then
                If MyHash("DValue").ToString.Substring(0, IME_CHOTKEY_SHAPE_TOGGLE) = "getsystemprofile:" Then
                    MyHash("DValue") = GetSysItem(MyHash("DValue").ToString.Substring(IME_CHOTKEY_SHAPE_TOGGLE), 0)


                End If
            End If

            ResultCols.Add(MyHash, Nothing, Nothing, Nothing)
        Next
        Return SetDataRight(ResultCols)
    End Function

    ''' <summary>
    ''' A plain row-to-Hashtable copy: no DValue resolution and no SetDataRight.
    ''' </summary>
    Public Shared Function PackageDatableToCollection(ByVal DT As DataTable) As Microsoft.VisualBasic.Collection
        Dim l_Index As Integer
        Dim ResultCols As New Microsoft.VisualBasic.Collection
        Dim MyHash As Hashtable
        Dim DC As DataColumn

        If DT Is Nothing Then
            Return Nothing
        End If
        If DT.Rows.Count = 0 Then
            Return Nothing
        End If
        For l_Index = 0 To DT.Rows.Count - 1
            MyHash = New Hashtable
            For Each DC In DT.Columns
                MyHash.Add(DC.ColumnName, DT.Rows(l_Index)(DC.ColumnName))
            Next

            ResultCols.Add(MyHash, Nothing, Nothing, Nothing)
        Next
        Return ResultCols
    End Function

    ''' <summary>
    ''' Builds report columns from the template. Unlike the grid overloads, it leaves DValue
    ''' unresolved and expands certain rows into several columns.
    ''' </summary>
    Public Shared Function PackageHeadTextForRpt(ByVal FType As Integer) As Microsoft.VisualBasic.Collection
        Dim l_Index As Integer
        Dim l_Index2 As Integer
        Dim MyDg As DataSet
        Dim MyDgSub As DataSet
        Dim ResultCols As New Microsoft.VisualBasic.Collection
        Dim MyHash As Hashtable
        Dim DC As DataColumn

        MyDg = GetDataSet("select * from BsTemplate where ftype=" & FType & " order by   FIndex,fpage,FID", "DefaultTable")
        If MyDg Is Nothing Then
            Return Nothing
        End If
        If MyDg.Tables(0).Rows.Count = 0 Then
            Return Nothing
        End If

        For l_Index = 0 To MyDg.Tables(0).Rows.Count - 1
            ' A row with SelItemCls -105 becomes one column per bssubmessage child of its
            ' SelParentID, ordered by fno.
            If Val(MyDg.Tables(0).Rows(l_Index)("SelItemCls")) = -105 Then
                MyDgSub = GetDataSet("select * from bssubmessage where fparentid=" & Val(MyDg.Tables(0).Rows(l_Index)("SelParentID")) & " order by fno", "DefaultTable")
                ' If no children exist, the template row produces no column at all.
                If MyDgSub Is Nothing Then Continue For
                If MyDgSub.Tables(0).Rows.Count <= 0 Then Continue For
                For l_Index2 = 0 To MyDgSub.Tables(0).Rows.Count - 1
                    MyHash = New Hashtable
                    For Each DC In MyDg.Tables(0).Columns
                        MyHash.Add(DC.ColumnName, MyDg.Tables(0).Rows(l_Index)(DC.ColumnName))
                    Next
                    ' Each copy gets a numbered MapName, the child's name as its header, and
                    ' ColType 2. For example, MapName "Spec" with children Red and Blue gives
                    ' Spec1/Red and Spec2/Blue.
                    MyHash("MapName") = MyHash("MapName") & (l_Index2 + 1).ToString
                    MyHash("HeadText") = MyDgSub.Tables(0).Rows(l_Index2)("FName")
                    MyHash("ColType") = 2
                    ResultCols.Add(MyHash, Nothing, Nothing, Nothing)
                Next
            Else
                MyHash = New Hashtable
                For Each DC In MyDg.Tables(0).Columns
                    MyHash.Add(DC.ColumnName, MyDg.Tables(0).Rows(l_Index)(DC.ColumnName))
                Next
                ResultCols.Add(MyHash, Nothing, Nothing, Nothing)
            End If

        Next
        Return SetDataRight(ResultCols)
    End Function

    ''' <summary>
    ''' The same expansion as the FType overload, but template rows come from the caller; the child
    ''' lookups still go to the database.
    ''' </summary>
    Public Shared Function PackageHeadTextForRpt(ByVal Ds As DataSet) As Microsoft.VisualBasic.Collection
        Dim l_Index As Integer
        Dim l_Index2 As Integer
        Dim MyDgSub As DataSet
        Dim ResultCols As New Microsoft.VisualBasic.Collection
        Dim MyHash As Hashtable
        Dim DC As DataColumn

        If Ds Is Nothing Then
            Return Nothing
        End If
        If Ds.Tables(0).Rows.Count = 0 Then
            Return Nothing
        End If

        For l_Index = 0 To Ds.Tables(0).Rows.Count - 1
            If Val(Ds.Tables(0).Rows(l_Index)("SelItemCls")) = -105 Then
                MyDgSub = GetDataSet("select * from bssubmessage where fparentid=" & Val(Ds.Tables(0).Rows(l_Index)("SelParentID")) & " order by fno", "DefaultTable")
                If MyDgSub Is Nothing Then Continue For
                If MyDgSub.Tables(0).Rows.Count <= 0 Then Continue For
                For l_Index2 = 0 To MyDgSub.Tables(0).Rows.Count - 1
                    MyHash = New Hashtable
                    For Each DC In Ds.Tables(0).Columns
                        MyHash.Add(DC.ColumnName, Ds.Tables(0).Rows(l_Index)(DC.ColumnName))
                    Next
                    MyHash("MapName") = MyHash("MapName") & (l_Index2 + 1).ToString
                    MyHash("HeadText") = MyDgSub.Tables(0).Rows(l_Index2)("FName")
                    MyHash("ColType") = 2
                    ResultCols.Add(MyHash, Nothing, Nothing, Nothing)
                Next
            Else
                MyHash = New Hashtable
                For Each DC In Ds.Tables(0).Columns
                    MyHash.Add(DC.ColumnName, Ds.Tables(0).Rows(l_Index)(DC.ColumnName))
                Next
                ResultCols.Add(MyHash, Nothing, Nothing, Nothing)
            End If

        Next
        Return SetDataRight(ResultCols)
    End Function

    ''' <summary>
    ''' Builds a single column definition in code, with the same keys the template rows provide, so
    ''' it can be mixed into those collections. Hashtable keys are case-sensitive, so the key
    ''' spelling must match the BsTemplate column names the consumers read.
    ''' </summary>
    Public Shared Function PackageHeadText(ByVal MapName As String, ByVal HeadText As String, Optional ByVal FReadOnly As Boolean = False, Optional ByVal ColType As Integer = 1, Optional ByVal Visible As Boolean = True, Optional ByVal DValue As Object = Nothing, Optional ByVal FDec As Integer = 4, Optional ByVal NeedSave As Integer = 1, Optional ByVal SelFieldName As String = "") As Hashtable
        Dim MyHash As New Hashtable

        MyHash.Add("MapName", MapName)
        MyHash.Add("HeadText", HeadText)
        ' Boolean options are stored as 1/0 to match the integer flags read from BsTemplate.
        MyHash.Add("FReadOnly", IIf(FReadOnly, 1, 0))
        MyHash.Add("ColType", ColType)
        MyHash.Add("Visible", IIf(Visible, 1, 0))
        MyHash.Add("DValue", DValue)
        MyHash.Add("FDec", FDec)
        MyHash.Add("NeedSave", NeedSave)
        MyHash.Add("SelFieldName", SelFieldName)
        MyHash.Add("SelItemCls", "")
        MyHash.Add("FVisibleEdit", 1)
        MyHash.Add("FHFormat", "")
        MyHash.Add("FIsSum", 0)
        MyHash.Add("FHProperty", "")
        Return MyHash
    End Function

    ''' <summary>
    ''' Returns the trimmed text before the first "(", for example "  A01(Steel)" gives "A01". Text
    ''' without "(" comes back unchanged and untrimmed, and "(X)" gives "".
    ''' </summary>
    Public Shared Function GetTextNo(ByVal sText As String) As String
        Dim Idx As Integer
        Idx = InStr(Trim(sText), "(")
        If Idx = 0 Then Return sText
        ' InStr is 1-based, so Idx - 1 is the length of the prefix before the bracket.
        Return Microsoft.VisualBasic.Left(Trim(sText), Idx - 1)
    End Function

    ''' <summary>
    ''' The same split on a caller-chosen separator, which may be several characters long; for
    ''' example, "A01--Steel" with "--" gives "A01".
    ''' </summary>
    Public Shared Function GetTextNo(ByVal sText As String, ByVal SepStr As String) As String
        Dim Idx As Integer
        Idx = InStr(Trim(sText), SepStr)
        If Idx = 0 Then Return sText
        Return Microsoft.VisualBasic.Left(Trim(sText), Idx - 1)
    End Function

   
End Class
