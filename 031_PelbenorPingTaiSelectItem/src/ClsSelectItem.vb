' Static entry points that open a selection list and hand back the chosen DataRow, or one field of
' it as text. Each method gathers the inputs (column headers, SQL text, or a Hashtable of
' datasets, template data and filters) and passes them to a new ClsPub or ItemSelect, which shows
' the list. Nothing is shared between calls, since every method builds its own helper object. The
' ByRef FSelected or Selected argument lets the callee report the selection state back. The
' tree-view, bill and pinyin variants catch every exception, show it in a message box and return
' Nothing.
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.BaseFunction
''' <summary>
''' 模块名称:选择框模块
''' 日期:03-06-09
''' 备注:所有命名空间及引用窗体使用请参见该文件
''' </summary>

Public Class ClsSelectItem
    ''' <summary>
    ''' 选择框函数 暂时不用
    ''' </summary>
    ''' <param name="Headcol"></param>
    ''' <param name="SQL"></param>
    ''' <param name="SelSetting"></param>
    Public Shared Function SelectItem(ByVal Headcol As Collection, ByVal SQL As String, Optional ByVal SelSetting As String = "", Optional ByRef FSelected As Integer = 1) As DataRow
        ' The SQL overload of ClsPub.SelectItem takes FSelected before SelSetting, while the
        ' DataSet overload on the next method takes them in the reverse order, so the argument
        ' order must be kept per overload.
        Dim Pub As ClsPub = New ClsPub
        Return Pub.SelectItem(Headcol, SQL, FSelected, SelSetting)
    End Function

    ''' <summary>
    ''' The caller supplies an already filled DataSet, so no query is built here.
    ''' </summary>
    Public Shared Function SelectItem(ByVal Headcol As Collection, ByVal Ds As DataSet, Optional ByVal SelSetting As String = "", Optional ByRef FSelected As Integer = 1) As DataRow
        Dim Pub As ClsPub = New ClsPub
        Return Pub.SelectItem(Headcol, Ds, SelSetting, FSelected)
    End Function

    '新工具
    Public Shared Function SelectItem(ByVal FType As Long, Optional ByVal SelSetting As String = "", Optional ByRef FSelected As Integer = 1) As DataRow
        ' Shows the FNo and FName columns of bssubmessage rows whose fparentid equals FType; for
        ' example, FType 3 gives "select * from bssubmessage where fparentid=3 order by FNo".
        Dim Pub As ClsPub = New ClsPub
        Dim Headcol As Collection = New Collection
        Headcol.Add(PackageHeadText("FNo", "编号", True, 1, True))
        Headcol.Add(PackageHeadText("FName", "名称", True, 1, True))
        Dim SQL As String = "select * from bssubmessage where fparentid=" & FType & " order by FNo"

        Return Pub.SelectItem(Headcol, SQL, FSelected, SelSetting)
    End Function
    ''' <summary>
    ''' Runs the same query as the previous overload, but FSelected is required and comes second, so
    ''' it can be passed without SelSetting. SelItemTreeViewList calls this form for template -105.
    ''' </summary>
    Public Shared Function SelectItem(ByVal FType As Long, ByRef FSelected As Integer, Optional ByVal SelSetting As String = "") As DataRow
        Dim Pub As ClsPub = New ClsPub
        Dim Headcol As Collection = New Collection
        Headcol.Add(PackageHeadText("FNo", "编号", True, 1, True))
        Headcol.Add(PackageHeadText("FName", "名称", True, 1, True))
        Dim SQL As String = "select * from bssubmessage where fparentid=" & FType & " order by FNo"

        Return Pub.SelectItem(Headcol, SQL, FSelected, SelSetting)
    End Function
    '获取指定字段的名称
    Public Shared Function SelectItemReturnName(ByVal FType As Long, ByVal FField As String, Optional ByVal SelSetting As String = "") As String
        Dim Pub As ClsPub = New ClsPub
        Dim Headcol As Collection = New Collection
        Headcol.Add(PackageHeadText("FNo", "编号", True, 1, True))
        Headcol.Add(PackageHeadText("FName", "名称", True, 1, True))
        ' Unlike the SelectItem overloads for FType, this one filters bssubmessage on ftype rather
        ' than fparentid.
        Dim SQL As String = "select * from bssubmessage where ftype=" & FType & " order by FNo"
        Dim Row As DataRow
        ' FSelected starts at 0 here, and its returned value is ignored because only the row
        ' matters.
        Dim FSelected As Integer
        Row = Pub.SelectItem(Headcol, SQL, FSelected, SelSetting)
        If Not Row Is Nothing Then
            ' There is no try block, so an unknown column name or a DBNull value in the row raises
            ' an exception to the caller.
            Return CStr(Row(FField))
        End If
        ' A cancelled selection and an empty name both give an empty string.
        Return ""
    End Function

