' The list control's missing piece: its controls (toolbar TS and grid DG), the event object and
' Load wiring, Run, refresh, toolbar helpers, quick find and the filter profile helpers.
Partial Public Class DgViewCtl

    ''' <summary>The host form shows this text as its caption (title plus record count).</summary>
    Public Event AEVSetFormText(ByVal FText As String)

    Public Sub New()
        TS = New ToolStrip
        DG = New PelbeNorDataGridView
        TS.Name = "TS"
        TS.Dock = DockStyle.Top
        DG.Name = "DG"
        DG.Dock = DockStyle.Fill
        DG.ReadOnly = True
        DG.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Controls.Add(DG)
        Controls.Add(TS)
        m_Trans = New BaseDGViewEvent
        AddHandler Me.Load, AddressOf BaseQuery_Load
        ' The saved query runs once the module class named in the row has its events (after
        ' BaseQuery_Load), so that its AEvShowFilterEnd sees it.
        AddHandler Me.Load, Sub() ShowFilter(1)
    End Sub

    Private Sub TS_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles TS.ItemClicked
        TsItemClicked(sender, e)
    End Sub

    Private Sub DG_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles DG.DoubleClick
        Dim bCancel As Boolean
        m_Trans.DGDoubleClick(sender, e, bCancel)
        If bCancel Then Exit Sub
        If DG.CurrentCell Is Nothing Then Exit Sub
        Dim Item As ToolStripItem = TS.Items("Edit")
        If Item IsNot Nothing AndAlso Item.Visible AndAlso Item.Enabled Then TsItemClicked(TS, New ToolStripItemClickedEventArgs(Item))
    End Sub

    ' Under Mono a click on a row header selects the row without making it current (Windows does
    ' both), so 作废 and the other current-row commands took another row; the selection stays.
    Private Sub DG_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DG.MouseUp
        Dim Hit As DataGridView.HitTestInfo = DG.HitTest(e.X, e.Y)
        If Hit.Type <> DataGridViewHitTestType.RowHeader OrElse DG.CurrentRow Is Nothing OrElse DG.CurrentRow.Index = Hit.RowIndex Then Exit Sub
        Dim Sel() As DataGridViewRow = DG.SelectedRows.Cast(Of DataGridViewRow).ToArray
        DG.CurrentCell = DG.Rows(Hit.RowIndex).Cells(DG.CurrentCell.ColumnIndex)
        DG.ClearSelection()
        For Each Row As DataGridViewRow In Sel : Row.Selected = True : Next
    End Sub

    ''' <summary>
    ''' Builds the list from its template: rights codes, event object, toolbar (bsbutton rows with
    ''' FHInQuery=1, else the -110 set), columns, quick find, default filters; then shows the
    ''' saved query (ShowFilter(1)) when the control loads.
    ''' </summary>
    Public Sub Run()
        Try
            m_DeleteRight = m_TempID.ToString & "_004"
            m_CheckBillRight = m_TempID.ToString & "_005"
            m_UnCheckBillRight = m_TempID.ToString & "_006"
            m_CloseBillRight = m_TempID.ToString & "_007"
            m_UnCloseBillRight = m_TempID.ToString & "_008"
            m_ZuoFeiBillRight = m_TempID.ToString & "_009"
            m_UnZuoFeiBillRight = m_TempID.ToString & "_010"
            m_DaoChuRight = m_TempID.ToString & "_011"
            m_PrintRight = m_TempID.ToString & "_012"
            If m_Section = "" Then m_Section = "ColWidth"
            m_FHFilterDateForHeadText = -1
            If m_BsTransactionDs Is Nothing Then m_BsTransactionDs = GetBsTransaction(m_TempID)
            If m_BsTemplateDs Is Nothing Then m_BsTemplateDs = SetDataRight(GetBsTemplate(m_TempID))
            m_FType = m_BsTransactionDs.Tables(0).Rows(0)("FType")
            ' The tables Delete and the close/void commands work on (as TreeDgCtl takes them at load).
            m_TableName = m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable").ToString
            m_TableNameEntry = m_BsTransactionDs.Tables(0).Rows(0)("FEntryTable").ToString
            ' 1: the grid editor gets all rows of the query, not just the current record (as TreeDgCtl reads it).
            m_BaseEditEditAllData = Val(GetSysItem("BaseEditEditAllData", m_TempID))
            m_FHSQLInDb = ExecReturnRowCount("select * from BsSQL where fid=" & CStr(m_TempID) & " and FSQL<>''") > 0
            m_Trans.m_Bill = Me
            m_Trans.m_EventDt = GetEventDatable(m_TempID)

            TS.Items.Clear()
            ' The list's own toolbar rows (FHInQuery 1); m_BsButtonDs keeps the editor's (FHInQuery 2, Edit).
            Dim ToolDs As DataSet = GetDataSet("select * from bsbutton where FHInQuery=1 and fhtype=" & CStr(m_TempID) & " order by FHIndex,fid", "DefaultTable")
            m_BsButtonDt = ToolDs.Tables(0)
            If m_BsButtonDt.Rows.Count = 0 Then
                AddButton(g_ButtonDs_110)
            Else
                AddButton(ToolDs)
            End If
            Dim Lb As New ToolStripLabel
            Lb.Name = "QuitFindText"
            Lb.Enabled = False
            AddButton(Lb, "-1")
            Dim Item As New ToolStripTextBox
            Item.Name = "QuitFindItem"
            Item.Visible = False
            Item.AutoSize = False
            Item.Width = 150
            AddHandler Item.KeyDown, AddressOf QuitFindItem_KeyDown
            ' Under Mono the strip's layout (the box shown, or moved off the overflow) leaves the hosted
            ' TextBox 0-1 px wide, taking no click or typing: it gets the item's width after each.
            AddHandler TS.LayoutCompleted, Sub() Item.TextBox.Width = Item.Width
            AddButton(Item, "-1")

            m_FHHeadTextFromBaseItemTempID = FHHeadTextFromBaseItem(m_BsTemplateDs.Tables(0), m_FHHeadTextFromBaseItemMapName)
            If m_FHHeadTextFromBaseItemTempID <> 0 Then
                m_FHHeadTextFromBaseItemTemplateDs = SetDataRight(GetFHHeadTextFromBaseItem(m_TempID, m_FHHeadTextFromBaseItemTempID, m_FHHeadTextFromBaseItemMapName, 0))
            End If
            DG.m_HeadCol = PackageHeadTextEx(IIf(m_FHHeadTextFromBaseItemTemplateDs Is Nothing, m_BsTemplateDs, m_FHHeadTextFromBaseItemTemplateDs))
            DG.InitRun()
            DG.SetGDColIndex(Me.Name & m_TempID)
            DG.SetDGColVisible(Me.Name & m_TempID)
            DG.SetColWidth(Me.Name & m_TempID, "ColWidth")
            SetQuitFind()
            AddDataBaseButton()
            ' The list's own query (all records); filters and plug-ins append "and ..." to it. A
            ' report (-5) runs its stored query, as its filter does (DgViewCtl.vb).
            Dim SqlPar As New Hashtable
            SqlPar("BsTransactionDs") = m_BsTransactionDs
            SqlPar("BsTemplateDs") = m_BsTemplateDs
            SqlPar("FilterSQL") = m_FilterStringInside
            m_SQLOrg = If(m_FType = -5, GetSQL(SqlPar), GetSelectSQLByTemplateIDEx(m_TempID, 0, SqlPar))
            ' A caller asking for the data (ParCol FillData 1) starts from it; the module may narrow it at FormLoadEnd.
            If m_ParCol IsNot Nothing AndAlso Val(m_ParCol("FillData") & "") = 1 Then m_SQL = m_SQLOrg

            ' Default filters: template fields with a default value that take part in filtering.
            m_FilterColDefault = New Collection
            Dim Row As DataRow
            For Each Row In m_BsTemplateDs.Tables(0).Rows
                If Row.Table.Columns.Contains("FIsFilter") AndAlso Val(Row("FIsFilter").ToString) = 2 AndAlso Row("DValue").ToString <> "" Then
                    m_FilterColDefault.Add(PackageFilter(Row("HeadText").ToString, "=", Row("DValue").ToString, Row("MapName").ToString, Val(Row("ColType").ToString), Row("SelItemCls").ToString, Val(Row("SelParentID").ToString), Row("SelFieldName").ToString))
                End If
            Next
            SetFormHeadText(m_BsTransactionDs.Tables(0).Rows(0)("FFormName").ToString)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>Runs the current query again; before any query, the list's own (all records).</summary>
    Public Sub Reflash()
        Try
            If m_SQL Is Nothing OrElse m_SQL = "" Then m_SQL = m_SQLOrg
            If m_SQL Is Nothing OrElse m_SQL = "" Then Exit Sub
            m_Ds = GetDataSet(m_SQL, "DefaultTable")
            If m_FHHeadTextFromBaseItemTempID <> 0 Then m_Ds = FillDataSQLFHHeadTextFromBaseItem(m_Ds, m_FHHeadTextFromBaseItemMapName)
            FillDataToGrid(m_Ds)
            If m_Ds IsNot Nothing Then SetFormHeadText(m_BsTransactionDs.Tables(0).Rows(0)("FFormName") & "      共查到" & m_Ds.Tables(0).Rows.Count & "条记录")
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SetFormHeadText(ByVal FText As String)
        RaiseEvent AEVSetFormText(FText)
    End Sub

    Public Shadows Sub FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        m_Trans.Disposed(sender, e)
    End Sub

