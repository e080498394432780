    Imports Pelbenor.PingTai.BaseFunction
    Imports Pelbenor.PingTai.PelbeNorDataView
''' <summary>
''' Builds SQL for picking records and opens selection dialogs that show the results. Each public
''' selector fills the `m_` fields of a `frmSelectItem` or `frmGroupSelectItem` before `ShowDialog`,
''' then reads the chosen row, collection or flag from the form after it closes. `GetSelectSQL` is
''' the shared query builder. It returns a base query ending in the compared column, plus either a
''' LIKE suffix (dialog) or an exact-match suffix (no dialog). `SelectItemNotShowForm` runs the
''' exact-match form directly, and `SelectItemReturnName` wraps the key-based `SelectItem`.
''' </summary>
Public Class ClsPub

    ''' <summary>
    ''' Resolves a key and filter value without any UI. `ShowForm` is `False`, so the query compares
    ''' with `= 'Filter'` rather than LIKE, and `SelSetting` is never passed on.
    ''' </summary>
    Public Function SelectItemNotShowForm(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "", Optional ByVal SelParentID As Integer = 0) As DataRow
        Dim SQL As String
        SQL = GetSelectSQL(FKey, Filter, False, SelParentID)
        Dim DS As DataSet
        DS = GetDataSet(SQL, "D")
        If DS Is Nothing Then Return Nothing
        ' Zero matches and more than one match both return `Nothing`, so a caller cannot tell an
        ' unknown code from an ambiguous one.
        If DS.Tables(0).Rows.Count = 0 Then
            Return Nothing
        ElseIf DS.Tables(0).Rows.Count > 1 Then
            Return Nothing
        Else
            Return DS.Tables(0).Rows(0)
        End If
    End Function
    '-------------------------------------------------------------------------------------
    '函数名称：       SelectItem
    '相关数据页面：   BsTemplate
    '输入参数：       FKey:         主键值
    '                 Filter:       过滤字段,缺省填充编号,也有可能是其他字段
    '                               传入： psData
    '返回值：         DataRow选择的记录,
    '创建于：         2002-9-22
    '说明：           其字段
    '                 FNO,FName,FOrderType
    '-------------------------------------------------------------------------------------
    Public Function SelectItem(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "") As DataRow
        Dim aFm As New frmSelectItem
        Dim Col As New Collection
        ' A key whose `Val` is nonzero and below 1000000 is treated as a template ID for the
        ' column headers. For example, "105" gives `PackageHeadTextEx(105, 0, 0)` and "-105" gives
        ' `PackageHeadTextEx(-105, 0, 0)`. A name such as "BsItem" has `Val` 0, so it gets only
        ' the fixed FNo and FName columns.
        If Val(FKey) <> 0 And Val(FKey) < 1000000 Then
            Col = PackageHeadTextEx(CInt(Val(FKey)), 0, 0)
        Else
            Col.Add(PackageHeadText("FNo", "编号", True, 1, True, Nothing, 4, 1, ""))
            Col.Add(PackageHeadText("FName", "名称", True, 1, True, Nothing, 4, 1, ""))
        End If
        aFm.m_FSettingName = SelSetting
        aFm.m_HeadCol = Col
        ' `ShowForm` `True` makes the filter a `'%Filter%'` LIKE match, so an empty filter becomes
        ' `like '%%'`.
        aFm.m_SQL = GetSelectSQL(FKey, Filter, True, 0)
        aFm.ShowDialog()
        ' Whatever the form left in `m_SelDataRow` is returned as is, which may be `Nothing`.
        Return aFm.m_SelDataRow
    End Function

    ''' <summary>
    ''' Shows the dialog for caller-built headers and SQL. `FSelected` is set to 1 when the form
    ''' reports `m_OK`, otherwise 0.
    ''' </summary>
    Public Function SelectItem(ByVal HeadCol As Collection, ByVal SQL As String, ByRef FSelected As Integer, _
                                Optional ByVal SelSetting As String = "") As DataRow
        Try
            Dim aFm As New frmSelectItem
            aFm.m_HeadCol = HeadCol
            aFm.m_SQL = SQL
            aFm.m_FSettingName = SelSetting
            aFm.ShowDialog()
            FSelected = CType(IIf(aFm.m_OK, 1, 0), Integer)
            SelectItem = aFm.m_SelDataRow
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Function
    ''' <summary>
    ''' Same flow as the SQL overload, except the rows come from a ready `DataSet` through `m_Ds`.
    ''' `FSelected` is optional here and defaults to 1.
    ''' </summary>
    Public Function SelectItem(ByVal HeadCol As Collection, ByVal Ds As DataSet, Optional ByVal SelSetting As String = "", Optional ByRef FSelected As Integer = 1) As DataRow
        Try
            Dim aFm As New frmSelectItem
            aFm.m_HeadCol = HeadCol
            aFm.m_Ds = Ds
            aFm.m_FSettingName = SelSetting
            aFm.ShowDialog()
            FSelected = CType(IIf(aFm.m_OK, 1, 0), Integer)
            SelectItem = aFm.m_SelDataRow
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Function
    '-------------------------------------------------------------------------------------
    '函数名称：       SelectBill
    '相关数据页面：   BsTemplate
    '输入参数：       FKey:         单据封面模版ID
    '返回值：         Collection 多个选择的记录
    '创建于：         2002-10-20
    '-------------------------------------------------------------------------------------
    Public Function SelectBill(ByVal FKey As String, Optional ByVal Ht As Hashtable = Nothing) As Collection
        ' Multi-select picker: it sets `m_ReturnType` to 1 and returns the form's `m_SelCol`
        ' instead of a single row.
        Try
            Dim aFm As New frmSelectItem
            Dim Filter As String
            ' Each `Ht` entry (`HeadCol`, `SQL`, `SelSetting`) overrides its default, and any
            ' missing one is derived from `FKey`.
            If Not Ht Is Nothing Then
                If Ht.Contains("HeadCol") Then
                    aFm.m_HeadCol = CType(Ht("HeadCol"), Collection)
                Else
                    ' `CType(FKey, Integer)` throws for a non-numeric key. The Catch below then
                    ' shows the message and the function returns `Nothing`.
                    aFm.m_HeadCol = PackageHeadTextEx(CType(FKey, Integer))
                End If
                If Ht.Contains("SQL") Then
                    aFm.m_SQL = CType(Ht("SQL"), String)
                Else
                    ' Looks up the `FHFilter` text stored in BsSelBills for this destination and
                    ' source type, and appends it verbatim after the template query. The stored
                    ' text must therefore continue that SQL. `Ht("FHDestType")` is concatenated
                    ' without quotes.
                    Filter = ExecReturnName("select * from BsSelBills where FHDestType=" & Ht("FHDestType") & " and FHSelected=1 and " & _
                     "FHSourType='" & Replace(FKey, "'", "''") & "'", "FHFilter")
                    aFm.m_SQL = GetSelectSQLByTemplateIDEx(CInt(Val(FKey)), 0, Nothing) & Filter
                End If

                If Ht.Contains("SelSetting") Then
                    aFm.m_FSettingName = CType(Ht("SelSetting"), String)
                Else
                    aFm.m_FSettingName = ""
                End If
            Else
                aFm.m_HeadCol = PackageHeadTextEx(CType(FKey, Integer))

                ' Without `Ht`, `FKey` serves as both the destination type and the source type in
                ' the BsSelBills lookup.
                Filter = ExecReturnName("select * from BsSelBills where FHDestType=" & FKey & " and FHSelected=1 and " & _
                 "FHSourType='" & Replace(FKey, "'", "''") & "'", "FHFilter")
                aFm.m_SQL = GetSelectSQLByTemplateIDEx(CInt(Val(FKey)), 0, Nothing) & Filter
                aFm.m_FSettingName = ""
            End If


            ' The form is switched to collection mode before it is shown, so the result is read
            ' from `m_SelCol`.
            aFm.m_ReturnType = 1
            aFm.ShowDialog()
            SelectBill = aFm.m_SelCol
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Function


    '-------------------------------------------------------------------------------------
    '函数名称：       SelectItemReturnName
    '相关数据页面：   BsTemplate
    '输入参数：       FKey:   主键值
    '返回值：         String  所选择记录的名称
    '创建于：         2002-9-18
    '说明：           默认返回FName,对于人员记录,返回的是FEMpNo
    '-------------------------------------------------------------------------------------
    Public Function SelectItemReturnName(ByVal FKey As String, _
                Optional ByVal Filter As String = "" _
                , Optional ByVal SelSetting As String = "") As String
        Dim Dr As DataRow
        ' Uses the dialog path, so `Filter` is matched with LIKE.
        Dr = SelectItem(FKey, Filter, SelSetting)
        ' No selection returns an empty string.
        If Dr Is Nothing Then
            Filter = ""
            Return ""
        End If
        Filter = CType(Dr("FName"), String)
        ' Only the exact key "BsEmp" returns `FEmpNo`; every other key returns the trimmed `FNo`.
        If FKey = "BsEmp" Then
            Return Trim(CType(Dr("FEmpNo"), String))
        Else
            Return Trim(CType(Dr("FNo"), String))
        End If
    End Function

    '-------------------------------------------------------------------------------------
    '函数名称：       GetSelectSQL
    '相关数据页面：   BsTemplate
    '输入参数：       FKey:   主键值
    '
    '创建于：         2002-9-18
    '-------------------------------------------------------------------------------------
    Public Function GetSelectSQL(ByVal FKey As String, _
                Optional ByVal Filter As String = "" _
                , Optional ByVal ShowForm As Boolean = True, Optional ByVal SelParentID As Integer = 0) As String

        Dim FSearchSQL As String
        ' Single quotes are doubled because `Filter` is embedded inside a quoted SQL literal.
        Filter = Replace(Filter, "'", "''")
        ' The suffix picks LIKE for the dialog or `=` for a direct lookup. Keys "-105" and "-115"
        ' sort by an unaliased `fno`, while the rest sort by `a.fno`.
        If FKey = "BSCustomer" Then
            If ShowForm Then
                FSearchSQL = " like '%" & Filter & "%' order by a.fno"
            Else
                FSearchSQL = " = '" & Filter & "' order by a.fno"
            End If
        ElseIf FKey = "-105" Or FKey = "-115" Then
            If ShowForm Then
                FSearchSQL = " like '%" & Filter & "%' order by fno"
            Else
                FSearchSQL = " = '" & Filter & "' order by fno"
            End If
        Else
            If ShowForm Then
                FSearchSQL = " like '%" & Filter & "%' order by a.fno"
            Else
                FSearchSQL = " = '" & Filter & "' order by a.fno"
            End If
        End If
        ' For "-105" and "-115" the function value is still empty here, so the result starts with
        ' a line break. For example, "-115" with `SelParentID` 3 and an empty filter on the dialog
        ' path gives `select * from tgroup where ftype=3 and fno  like '%%' order by fno`.
        If FKey = "-105" Then
            GetSelectSQL = GetSelectSQL & vbCrLf & "select * from bssubmessage where " & _
                    "fparentid=" & SelParentID & " and fno "
        ElseIf FKey = "-115" Then
            GetSelectSQL = GetSelectSQL & vbCrLf & "select * from tgroup where " & _
                    "ftype=" & SelParentID & " and fno "
        ElseIf Val(FKey) <> 0 Then
            GetSelectSQL = GetSelectSQLByTemplateIDEx(CInt(Val(FKey)), 0, Nothing)
            ' When bstemplate has an `FHUse_FDeleted` mapping for this type, rows whose `FDeleted`
            ' is -151 are excluded.
            If ExecReturnRowCount("select * from bstemplate where ftype=" & Val(FKey) & " and mapname='FHUse_FDeleted'") = 0 Then
                GetSelectSQL = GetSelectSQL & " and a.fno "
            Else
                GetSelectSQL = GetSelectSQL & " and a.FDeleted<>-151 and a.fno "
            End If
        Else
            ' Named keys map to fixed tables, each ending with the column the suffix compares.
            ' "BsEmp" is an alias of "BsEmployee", and "BsTemp" compares `FDescription` and adds
            ' an empty `FNo` column. A name not listed leaves only the suffix.
            Select Case FKey
                Case "BsEmployee", "BsEmp"
                    GetSelectSQL = "select * from BsEmployee where FNo "
                Case "STStoreQty"
                    GetSelectSQL = "select * from STStoreQty where FNo "
                Case "BSCustomer"
                    GetSelectSQL = "select a.*,isnull(b.fname,'') FCustName,isnull(b.fno,'') FCustNo from BSCustomer a left join BsEmployee b on a.fhempid=b.fid where a.FNo "
                Case "BsItem"
                    GetSelectSQL = "select *  from BsItem where FNo "
                Case "BsDept"
                    GetSelectSQL = "select *  from BsDept where FNo "
                Case "BsStore"
                    GetSelectSQL = "select *  from BsStore where FNo "
                Case "BSSupplier"
                    GetSelectSQL = "select * from BSSupplier where FNo "
                Case "BsTemp"
                    GetSelectSQL = "select *,'' FNo from bstransaction where FDescription "
            End Select

        End If
        GetSelectSQL = GetSelectSQL & FSearchSQL
    End Function


    '-------------------------------------------------------------------------------------
    '函数名称：       SelItemTreeViewList
    '相关数据页面：   BsTemplate
    '输入参数：       Ht      
    '                 Order  Collection类型, 允许包括多个Hashtable, 每个Hash中包括一个
    'Hash("HeadText")="编号", Hash("MapName")="FNo" 这样的, 是树的第一层节点的建立顺序
    '返回值：         树左边显示各种至，右边按类型显示，按data.templateid.field.showcol,返回，选择的第一
    '                  条记录，若无记录，则返回Nothing
    '                 Filter  Collection类型, 参数类似于order, 表示要按照那些条件过滤，如
    '                 仓库类型：2 的， htFilter("FHDepID")="2"
    '                  Col.add(htFilter)
    '      
    '说明：           固定条件GuDingFilterCol里包括固定的过滤条件,在树的任一层上点击，显
    '                 示出的记录,仍只会满足该条件中的记录，如仓库类型：2 的节点下，将只能
    '                 单击选择仓库类别为2的项目
    '                 如果是树的第一层，则相应的过滤条件仍使用固定过滤值
    '-------------------------------------------------------------------------------------
    Public Function SelItemTreeViewList(ByVal Ht As Hashtable, ByRef Selected As Integer) As DataRow
        ' Opens the tree-plus-list picker. `Ht` carries every setting, and `Selected` receives the
        ' form's `m_Selected`. `Ht` is a reference, so the entries this method adds or removes
        ' (`Order`, `Filter`) are visible to the caller afterwards.
        Try
            Dim Fm As New frmGroupSelectItem
            Dim Col As New Collection
            Dim H As Hashtable
            ' A `Nothing` settings table returns `Nothing` without showing anything.
            If Ht Is Nothing Then Return Nothing
            Fm.m_HeadCol = CType(Ht("HeadCol"), Collection)
            If Ht.Contains("Ds") Then
                Fm.m_Ds = CType(Ht("Ds"), DataSet)
            End If
            If Ht.Contains("BsTemplateDs") Then
                Fm.m_BsTemplateDs = CType(Ht("BsTemplateDs"), DataSet)
                ' When the template data has an `FNo` entry, a one-level `Order` on `FNo` is
                ' supplied, unless the caller already gave an `Order`.
                If GetCtlIndex(Ht("BsTemplateDs"), "FNo") <> -1 Then
                    H = New Hashtable
                    H("HeadText") = "编号"
                    H("MapName") = "FNo"
                    H("ColType") = 1
                    H("SelFieldName") = ""
                    Col.Add(H)
                    If Not Ht.Contains("Order") Then
                        Ht("Order") = Col
                    End If
                End If
            End If
            If Ht.Contains("BsTransactionDs") Then
                Fm.m_BsTransactionDs = CType(Ht("BsTransactionDs"), DataSet)
            End If

            ' With both `Filter` and `BsTransactionDs` present, the rows are loaded now from the
            ' template in the first transaction row's `FID`. This replaces any `Ds` set above. An
            ' empty transaction table throws here, which the Catch turns into a message box and a
            ' `Nothing` result.
            If Ht.Contains("Filter") And Ht.Contains("BsTransactionDs") Then
                Fm.m_Ds = GetDataSet(GetSelectSQLByTemplateIDEx(CInt(Fm.m_BsTransactionDs.Tables(0).Rows(0).Item("FID")), 0, Ht), "DefaultTable")
            End If


            If Ht.Contains("GuDingFilterCol") Then
                Fm.m_FilterCol = CType(Ht("GuDingFilterCol"), Collection)
            End If
            ' Root caption precedence: explicit `RootTreeText` first, then the transaction row's
            ' `FTreeText`.
            If Ht.Contains("RootTreeText") Then
                Fm.m_RootTreeText = CType(Ht("RootTreeText"), String)
            ElseIf Ht.Contains("BsTransactionDs") Then
                Fm.m_RootTreeText = CType(Fm.m_BsTransactionDs.Tables(0).Rows(0).Item("FTreeText"), String)
            End If
            If Ht.Contains("SQL") Then
                Fm.m_SQL = CType(Ht("SQL"), String)
            End If
            If Ht.Contains("FSettingName") Then
                Fm.m_FSettingName = CType(Ht("FSettingName"), String)
            End If
            ' SQL is only built when the caller supplied none. `FID` -115 lists tgroup rows of
            ' type `SelParentID`.
            If Fm.m_SQL = "" And Ht.Contains("BsTransactionDs") Then
                If Fm.m_BsTransactionDs.Tables(0).Rows(0).Item("FID") = -115 Then
                    Fm.m_SQL = "select * from tgroup  a where a.FType=" & Ht("SelParentID")
                Else
                    ' `Order` is removed before the template query is built. `GuDingFilterCol` is
                    ' copied into `Filter` so the fixed conditions always restrict the list.
                    Ht.Remove("Order")
                    If Ht.Contains("GuDingFilterCol") Then
                        Ht("Filter") = Ht("GuDingFilterCol")
                        Fm.m_SQL = GetSelectSQLByTemplateIDEx(CInt(Fm.m_BsTransactionDs.Tables(0).Rows(0).Item("FID")), 0, Ht)
                    Else
                        Fm.m_SQL = GetSelectSQLByTemplateIDEx(CInt(Fm.m_BsTransactionDs.Tables(0).Rows(0).Item("FID")), 0, Ht)
                    End If

                End If
            End If

            If Ht.Contains("BsTransactionDs") Then
                ' Transaction type -1 with an `FHUse_FDeleted` column in the template data
                ' excludes `FDeleted` -151 rows, the same rule `GetSelectSQL` applies.
                If Fm.m_BsTransactionDs.Tables(0).Rows(0).Item("FType") = -1 Then
                    If GetCtlIndex(Fm.m_BsTemplateDs, "FHUse_FDeleted") >= 0 Then
                        Fm.m_SQL = Fm.m_SQL & " and a.FDeleted<>-151 "
                    End If
                End If
            End If

            ' The list query is captured after the deleted-row condition, so the tree data carries
            ' it too.
            Fm.m_SQLTreeData = Fm.m_SQL

            If Ht.Contains("SQLTree") Then
                Fm.m_SQLTree = CType(Ht("SQLTree"), String)
            End If
            ' Default tree SQL reads tgroup rows by type. For -115 the type is `SelParentID`,
            ' which is also handed to the form; otherwise it is the transaction row's
            ' `FGroupType`.
            If Fm.m_SQLTree = "" And Ht.Contains("BsTransactionDs") Then
                If Fm.m_BsTransactionDs.Tables(0).Rows(0).Item("FID") = -115 Then
                    Fm.m_SQLTree = "select * from tgroup a where a.FType=" & Ht("SelParentID")
                    Fm.m_SelParentID = CType(Ht("SelParentID"), Integer)
                Else
                    Fm.m_SQLTree = "select * from tgroup a where a.FType=" & Fm.m_BsTransactionDs.Tables(0).Rows(0).Item("FGroupType")
                End If
            End If


            Fm.ShowDialog()
            ' Results are read only after the modal dialog closes.
            Selected = Fm.m_Selected
            SelItemTreeViewList = Fm.m_SelDataRow
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function


End Class
