Imports Pelbenor.PingTai.BaseFunction

''' <summary>
''' Tree and list picker opened by ClsPub.SelItemTreeViewList: the group tree (tgroup rows of
''' m_SQLTree, under a root named m_RootTreeText) on the left, the records on the right. The root
''' shows m_Ds when one was given, else every record of m_SQLTreeData; a group shows the records
''' whose a.fparentid is that group. Double-click, Enter or "选择" returns the current record in
''' m_SelDataRow with m_Selected = 1; "退出" leaves m_Selected = 0.
''' </summary>
Public Class frmGroupSelectItem
    Public m_HeadCol As Collection
    Public m_Ds As DataSet
    Public m_BsTemplateDs As DataSet
    Public m_BsTransactionDs As DataSet
    Public m_FilterCol As Collection        'fixed filter; ClsPub has already put it into m_SQL
    Public m_RootTreeText As String = ""
    Public m_SQL As String = ""
    Public m_FSettingName As String = ""    'key of the saved column widths
    Public m_SQLTreeData As String = ""     'records, to be narrowed by a.fparentid
    Public m_SQLTree As String = ""         'tgroup rows of the tree
    Public m_SelParentID As Integer
    Public m_Selected As Integer
    Public m_SelDataRow As DataRow
    Private m_ListDt As DataTable           'records now in the grid
    Private m_Loaded As Boolean

    Private Sub frmGroupSelectItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Kept between showings (g_SelectedBsItem), so the tree and grid are built once.
            If m_Loaded Then Exit Sub
            m_Loaded = True
            DG.m_HeadCol = m_HeadCol
            DG.ReadOnly = True
            DG.m_MsgTitle = GetCustName()
            DG.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            DG.MultiSelect = False
            DG.InitRun()
            If m_FSettingName <> "" Then DG.SetColWidth(m_FSettingName)
            If m_SQLTreeData = "" Then m_SQLTreeData = m_SQL

            Dim RootNode As TreeNode = TV.Nodes.Add(m_RootTreeText)
            RootNode.Tag = 0
            If m_SQLTree <> "" Then
                Dim DsTree As DataSet = GetDataSet(m_SQLTree, "DefaultTable")
                If DsTree IsNot Nothing Then AddGroupNodes(DsTree.Tables(0), RootNode)
            End If
            RootNode.Expand()
            TV.SelectedNode = RootNode
            FillList(0)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub AddGroupNodes(ByVal Dt As DataTable, ByVal Node As TreeNode)
        Dim Children As DataTable = Dt.Clone
        For Each Dr As DataRow In Dt.Select("FParentID=" & Val(Node.Tag), "FNo")
            Children.ImportRow(Dr)
        Next
        If Children.Rows.Count = 0 Then Exit Sub
        AddTreeNode(Children, Node, 0)
        For Each ChildNode As TreeNode In Node.Nodes
            AddGroupNodes(Dt, ChildNode)
        Next
    End Sub

    Private Sub FillList(ByVal FGroupID As Integer)
        Dim Ds As DataSet = Nothing
        If FGroupID = 0 And m_Ds IsNot Nothing Then
            Ds = m_Ds
        ElseIf m_SQLTreeData <> "" Then
            If FGroupID = 0 Then
                Ds = GetDataSet(m_SQLTreeData & " order by a.fno", "DefaultTable")
            Else
                Ds = GetDataSet(m_SQLTreeData & " and a.fparentid=" & FGroupID & " order by a.fno", "DefaultTable")
            End If
        End If
        If Ds Is Nothing Then m_ListDt = Nothing Else m_ListDt = Ds.Tables(0)
        DG.m_DataTable = m_ListDt
    End Sub

    Private Sub TV_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterSelect
        If Not m_Loaded Then Exit Sub
        FillList(CInt(Val(e.Node.Tag)))
    End Sub

    Private Sub SelectRow()
        m_SelDataRow = Nothing
        If m_ListDt IsNot Nothing AndAlso DG.CurrentRow IsNot Nothing Then
            If DG.CurrentRow.Index < m_ListDt.Rows.Count Then m_SelDataRow = m_ListDt.Rows(DG.CurrentRow.Index)
        End If
        m_Selected = IIf(m_SelDataRow Is Nothing, 0, 1)
        Me.Close()
    End Sub

    Private Sub TsSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TsSelect.Click
        SelectRow()
    End Sub

    Private Sub TsExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TsExit.Click
        m_Selected = 0
        Me.Close()
    End Sub

    Private Sub DG_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DG.CellDoubleClick
        If e.RowIndex >= 0 Then SelectRow()
    End Sub

    Private Sub DG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DG.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            SelectRow()
        End If
    End Sub

    Private Sub frmGroupSelectItem_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then m_Selected = 0
    End Sub

    Private Sub frmGroupSelectItem_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If m_FSettingName <> "" Then DG.SaveColWidth(m_FSettingName)
    End Sub
End Class