#Region "工具栏"
    Public Sub AddButton(ByVal FText As String, ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        AddButton(FText, FName, PelbeNorEnum.PelbeNorStripButton.ToolStripButton, InsertBefore, ImageKey, FVisible)
    End Sub

    Public Sub AddButton(ByVal FText As String, ByVal FName As String, ByVal FButtonType As PelbeNorEnum.PelbeNorStripButton, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Dim Tb As ToolStripItem
        Select Case FButtonType
            Case PelbeNorEnum.PelbeNorStripButton.ToolStripComboBox : Tb = New ToolStripComboBox
            Case PelbeNorEnum.PelbeNorStripButton.ToolStripSeparator : Tb = New ToolStripSeparator
            Case PelbeNorEnum.PelbeNorStripButton.ToolStripTextBox : Tb = New ToolStripTextBox
            Case PelbeNorEnum.PelbeNorStripButton.ToolStripLabel : Tb = New ToolStripLabel
            Case Else : Tb = New ToolStripButton
        End Select
        Tb.Name = FName
        Tb.Text = FText
        Tb.Visible = FVisible
        Tb.ImageKey = IIf(ImageKey <> "", ImageKey, "Default")
        AddButton(Tb, InsertBefore)
    End Sub

    ''' <summary>"" inserts before Exits (or appends), "-1" appends, a name inserts before it.</summary>
    Public Sub AddButton(ByVal Tb As ToolStripItem, Optional ByVal InsertBefore As String = "")
        Try
            Tb.TextImageRelation = TextImageRelation.ImageAboveText
            If InsertBefore = "" Then
                If TS.Items.IndexOfKey("Exits") = -1 Then
                    TS.Items.Add(Tb)
                Else
                    TS.Items.Insert(TS.Items.IndexOfKey("Exits"), Tb)
                End If
            ElseIf InsertBefore = "-1" Or TS.Items.IndexOfKey(InsertBefore) = -1 Then
                TS.Items.Add(Tb)
            Else
                TS.Items.Insert(TS.Items.IndexOfKey(InsertBefore), Tb)
            End If
            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>bsbutton rows: FHItemType 1 button, 2 separator, 3 text box, 4 combo.</summary>
    Public Sub AddButton(ByVal Ds As DataSet)
        If Ds Is Nothing OrElse Ds.Tables.Count = 0 Then Exit Sub
        Dim Row As DataRow
        For Each Row In Ds.Tables(0).Rows
            Dim Visible As Boolean = Val(Row("FHVisible").ToString) = 1
            Select Case Val(Row("FHItemType").ToString)
                Case 1 : AddButton(Row("FHName").ToString, Row("FHKey").ToString, PelbeNorEnum.PelbeNorStripButton.ToolStripButton, "", Row("FHImageKey").ToString, Visible)
                Case 2 : AddButton("", Row("FHName").ToString, PelbeNorEnum.PelbeNorStripButton.ToolStripSeparator, "", "", True)
                Case 3 : AddButton(Row("FHName").ToString, Row("FHKey").ToString, PelbeNorEnum.PelbeNorStripButton.ToolStripTextBox, "", Row("FHImageKey").ToString, Visible)
                Case 4 : AddButton(Row("FHName").ToString, Row("FHKey").ToString, PelbeNorEnum.PelbeNorStripButton.ToolStripComboBox, "", Row("FHImageKey").ToString, Visible)
            End Select
        Next
    End Sub

    ''' <summary>The toolbar item of that name (any case), or Nothing.</summary>
    Private Function FindButton(ByVal FName As String) As ToolStripItem
        For Each Item As ToolStripItem In TS.Items
            If Item.Name.ToLower = Trim(FName).ToLower Then Return Item
        Next
        Return Nothing
    End Function

    Public Sub SetButtonVisible(ByVal FName As String, ByVal FVisible As Boolean)
        Dim Item As ToolStripItem = FindButton(FName)
        If Item IsNot Nothing Then Item.Visible = FVisible
    End Sub

    Public Sub ReNameButton(ByVal FName As String, ByVal FText As String)
        Dim Item As ToolStripItem = FindButton(FName)
        If Item IsNot Nothing Then Item.Text = FText
    End Sub

    Public Function GetButtonText(ByVal FName As String) As String
        Dim Item As ToolStripItem = FindButton(FName)
        Return If(Item Is Nothing, "", Item.Text)
    End Function

    ''' <summary>Quick-find settings saved by the display settings dialog (042) for this list.</summary>
    Public Sub SetQuitFind()
        Try
            Dim IniFile As String = GetAppPath() & "\ColVisibleSetting.ini"
            Dim Key As String = Me.Name & m_TempID
            m_QuitFindMapName = ""
            m_QuitFindSelFieldName = ""
            SetButtonVisible("QuitFindItem", False)
            SetButtonVisible("QuitFindText", False)
            If GetIniFileInfo(IniFile, Key, "FullTextSearch") = "True" Then
                m_QuitFindLuoJi = "in"
                m_QuitFindMapName = "#FullTextSearch"
                SetButtonVisible("QuitFindItem", True)
                SetButtonVisible("QuitFindText", True)
                ReNameButton("QuitFindText", "全文检索")
            ElseIf GetIniFileInfo(IniFile, Key, "ShowQuitFind") = "True" Then
                m_QuitFindLuoJi = GetIniFileInfo(IniFile, Key, "ShowQuitFindLuoJi").Trim
                If GetDsRowIndexValue(g_FilterDS_LuoJi.Tables("-1000105"), "FName", m_QuitFindLuoJi, "FID").ToString = "-312" Then
                    m_QuitFindLuoJi = "in"
                Else
                    m_QuitFindLuoJi = "="
                End If
                Dim HeadText As String = GetIniFileInfo(IniFile, Key, "ShowQuitFindItem").Trim
                If HeadText <> "" Then
                    SetButtonVisible("QuitFindItem", True)
                    SetButtonVisible("QuitFindText", True)
                    ReNameButton("QuitFindText", HeadText)
                    Dim Row As DataRow
                    For Each Row In m_BsTemplateDs.Tables(0).Rows
                        If Row("HeadText").ToString = HeadText Then
                            m_QuitFindMapName = Row("MapName").ToString
                            m_QuitFindColType = Row("ColType").ToString
                            m_QuitFindSelFieldName = Row("SelFieldName").ToString
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub FormSetUp1(ByVal Key As String, ByVal HeadCol As Collection)
        ModPub.FormSetUp1(Key, HeadCol, m_TempID)
    End Sub
#End Region

#Region "过滤"
    ''' <summary>The filter fields: template rows marked FIsFilter of FHFilterTempID (or of the list).</summary>
    Public Sub GetFilterDs()
        Dim FilterTempID As Integer = m_TempID
        If m_BsTransactionDs IsNot Nothing AndAlso Val(m_BsTransactionDs.Tables(0).Rows(0)("FHFilterTempID").ToString) <> 0 Then
            FilterTempID = m_BsTransactionDs.Tables(0).Rows(0)("FHFilterTempID")
        End If
        m_BsFilterDs = GetDataSet("select a.*,a.HeadText FHeadText from bstemplate a where a.ftype=" & FilterTempID & " and a.FIsFilter<>0 order by a.fpage,a.FIndex,a.FID", "DefaultTable")
    End Sub

    ''' <summary>
    ''' The query of a report list (FType -5) or a list whose SQL is kept in BsSQL: the row with
    ''' an empty FFieldName holds the statement; each row naming a field holds that field's column
    ''' expression, whose filter conditions replace #FieldName# in the statement (or are appended),
    ''' and whose order is added after.
    ''' </summary>
    Public Function GetSQL(ByVal Ht As Hashtable) As String
        Dim Ds As DataSet = GetDataSet("select * from BsSQL where fid=" & CStr(m_TempID), "DefaultTable")
        Dim SQL As String = ""
        Dim Row As DataRow
        For Each Row In Ds.Tables(0).Rows
            If Row("FFieldName").ToString.Trim = "" Then SQL = Row("FSQL").ToString
        Next
        If SQL.Trim = "" Then SQL = GetSelectSQLByTemplateIDEx(m_TempID, 0, Nothing)
        For Each Row In Ds.Tables(0).Rows
            Dim Field As String = Row("FFieldName").ToString.Trim
            If Field = "" Then Continue For
            Dim Cond As String = GetFilterStrForRpt(Row("FSQL").ToString, Field, Ht)
            If SQL.IndexOf("#" & Field & "#", StringComparison.OrdinalIgnoreCase) <> -1 Then
                SQL = Replace(SQL, "#" & Field & "#", Cond, , , CompareMethod.Text)
            Else
                SQL = SQL & " " & Cond
            End If
        Next
        For Each Row In Ds.Tables(0).Rows
            Dim Field As String = Row("FFieldName").ToString.Trim
            If Field = "" Then Continue For
            Dim Ordered As String = GetOrderStrForRpt(SQL, Field, Ht)
            If Ordered <> "" Then SQL = Ordered
        Next
        Return SQL
    End Function

    ''' <summary>The user's saved filter lines (YQSFilterProfile), as PackageFilter items.</summary>
    Public Function PackageYQSFilterProfile(ByVal FType As Integer) As Collection
        Dim Ds As DataSet = GetDataSet("select * from YQSFilterProfile where FHUserID=" & g_UserFID & " and FHTempID=" & m_TempID & " and FHType=" & FType & " order by FID", "DefaultTable")
        Dim Col As New Collection
        Dim Row As DataRow
        For Each Row In Ds.Tables(0).Rows
            Col.Add(PackageFilter(Row("FHeadText").ToString, Row("FHRe").ToString, Row("FHValue").ToString, Row("FHMapName").ToString, Val(Row("FHColType").ToString), Row("FHSelItemCls").ToString, Val(Row("FHSelParentID").ToString), Row("FHSelFieldName").ToString, Row("FHLuoJi").ToString, Row("FHKuoHao").ToString, Row("FHFanKuoHao").ToString))
        Next
        Return Col
    End Function

    ''' <summary>The user's saved order (YQSFilterOrderProfile): Hashtables of MapName and FOrder.</summary>
    Public Function PackageYQSFilterOrderProfile() As Collection
        Dim Ds As DataSet = GetDataSet("select * from YQSFilterOrderProfile where FHUserID=" & g_UserFID & " and FHTempID=" & m_TempID & " order by FID", "DefaultTable")
        Dim Col As New Collection
        Dim Row As DataRow
        For Each Row In Ds.Tables(0).Rows
            Dim Ht As New Hashtable
            Dim C As DataColumn
            For Each C In Ds.Tables(0).Columns
                Ht(C.ColumnName.Substring(IIf(C.ColumnName.StartsWith("FH"), 2, 0))) = Row(C)
            Next
            Col.Add(Ht)
        Next
        Return Col
    End Function

    ''' <summary>1 when the report's column titles depend on the date filter (a head date field in the template).</summary>
    Public Sub CheckFHFilterDateForHeadText()
        m_FHFilterDateForHeadText = 0
        Dim Row As DataRow
        For Each Row In m_BsTemplateDs.Tables(0).Rows
            If Row("FHProperty").ToString.IndexOf("FilterDateForHeadText", StringComparison.OrdinalIgnoreCase) <> -1 Then
                m_FHFilterDateForHeadText = 1
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Column titles holding #BeginDate#/#EndDate# take the dates of the filter; False when a
    ''' needed date is missing.
    ''' </summary>
    Public Function ReSetDgColumnHeaderAfterFilter(ByVal FilterCol As Collection) As Boolean
        Dim Dates As New List(Of String)
        Dim i As Integer
        If FilterCol IsNot Nothing Then
            For i = 1 To FilterCol.Count
                If Val(FilterCol(i)("ColType").ToString) = PelbeNorEnum.ColumnType.DatePick Then Dates.Add(FilterCol(i)("FValue").ToString)
            Next
        End If
        Dim Col As DataGridViewColumn
        For Each Col In DG.Columns
            Dim Title As String = Col.HeaderText
            If Title.IndexOf("#BeginDate#") <> -1 Or Title.IndexOf("#EndDate#") <> -1 Then
                If Dates.Count = 0 Then
                    ShowMsgBox("请在过滤条件中输入日期", MsgBoxStyle.OkOnly)
                    Return False
                End If
                Col.HeaderText = Title.Replace("#BeginDate#", Dates(0)).Replace("#EndDate#", Dates(Dates.Count - 1))
            End If
        Next
        Return True
    End Function
#End Region

End Class