#Region "选择应用分组"
    '新工具
    Public Shared Function SelectTGroup(ByVal FType As Long, Optional ByVal SelSetting As String = "") As DataRow
        Dim Pub As ClsPub = New ClsPub
        Dim Headcol As Collection = New Collection
        Headcol.Add(PackageHeadText("FNo", "编号", True, 1, True))
        Headcol.Add(PackageHeadText("FName", "名称", True, 1, True))
        ' Lists tgroup rows of the given ftype. FSelected is passed as 0, not the default of 1
        ' used by the SelectItem overloads.
        Dim SQL As String = "select * from tgroup where ftype=" & FType & " order by FNo"
        Dim FSelected As Integer
        Return Pub.SelectItem(Headcol, SQL, FSelected, SelSetting)
    End Function

    '获取指定字段的名称
    Public Shared Function SelectTGroupName(ByVal FType As Long, ByVal FFiled As String, Optional ByVal SelSetting As String = "") As String
        Dim Pub As ClsPub = New ClsPub
        Dim Headcol As Collection = New Collection
        Headcol.Add(PackageHeadText("FNo", "编号", True, 1, True))
        Headcol.Add(PackageHeadText("FName", "名称", True, 1, True))
        Dim SQL As String = "select * from tgroup where ftype=" & FType & " order by FNo"
        Dim Row As DataRow
        Dim FSelected As Integer
        ' This has the same flow as SelectItemReturnName: the chosen row's FFiled column is
        ' returned as text, or an empty string if nothing is chosen.
        Row = Pub.SelectItem(Headcol, SQL, FSelected, SelSetting)
        If Not Row Is Nothing Then
            Return CStr(Row(FFiled))
        End If
        Return ""
    End Function

