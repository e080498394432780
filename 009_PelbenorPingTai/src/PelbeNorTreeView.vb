' Shows groups from the tgroup table as a tree whose levels are loaded from the database on
' demand, with a root tagged 0 standing for groups whose fparentid is 0. Run reads the settings
' row from bstransaction, builds the base query in m_SQL and calls InitTree, which lists the
' top-level groups; selecting a node then runs FillTreeNodes for its children. A node's Checked
' flag marks that its children have been loaded, and FillTreeNodes tests it first. CutGroup
' followed by Past moves a group under another by rewriting its fparentid and rebuilding the tree.
Imports Pelbenor.PingTai.BaseFunction

Namespace PelbeNorDataView
Public Class PelbeNorTreeView
    ''' <summary>
    ''' Key of the bstransaction row that supplies the root label, group type and detail table name;
    ''' Run loads nothing while it is 0.
    ''' </summary>
    Public m_TempID As Integer
    ''' <summary>
    ''' Matched against tgroup.FType; 0 means take it from the settings row.
    ''' </summary>
    Public m_FGroupType As Integer
    Public m_RootTreeText As String

    ''' <summary>
    ''' Only Rows(0) is read, for FTreeText, FGroupType and FHeadTable.
    ''' </summary>
    Public m_BsTransactionDs As DataSet
    ''' <summary>
    ''' Group recorded by CutGroup for the next Past; 0 means nothing is pending.
    ''' </summary>
    Public m_JianFID As Integer
    ''' <summary>
    ''' Ends in an FType condition, so callers append further "and" clauses and an order.
    ''' </summary>
    Public m_SQL As String
    Public m_ShowDetail As Boolean
    Public m_BranchGroup As Boolean
    ''' <summary>
    ''' Handlers can set bCancel to stop the lazy load that follows a selection; AEVTVClick and
    ''' AEVAfterCheck raise the same flag, but it is not read afterwards.
    ''' </summary>
    Public Event AEvTreeViewAfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean)

    Public Event AEVTVClick(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)

    Public Event AEVAfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean)

    Public Property SelectedNode() As System.Windows.Forms.TreeNode
        Get
            Return TV.SelectedNode
        End Get
        Set(ByVal Value As System.Windows.Forms.TreeNode)
            TV.SelectedNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the tree with only the root and top-level groups; m_SQL must already hold the base
    ''' query, which Run sets. Unlike Run, a missing settings row comes from GetBsTransaction and an
    ''' unset group type falls back to m_TempID.
    ''' </summary>
    Public Sub InitTree()
        If m_BsTransactionDs Is Nothing Then
            m_BsTransactionDs = GetBsTransaction(m_TempID)
        End If
        If m_FGroupType = 0 Then
            m_FGroupType = m_TempID
        End If
        If m_RootTreeText = "" Then
            m_RootTreeText = m_BsTransactionDs.Tables(0).Rows(0).Item("FTreeText")
        End If
        TV.Nodes.Clear()

        Dim ds As DataSet
        Dim RootNode As System.Windows.Forms.TreeNode
        Dim str As String
        ' Keeps top-level groups tied to a branch whose parent is the current branch, plus those
        ' with FHBranchID 0.
        If m_BranchGroup And PelbeNorEnum.g_BranchID <> 0 Then
            str = m_SQL & " and fparentid=0 and (FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & PelbeNorEnum.g_BranchID & ") or FHBranchID=0)" & " Order by FNo"
        Else
            str = m_SQL & " and fparentid=0 Order by FNo"
        End If
        ds = GetDataSet(str, "DefaultTable")

        RootNode = TV.Nodes.Add(m_RootTreeText)
        RootNode.ImageIndex = 0
        RootNode.SelectedImageIndex = 0
        ' Tag 0 matches the fparentid of top-level groups; Checked marks the root as already
        ' filled.
        RootNode.Tag = 0
        RootNode.Checked = True
        AddTreeNode(ds.Tables(0), RootNode)
        TV.Nodes(0).Expand()
    End Sub
    ''' <summary>
    ''' Order matters: the settings row must exist before root text and group type are read from it,
    ''' and m_SQL must be built before InitTree. Any failure, such as a missing row, is shown as a
    ''' message instead of being thrown.
    ''' </summary>
    Public Sub Run()
        Try
            If m_TempID <> 0 AndAlso m_BsTransactionDs Is Nothing Then
                m_BsTransactionDs = GetDataSet("select * from bstransaction where fid=" & m_TempID, "BT")
            End If
            If m_RootTreeText = "" AndAlso m_TempID <> 0 Then
                m_RootTreeText = m_BsTransactionDs.Tables(0).Rows(0).Item("FTreeText")
            End If
            If m_FGroupType = 0 Then
                m_FGroupType = m_BsTransactionDs.Tables(0).Rows(0).Item("FGroupType")
            End If
            m_SQL = "select * from tgroup where FType=" & m_FGroupType & " "


            InitTree()


            TV.HideSelection = False
            TV.FullRowSelect = True
            TV.ShowPlusMinus = True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub TV_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterCheck
        Dim bCancel As Boolean
        RaiseEvent AEVAfterCheck(sender, e, bCancel)
    End Sub
    Private Sub TV_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterSelect
        Dim bCancel As Boolean
        RaiseEvent AEvTreeViewAfterSelect(sender, e, bCancel)
        If bCancel Then Exit Sub

        FillTreeNodes()

        ' Marks the node as loaded so a later selection does not add its children again; this also
        ' fires AfterCheck.
        e.Node.Checked = True
    End Sub
    ''' <summary>
    ''' A node with shown children is refused, the root (Tag 0) is never deleted, and the node
    ''' leaves the view only when DeleteGroup does not return -1.
    ''' </summary>
    Public Sub DelGroup()
        Try
            If TV.SelectedNode Is Nothing Then
                Exit Sub
            End If

            If TV.SelectedNode.Nodes.Count > 0 Then
                ShowMsgBox("还有子组别，不能删除", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If MessageBox.Show("你确认要删除此条记录吗？", "Confirm", MessageBoxButtons.YesNo) = DialogResult.No Then
                Exit Sub
            End If


            If TV.SelectedNode.Tag > 0 Then
                If DeleteGroup(TV.SelectedNode.Tag) <> -1 Then
                    TV.SelectedNode.Remove()
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the selected node, skipping it when Checked says it is already filled or its Tag is 0.
    ''' Child groups are added first, then, with m_ShowDetail, rows of the table named in FHeadTable
    ''' whose fparentid is this group, passed to AddTreeNode with 1 as third argument.
    ''' </summary>
    Private Sub FillTreeNodes(Optional ByVal ReFlash As Boolean = False)
        Dim WhereStr As String
        Dim OrderBy As String
        Dim ds As DataSet
        Try
            If TV.SelectedNode.Checked = True Then Exit Sub
            Dim FParentID As Integer
            FParentID = TV.SelectedNode.Tag
            If FParentID <> 0 Then
                WhereStr = m_SQL & " and fparentid=" & FParentID

                OrderBy = " Order by FNo"
                ds = GetDataSet(WhereStr & OrderBy, "DefaultTable")
                AddTreeNode(ds.Tables(0), TV.SelectedNode)
                If m_ShowDetail Then
                    WhereStr = "select FID,FNo,FHName FName ,FParentID from " & m_BsTransactionDs.Tables(0).Rows(0).Item("FHeadTable") & " where fparentid=" & FParentID

                    OrderBy = "  Order by FNo"
                    ds = GetDataSet(WhereStr & OrderBy, "DefaultTable")

                    AddTreeNode(ds.Tables(0), TV.SelectedNode, 1)
                End If

                TV.SelectedNode.Expand()
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Walks from the top ancestor down to the group, looking only among the previous node's
    ''' children, so each level must be loaded before the next lookup. Rows are read backwards
    ''' because GetGroupPath puts the group itself at level 0: path 7 under 3 under 1 arrives as
    ''' 7,3,1 and is visited 1,3,7. Once a step is not found, nd stays Nothing and later rows are
    ''' skipped.
    ''' </summary>
    Public Sub ExpandAndSelectTreeNode(ByVal FParentID As Integer)
        Dim ds As DataSet
        Dim i As Integer
        Dim nd As System.Windows.Forms.TreeNode
        Try
            ds = GetGroupPath(FParentID)
            nd = TV.Nodes(0)
            If ds Is Nothing Then Exit Sub
            For i = ds.Tables(0).Rows.Count - 1 To 0 Step -1
                If Not nd Is Nothing Then
                    nd = FindNode(nd, ds.Tables(0).Rows(i).Item("FID").ToString)
                    If Not nd Is Nothing Then
                        TV.SelectedNode = nd
                        ' Selecting normally loads the node through AfterSelect; this covers a
                        ' handler setting bCancel or the node already being selected, when no load
                        ' happened.
                        If nd.Checked = False Then
                            FillTreeNodes()
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a T-SQL batch that climbs from FID through fparentid links into a temp table, one
    ''' level per pass, then returns the rows joined back to tgroup in ascending level. Returns
    ''' Nothing if the query throws.
    ''' </summary>
    Public Function GetGroupPath(ByVal FID As Integer) As DataSet
        Dim Cmd As String
        Try
            Cmd = "create table #BomGroupRevByID" & vbCrLf
            Cmd = Cmd & "(" & vbCrLf
            Cmd = Cmd & "FInterID int," & vbCrLf
            Cmd = Cmd & "FParentID int," & vbCrLf
            Cmd = Cmd & "Levelcode Int " & vbCrLf
            Cmd = Cmd & ")  " & vbCrLf
            Cmd = Cmd & "declare @FInterID int" & vbCrLf
            Cmd = Cmd & "DECLARE @LevelCode      int             --组别层次代码  " & vbCrLf
            Cmd = Cmd & "set @FInterID=" & FID & vbCrLf
            Cmd = Cmd & "select @LevelCode=0  " & vbCrLf
            Cmd = Cmd & "insert  #BomGroupRevByID(FInterID,FParentID,Levelcode) select FID,FParentID,@LevelCode as Levelcode from tgroup where FID=@FInterID  " & vbCrLf
            ' Continues while the last level found exactly one row, so it stops when a parent id
            ' has no tgroup row, as with 0 above a top-level group; FID 7 under 3 under 1 yields
            ' levels 0, 1, 2. Reaching level 50 raises an error, bounding a chain that never ends.
            Cmd = Cmd & "while (select Count(*) from #BomGroupRevByID where Levelcode=@Levelcode)=1  " & vbCrLf
            Cmd = Cmd & "begin" & vbCrLf
            Cmd = Cmd & "insert  #BomGroupRevByID(FInterID,FParentID,Levelcode)  " & vbCrLf
            Cmd = Cmd & "select a.FID,a.FParentID,@LevelCode+1 as Levelcode from tgroup a,#BomGroupRevByID b  " & vbCrLf
            Cmd = Cmd & "where a.FID=b.FParentID and Levelcode=@LevelCode  " & vbCrLf
            Cmd = Cmd & "select  @LevelCode=@LevelCode+1  " & vbCrLf
            Cmd = Cmd & "if @LevelCode =50 " & vbCrLf
            Cmd = Cmd & "RAISERROR ('层数过多，无法展开', 16, 1)" & vbCrLf
            Cmd = Cmd & "End" & vbCrLf
            Cmd = Cmd & "select a.*,b.* from #BomGroupRevByID a inner join tgroup b on a.finterid=b.fid order by levelcode " & vbCrLf
            Cmd = Cmd & "drop table #BomGroupRevByID"

            GetGroupPath = GetDataSet(Cmd)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Compares only direct children's Tag with FKey; deeper nodes need a level-by-level walk as in
    ''' ExpandAndSelectTreeNode.
    ''' </summary>
    Public Function FindNode(ByVal nd As System.Windows.Forms.TreeNode, ByVal FKey As String) As System.Windows.Forms.TreeNode
        Dim ndTemp As System.Windows.Forms.TreeNode
        Try


            If nd.Nodes.Count > 0 Then
                For Each ndTemp In nd.Nodes
                    If ndTemp.Tag = FKey Then
                        Return ndTemp
                    End If
                Next
            End If

            Return Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Same direct-child search as FindNode, but selecting the match fires AfterSelect and its lazy
    ''' load.
    ''' </summary>
    Public Function FindNodeAndSelected(ByVal nd As System.Windows.Forms.TreeNode, ByVal FKey As String) As System.Windows.Forms.TreeNode
        Dim ndTemp As System.Windows.Forms.TreeNode
        Try


            If nd.Nodes.Count > 0 Then
                For Each ndTemp In nd.Nodes
                    If ndTemp.Tag = FKey Then
                        TV.SelectedNode = ndTemp
                        Return ndTemp
                    End If
                Next
            End If

            Return Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return Nothing
        End Try

    End Function
    Public Sub CutGroup()
        If TV.SelectedNode Is Nothing Then Exit Sub
        m_JianFID = TV.SelectedNode.Tag
    End Sub
    Public Sub Past()
        Dim SourceNd As System.Windows.Forms.TreeNode
        Dim IsOK As Integer
        Try
            If TV.SelectedNode Is Nothing Then Exit Sub
            Dim Cmd As String
            ' Tag 0 is the root, so pasting there makes the group top-level.
            If m_JianFID > 0 And TV.SelectedNode.Tag >= 0 Then
                SourceNd = TV.SelectedNode
                ' Climbs from the target through its parents until past the root; meeting the cut
                ' group means the target is that group or inside it. Example: cut 5, target path 0
                ' > 2 > 5 > 9: from 9 the walk reaches 5 and refuses.
                Do Until IsOK = 1
                    If SourceNd Is Nothing Then
                        Exit Do
                    End If
                    If Val(SourceNd.Tag) = m_JianFID Then
                        ShowMsgBox("不能往自身节点或自身节点包含的节点粘贴")
                        Exit Sub
                    End If
                    SourceNd = SourceNd.Parent

                Loop

                Cmd = "update tgroup set fparentid= " & CLng(TV.SelectedNode.Tag) & " where fid=" & m_JianFID

                ExecNoReturn(Cmd)
                m_JianFID = 0
                MsgBox("粘贴成功")
                ' Rebuilding collapses every loaded branch, so they load again on selection.
                InitTree()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub


    Private Sub TV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TV.Click
        Dim bCancel As Boolean
        RaiseEvent AEVTVClick(sender, e, bCancel)

    End Sub

    Private Sub PelbeNorTreeView_AEVAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean) Handles Me.AEVAfterCheck

    End Sub

End Class
End Namespace
