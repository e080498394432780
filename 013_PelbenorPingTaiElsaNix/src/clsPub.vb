' ClsPub drives the shared pick-list dialogs frmSelectItem and frmGroupSelectItem. Each selection
' method fills the dialog's fields (column headers in m_HeadCol, a query in m_SQL or a ready
' DataSet in m_Ds, and a settings name), shows it modally, then reads back the chosen row or rows.
' GetSelectSQL builds the query for a key: fixed queries for "-105" and "-115", and otherwise the
' template query with branch and deleted-row conditions, ending in a condition on fno. The class
' keeps no fields of its own; it reads globals such as g_UseBranchManageDt, g_BranchID and
' g_BranchAccount, and caches one tree dialog in g_SelectedBsItem.
Option Explicit On 

Imports System.Data.SqlClient
Imports Pelbenor.PingTai.BaseFunction

Friend Class ClsPub


#Region "选择开单项目"
    ''' <summary>
    ''' 如果筛选结果只有一笔，则不显示窗体返回该记录
    ''' 注意：筛选的是记录的编号
    ''' FKey：业务模板编号，Filter:筛选条件
    ''' </summary> 
    Public Function SelectItemNotShowForm(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "", Optional ByVal SelParentID As Integer = 0) As DataRow
        Dim SelectSQL As String
        Dim Ds As DataSet
        ' Passing False for ShowForm makes the fno match exact rather than "like". For example,
        ' FKey "-105", Filter "A01" and SelParentID 3 give "select * from bssubmessage where
        ' fparentid=3 and fno  = 'A01' order by fno".
        SelectSQL = GetSelectSQL(FKey, Filter, False, SelParentID)
        Ds = GetDataSet(SelectSQL, "D")
        ' The first two branches are empty, so no data set, zero rows or more than one row all
        ' fall through and return Nothing. Only a single match yields a row.
        If Ds Is Nothing Then
        ElseIf Ds.Tables(0).Rows.Count = 0 Then
        ElseIf Ds.Tables(0).Rows.Count = 1 Then
            Return Ds.Tables(0).Rows(0)
        End If
    End Function

    Public Function SelectItem(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "") As DataRow
        Dim Col As New Collection, frmSel As New frmSelectItem
        ' Val("-105") is -105, so negative keys also take the template-header path. Text keys such
        ' as "BsEmp" have Val 0 and get the two default FNo/FName columns.
        If Val((FKey)) <> 0 And Val((FKey)) < 1000000 Then
            Col = PackageHeadTextEx(Val((FKey)), 0, 0)
        Else
            Col.Add(PackageHeadText("FNo", "编号", True, 1, True, Nothing, 4, 1, ""))
            Col.Add(PackageHeadText("FName", "名称", True, 1, True, Nothing, 4, 1, ""))
        End If
        
        frmSel.m_FSettingName = SelSetting '设置名称
        frmSel.m_HeadCol = Col
        ' Passing True for ShowForm gives like '%Filter%'. An empty Filter therefore becomes like
        ' '%%', which puts no limit on the fno text.
        frmSel.m_SQL = GetSelectSQL(FKey, Filter, True, 0)
        frmSel.ShowDialog()
        Return frmSel.m_SelDataRow
    End Function

    ''' <summary>
    ''' Same dialog, but the caller supplies the headers and SQL. FSelected is set to 1 when the
    ''' dialog reports m_OK and 0 otherwise. If an exception occurs, the message is shown and the
    ''' result is Nothing.
    ''' </summary>
    Public Function SelectItem(ByVal HeadCol As Collection, ByVal SQL As String, ByRef FSelected As Integer, Optional ByVal SelSetting As String = "") As DataRow
        Try
            Dim frmSel As New frmSelectItem
            frmSel.m_HeadCol = HeadCol : frmSel.m_SQL = SQL
            frmSel.m_FSettingName = SelSetting '设置名称
            frmSel.ShowDialog() : FSelected = IIf(frmSel.m_OK, 1, 0)
            SelectItem = frmSel.m_SelDataRow
        Catch Err As Exception : ShowMsgBox(Err.ToString, MsgBoxStyle.OkOnly) : End Try
    End Function

    ''' <summary>
    ''' Same as the SQL overload, except that the dialog lists rows from a DataSet the caller has
    ''' already loaded.
    ''' </summary>
    Public Function SelectItem(ByVal HeadCol As Collection, ByVal Ds As DataSet, Optional ByVal SelSetting As String = "", Optional ByRef FSelected As Integer = 1) As DataRow
        Try
            Dim frmSel As New frmSelectItem
            frmSel.m_HeadCol = HeadCol : frmSel.m_Ds = Ds
            frmSel.m_FSettingName = SelSetting '设置名称
            frmSel.ShowDialog() : FSelected = IIf(frmSel.m_OK, 1, 0)
            SelectItem = frmSel.m_SelDataRow
        Catch Err As Exception : ShowMsgBox(Err.ToString, MsgBoxStyle.OkOnly) : End Try
    End Function

    ''' <summary>
    ''' Multi-select variant that returns the dialog's m_SelDataCol collection. Ht can supply
    ''' "HeadCol", "SQL", "SelSetting" and "FHDestType"; any key it lacks falls back to a template
    ''' default.
    ''' </summary>
    Public Function SelectBill(ByVal FKey As String, Optional ByVal Ht As Hashtable = Nothing) As Collection
        Try
            Dim frmSel As New frmSelectItem, Filter As String
            If Not Ht Is Nothing Then
                If Ht.Contains("HeadCol") Then
                    frmSel.m_HeadCol = Ht("HeadCol")
                Else
                    frmSel.m_HeadCol = PackageHeadTextEx(FKey)
                End If
                If Ht.Contains("SQL") Then
                    frmSel.m_SQL = Ht("SQL")
                Else
                    ' The FHFilter text stored in BsSelBills for this destination and source pair
                    ' is appended as-is after the template query. FHDestType is concatenated
                    ' without quotes, so it is used as a number.
                    Filter = ExecReturnName("select * from BsSelBills where FHDestType=" & Ht("FHDestType") & " and FHSelected=1 and FHSourType='" & Replace(FKey, "'", "''") & "'", "FHFilter")
                    frmSel.m_SQL = GetSelectSQLByTemplateIDEx(Val(FKey), 0, Nothing) & Filter
                End If
                If Ht.Contains("SelSetting") Then '设置名称
                    frmSel.m_FSettingName = Ht("SelSetting")
                Else
                    frmSel.m_FSettingName = "" '设置名称
                End If
            Else
                frmSel.m_HeadCol = PackageHeadTextEx(FKey)
                ' Without Ht, FKey serves as both the destination type and the source type in the
                ' BsSelBills lookup.
                Filter = ExecReturnName("select * from BsSelBills where FHDestType=" & FKey & " and FHSelected=1 and FHSourType='" & Replace(FKey, "'", "''") & "'", "FHFilter")
                frmSel.m_SQL = GetSelectSQLByTemplateIDEx(Val(FKey), 0, Nothing) & Filter
                frmSel.m_FSettingName = "" '设置名称
            End If
            frmSel.m_MutiSelect = 1
            ' Unlike the single-row overloads, this one disposes the dialog right after reading
            ' the selected collection.
            frmSel.ShowDialog() : SelectBill = frmSel.m_SelDataCol : frmSel.Dispose()
        Catch Err As Exception : ShowMsgBox(Err.ToString, MsgBoxStyle.OkOnly) : End Try
    End Function
#End Region


    Public Function SelectItemReturnName(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "") As String
        Dim dr As DataRow
        dr = SelectItem(FKey, Filter, SelSetting)
        If dr Is Nothing Then Filter = "" : Return ""
        Filter = dr("FName")
        ' Employees are identified by FEmpNo; every other key returns the trimmed FNo. A cancelled
        ' or empty choice returns "".
        If FKey = "BsEmp" Then
            Return Trim(dr("FEmpNo"))
        Else
            Return Trim(dr("FNo"))
        End If
    End Function

#Region " 获取基本信息选择Sql语句"
    ''' <summary>
    ''' 获取基本信息选择语句
    ''' </summary>
    ''' <param name="FKey">基本信息类别或业务类型编号</param>
    ''' <param name="Filter">条件</param>
    Public Function GetSelectSQL(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal ShowForm As Boolean = True, Optional ByVal SelParentID As Integer = 0) As String
        Dim SQL As String, FileterSql As String = ""
        ' The "-105" and "-115" queries select from one table without an alias, so they order by
        ' bare fno. Template queries alias the main table as a.
        If (FKey = "-105" Or FKey = "-115") Then
            If ShowForm Then
                SQL = " like '%" & Replace(Filter, "'", "''") & "%' order by fno"
            Else
                SQL = " = '" & Replace(Filter, "'", "''") & "' order by fno"
            End If
        Else
            If ShowForm Then
                SQL = " like '%" & Replace(Filter, "'", "''") & "%' order by a.fno"
            Else
                SQL = " = '" & Replace(Filter, "'", "''") & "' order by a.fno"
            End If
        End If
        If (FKey = "-105") Then
            ' FileterSql starts empty, so &= here only adds a leading newline before the fixed
            ' query.
            FileterSql &= vbNewLine & "select * from bssubmessage where fparentid=" & SelParentID & " and fno "
        ElseIf (FKey = "-115") Then
            FileterSql &= vbNewLine & "select * from tgroup where ftype=" & SelParentID & " and fno "
        ElseIf Val((FKey)) <> 0 Then
            FileterSql = GetSelectSQLByTemplateIDEx(Val((FKey)), 0, Nothing)
            ' The branch mode comes from the g_UseBranchManageDt row whose FBillID equals FKey,
            ' read from column FHRealValue. Mode 2 adds no branch condition. Mode 3 always limits
            ' rows to child branches of g_BranchID or branch 0. Any other mode limits them only
            ' when g_BranchAccount is set and g_BranchID is nonzero.
            Select Case CInt(GetDsRowIndexValue(g_UseBranchManageDt, "FBillID", FKey, "FHRealValue"))
                Case 2
                Case 3
                    FileterSql &= " and (a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & ") or a.FHBranchID=0)"
                Case Else
                    If g_BranchAccount And g_BranchID <> 0 Then
                        FileterSql &= " and (a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & ") or a.FHBranchID=0)"
                    End If
            End Select

            ' If the template for this type maps no field to FHUse_FDeleted, there is no
            ' deleted-row condition; otherwise rows with FDeleted -151 are excluded. Both branches
            ' end with "and a.fno " so the match fragment can follow. For example, template query
            ' T, mode 2, a deleted field and Filter "X" shown in a form give T & " and
            ' a.FDeleted<>-151 and a.fno  like '%X%' order by a.fno".
            If ExecReturnRowCount("select * from bstemplate where ftype=" & Val(FKey) & " and mapname='FHUse_FDeleted'") = 0 Then
                FileterSql &= " and a.fno "
            Else
                FileterSql &= " and a.FDeleted<>-151 and a.fno "
            End If

        End If

        FileterSql &= SQL
        Return FileterSql
    End Function
