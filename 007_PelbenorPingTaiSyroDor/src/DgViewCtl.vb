' A list control that shows query results in a grid, routes toolbar clicks to record actions,
' opens the matching editor for a row, runs filtered queries and colors rows. A toolbar click
' first passes an online-timeout check and a lookup of the button's before/after SQL. It then
' passes two cancellation points, the m_Trans hook and the AEVTsItemClicked event, before the
' Select dispatch runs. Query conditions flow from the filter dialog, a saved profile or FillData
' into a ParCol Hashtable, then into m_SQL, m_Ds and finally the grid's m_DataTable. m_TempID,
' m_BsTemplateDs, m_BsTransactionDs and m_Trans must be set before use, since load, click and
' filter code read them without null checks.
Imports System.Data
Imports System.Data.SqlClient
Imports CalsaVan.PingTai.SoftTools
Imports System.Runtime.InteropServices
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.PelbeNorDataView
Imports PelbeNor.PingTai.ListGrid
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.SelvaBex
Partial Public Class DgViewCtl
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Holds the most recent query result; the grid is bound to its first table.
    ''' </summary>
    Public m_Ds As DataSet
    Dim m_BsFilterDs As DataSet
    Dim m_TextTempDs As DataSet
    ''' <summary>
    ''' Selects both the query path and the editor kind. -5 builds SQL through GetSQL and enables
    ''' header resets and row colors. -2, -4 and -6 choose the editor in Edit. With -3 and -4,
    ''' header data is trimmed in partial view.
    ''' </summary>
    Public m_FType As Integer
    Dim m_Trans As BaseDGViewEvent

    ''' <summary>
    ''' Set from the filter dialog, or forced True by a continued query; with m_FType -3 or -4 it
    ''' makes ShowFilter pass the result through ClearHeadDate.
    ''' </summary>
    Public m_ShowpartData As Boolean
    Dim m_objFilter As Filter
    ''' <summary>
    ''' Zero makes the -2 editor load only the selected row; any other value hands it the whole
    ''' current m_SQL result on edit.
    ''' </summary>
    Public m_BaseEditEditAllData As Integer
    Public m_BsTransactionDs As DataSet   '事务表
    Public m_BsTemplateDs As DataSet    '模板项目表
    Public m_TempID As Integer
    Public m_RightListDs As DataSet    '权限表
    Public m_RightGrandDs As DataSet    '权限表
    Public m_RightDataRow As DataSet    '权限表

    ''' <summary>
    ''' Refilled on every toolbar click from the cached button table: the before SQL comes back as
    ''' the return value and the after SQL through the ByRef argument.
    ''' </summary>
    Friend m_SaveSqlBefore1 As String
    Friend m_SaveSqlAfter1 As String

    Public m_FID As Integer
    Public m_PrintRight As String
    Public m_CheckBillRight As String
    Public m_UnCheckBillRight As String
    Public m_CloseBillRight As String
    Public m_UnCloseBillRight As String
    Public m_ZuoFeiBillRight As String
    Public m_UnZuoFeiBillRight As String
    Public m_DaoChuRight As String

    Public m_Section As String  '注册表中的分节号
    Public m_ParCol As Hashtable
    Public m_SQL As String
    ''' <summary>
    ''' Passed to the -4 and -6 editors only when an existing record is edited.
    ''' </summary>
    Public m_SQLOrg As String

    Public m_FHHeadTextFromBaseItemTempID As Integer
    Public m_FHHeadTextFromBaseItemMapName As String
    Public m_FHHeadTextFromBaseItemTemplateDs As DataSet
    ''' <summary>
    ''' When True, ShowFilter builds SQL through GetSQL just as for m_FType -5, so branch and
    ''' default filters are skipped.
    ''' </summary>
    Private m_FHSQLInDb As Boolean
    Private m_BsButtonDt As DataTable
    Private m_BsButtonDs As DataSet
    Public m_BranchBill As Integer    '记录账务的记录，通过外面传值进来，而不是通过底层SQL值记录,1是没有分店，2是单店，3是多店
    ''' <summary>
    ''' A value of -1 makes ShowFilter call CheckFHFilterDateForHeadText before its test; a value of
    ''' 1 makes each filter run reset the grid's column headers from the chosen conditions.
    ''' </summary>
    Private m_FHFilterDateForHeadText As Integer
    Public Event AEVTsItemClicked As AEVTsItemClickedEventHandler
    ''' <summary>
    ''' Each item is appended to the filter collection on the template SQL path, so these conditions
    ''' apply even when the user picked none.
    ''' </summary>
    Private m_FilterColDefault As Collection
    ''' <summary>
    ''' Passed to the template SQL as FilterSQL; the branch rules in ShowFilter replace it rather
    ''' than append to it.
    ''' </summary>
    Public m_FilterStringInside As String
    Public WithEvents DG As PelbeNorDataGridView

    Public Sub TsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        Try
            ' Online timeout: with g_LeaveTime 30, a last activity at 10:00 and a system time of
            ' 10:31, the station's login row is deleted and the click is refused; at 10:29 the
            ' activity stamp is moved to the system time and the click proceeds.
            If g_LeaveTime > 0 Then
                If g_DengLuUpdateTime.AddMinutes(g_LeaveTime) < g_SystemTime Then
                    ExecNoReturn(" delete from bsdenglu where fid=" & CStr(g_ZhanDianID))
                    ShowMsgBox("您当前不在线，不能进行操作时间" & g_DengLuUpdateTime.ToString & "时长" & g_LeaveTime.ToString, MsgBoxStyle.OkOnly)
                    Exit Sub
                Else
                    g_DengLuUpdateTime = g_SystemTime
                End If
            End If
            ' Column widths are saved before any hook runs, so they persist even if a hook cancels
            ' the exit.
            If e.ClickedItem.Name = "Exits" Then
                DG.SaveColWidth(Me.Name & CStr(m_TempID), "ColWidth")
            End If
            Dim CancelButton As Boolean
            ' Buttons with FHInQuery=1 for this template are read once per control and reused on
            ' later clicks.
            If m_BsButtonDt Is Nothing Then
                m_BsButtonDt = BaseFunction.GetDataTable("select * from bsbutton where FHInQuery=1 and fhtype=" & CStr(m_TempID) & "  order by FHIndex,fid", "DefaultTable")
            End If
            ' Both are cleared before each lookup so they describe only the button just clicked.
            m_SaveSqlAfter1 = ""
            m_SaveSqlBefore1 = ""
            m_SaveSqlBefore1 = GetBeforeAfterSQL(m_BsButtonDt, m_TempID, e.ClickedItem.Name, m_SaveSqlAfter1)
            ' The m_Trans hook runs first; the public event is raised only if the hook did not
            ' cancel. Either one can set CancelButton to stop the built-in action.
            m_Trans.ButtonClick(sender, e, CancelButton)
            If CancelButton Then Exit Sub
            RaiseEvent AEVTsItemClicked(sender, e, CancelButton)
            If CancelButton Then Exit Sub

            ' Names not listed fall through to ExecDataBaseSQL, so extra buttons configured for
            ' the template run their action by template ID and button name.
            Select Case e.ClickedItem.Name
                Case "Delete"
                    Delete()
                Case "Exits"
                Case "Edit"
                    If DG.CurrentCell Is Nothing Then
                        ShowMsgBox("请选中要修改的行", MsgBoxStyle.OkOnly)
                    Else
                        ' Edit mode 1 takes the FID of the current row; Val turns a blank or
                        ' non-numeric cell into 0.
                        Edit(1, Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FID")), m_FType)
                    End If
                Case "Add"
                    ' Mode 0 with FID 0 means a new record.
                    Edit(0, 0, m_FType)
                Case "Save"
                Case "Setup"
                    ' Column setup uses the same Name & TempID key as the saved widths. Column
                    ' order and visibility are reapplied only when the grid does not use a
                    ' double-row header.
                    FormSetUp1(CStr(Me.Name & m_TempID), CType(DG, PelbeNor.PingTai.PelbeNorDataView.PelbeNorDataGridView).m_HeadCol)
                    If CType(DG, PelbeNor.PingTai.PelbeNorDataView.PelbeNorDataGridView).m_DoubleTitle = False Then
                        CType(DG, PelbeNor.PingTai.PelbeNorDataView.PelbeNorDataGridView).SetGDColIndex(Me.Name & m_TempID)
                        CType(DG, PelbeNor.PingTai.PelbeNorDataView.PelbeNorDataGridView).SetDGColVisible(Me.Name & m_TempID)
                    End If
                    SetQuitFind()
                Case "Print"
                    ' Print and preview check m_PrintRight through CheckRight; the other guarded
                    ' actions use CheckRightEx with the right list and grant sets.
                    If Not CheckRight(m_PrintRight, True) Then Exit Sub
                    PrintFile(0)
                Case "PrintPreView"
                    If Not CheckRight(m_PrintRight, True) Then Exit Sub
                    PrintFile(1)
                Case "Export"
                    If Not CheckRightEx(m_DaoChuRight, m_RightListDs, m_RightGrandDs) Then Exit Sub
                    Dim objExcel As New ExportToExcel
                    objExcel.m_FSaveKey = Me.Name & CStr(m_TempID)
                    ' The export uses the same settings key as the grid, and the helper is
                    ' disposed as soon as the export returns.
                    objExcel.ExportExcelByDG(DG, True)
                    objExcel.DisposeExcel()
                Case "Filter"
                    ShowFilter()
                Case "Reflesh"        '刷新
                    Reflash()
                Case "Check"
                    If Not CheckRightEx(m_CheckBillRight, m_RightListDs, m_RightGrandDs) Then Exit Sub
                    CheckBill()
                Case "UnCheck"
                    If Not CheckRightEx(m_UnCheckBillRight, m_RightListDs, m_RightGrandDs) Then Exit Sub
                    UnCheckBill()
                Case "Closed"
                    If Not CheckRightEx(m_CloseBillRight, m_RightListDs, m_RightGrandDs) Then Exit Sub
                    FClosed(0)
                Case "UnClosed"
                    If Not CheckRightEx(m_UnCloseBillRight, m_RightListDs, m_RightGrandDs) Then Exit Sub
                    FClosed(1)
                Case "ZuoFei"
                    If Not CheckRightEx(m_ZuoFeiBillRight, m_RightListDs, m_RightGrandDs) Then Exit Sub
                    FZuoFei(0)
                Case "UnZuoFei"
                    If Not CheckRightEx(m_UnZuoFeiBillRight, m_RightListDs, m_RightGrandDs) Then Exit Sub
                    FZuoFei(1)
                Case "Create"
                    CreateBill()
                Case "ViewDown"
                    ViewDown()
                Case "ViewUp"
                    ViewUp()
                Case Else
                    ExecDataBaseSQL(m_TempID, e.ClickedItem.Name)
            End Select
        Catch ex As Exception
            ' Any exception from a click is shown in full as a critical message instead of
            ' escaping the event handler.
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Lets callers outside the toolbar store the column widths under the same key that the Exits
    ''' click uses.
    ''' </summary>
    Public Sub SaveColWidth()
        DG.SaveColWidth(Me.Name & CStr(m_TempID), "ColWidth")
    End Sub
    ''' <summary>
    ''' When the first transaction row names a file in FTransPos, the type FTransName is created
    ''' from that file under the application path. Its init is called late-bound with m_Trans so the
    ''' plug-in can attach to it. FormLoadEnd runs whether or not a plug-in was loaded, and an empty
    ''' FTransPos skips the plug-in.
    ''' </summary>
    Private Sub BaseQuery_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim tranDs As DataSet, objX As System.Runtime.Remoting.ObjectHandle, objRx As Object
            tranDs = m_BsTransactionDs
            If tranDs IsNot Nothing Then

                If tranDs.Tables(0).Rows.Count > 0 Then
                    If tranDs.Tables(0).Rows(0).Item("FTransPos") <> "" Then

                        ' CreateInstanceFrom returns an ObjectHandle; Unwrap gives the actual
                        ' instance.
                        objX = Activator.CreateInstanceFrom(GetAppPath() & "\" & tranDs.Tables(0).Rows(0).Item("FTransPos"), tranDs.Tables(0).Rows(0).Item("FTransName"))

                        objRx = objX.Unwrap               '将返回的类句柄打开

                        objRx.init(m_Trans)
                    End If
                End If

            End If
            m_Trans.FormLoadEnd()

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Delegates to ClsPub.ShowEdit. No value is assigned, so callers receive Nothing.
    ''' </summary>
    Public Function ShowEdit(ByVal FTempID As Integer, ByVal FID As Integer, Optional ByVal ParCol As Hashtable = Nothing)
        Try
            Dim obj As New ClsPub
            obj.ShowEdit(FTempID, FID, ParCol)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
    Private Sub Edit(ByVal FEditType As Integer, ByVal FID As Integer, ByVal FBillType As Integer)
        Try
            ' Buttons with FHInQuery=2 are cached separately from the toolbar set and handed to
            ' every editor opened below.
            If m_BsButtonDs Is Nothing Then
                m_BsButtonDs = GetDataSet("select * from bsbutton where FHInQuery=2 and fhtype=" & CStr(m_TempID) & " order by FHIndex,fid", "DefaultTable")
            End If
            ' When the parent transaction's first row has FType -10, editing goes to a tab form
            ' and all the bill-type branches are skipped.
            ' Only the list ShowBaseTextTabView opened (its set is ParCol's BsTransactionDs), not the
            ' list pages of that tab form, which share its ParCol.
            If Not m_ParCol Is Nothing AndAlso m_ParCol.Contains("BsTransactionDsParent") AndAlso m_ParCol("BsTransactionDs") Is m_BsTransactionDs Then
                Dim FBsTransactionTmpDs As DataSet = m_ParCol.Item("BsTransactionDsParent")
                If FBsTransactionTmpDs.Tables(0).Rows(0).Item("FType") = -10 Then
                    Dim objPub As New ClsPub
                    ' The FID is written into the shared ParCol so the tab form opens this record,
                    ' and it remains there afterwards.
                    m_ParCol.Item("FID") = FID
                    Dim FFrm As Object
                    FFrm = objPub.ShowBaseTextTab(Me.Parent, True, Me.Name & "Edit", FBsTransactionTmpDs.Tables(0).Rows(0).Item("FID"), m_ParCol)
                    ' m_HadUpdateData is read late-bound, and the list is refreshed only when the
                    ' form reports a change.
                    If FFrm.m_HadUpdateData = True Then
                        Reflash()
                    End If
                    Exit Sub
                End If
            End If

            ' -2 opens the grid-style editor, which receives the template, transaction, button and
            ' parameter sets.
            If FBillType = -2 Then
                Dim DgView As New BaseDG
                DgView.m_ParentID = 0
                DgView.m_TempID = m_TempID
                DgView.m_BsTemplateDs = Me.m_BsTemplateDs
                DgView.m_BsTransactionDs = Me.m_BsTransactionDs
                DgView.m_BsButtonDs = Me.m_BsButtonDs
                DgView.m_ParCol = Me.m_ParCol
                DgView.m_FHHeadTextFromBaseItemTempID = Me.m_FHHeadTextFromBaseItemTempID
                DgView.m_FHHeadTextFromBaseItemMapName = Me.m_FHHeadTextFromBaseItemMapName
                ' Run is called before any row data is attached; m_Ds is assigned afterward, only
                ' for edits.
                DgView.Run()
                If m_BaseEditEditAllData = 0 Then
                    If DG.CurrentCell Is Nothing And FEditType > 0 Then
                        ShowMsgBox("请选中要修改的行", MsgBoxStyle.OkOnly)
                    Else
                        If FEditType > 0 Then
                            Dim DsTmp As DataSet
                            Dim ParCol As New Hashtable
                            ParCol.Item("BsTransactionDs") = Me.m_BsTransactionDs
                            ParCol.Item("BsTemplateDs") = Me.m_BsTemplateDs
                            ' The row is reread through the template SQL restricted by a.fid, so
                            ' the editor gets current database values rather than the grid copy.
                            DsTmp = GetDataSet(GetSelectSQLByTemplateIDEx(m_TempID, 0, ParCol) & " and a.fid=" & FID, "DefaultTable")
                            DgView.m_Ds = DsTmp
                            If Not DsTmp Is Nothing AndAlso DsTmp.Tables(0).Rows.Count > 0 Then
                                ' A failed row-level right check still opens the editor, but
                                ' read-only.
                                If CheckRightRowEdit(DsTmp.Tables(0).Rows(0), m_TempID, Me.m_BsTemplateDs, Nothing, Nothing) = False Then
                                    DgView.DG.ReadOnly = True
                                End If
                            End If
                        End If
                        DgView.ShowDialog()
                    End If
                Else
                    ' In whole-data mode an edit reruns m_SQL for the editor, while a new record
                    ' opens with no data.
                    If Not m_Ds Is Nothing And FEditType > 0 Then DgView.m_Ds = GetDataSet(m_SQL, "DefaultTable")
                    DgView.ShowDialog()
                End If
                If DgView.m_HadUpdateData = True Then Reflash()
            ElseIf FBillType = -4 Then
                Dim DgView As New BaseTextDG
                DgView.m_TempID = m_TempID
                DgView.Name = "BillEdit" & m_TempID.ToString
                DgView.m_BsTransactionDs = Me.m_BsTransactionDs
                DgView.m_BsTemplateDs = Me.m_BsTemplateDs
                DgView.m_RightDataRow = Me.m_RightDataRow
                DgView.m_BsButtonDs = Me.m_BsButtonDs
                DgView.m_FHHeadTextFromBaseItemTempID = Me.m_FHHeadTextFromBaseItemTempID
                DgView.m_FHHeadTextFromBaseItemMapName = Me.m_FHHeadTextFromBaseItemMapName
                DgView.m_FHHeadTextFromBaseItemTemplateDs = Me.m_FHHeadTextFromBaseItemTemplateDs
                DgView.m_ParCol = Me.m_ParCol
                If DG.CurrentCell Is Nothing And FEditType > 0 Then
                    ShowMsgBox("请选中要修改的行", MsgBoxStyle.OkOnly)
                Else
                    ' Mode 0 gives m_FID 0, which the editor treats as a new record; a positive
                    ' mode passes the chosen FID.
                    If FEditType = 0 Then
                        DgView.m_FID = 0
                    Else
                        DgView.m_FID = FID
                    End If
                End If
                ' Only an existing record receives the original list SQL.
                If DgView.m_FID > 0 Then
                    DgView.m_SQL = Me.m_SQLOrg
                End If
                DgView.Run()

                DgView.ShowDialog()
                If DgView.m_HadUpdateData Then Reflash()
            ElseIf FBillType = -6 Then
                ' -6 opens the plain form editor under the same FID rules as the -4 editor.
                Dim DgView As New BaseText
                DgView.m_TempID = m_TempID
                DgView.m_ParCol = m_ParCol
                DgView.Name = "TextEdit" & m_TempID.ToString
                DgView.m_BsTransactionDs = Me.m_BsTransactionDs
                DgView.m_BsTemplateDs = Me.m_BsTemplateDs
                DgView.m_BsButtonDs = Me.m_BsButtonDs
                DgView.m_RightDataRow = Me.m_RightDataRow
                If DG.CurrentCell Is Nothing And FEditType > 0 Then
                    ShowMsgBox("请选中要修改的行", MsgBoxStyle.OkOnly)
                Else
                    If FEditType = 0 Then
                        DgView.m_FID = 0
                    Else
                        DgView.m_FID = FID
                    End If
                End If
                If DgView.m_FID > 0 Then
                    Dim FWhere As New Hashtable
                    DgView.m_SQL = Me.m_SQLOrg
                End If
                DgView.Run()
                DgView.ShowDialog()
                If DgView.m_HadUpdateData Then Reflash()
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' FType 0 shows the filter dialog; 1 continues with the saved filter profile and shows no
    ''' dialog.
    ''' </summary>
    Private Sub ShowFilter(Optional ByVal FType As Int16 = 0)
        Try
            Dim FDoFilter As Boolean

            If FType = 0 Then
                ' The dialog is built once and reused. Later opens reset m_OK so that closing
                ' without confirming does not rerun the query.
                If m_objFilter Is Nothing Then
                    m_objFilter = New Filter
                    ' GetFilterDs runs before m_BsFilterDs and m_TextTempDs are copied into the
                    ' dialog, so the order of these steps matters.
                    GetFilterDs()
                    m_objFilter.m_BsFilterDs = Me.m_BsFilterDs
                    m_objFilter.m_TextTempDs = Me.m_TextTempDs
                    m_objFilter.m_TempID = m_TempID
                    m_objFilter.m_Section = Me.Name & CStr(m_TempID)
                    m_objFilter.m_BsTemplateDs = Me.m_BsTemplateDs
                    m_objFilter.m_BsTransactionDs = Me.m_BsTransactionDs
                    m_objFilter.m_RightDataRow = Me.m_RightDataRow
                    m_objFilter.Run()
                    m_objFilter.ShowDialog()
                Else
                    m_objFilter.m_OK = False
                    m_objFilter.ShowDialog()
                End If
                FDoFilter = m_objFilter.m_OK
                m_ShowpartData = m_objFilter.m_ShowpartData
            End If
            ' FDoFilter stays False for FType 1, so the Or lets a continued query proceed without
            ' the dialog.
            If FDoFilter Or FType = 1 Then
                Dim ParCol As New Hashtable, CancelButton As Boolean
                If FType = 0 Then
                    ParCol.Item("Filter") = m_objFilter.m_FilterCol
                    ParCol.Item("Order") = m_objFilter.m_OrderCol
                Else        '继续查询
                    ' When the saved filter is Nothing or an empty collection, the query continues
                    ' only if the template's BsSQL row has FKey "1"; templates without that flag
                    ' refuse an unconditioned query.
                    ParCol.Item("Filter") = PackageYQSFilterProfile(0)
                    If ParCol.Item("Filter") Is Nothing Then
                        If ExecReturnName("select FKey from BsSQL where fid=" & CStr(m_TempID), "FKey") <> "1" Then Exit Sub
                    End If
                    If ParCol.Item("Filter") IsNot Nothing AndAlso CType(ParCol.Item("Filter"), Collection).Count = 0 Then
                        If ExecReturnName("select FKey from BsSQL where fid=" & CStr(m_TempID), "FKey") <> "1" Then Exit Sub
                    End If
                    ParCol.Item("Order") = PackageYQSFilterOrderProfile()
                    m_ShowpartData = True
                End If
                ' This path builds SQL from the filter and order alone, skipping the branch rules,
                ' the default filters and m_FilterStringInside.
                If m_FType = -5 Or m_FHSQLInDb Then
                    m_SQL = GetSQL(ParCol)
                Else
                    ParCol.Item("BsTransactionDs") = Me.m_BsTransactionDs
                    ParCol.Item("BsTemplateDs") = Me.m_BsTemplateDs
                    ParCol.Item("FilterSQL") = m_FilterStringInside
                    ' With m_BranchBill 2 nothing is added. With 3, or with other values while
                    ' branch accounting is on and g_BranchID is nonzero, a template that has
                    ' FHBranch_FHBranchID gets a branch restriction. For example, m_BranchBill 1,
                    ' g_BranchAccount True and g_BranchID 5 give FilterSQL limited to branches
                    ' whose parent is 5.
                    If m_BranchBill = 2 Then   '对单个账务不增加一下内容
                    ElseIf m_BranchBill = 3 Then
                        If GetCtlIndex(Me.m_BsTemplateDs, "FHBranch_FHBranchID") <> -1 Then
                            ParCol.Item("FilterSQL") = " and a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & " )"
                        End If
                    ElseIf g_BranchAccount = True And g_BranchID <> 0 Then
                        If GetCtlIndex(Me.m_BsTemplateDs, "FHBranch_FHBranchID") <> -1 Then
                            ParCol.Item("FilterSQL") = " and a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & " )"
                        End If

                    End If
                    ' The default filter items are added after the user's conditions, and a new
                    ' collection is created when the user supplied none.
                    Dim Fc As Collection = ParCol.Item("Filter")
                    If Not m_FilterColDefault Is Nothing AndAlso m_FilterColDefault.Count > 0 Then
                        If Fc Is Nothing Then Fc = New Collection
                        For I As Integer = 1 To m_FilterColDefault.Count
                            Fc.Add(m_FilterColDefault.Item(I), Nothing, Nothing, Nothing)
                        Next
                    End If
                    ParCol.Item("Filter") = Fc
                    m_SQL = GetSelectSQLByTemplateIDEx(m_TempID, 0, ParCol)
                End If
                ' The hook sees the finished ParCol after m_SQL is built and can cancel before any
                ' query runs.
                m_Trans.ShowFilterEnd(ParCol, CancelButton)
                If CancelButton Then Exit Sub
                ' For -5 the header check runs at most once, and a False result from the header
                ' reset stops the query.
                If m_FType = -5 Then
                    If m_FHFilterDateForHeadText = -1 Then
                        CheckFHFilterDateForHeadText()
                    End If
                    If m_FHFilterDateForHeadText = 1 Then
                        If ReSetDgColumnHeaderAfterFilter(ParCol.Item("Filter")) = False Then Exit Sub
                    End If
                End If
                ' An empty m_SQL clears the grid without querying.
                If m_SQL = "" Then
                    CType(DG, PelbeNor.PingTai.PelbeNorDataView.PelbeNorDataGridView).m_DataTable = Nothing
                Else
                    m_Ds = GetDataSet(m_SQL, "DefaultTable")
                    If m_FHHeadTextFromBaseItemTempID <> 0 Then
                        ' When a base item template is set, the result is passed through
                        ' FillDataSQLFHHeadTextFromBaseItem with the map name, and its return
                        ' replaces m_Ds.
                        m_Ds = FillDataSQLFHHeadTextFromBaseItem(m_Ds, m_FHHeadTextFromBaseItemMapName)
                    End If
                    If m_Ds Is Nothing Then
                        ' With no result, the header shows only the form name and the grid is
                        ' cleared.
                        SetFormHeadText(Me.m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName"))
                        CType(DG, PelbeNor.PingTai.PelbeNorDataView.PelbeNorDataGridView).m_DataTable = Nothing
                        Exit Sub
                    Else
                        ' The header appends the row count of the first result table.
                        SetFormHeadText(Me.m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName") & "      共查到" & m_Ds.Tables(0).Rows.Count & "条记录")

                        If m_ShowpartData And (m_FType = -3 Or m_FType = -4) Then m_Ds = ClearHeadDate(m_Ds)
                        '加入一个判断，如果模板中的FHProperty项中有SumQty，则求出全部的值
                        SumQty(m_Ds, CType(DG, PelbeNor.PingTai.PelbeNorDataView.PelbeNorDataGridView).m_HeadCol)
                        CType(DG, PelbeNor.PingTai.PelbeNorDataView.PelbeNorDataGridView).m_DataTable = m_Ds.Tables(0)
                    End If
                End If
                ' Row colors for -5 are applied after binding, including the case where m_SQL was
                ' empty.
                If m_FType = -5 Then SetRowColor()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Parses an FHProperty value such as "X|SetRowColor^A@LightGreen,B@PaleTurquoise". The part
    ''' after the marker is split on commas, then on "@". Grid rows whose MapName column holds A
    ''' turn LightGreen, and rows holding B turn PaleTurquoise. Colors other than the three named
    ''' are ignored, and an item without "@" throws, which the Catch shows.
    ''' </summary>
    Private Sub SetRowColor()
        Try
            Dim I, J, K As Integer
            Dim LstrSplit1() As String, LstrSplit2() As String, LstrSplit3() As String
            Dim LstrValue As String
            For I = 0 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                If m_BsTemplateDs.Tables(0).Rows(I).Item("FHProperty").ToString.IndexOf("SetRowColor^") <> -1 Then     '包含设置行颜色的函数
                    LstrSplit1 = m_BsTemplateDs.Tables(0).Rows(I).Item("FHProperty").ToString.Split("|")
                    For J = 0 To LstrSplit1.Length - 1
                        If LstrSplit1(J).IndexOf("SetRowColor^") <> -1 Then     '取出函数内容
                            LstrValue = LstrSplit1(J).Replace("SetRowColor^", "")
                            LstrSplit2 = LstrValue.Split(",")
                            For K = 0 To LstrSplit2.Length - 1
                                LstrSplit3 = LstrSplit2(K).Split("@")       '取出每个字母及其颜色
                                If LstrSplit3(1) = "LightGreen" Then             '设置颜色
                                    DG.SetRowColor(m_BsTemplateDs.Tables(0).Rows(I).Item("MapName"), LstrSplit3(0), Color.LightGreen)
                                ElseIf LstrSplit3(1) = "DarkGreen" Then
                                    DG.SetRowColor(m_BsTemplateDs.Tables(0).Rows(I).Item("MapName"), LstrSplit3(0), Color.DarkGreen)
                                ElseIf LstrSplit3(1) = "PaleTurquoise" Then
                                    DG.SetRowColor(m_BsTemplateDs.Tables(0).Rows(I).Item("MapName"), LstrSplit3(0), Color.PaleTurquoise)
                                End If
                            Next
                        End If
                    Next
                    Exit For            '只用判断一次
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' An outside caller supplies the conditions. The Hashtable is modified in place with the
    ''' template sets, and the branch and default filters are not added. Reflash is called once
    ''' m_SQL is built.
    ''' </summary>
    Public Sub FillData(ByVal Ht As Hashtable)
        Try
            If m_FType = -5 Then
                m_SQL = GetSQL(Ht)
            Else
                Ht.Item("BsTransactionDs") = Me.m_BsTransactionDs
                Ht.Item("BsTemplateDs") = Me.m_BsTemplateDs
                m_SQL = GetSelectSQLByTemplateIDEx(m_TempID, 0, Ht)
            End If
            Reflash()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