#End Region

    ''' <summary>
    ''' 通过模板编号选择
    ''' </summary>
    ''' <param name="FKey"></param>
    Public Shared Function SelectItem(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "") As DataRow
        ' An empty key leaves the function without a Return, so the caller receives Nothing and no
        ' list is shown.
        If FKey = "" Then
            Exit Function
        Else
            Dim Pub As ClsPub = New ClsPub
            Return Pub.SelectItem(FKey, Filter, SelSetting)
        End If
    End Function

    Public Shared Function SelectItemNoForm(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "", Optional ByVal SelParentID As Integer = 0) As DataRow
        If FKey = "" Then
            Exit Function
        Else
            Dim Pub As ClsPub = New ClsPub
            ' Same guard as above, but it calls the ClsPub variant that selects without showing a
            ' form and also forwards SelParentID.
            Return Pub.SelectItemNotShowForm(FKey, Filter, SelSetting, SelParentID)
        End If
    End Function


    Public Shared Function SelectItemReturnName(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "") As String
        ' Unlike the two methods above, this one has no empty-key guard; the key goes straight to
        ' ClsPub.
        Dim Pub As ClsPub = New ClsPub
        Return Pub.SelectItemReturnName(FKey, Filter, SelSetting)
    End Function

    Public Shared Function SelectBill(ByVal FKey As String, Optional ByVal Ht As Hashtable = Nothing) As Collection
        Try
            Dim Pub As ClsPub = New ClsPub
            Return Pub.SelectBill(FKey, Ht)
        Catch ex As Exception
            ' The full exception text is shown, and Nothing tells the caller no bill collection
            ' was produced.
            ShowMsgBox(ex.ToString)
            Return Nothing
        End Try
    End Function
    '节点选择调用
    Public Shared Function SelItemTreeViewList(ByVal Ht As Hashtable, ByRef Selected As Integer, Optional ByVal FIniFileName As String = "") As DataRow
        Try
            Dim Pub As ClsPub = New ClsPub
            ' Ht is a reference type, so writing FSettingName changes the caller's table. An
            ' existing FSettingName entry is overwritten, even with an empty string.
            If Ht Is Nothing Then Ht = New Hashtable
            Ht("FSettingName") = FIniFileName
            Return Pub.SelItemTreeViewList(Ht, Selected)
        Catch ex As Exception
            ' After the message box the function falls through and returns Nothing.
            ShowMsgBox(ex.ToString)
        End Try
    End Function
    '节点选择调用
    Public Shared Function SelItemTreeViewList(ByVal HeadCol As Collection, ByVal Ds As DataSet, ByRef Selected As Integer, Optional ByVal FIniFileName As String = "") As DataRow
        Try
            Dim Pub As ClsPub = New ClsPub
            Dim Ht As Hashtable = New Hashtable
            ' ClsPub.SelItemTreeViewList reads the data and headers under the keys "Ds" and
            ' "HeadCol".
            Ht("Ds") = Ds
            Ht("HeadCol") = HeadCol
            Ht("FSettingName") = FIniFileName
            Return Pub.SelItemTreeViewList(Ht, Selected)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Function

    Public Shared Function SelItemTreeViewList(ByVal FTempID As Integer, _
                                                ByVal FFilter As String, _
                                                ByRef Selected As Integer, _
                                                Optional ByVal FIniFileName As String = "", Optional ByVal SelParentID As Integer = 0) As DataRow
        Try
            Dim Pub As ClsPub = New ClsPub
            Dim Ht As Hashtable = New Hashtable
            Dim Filter As Collection = New Collection
            ' Template -105 is served from bssubmessage instead of a template. FFilter and
            ' FIniFileName are ignored, and SelParentID becomes the fparentid; for example,
            ' SelParentID 7 lists rows where fparentid=7.
            If FTempID = -105 Then
                Return SelectItem(CLng(SelParentID), Selected)
            End If
            ' The transaction and template datasets and the header columns all come from the same
            ' template ID.
            Ht("BsTransactionDs") = GetBsTransaction(FTempID)
            Ht("BsTemplateDs") = GetBsTemplate(FTempID)
            Ht("HeadCol") = PackageHeadTextEx(FTempID, 0, 0)
            Ht("FSettingName") = FIniFileName
            Ht("SelParentID") = SelParentID
            ' A non-empty FFilter becomes one "contains" condition on FNo. When FFilter is empty,
            ' the Filter key is left out entirely.
            If FFilter <> "" Then
                Filter.Add(PackageFilter("编号", "包含", FFilter, "FNo"))
                Ht("Filter") = Filter
            End If
            Return Pub.SelItemTreeViewList(Ht, Selected)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Function

    '节点选择调用
    Public Shared Function SelItemTreeViewList(ByVal HeadCol As Collection, ByVal BsTransactionDs As DataSet, ByVal BsTemplateDs As DataSet, ByVal FFilter As String, ByRef Selected As Integer, Optional ByVal FIniFileName As String = "") As DataRow
        Try
            Dim Pub As ClsPub = New ClsPub
            Dim Ht As Hashtable = New Hashtable
            Dim Filter As Collection = New Collection
            ' Same packing as the template-ID overload, except the caller supplies the datasets
            ' and headers and no SelParentID key is set.
            Ht("BsTransactionDs") = BsTransactionDs
            Ht("BsTemplateDs") = BsTemplateDs
            Ht("HeadCol") = HeadCol
            Ht("FSettingName") = FIniFileName
            If FFilter <> "" Then
                Filter.Add(PackageFilter("编号", "包含", FFilter, "FNo"))
                Ht("Filter") = Filter
            End If
            Return Pub.SelItemTreeViewList(Ht, Selected)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Function

    '拼音快速输入调用
    '参数除保存单据所需字段外。压缩在Ht中
    '1:FNo
    '2.FName
    '3.GetSelectSQLByTemplateIDEx 获取查询SQL
    Public Shared Function SelectItemByPinYin(ByVal Ht As Hashtable)
        Try
            ' The form is shown modelessly with Show and returned itself, typed as Object because
            ' the function has no As clause. The caller must read the selection from the form
            ' later.
            Dim ItemSel As ItemSelect = New ItemSelect
            ItemSel.m_Ht = Ht
            ItemSel.m_TopMost = True
            ' Without a "TempID" key, neither the headers nor the SQL are set here, and the form
            ' works only from m_Ht.
            If Ht.Contains("TempID") Then
                ItemSel.m_HeadCol = PackageHeadTextEx(Ht("TempID"))
                ItemSel.m_SQL = GetSelectSQLByTemplateIDEx(Ht("TempID"), 0, Ht)
            End If
            ItemSel.Show()
            Return ItemSel
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Function
    '综合拼音快速输入调用
    Public Shared Function SelectItemByPinYinEx(ByVal Ht As Hashtable, ByRef Selected As Integer, Optional ByVal FIniFileName As String = "") As DataRow
        Try
            Dim ItemSel As ItemSelect = New ItemSelect
            ItemSel.m_Ht = Ht
            ItemSel.m_TopMost = False
            If Ht.Contains("TempID") Then
                ItemSel.m_HeadCol = PackageHeadTextEx(Ht("TempID"))
                If Ht.Contains("FType") Then
                    ' FType -5 takes the SQL text from the BsSQL row whose fid equals TempID. If
                    ' that text is blank, it falls back to Ht("SQL"); for example, TempID 12 looks
                    ' up the FSQL of the BsSQL row with fid=12.
                    If Ht("FType") = -5 Then
                        Dim FSQl As String = "select * from BsSQL where fid=" & Ht("TempID")
                        FSQl = ExecReturnName(FSQl, "FSQL")
                        If FSQl.Trim <> "" Then
                            ItemSel.m_SQL = FSQl
                        Else
                            ItemSel.m_SQL = Ht("SQL")
                        End If
                    Else
                        ItemSel.m_SQL = GetSelectSQLByTemplateIDEx(Ht("TempID"), 0, Ht)
                    End If
                Else
                    ' With no FType key, the SQL is built from the template, as for any FType
                    ' other than -5.
                    ItemSel.m_SQL = GetSelectSQLByTemplateIDEx(Ht("TempID"), 0, Ht)
                End If

            End If
            ' The pinyin filter and the filter map name are copied only when present, so the form
            ' keeps its own defaults otherwise.
            If Ht.Contains("PingYinFilter") Then
                ItemSel.m_Filter = Ht("PingYinFilter")
            End If
            If Ht.Contains("FilterMapName") Then
                ItemSel.m_FilterMapName = Ht("FilterMapName")
            End If

            ' ShowDialog blocks until the form closes. The selection and row are read before
            ' Dispose releases the form.
            ItemSel.ShowDialog()
            Selected = ItemSel.m_Selected
            Dim SelRow As DataRow = ItemSel.m_SelDataRow
            ItemSel.Dispose()
            Return SelRow
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Function

End Class