#End Region

#Region " 树行表格列表"
    Public Function SelItemTreeViewList(ByVal Ht As Hashtable, ByRef Selected As Integer) As DataRow
        Dim OK As Boolean, frmSel As frmGroupSelectItem, Col As New Collection
        Try
            ' -1 marks the UseSelectedBsItem setting as not yet read. It is loaded once and stored
            ' as 1 or 0.
            If g_UseSelectedBsItem = -1 Then
                If Val(GetSysItem("UseSelectedBsItem", 0)) = 1 Then g_UseSelectedBsItem = 1 Else g_UseSelectedBsItem = 0
            End If
            If Ht Is Nothing Then SelItemTreeViewList = Nothing : Exit Function
            If Ht.Contains("BsTransactionDs") Then
                ' For transaction FID 11 with the setting on, the dialog is cached. The first call
                ' creates it and configures it below. Later calls reshow the cached form without
                ' reconfiguring it, so it keeps its earlier query and state and ignores the new
                ' Ht.
                If (CType(Ht("BsTransactionDs"), DataSet).Tables(0).Rows(0)("FID") = 11 And g_UseSelectedBsItem = 1) Then
                    If g_SelectedBsItem Is Nothing Then
                        frmSel = New frmGroupSelectItem : g_SelectedBsItem = frmSel
                    Else
                        g_SelectedBsItem.ShowDialog()
                        Selected = g_SelectedBsItem.m_Selected
                        SelItemTreeViewList = CType(g_SelectedBsItem.m_SelDataRow, DataRow) : Exit Function
                    End If
                Else
                    frmSel = New frmGroupSelectItem
                End If
            Else
                frmSel = New frmGroupSelectItem
            End If

            If Ht Is Nothing Then SelItemTreeViewList = Nothing : Exit Function
            frmSel.m_HeadCol = Ht("HeadCol")
            If Ht.Contains("Ds") Then frmSel.m_Ds = Ht("Ds")
            If Ht.Contains("BsTemplateDs") Then
                frmSel.m_BsTemplateDs = Ht("BsTemplateDs")
                ' When the template has an FNo control, a default order column on FNo is put in
                ' Ht("Order") unless the caller supplied one. This changes the caller's Hashtable.
                If GetCtlIndex(Ht("BsTemplateDs"), "FNo") <> -1 Then
                    Dim DrEx As New Hashtable
                    DrEx("HeadText") = "编号" : DrEx("MapName") = "FNo" : DrEx("ColType") = 1 : DrEx("SelFieldName") = "" : Col.Add(DrEx)
                    If Not Ht.Contains("Order") Then Ht("Order") = Col
                End If
            End If
            If Ht.Contains("BsTransactionDs") Then frmSel.m_BsTransactionDs = Ht("BsTransactionDs")
            If Ht.Contains("Filter") And Ht.Contains("BsTransactionDs") Then
                ' When Ht carries "Filter", the list data is loaded immediately from the template
                ' query built with Ht.
                frmSel.m_Ds = GetDataSet(GetSelectSQLByTemplateIDEx(frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FID"), 0, Ht), "DefaultTable")
            End If
            If Ht.Contains("GuDingFilterCol") Then frmSel.m_FilterCol = Ht("GuDingFilterCol")
            If Ht.Contains("RootTreeText") Then '项目名称
                frmSel.m_RootTreeText = Ht("RootTreeText")
            ElseIf Ht.Contains("BsTransactionDs") Then
                frmSel.m_RootTreeText = frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FTreeText")
            End If
            If Ht.Contains("SQL") Then frmSel.m_SQL = Ht("SQL")
            If Ht.Contains("FSettingName") Then frmSel.m_FSettingName = Ht("FSettingName")
            ' A default query is built only if no SQL was given. "-115" lists tgroup rows of type
            ' SelParentID; other ids use the template query. "Order" is removed from Ht before
            ' that call.
            If frmSel.m_SQL = "" And Ht.Contains("BsTransactionDs") Then
                If frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FID") = -115 Then
                    frmSel.m_SQL = "select * from tgroup  a where a.FType=" & Ht("SelParentID")
                Else
                    Ht.Remove("Order")
                    If Ht.Contains("GuDingFilterCol") Then
                        ' The fixed filter collection replaces any caller "Filter" before the
                        ' template query is built.
                        Ht("Filter") = Ht("GuDingFilterCol")
                        frmSel.m_SQL = GetSelectSQLByTemplateIDEx(frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FID"), 0, Ht)
                    Else
                        frmSel.m_SQL = GetSelectSQLByTemplateIDEx(frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FID"), 0, Ht)
                    End If
                End If
            End If
            ' Rows whose transaction FType is -1 are non-group items. They drop deleted records
            ' only when the template has an FHUse_FDeleted control.
            If Ht.Contains("BsTransactionDs") AndAlso frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FType") = -1 AndAlso _
            GetCtlIndex(frmSel.m_BsTemplateDs, "FHUse_FDeleted") >= 0 Then   '非分组信息
                frmSel.m_SQL &= " and a.FDeleted<>-151 "
            End If
            If Ht.Contains("BsTransactionDs") And Ht.Contains("BsTemplateDs") Then
                ' This uses the same branch-mode rule as GetSelectSQL, but it applies only when
                ' the template has an FHBranch_FHBranchID control.
                If GetCtlIndex(Ht("BsTemplateDs"), "FHBranch_FHBranchID") <> -1 Then
                    Select Case CInt(GetDsRowIndexValue(g_UseBranchManageDt, "FBillID", _
                                    frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FID").ToString, "FHRealValue"))
                        Case 2
                        Case 3
                            OK = True
                        Case Else
                            If g_BranchAccount And g_BranchID <> 0 Then OK = True
                    End Select
                End If
            End If
            ' The branch condition also requires a nonzero g_BranchID, so mode 3 with branch 0
            ' adds nothing here.
            If OK = True And Ht.Contains("BsTransactionDs") And g_BranchID <> 0 Then
                frmSel.m_SQL &= " and (a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & ") or a.FHBranchID=0)"
            End If

            ' m_SQLTreeData keeps the finished list query with all its conditions. m_SQLTree is
            ' the separate group-tree query, taken from "SQLTree" or built from tgroup by
            ' SelParentID (for "-115") or by FGroupType.
            frmSel.m_SQLTreeData = frmSel.m_SQL
            If Ht.Contains("SQLTree") Then frmSel.m_SQLTree = Ht("SQLTree")
            If frmSel.m_SQLTree = "" And Ht.Contains("BsTransactionDs") Then
                If frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FID") = -115 Then
                    If OK = True And g_BranchID <> 0 Then
                        frmSel.m_SQLTree = "select * from tgroup a where a.FType=" & Ht("SelParentID") & " and (FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & ") or a.FHBranchID=0)"
                    Else
                        frmSel.m_SQLTree = "select * from tgroup a where a.FType=" & Ht("SelParentID")
                    End If
                    frmSel.m_SelParentID = Ht("SelParentID")
                Else
                    If OK = True And g_BranchID <> 0 Then
                        frmSel.m_SQLTree = "select * from tgroup a where a.FType=" & frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FGroupType") & " and (FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & ") or a.FHBranchID=0)"
                    Else
                        frmSel.m_SQLTree = "select * from tgroup a where a.FType=" & frmSel.m_BsTransactionDs.Tables(0).Rows(0)("FGroupType")
                    End If
                End If
            End If

            ' Selected and the returned row come from the dialog after it closes. If an exception
            ' occurs, the message is shown and the result is Nothing.
            frmSel.ShowDialog() : Selected = frmSel.m_Selected : SelItemTreeViewList = frmSel.m_SelDataRow
        Catch Err As Exception : ShowMsgBox(Err.ToString, MsgBoxStyle.OkOnly) : End Try
    End Function
#End Region


End Class
