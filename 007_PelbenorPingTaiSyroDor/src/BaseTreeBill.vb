' A form that shows groups from tgroup, filtered by FType = m_FGroupType, as nodes in TV; the
' records of the selected group in DG; and the entry rows of the current DG record in DGB. Run
' must be called first: it loads the transaction and template datasets, builds the header query
' m_SQL and the entry query m_SQLB, and starts TV and both grids. The Load handler then restores
' the layout and clears m_Loading, which the selection handlers check before they query. Selecting
' a node loads its child groups once, then its records, then the entries of the first record. Most
' handlers first pass the event to m_Trans, which can cancel the built-in action through the ByRef
' bCancel; toolbar items are dispatched by name, and bsbutton rows supply extra SQL with #FID,
' #FEINDEX and #FPARENTID placeholders.
Imports Pelbenor.PingTai.PelbeNorDataView
Imports PelbeNor.PingTai.ListGrid
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.PelbeNorEnum
Public Class BaseTreeBill
    Inherits BaseForm
    ''' <summary>
    ''' Value of FGroupType from the first transaction row; it filters tgroup by FType and is also
    ''' given to TV.m_TempID in Run.
    ''' </summary>
    Public m_FGroupType As Integer
    ''' <summary>
    ''' Dataset bound to DG, replaced on each FillData; DelGroup refuses to delete a group while
    ''' this has rows.
    ''' </summary>
    Public m_Ds As DataSet
    ''' <summary>
    ''' Dataset bound to DGB, replaced on each FillEntryData; FillTopGrid sets it to Nothing on
    ''' every refresh.
    ''' </summary>
    Public m_DsB As DataSet
    Public m_RootTreeText As String
    ''' <summary>
    ''' Header table taken from FHeadTable; it is used for the record count in the title, Delete,
    ''' FindItem and pasting records.
    ''' </summary>
    Public m_TableName As String
    ''' <summary>
    ''' Entry table taken from FEntryTable; Delete removes its rows whose feid equals the deleted
    ''' record's FID.
    ''' </summary>
    Public m_TableNameEntry As String
    Public m_FPage As Integer

    ''' <summary>
    ''' Holds 1, 2 or 3 according to whether TV, DG or DGB was last clicked or selected (see the
    ''' handlers' inline comments); Setup and Cut act on the control it names.
    ''' </summary>
    Public m_ActiveCtl As ActiveCtl

    '公开事件，给继承单据
    Dim m_Trans As New BaseTreeBillEvent
    ''' <summary>
    ''' Extra SQL that Delete puts before and after its own statements, after the same placeholder
    ''' substitution; an empty string adds nothing.
    ''' </summary>
    Public m_SaveSqlBefore As String = ""
    Public m_SaveSqlAfter As String = ""
    ''' <summary>
    ''' FID of a group cut while TV was active; a nonzero value makes the next Past move that group,
    ''' and Past resets it to 0.
    ''' </summary>
    Dim m_JianFID As Integer
    ''' <summary>
    ''' Entry query base; callers append " and b.feid=&lt;FID&gt; order by feindex", so it must end
    ''' inside a WHERE clause. An empty string turns entry loading off.
    ''' </summary>
    Public m_SQLB As String
    ''' <summary>
    ''' FIDs of the DG rows cut for pasting; Past treats a 0 in the first slot as nothing to paste.
    ''' </summary>
    Dim m_JianFItemID(0) As Integer

    ''' <summary>
    ''' Stays True until the Load handler finishes, so node and row selections made while controls
    ''' are being filled do not run queries or hooks.
    ''' </summary>
    Public m_Loading As Boolean = True
    ''' <summary>
    ''' FHRealValue for this template from g_UseBranchManageDt; in Run, 2 leaves branch grouping
    ''' off, 3 turns it on when the template has the branch field, and any other value defers to the
    ''' global branch settings.
    ''' </summary>
    Public m_BranchBill As Integer

    ''' <summary>
    ''' Opens frmGroup to add a group (FID 0) under the selected node, or to edit group FID. After a
    ''' save it reloads the affected level of the tree.
    ''' </summary>
    Private Sub AddNewGroup(Optional ByVal FID As Integer = 0)
        Try
            Dim frm As New frmGroup
            If TV.TV.SelectedNode IsNot Nothing Then
                ' A node's Tag holds its group FID; with nothing selected the new group goes under
                ' parent 0.
                frm.m_FParentID = CLng(TV.TV.SelectedNode.Tag)
            Else
                frm.m_FParentID = 0
            End If
            frm.m_FType = m_FGroupType
            frm.m_FID = FID
            frm.ShowDialog()
            If frm.m_SaveData Then
                ' Clearing Checked makes FillTreeNodes query again. Setting it back afterwards
                ' marks the node's children as loaded, so later selections do not add them twice.
                If FID = 0 Then
                    TV.SelectedNode.Checked = False
                    TV.SelectedNode.Nodes.Clear()
                    FillTreeNodes()
                    TV.SelectedNode.Checked = True
                Else
                    ' When editing, the selected node is the edited group itself, so its parent's
                    ' children are reloaded. Nodes.Clear discards the old node object, and
                    ' FindNode finds the rebuilt node by its FID so it can be reselected.
                    TV.SelectedNode = TV.SelectedNode.Parent
                    TV.SelectedNode.Checked = False
                    TV.SelectedNode.Nodes.Clear()
                    FillTreeNodes()
                    TV.SelectedNode.Checked = True
                    TV.SelectedNode = FindNode(TV.SelectedNode, FID.ToString)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DelGroup()
        Try
            If TV.SelectedNode Is Nothing Then
                Return
            End If
            ' Only child nodes already added under the selected node are counted; selecting a node
            ' loads them through FillTreeNodes.
            If TV.SelectedNode.Nodes.Count > 0 Then
                ShowMsgBox("还有子组别，不能删除", MsgBoxStyle.Critical)
                Return
            End If
            If m_Ds IsNot Nothing AndAlso m_Ds.Tables(0).Rows.Count > 0 Then
                ShowMsgBox("该组别还有明细，不能删除", MsgBoxStyle.Critical)
                Return
            End If
            ' AndAlso stops at the first false test: the tag must be positive, so the root with
            ' tag 0 is never deleted; the user must confirm; and DeleteGroup must not return -1.
            ' Only then is the node removed from the tree.
            If Val(TV.SelectedNode.Tag) > 0 AndAlso ShowDelMsg() = MsgBoxResult.Yes AndAlso DeleteGroup(CInt(Val(TV.SelectedNode.Tag))) <> -1 Then
                TV.SelectedNode.Remove()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: the hook may cancel, then child groups load and the node is marked loaded,
    ''' then the FillData hook may cancel, then DG fills, and last the entries of DG's first row
    ''' load.
    ''' </summary>
    Private Sub TV_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean) Handles TV.AEvTreeViewAfterSelect
        Try
            If m_Loading Then
                Return
            End If
            m_ActiveCtl = 1 'PelbeNorEnum.ActiveCtl.TreeView
            m_Trans.TreeViewAfterSelect(sender, e, bCancel)
            If bCancel = True Then
                Return
            End If
            FillTreeNodes()
            e.Node.Checked = True
            ' Reset so that a True left over from the first hook does not look like a cancel from
            ' FillData.
            bCancel = False
            m_Trans.FillData(bCancel)
            If bCancel = True Then
                Return
            End If
            FillTopGrid()
            If m_SQLB = "" Then
                Return
            End If
            ' Uses row 0 because FillTopGrid has just refilled DG. For example, if that row has
            ' FID 57, the query ends with " and b.feid=57 order by feindex".
            Dim sSQL As String = m_SQLB & vbCrLf & " and b.feid=" & Val(DG.GetGridCellValue(0, "FID")) & " order by feindex"
            FillEntryData(GetDataSet(sSQL, "DefaultTable"))
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the records whose fparentid is the selected node's tag, binds them to DG and puts the
    ''' count in the title. It always empties DGB at the end, so callers that want entries must load
    ''' them afterwards.
    ''' </summary>
    Private Sub FillTopGrid()
        Try
            If TV.SelectedNode IsNot Nothing Then
                Dim Ds As DataSet
                ' m_SQL must end inside a WHERE clause. For a tag of 12 the suffix is " and
                ' a.fparentid=12".
                Dim sSQL As String = m_SQL & vbCrLf & " and a.fparentid=" & Val(TV.SelectedNode.Tag)
                Ds = GetDataSet(sSQL, "DefaultTable")
                FillData(Ds)
                ' For the root (tag 0) the title shows the count of every row in m_TableName; for
                ' any other node it shows the number of rows just loaded.
                If Val(TV.SelectedNode.Tag) = 0 Then
                    Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName") & "  共查到" & ExecReturnName("select count(*) a from " & m_TableName & " a where 1=1 ", "a") & "条记录"
                Else
                    Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName") & "  共查到" & Ds.Tables(0).Rows.Count & "条记录"
                End If
            Else
                FillData(Nothing)
                Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName")
            End If
            FillEntryData(Nothing)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Queries the child groups of the selected node, ordered by FNo, adds them through AddTreeNode
    ''' and expands the node. It skips nodes whose Checked flag is set and never sets the flag
    ''' itself; callers do that.
    ''' </summary>
    Public Sub FillTreeNodes()
        Dim Ds As DataSet
        Dim FParentID As Integer
        Dim sSQL As String
        Try
            If TV.SelectedNode Is Nothing Then
                Return
            End If
            If Not TV.SelectedNode.Checked Then
                FParentID = CLng(TV.SelectedNode.Tag)
                sSQL = "select * from tgroup where FType=" & m_FGroupType & " and fparentid=" & FParentID & " Order by FNo"
                Ds = GetDataSet(sSQL, "DefaultTable")
                AddTreeNode(Ds.Tables(0), TV.SelectedNode, 0)
                TV.SelectedNode.Expand()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the FindItem dialog over m_TableName. On OK with at least one match, it opens the tree
    ''' down to the first match's group and selects the matching FNo row in DG.
    ''' </summary>
    Private Sub FindItem()
        Try
            Dim frm As New FindItem
            frm.m_FType = 1
            frm.m_TableName = m_TableName
            frm.ShowDialog()
            If frm.m_OK Then
                If frm.m_Ds Is Nothing Then
                    ShowMsgBox("数据库没有相关记录", MsgBoxStyle.OkOnly)
                    Return
                End If
                If frm.m_Ds.Tables(0).Rows.Count = 0 Then
                    ShowMsgBox("数据库没有相关记录", MsgBoxStyle.OkOnly)
                    Return
                End If
                ExpandAndSelectTreeNode(frm.m_Ds.Tables(0).Rows(0).Item("FParentID"), frm.m_Ds.Tables(0).Rows(0).Item("FNo"))
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' GetGroupPath returns FParentID's group at levelcode 0 followed by its ancestors, so looping
    ''' from the last row back to the first walks down from TV.TV.Nodes(0). At each level FindNode
    ''' looks among the current node's direct children. Example: group 30 under 20 under 10 gives
    ''' rows 30, 20, 10, and the loop visits 10, then 20, then 30.
    ''' </summary>
    Public Sub ExpandAndSelectTreeNode(ByVal FParentID As Integer, Optional ByVal FNo As String = "")
        Try
            Dim Ds As DataSet = GetGroupPath(FParentID)
            Dim i As Integer
            Dim lNode As TreeNode = TV.TV.Nodes(0)
            For i = Ds.Tables(0).Rows.Count - 1 To 0 Step -1
                ' Once a level is not found, lNode stays Nothing and the deeper levels are
                ' skipped, leaving the last node found selected.
                If lNode IsNot Nothing Then
                    lNode = FindNode(lNode, Ds.Tables(0).Rows(i).Item("FID").ToString)
                    If lNode IsNot Nothing Then
                        TV.SelectedNode = lNode
                        ' Loads a level's children before descending into it, because FindNode
                        ' only sees nodes that have already been added.
                        If Not lNode.Checked Then
                            FillTreeNodes()
                        End If
                    End If
                End If
            Next
            FillTopGrid()
            If FNo <> "" Then
                DG.SetRowSelected("FNo", FNo, True)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one T-SQL batch that climbs tgroup from group FID to its top ancestor using a temp
    ''' table. Each pass adds the parent of the single row at the current level with levelcode one
    ''' higher. The loop stops when a level has no row, or at the 1000-level counter. Rows come back
    ''' joined with tgroup and ordered by levelcode.
    ''' </summary>
    Private Function GetGroupPath(ByVal FID As Integer) As DataSet
        Dim Ds As DataSet = Nothing
        Try
            Dim sSQL As String = "create table #BomGroupRevByID" & vbCrLf
            sSQL &= "(" & vbCrLf
            sSQL &= "FInterID int," & vbCrLf
            sSQL &= "FParentID int," & vbCrLf
            sSQL &= "Levelcode Int " & vbCrLf
            sSQL &= ")  " & vbCrLf
            sSQL &= "declare @FInterID int" & vbCrLf
            sSQL &= "DECLARE @LevelCode      int             --组别层次代码  " & vbCrLf
            sSQL = sSQL & "set @FInterID=" & FID & vbCrLf
            sSQL &= "select @LevelCode=0  " & vbCrLf
            sSQL &= "insert  #BomGroupRevByID(FInterID,FParentID,Levelcode) select FID,FParentID,@LevelCode as Levelcode from tgroup where FID=@FInterID  " & vbCrLf
            ' The test for exactly one row ends the climb when a parent FID has no matching tgroup
            ' row.
            sSQL &= "while (select Count(*) from #BomGroupRevByID where Levelcode=@Levelcode)=1  " & vbCrLf
            sSQL &= "begin" & vbCrLf
            sSQL &= "insert  #BomGroupRevByID(FInterID,FParentID,Levelcode)  " & vbCrLf
            sSQL &= "select a.FID,a.FParentID,@LevelCode+1 as Levelcode from tgroup a,#BomGroupRevByID b  " & vbCrLf
            sSQL &= "where a.FID=b.FParentID and Levelcode=@LevelCode  " & vbCrLf
            sSQL &= "select  @LevelCode=@LevelCode+1  " & vbCrLf
            sSQL &= "if @LevelCode =1000 " & vbCrLf
            sSQL &= "Return" & vbCrLf
            sSQL &= "End" & vbCrLf
            ' The temp table is dropped in the same batch, so a second call can create it again on
            ' the same connection.
            sSQL &= "select a.*,b.* from #BomGroupRevByID a inner join tgroup b on a.finterid=b.fid order by levelcode " & vbCrLf
            sSQL &= "drop table #BomGroupRevByID"
            Ds = GetDataSet(sSQL, "DefaultTable")
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
        Return Ds
    End Function

    ''' <summary>
    ''' Searches only the direct children of nd, not deeper levels, and returns the first child
    ''' whose Tag equals FKey, or Nothing.
    ''' </summary>
    Private Function FindNode(ByVal nd As TreeNode, ByVal FKey As String) As TreeNode
        Try
            If nd.Nodes.Count > 0 Then
                For Each lNode As TreeNode In nd.Nodes
                    ' Tag is an Object, so this is a late-bound comparison of the stored FID with
                    ' the key string.
                    If lNode.Tag = FKey Then
                        Return lNode
                    End If
                Next
            End If
            Return Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Keeps the dataset in m_Ds and binds its first table to DG; Nothing unbinds DG.
    ''' </summary>
    Public Sub FillData(ByVal Ds As DataSet)
        Try
            m_Ds = Ds
            If m_Ds Is Nothing Then
                DG.m_DataTable = Nothing
                Return
            End If
            DG.m_DataTable = m_Ds.Tables(0)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the dataset in m_DsB and binds its first table to DGB; Nothing unbinds DGB.
    ''' </summary>
    Public Sub FillEntryData(ByVal Ds As DataSet)
        Try
            m_DsB = Ds
            If m_DsB Is Nothing Then
                DGB.m_DataTable = Nothing
                Return
            End If
            DGB.m_DataTable = m_DsB.Tables(0)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Adds nodes from a dataset the caller supplies under the selected node, without querying
    ''' tgroup or checking the Checked flag.
    ''' </summary>
    Public Sub FillTreeNodesbyDs(ByVal Ds As DataSet)
        Try
            If Ds Is Nothing Then
                Return
            End If
            If TV.SelectedNode Is Nothing Then
                ShowMsgBox("没有当前节点", MsgBoxStyle.OkOnly)
                Return
            End If
            AddTreeNode(Ds.Tables(0), TV.SelectedNode, 0)
            TV.SelectedNode.Expand()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds both grids' column headers from template m_TempID, with 0 for DG and 1 for DGB, and
    ''' makes both grids read-only and single-select before starting them.
    ''' </summary>
    Public Sub InitGrid()
        DG.m_HeadCol = PackageHeadTextEx(m_TempID, 0, 0)
        DG.m_ColorRow = 1
        DG.ReadOnly = True
        DG.MultiSelect = False
        DG.InitRun()
        DGB.m_HeadCol = PackageHeadTextEx(m_TempID, 1, 0)
        DGB.m_ColorRow = 1
        DGB.ReadOnly = True
        DGB.MultiSelect = False
        DGB.InitRun()
    End Sub

    ''' <summary>
    ''' Refuses all toolbar actions once the session has been idle too long, then lets m_Trans
    ''' cancel, then dispatches on the clicked item's name. The Finally block runs ButtonClickEnd
    ''' even after an early Return or an exception.
    ''' </summary>
    Private Sub BaseTreeBill_AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles Me.AEVTsItemClicked

        Try
            '记录当前用户的操作时间
            If g_LeaveTime > 0 Then
                ' Example: with g_LeaveTime 30 and the last activity at 10:00, a click at 10:31
                ' deletes this station's bsdenglu row and stops. A click at 10:29 instead moves
                ' the activity time forward.
                If g_DengLuUpdateTime.AddMinutes(g_LeaveTime) < g_SystemTime Then
                    ExecNoReturn(" delete from bsdenglu where fid=" & g_ZhanDianID)
                    ShowMsgBox("您当前不在线，不能进行操作时间" & g_DengLuUpdateTime.ToString & "时长" & g_LeaveTime.ToString)
                    Return
                Else
                    g_DengLuUpdateTime = g_SystemTime
                End If
            End If

            m_Trans.ButtonClick(sender, e, bCancel)
            If bCancel = True Then
                Return
            End If
            Select Case e.ClickedItem.Name
                Case "AddGroup"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then
                        Return
                    End If
                    AddNewGroup()
                    TV.InitTree()
                Case "EditGroup"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then
                        Return
                    End If
                    If TV.SelectedNode IsNot Nothing Then
                        AddNewGroup(Val(TV.SelectedNode.Tag))
                        TV.InitTree()
                    End If

                Case "DelGroup"
                    If CheckRightEx(m_DeleteRight, m_RightListDs, m_RightGrandDs) = False Then
                        Return
                    End If
                    DelGroup()
                Case "Exits"
                    Me.Close()
                Case "Setup"
                    ' Column setup keys here match those Load uses with SetDGColVisible: Me.Name
                    ' plus m_TempID for DG, and "ButtomGrid" inserted for DGB. When TV is active,
                    ' nothing happens.
                    If m_ActiveCtl = 2 Then
                        FormSetUpEx(Me.Name & CStr(m_TempID), DG.m_HeadCol, m_TempID)
                        DG.SetGDColIndex(Me.Name & CStr(m_TempID))
                        DG.SetDGColVisible(Me.Name & CStr(m_TempID))
                    ElseIf m_ActiveCtl = ActiveCtl.DataGridBottom Then
                        FormSetUpEx(Me.Name & "ButtomGrid" & CStr(m_TempID), DGB.m_HeadCol, m_TempID)
                        DGB.SetGDColIndex(Me.Name & "ButtomGrid" & CStr(m_TempID))
                        DGB.SetDGColVisible(Me.Name & "ButtomGrid" & CStr(m_TempID))
                    End If
                Case "Delete"
                    If CheckRightEx(m_DeleteRight, m_RightListDs, m_RightGrandDs) = False Then
                        Return
                    End If
                    Delete()
                Case "Print"
                Case "Edit"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then
                        Return
                    End If
                    ' With no current cell in DG, Edit(0) opens a blank record in the selected
                    ' group; otherwise the current row's FID is edited.
                    If DG.CurrentCell Is Nothing Then
                        If TV.SelectedNode IsNot Nothing Then
                            Edit(0)
                        Else
                            ShowMsgBox("请选择组别,如果还没有分组，请先建立分组")
                        End If
                    Else
                        If TV.SelectedNode IsNot Nothing Then
                            If DG.CurrentCell Is Nothing Then
                                Edit(DG.GetGridCurrentRowCellValue("FID"))
                            Else
                                Edit(Val(DG.GetGridCurrentRowCellValue("FID")))
                            End If
                        Else
                            ShowMsgBox("请选择组别,如果还没有分组，请先建立分组")
                        End If
                    End If
                Case "Add"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then
                        Return
                    End If
                    If TV.SelectedNode IsNot Nothing Then
                        Edit(0)
                    Else
                        ShowMsgBox("请选择组别,如果还没有分组，请先建立分组")
                    End If
                Case "Find"
                    FindItem()
                Case "Cut"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then
                        Return
                    End If
                    ' When TV is active, only the group FID is kept and m_JianFItemID is left as
                    ' it is; Past checks m_JianFID first, so a cut group is pasted before any cut
                    ' records.
                    If m_ActiveCtl = 1 Then
                        m_JianFID = TV.SelectedNode.Tag
                        Return
                    Else
                        ' Each cut replaces the earlier list with the FIDs of the rows selected in
                        ' DG now.
                        ReDim m_JianFItemID(DG.SelectedRows.Count)
                        For i As Integer = 0 To DG.SelectedRows.Count - 1 Step 1
                            m_JianFItemID(i) = Val(DG.SelectedRows(i).Cells("FID").Value)
                        Next
                    End If
                Case "Past"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then
                        Return
                    End If
                    If TV.SelectedNode Is Nothing Then
                        Return
                    ElseIf m_JianFID <> 0 Then
                        Dim lNode As TreeNode = TV.SelectedNode
                        Dim sSQl As String
                        Dim iEndLoop As Integer
                        ' Walks from the target node up through its parents and refuses if any of
                        ' them is the cut group. Example: with group 10 cut, pasting onto 30 under
                        ' 20 under 10 meets 10 on the way up and is refused.
                        While iEndLoop = 0
                            If lNode Is Nothing Then
                                Exit While
                            ElseIf Val(lNode.Tag) = m_JianFID Then
                                ShowMsgBox("不能往自身节点或自身节点包含的节点粘贴", MsgBoxStyle.Critical)
                                Return
                            Else
                                lNode = lNode.Parent
                            End If
                        End While
                        sSQl = "update tgroup set fparentid= " & TV.SelectedNode.Tag & " where fid=" & m_JianFID
                        ' Template 1007 also moves the row with the same fid in bsdept, so both
                        ' tables keep the same parent.
                        If m_TempID = 1007 Then
                            sSQl = sSQl & vbCrLf & "update bsdept set fparentid=" & TV.SelectedNode.Tag & " where fid=" & m_JianFID
                        End If
                        ExecNoReturn(sSQl)
                        m_JianFID = 0
                        ShowMsgBox("粘贴成功")
                        TV.InitTree()
                        Return
                    ElseIf m_JianFItemID.Length > 0 And TV.SelectedNode.Tag > 0 Then
                        If m_JianFItemID(0) = 0 Then
                            Return
                        End If
                        Dim sSQl As String = ""
                        For i As Integer = 0 To m_JianFItemID.Length - 1 Step 1
                            sSQl = sSQl & vbCrLf & "update " & m_TableName & " set fparentid= " & TV.SelectedNode.Tag & " where fid=" & m_JianFItemID(i)
                            ' Statements are sent when i Mod 200 is 0 and the remainder after the
                            ' loop. For 450 IDs that is 1 statement at i=0, 200 at i=200, 200 at
                            ' i=400 and the last 49 afterwards.
                            If (i Mod 200) = 0 Then
                                ExecNoReturn(sSQl)
                                sSQl = ""
                            End If
                        Next
                        ' Resets to a single 0 so that another Past does nothing until the next
                        ' Cut.
                        ReDim m_JianFItemID(0)
                        If sSQl <> "" Then
                            ExecNoReturn(sSQl)
                        End If
                        ShowMsgBox("粘贴成功")
                        FillTopGrid()
                        Return
                    End If
                Case Else
                    ' Any other item name is used as the FHKey of a bsbutton row for this
                    ' template; AddDataBaseButton adds such items.
                    ExecDataBaseSQL(m_TempID, e.ClickedItem.Name)
            End Select
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            m_Trans.ButtonClickEnd(sender, e, bCancel)
        End Try

    End Sub
    ''' <summary>
    ''' Saves column widths under the keys Load reads: Me.Name plus m_TempID for DG, and the same
    ''' key with "B" appended for DGB. It also writes both splitter positions to the ini file.
    ''' </summary>
    Private Sub BaseTreeBill_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        DG.SaveColWidth(Me.Name & m_TempID.ToString, "ColWidth")
        DGB.SaveColWidth(Me.Name & m_TempID.ToString & "B", "ColWidth")
        SaveSettingIniFile(m_Path, m_Section, "SplitterDistance" & m_TempID.ToString, SplitContainer1.SplitterDistance.ToString)
        SaveSettingIniFile(m_Path, m_Section, "SplitterDistance1" & m_TempID.ToString, SplitContainer2.SplitterDistance.ToString)
    End Sub
    ''' <summary>
    ''' If the transaction row names an assembly file in FTransPos, creates the type FTransName from
    ''' it in the application folder and calls its init with m_Trans through late binding. The
    ''' plug-in can then handle every hook the form raises.
    ''' </summary>
    Private Sub frmBomView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim FTransPosDs As DataSet = m_BsTransactionDs
            If FTransPosDs IsNot Nothing Then
                If FTransPosDs.Tables(0).Rows.Count > 0 Then
                    If FTransPosDs.Tables(0).Rows(0).Item("FTransPos") <> "" Then
                        Dim method As System.Runtime.Remoting.ObjectHandle = Activator.CreateInstanceFrom(GetAppPath() & "\" & FTransPosDs.Tables(0).Rows(0).Item("FTransPos"), FTransPosDs.Tables(0).Rows(0).Item("FTransName"))
                        Dim obj As Object = method.Unwrap
                        obj.init(m_Trans)
                    End If
                End If
            End If


            m_ActiveCtl = 1
            Dim FValue As Integer = Val(GetIniFileInfo(m_Path, m_Section, "SplitterDistance" & m_TempID.ToString))

            ' Saved positions of 10 or less are ignored; the outer splitter then falls back to
            ' 200, while the inner one keeps its designer value.
            If FValue > 10 Then
                SplitContainer1.SplitterDistance = FValue
            Else
                SplitContainer1.SplitterDistance = 200
            End If
            FValue = Val(GetIniFileInfo(m_Path, m_Section, "SplitterDistance1" & m_TempID.ToString))
            If FValue > 10 Then
                SplitContainer2.SplitterDistance = FValue
            End If
            ' Fixing Panel1 keeps its saved size when the form is resized, and the other panel
            ' absorbs the change.
            SplitContainer1.FixedPanel = FixedPanel.Panel1
            SplitContainer2.FixedPanel = FixedPanel.Panel1

            DG.SetColWidth(Me.Name & m_TempID.ToString, m_Section)
            DGB.SetColWidth(Me.Name & m_TempID.ToString & "B", m_Section)
            DG.SetDGColVisible(Me.Name & CStr(m_TempID))
            DGB.SetDGColVisible(Me.Name & "ButtomGrid" & CStr(m_TempID))

            ' Cleared last, so selection events raised while the layout is restored are still
            ' ignored.
            m_Loading = False
            m_Trans.FormLoadEnd()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Prepares the form and must be called before it loads. Transaction and template datasets,
    ''' m_SQL and m_SQLB are fetched only when still empty, so a caller can supply its own
    ''' beforehand. Everything after that reads the first transaction row.
    ''' </summary>
    Public Sub Run()
        Try
            InitRun()
            m_Trans.m_Bill = Me
            m_Trans.m_EventDt = GetEventDatable(m_TempID)
            m_BranchBill = GetDsRowIndexValue(g_UseBranchManageDt, "FBillID", m_TempID.ToString, "FHRealValue")


            Dim Ds As DataSet
            If m_BsTransactionDs Is Nothing Then
                Ds = GetBsTransaction(m_TempID)
                m_BsTransactionDs = Ds
            Else
                Ds = m_BsTransactionDs
            End If

            If m_BsTemplateDs Is Nothing Then
                m_BsTemplateDs = GetBsTemplate(m_TempID)
            End If


            ' Template query index 1 gives the header query and index 2 the entry query, and both
            ' get the same Hashtable of datasets.
            If m_SQL = "" Then
                Dim hs As New Hashtable
                hs("BsTransactionDs") = m_BsTransactionDs
                hs("BsTemplateDs") = m_BsTemplateDs
                m_SQL = GetSelectSQLByTemplateIDEx(m_TempID, 1, hs)
            End If

            If m_SQLB = "" Then
                Dim hs As New Hashtable
                hs("BsTransactionDs") = m_BsTransactionDs
                hs("BsTemplateDs") = m_BsTemplateDs
                m_SQLB = GetSelectSQLByTemplateIDEx(m_TempID, 2, hs)
            End If
            AddButton(g_ButtonDs_110)

            m_RootTreeText = Ds.Tables(0).Rows(0).Item("FTreeText")
            m_TableName = Ds.Tables(0).Rows(0).Item("FHeadTable")
            m_TableNameEntry = Ds.Tables(0).Rows(0).Item("FEntryTable")
            Me.Text = Ds.Tables(0).Rows(0).Item("FFormName")
            m_FGroupType = Ds.Tables(0).Rows(0).Item("FGroupType")

            DG.MultiSelect = True
            DGB.MultiSelect = True

            ' Branch grouping also needs the template to contain the FHBranch_FHBranchID control;
            ' GetCtlIndex returns -1 when it does not.
            If m_BranchBill = 2 Then 'p普通
                '什么都不用做
            ElseIf m_BranchBill = 3 Then
                If GetCtlIndex(m_BsTemplateDs, "FHBranch_FHBranchID") <> -1 Then
                    TV.m_BranchGroup = True
                End If
            Else
                If g_BranchAccount And g_BranchID <> 0 Then
                    If GetCtlIndex(m_BsTemplateDs, "FHBranch_FHBranchID") <> -1 Then
                        TV.m_BranchGroup = True
                    End If
                End If
            End If

            ' TV is started with the group type rather than the template ID.
            TV.m_TempID = m_FGroupType
            TV.Run()

            InitGrid()
            AddDataBaseButton()
            Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName") & "  共查到" & ExecReturnName("select count(*) a from " & m_TableName & " a where 1=1 ", "a") & "条记录"

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub DG_AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles DG.AEvCMenuItemClicked
        m_Trans.CMenuItemClickedTop(sender, e, bCancel)
    End Sub

    Private Sub DG_AEvDGClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.Click
        Dim bCancel As Boolean
        Try
            m_ActiveCtl = 2 'PelbeNorEnum.ActiveCtl.DataGrid
            m_Trans.DGClickTop(sender, e, bCancel)
        Catch ex As Exception
            ex.ToString()
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as the Edit button but without the idle-session check, and it also checks the
    ''' modify right.
    ''' </summary>
    Private Sub DG_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.DoubleClick
        m_ActiveCtl = 2 'PelbeNorEnum.ActiveCtl.DataGrid
        Dim bCancel As Boolean
        m_Trans.DGDoubleClickTop(sender, e, bCancel)
        If bCancel = True Then
            Return
        End If
        If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then
            Return
        End If
        If DG.CurrentCell Is Nothing Then
            If TV.SelectedNode IsNot Nothing Then
                Edit(0)
            Else
                ShowMsgBox("请选择组别", MsgBoxStyle.OkOnly)
            End If
        Else
            If TV.SelectedNode IsNot Nothing Then
                If DG.CurrentCell Is Nothing Then
                    Edit(DG.GetGridCurrentRowCellValue("FID"))
                Else
                    Edit(Val(DG.GetGridCurrentRowCellValue("FID")))
                End If
            Else
                ShowMsgBox("请选择组别", MsgBoxStyle.OkOnly)
            End If
        End If
    End Sub

    Private Sub DGB_AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles DGB.AEvCMenuItemClicked
        m_Trans.CMenuItemClickedBottom(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' DGB clicks and double-clicks only mark DGB as active and pass the event to m_Trans; there is
    ''' no built-in action.
    ''' </summary>
    Private Sub DGB_AEvDGClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGB.Click
        Dim bCancel As Boolean
        m_ActiveCtl = 3 'PelbeNorEnum.ActiveCtl.DataGridBottom
        m_Trans.DGClickBottom(sender, e, bCancel)
    End Sub
    Private Sub DGB_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGB.DoubleClick
        m_ActiveCtl = 3 'PelbeNorEnum.ActiveCtl.DataGridBottom
        Dim bCancel As Boolean
        m_Trans.DGDoubleClickBottom(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' TV raises two separate click events, and both mark TV active and call the same TreeViewClick
    ''' hook.
    ''' </summary>
    Private Sub TV_AEVTVClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles TV.AEVTVClick
        m_ActiveCtl = 1 'PelbeNorEnum.ActiveCtl.TreeView
        m_Trans.TreeViewClick(sender, e, bCancel)
    End Sub

    Private Sub TV_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TV.Click
        Dim bCancel As Boolean
        m_ActiveCtl = 1 'PelbeNorEnum.ActiveCtl.TreeView
        m_Trans.TreeViewClick(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' Opens the record editor through ClsPub.ShowBaseTextDG, with Me.Parent as its parent and
    ''' Me.Name plus "Edit" as its name. FID 0 means a new record; the selected node's tag is passed
    ''' as FParentID, together with both template datasets. The grids are not reloaded here.
    ''' </summary>
    Private Sub Edit(ByVal FID As Integer)
        Try
            Dim Cls As New Pelbenor.PingTai.SyroDor.ClsPub
            Dim hs As New Hashtable
            If TV.SelectedNode Is Nothing Then
                Return
            End If
            hs("FID") = FID
            hs("FParentID") = Val(TV.SelectedNode.Tag)
            hs("BsTemplateDs") = m_BsTemplateDs
            hs("BsTransactionDs") = m_BsTransactionDs

            Cls.ShowBaseTextDG(Me.Parent, True, Me.Name & "Edit", m_TempID, hs)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Deletes the current DG record and its entries in one batch, wrapped in optional SQL, then
    ''' reloads DG.
    ''' </summary>
    Private Sub Delete()
        Try
            If ShowDelMsg() = MsgBoxResult.No Then
                Return
            End If
            ' m_SaveSqlBefore1 and m_SaveSqlAfter1 act as a cache: "" means not looked up yet and
            ' "-1" means looked up and nothing found, so bsbutton is queried once per form.
            If (m_SaveSqlBefore1 <> "-1") AndAlso (m_SaveSqlBefore1 = "") Then
                ' Holds the column name FHAfterSql when passed to ExecReturnNoName; whatever it
                ' holds afterwards is used as the after-SQL, and an empty value becomes "-1".
                m_SaveSqlAfter1 = "FHAfterSql"
                m_SaveSqlBefore1 = ExecReturnNoName("select * from bsbutton where fhtype=" & m_TempID & " and FHKey='delete'", "FHBeforeSQL", m_SaveSqlAfter1)
                If m_SaveSqlBefore1 = "" Then
                    m_SaveSqlBefore1 = "-1"
                End If
                If m_SaveSqlAfter1 = "" Then
                    m_SaveSqlAfter1 = "-1"
                End If
            End If
            Dim sSQL As String
            ' With a current FID of 57 this gives "DELETE from <header> where fid=57" followed by
            ' the entry delete for feid=57.
            sSQL = "DELETE from " & m_TableName & " where fid=" & Val(DG.GetGridCurrentRowCellValue("FID"))
            sSQL = sSQL & vbCrLf & "DELETE from " & m_TableNameEntry & " where feid=" & Val(DG.GetGridCurrentRowCellValue("FID"))


            ' Placeholders are filled from the current DG row's FID, the current DGB row's FEIndex
            ' and the selected tag, with 0 when there is no tag. The final batch order is
            ' m_SaveSqlBefore, bsbutton before-SQL, both deletes, bsbutton after-SQL,
            ' m_SaveSqlAfter.
            If (m_SaveSqlBefore1 <> "-1") And (m_SaveSqlBefore1 <> "") Then
                Dim FText As String = Replace(m_SaveSqlBefore1, "#FID", Val(DG.GetGridCurrentRowCellValue("FID")))
                FText = Replace(FText, "#FEINDEX", Val(DGB.GetGridCurrentRowCellValue("FEIndex")))
                If TV.SelectedNode IsNot Nothing Then
                    FText = Replace(FText, "#FPARENTID", Val(TV.SelectedNode.Tag))
                Else
                    FText = Replace(FText, "#FPARENTID", "0")
                End If
                sSQL = FText & vbCrLf & sSQL
            End If

            If (m_SaveSqlAfter1 <> "-1") And (m_SaveSqlAfter1 <> "") Then
                Dim FText As String = Replace(m_SaveSqlAfter1, "#FID", Val(DG.GetGridCurrentRowCellValue("FID")))
                FText = Replace(FText, "#FEINDEX", Val(DGB.GetGridCurrentRowCellValue("FEIndex")))
                If TV.SelectedNode IsNot Nothing Then
                    FText = Replace(FText, "#FPARENTID", Val(TV.SelectedNode.Tag))
                Else
                    FText = Replace(FText, "#FPARENTID", "0")
                End If
                sSQL = sSQL & vbCrLf & FText
            End If

            If m_SaveSqlBefore <> "" Then
                Dim FText As String = Replace(m_SaveSqlBefore, "#FID", Val(DG.GetGridCurrentRowCellValue("FID")))
                FText = Replace(FText, "#FEINDEX", Val(DGB.GetGridCurrentRowCellValue("FEIndex")))
                If TV.SelectedNode IsNot Nothing Then
                    FText = Replace(FText, "#FPARENTID", Val(TV.SelectedNode.Tag))
                Else
                    FText = Replace(FText, "#FPARENTID", "0")
                End If
                sSQL = FText & vbCrLf & sSQL

            End If
            If m_SaveSqlAfter <> "" Then
                Dim FText As String = Replace(m_SaveSqlAfter, "#FID", Val(DG.GetGridCurrentRowCellValue("FID")))
                FText = Replace(FText, "#FEINDEX", Val(DGB.GetGridCurrentRowCellValue("FEIndex")))
                If TV.SelectedNode IsNot Nothing Then
                    FText = Replace(FText, "#FPARENTID", Val(TV.SelectedNode.Tag))
                Else
                    FText = Replace(FText, "#FPARENTID", "0")
                End If
                sSQL = sSQL & vbCrLf & FText
            End If


            ExecNoReturn(sSQL)
            ShowMsgBox("删除成功")
            FillTopGrid()

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Loads DGB with the entries of the row just entered in DG, unless loading is still under way,
    ''' the hook cancels, or there is no entry query.
    ''' </summary>
    Private Sub DG_AEvDGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DG.RowEnter
        Dim bCancel As Boolean
        Try
            If m_Loading Then Exit Sub
            m_Trans.TopDGRowEnter(sender, e, bCancel)
            If bCancel = True Then
                Return
            End If
            If m_SQLB = "" Then
                Return
            End If
            Dim sSQL As String = m_SQLB & vbCrLf & " and b.feid=" & Val(DG.GetGridCellValue(e.RowIndex, "FID")) & " order by feindex"
            Dim Ds As DataSet = GetDataSet(sSQL, "DefaultTable")
            FillEntryData(Ds)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the before-SQL and after-SQL of bsbutton row FKey for template FType as one text, after
    ''' filling in the placeholders. If no row matches, sSQl stays empty and nothing runs.
    ''' </summary>
    Private Sub ExecDataBaseSQL(ByVal FType As Integer, ByVal FKey As String)
        Try
            Dim sSQl As String = ""
            Dim sAfterSQL As String = ""
            Dim DsNew As New DataSet
            ' Single quotes in the key are doubled so that the key stays inside its SQL string
            ' literal.
            Dim dS As DataSet = GetDataSet("select * from bsbutton where fhtype=" & CStr(FType) & " and FHKey='" & Replace(FKey, "'", "''") & "'", "DefaultTable")
            If dS.Tables(0).Rows.Count > 0 Then
                sSQl = GetDsValue(dS, 0, "FHBeforeSQL")
                sAfterSQL = GetDsValue(dS, 0, "FHAfterSql")
                sSQl = sSQl & vbCrLf & sAfterSQL
            End If

            If sSQl <> "" Then
                sSQl = Replace(sSQl, "#FID", Val(DG.GetGridCurrentRowCellValue("FID")))
                sSQl = Replace(sSQl, "#FEINDEX", Val(DGB.GetGridCurrentRowCellValue("FEIndex")))

                If TV.SelectedNode IsNot Nothing Then
                    sSQl = Replace(sSQl, "#FPARENTID", Val(TV.SelectedNode.Tag))
                Else
                    sSQl = Replace(sSQl, "#FPARENTID", "0")
                End If
                ' With FHFillData = 1 the SQL must return at least two result sets: the first goes
                ' to DG and a copy of the second to DGB. The copy is needed because a DataTable
                ' can belong to only one DataSet.
                If dS.Tables(0).Rows(0).Item("FHFillData") = 1 Then
                    dS = GetDataSet(sSQl, "DefaultTable")
                    FillData(dS)

                    DsNew.Tables.Add(dS.Tables(1).Copy)
                    FillEntryData(DsNew)
                Else
                    ExecNoReturn(sSQl)
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Reads this template's bsbutton rows. Rows 0 to 7 show or hide buttons that already exist,
    ''' matched by FHName, according to FHInQuery. Later rows with FHInQuery = 1 become new toolbar
    ''' items, whose clicks fall through to ExecDataBaseSQL.
    ''' </summary>
    Private Sub AddDataBaseButton()
        Try
            Dim FMaxIndex As Integer = 8
            Dim sSQl As String = "select * from bsbutton where fhtype=" & CStr(m_TempID)
            Dim dS As DataSet = GetDataSet(sSQl, "DefaultTable")
            If dS Is Nothing Then
                Return
            End If
            If dS.Tables(0).Rows.Count > 0 Then
                For i As Integer = 0 To FMaxIndex - 1 Step 1
                    If GetDsValue(dS, i, "FHInQuery") = 0 Then
                        SetButtonVisible(GetDsValue(dS, i, "FHName"), False)
                    Else
                        SetButtonVisible(GetDsValue(dS, i, "FHName"), True)
                    End If
                Next
            End If
            If dS.Tables(0).Rows.Count > FMaxIndex Then
                For i As Integer = FMaxIndex To dS.Tables(0).Rows.Count - 1 Step 1
                    If GetDsValue(dS, i, "FHInQuery") = 1 Then

                        AddButton(GetDsValue(dS, i, "FHName"), GetDsValue(dS, i, "FHKey"))
                    End If
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Creates a tool strip item of the requested kind, where an unknown kind becomes a button,
    ''' with image key "Default" when none is given. It appends the item to TreeViewTB, or inserts
    ''' it before the item named InsertBefore. If that name is missing, IndexOfKey returns -1,
    ''' Insert throws, and the error is shown.
    ''' </summary>
    Public Sub AddTreeTsButton(ByVal FText As String, ByVal FName As String, ByVal FButtonType As PelbeNorStripButton, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Try
            Dim TsButton As ToolStripItem
            If FButtonType = PelbeNorEnum.PelbeNorStripButton.Normal Then
                TsButton = New ToolStripButton
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.ComboBox Then
                TsButton = New ToolStripComboBox
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.Separator Then
                TsButton = New ToolStripSeparator
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.TextBox Then
                TsButton = New ToolStripTextBox
            Else
                TsButton = New ToolStripButton
            End If
            TsButton.Name = FName
            TsButton.Text = FText
            TsButton.Visible = FVisible
            If ImageKey <> "" Then
                TsButton.ImageKey = ImageKey
            Else
                TsButton.ImageKey = "Default"
            End If
            TsButton.TextImageRelation = TextImageRelation.ImageAboveText

            If InsertBefore = "" Then
                TreeViewTB.Items.Add(TsButton)
            Else
                TreeViewTB.Items.Insert(TreeViewTB.Items.IndexOfKey(InsertBefore), TsButton)
            End If

            TreeViewTB.ResumeLayout(False)
            TreeViewTB.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Sets Checked only on the first item whose name equals the trimmed FName and whose exact
    ''' runtime type is ToolStripButton; other item kinds with that name are skipped.
    ''' </summary>
    Public Sub SetTreeTsButtonPushed(ByVal FName As String, ByVal Pushed As Boolean)
        Dim TsButton As ToolStripItem
        For Each TsButton In TreeViewTB.Items
            If TsButton.Name = Trim(FName) And TsButton.GetType.ToString = "System.Windows.Forms.ToolStripButton" Then
                DirectCast(TsButton, ToolStripButton).Checked = Pushed
                TreeViewTB.ResumeLayout(False)
                TreeViewTB.PerformLayout()
                Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' Changes only the first item whose name equals FName with its spaces trimmed.
    ''' </summary>
    Public Sub SetTreeTsButtonVisible(ByVal FName As String, ByVal FVisible As Boolean)
        Dim TsButton As ToolStripItem
        For Each TsButton In TreeViewTB.Items
            If TsButton.Name = Trim(FName) Then
                TsButton.Visible = FVisible
                TreeViewTB.ResumeLayout(False)
                TreeViewTB.PerformLayout()
                Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' Renames only the first matching item, compared the same way as in SetTreeTsButtonVisible.
    ''' </summary>
    Public Sub ReNameTreeTsButton(ByVal FName As String, ByVal FText As String)
        Dim TsButton As ToolStripItem
        For Each TsButton In TreeViewTB.Items
            If TsButton.Name = Trim(FName) Then
                TsButton.Text = FText
                TreeViewTB.ResumeLayout(False)
                TreeViewTB.PerformLayout()
                Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' TreeViewTB items have no built-in actions; every click is only passed to m_Trans.
    ''' </summary>
    Private Sub TreeViewTB_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TreeViewTB.ItemClicked
        Dim bCancel As Boolean
        m_Trans.TreeViewTBClick(sender, e, bCancel)
    End Sub
End Class
