' Manages which rights each user or role holds. The left tree TVUser lists users or roles; the
' right tree TVRight lists right groups and rights built from tgroup and BsRightList. Ticking a
' right inserts or deletes rows in the matching grant table at once. Selecting a left node sets
' m_UserNo and re-marks the right tree from the stored grants, with m_IsChecking set so no writes
' happen meanwhile. The toolbar switches between the user and role tables and between the
' collapsed and advanced right lists, and it opens frmDataRight. Both trees and all the SQL read
' the shared fields, so those fields must be set before the trees are rebuilt.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.DatabaseAccess
Imports Pelbenor.PingTai.OEMMessage
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.ListGrid
Imports Pelbenor.PingTai.BaseFunction

Public Class frmRight

    ''' <summary>
    ''' Key of the selected user or role, parsed from the left node text; "" means nothing is
    ''' selected, and TVRight_AfterCheck then refuses to write.
    ''' </summary>
    Private m_UserNo As String
    ''' <summary>
    ''' True while TVUser_AfterSelect re-marks the right tree, so any AfterCheck raised then returns
    ''' without touching the database.
    ''' </summary>
    Private m_IsChecking As Boolean
    ''' <summary>
    ''' Source of the left tree: BsUser in user mode, BsJiaoSe in role mode; always switched
    ''' together with m_RightGrandTableName and m_FType.
    ''' </summary>
    Private m_UserTableName As String
    Private m_RightGrandTableName As String
    ''' <summary>
    ''' 0 means the left tree shows users, 1 means it shows roles.
    ''' </summary>
    Dim m_FType As Integer
    ''' <summary>
    ''' 0 lists every right as its own node; 1, the starting value, collapses rights that share a
    ''' GetTextNo key into at most two nodes.
    ''' </summary>
    Dim m_FTypeGaoJi As Integer = 1

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a '...' SQL literal; table names are
    ''' concatenated without it.
    ''' </summary>
    Private Function SqlText(ByVal Value As String) As String
        Return Replace(Value, "'", "''")
    End Function

    Private Function InitUserTree() As Boolean
        Try
            Dim ds1 As DataSet
            ' Skips the row named Admin and keeps only rows whose FDeleted is -150, ordered by
            ' fno.
            ds1 = GetDataSet("select * from " & m_UserTableName & " where FName<>'Admin' and FDeleted=-150 order by fno ", "BsUser")
            Dim i As Long
            TVUser.Nodes.Clear() '先清节点 
            Dim NodeName As String
            Dim _Node As TreeNode
            '先加系统节点 
            If m_FType = 0 Then
                ' The root text doubles as a marker: TVUser_AfterSelect tells the root from real
                ' entries by comparing against these exact strings.
                _Node = TVUser.Nodes.Add("用户")
            Else
                _Node = TVUser.Nodes.Add("角色")
            End If
            If ds1.Tables(0).Rows.Count > 0 Then
                For i = 0 To ds1.Tables(0).Rows.Count - 1
                    ' Text is "fno(FName)", for example "003(Li)"; TVUser_AfterSelect recovers the
                    ' key from this text, so both places must keep the same format.
                    NodeName = Trim(ds1.Tables(0).Rows(i).Item("fno")) & "(" & Trim(ds1.Tables(0).Rows(i).Item("FName")) & ")"
                    TVUser.Nodes(0).Nodes.Add(NodeName)
                Next
                TVUser.ExpandAll()
            End If

        Catch ex As Exception

            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    Private Function InitRightList() As Boolean
        Try
            Dim ds As DataSet
            Dim ds1 As DataSet
            Dim ds2 As DataSet
            Dim i As Long, j As Integer
            Dim k As Long
            Dim _Node As TreeNode
            Dim _Node1 As TreeNode
            Dim _Node2 As TreeNode
            Dim Tmp As String
            Dim TmpHead As String
            Dim B1 As Boolean
            Dim StrSql As String
            TmpHead = ""
            Tmp = ""
            ' Top-level nodes are group -10 plus every child of a visible root group (fparentid=0)
            ' other than -10, ordered by fno.
            ds = GetDataSet("select * from tgroup where ftype=-100 and (fid=-10 or  fparentid in (select fid from tgroup where ftype=-100 and fparentid=0 and fvisible=1 and fid<>-10 )) order by fno", "Group")
            TVRight.Nodes.Clear() '先清节点 
            If ds.Tables("Group").Rows.Count > 0 Then
                For i = 0 To ds.Tables("Group").Rows.Count - 1
                    _Node = TVRight.Nodes.Add(Trim(ds.Tables("Group").Rows(i).Item("FName")))
                    _Node.Tag = "G"
                    '加组 
                    ds2 = GetDataSet("select * from tgroup where ftype=-100 and fparentid=" & ds.Tables("Group").Rows(i).Item("FID") & " and fid not in (select fparentid from sysmanu where fvisible=0) and  fid in (select distinct fparentid from tgroup where ftype=-100) order by fno", "Group")
                    If ds2.Tables(0).Rows.Count > 0 Then
                        For j = 0 To ds2.Tables(0).Rows.Count - 1
                            _Node1 = _Node.Nodes.Add(Trim(ds2.Tables("Group").Rows(j).Item("FName")))
                            _Node1.Tag = "G"
                            '加子组的权限 
                            StrSql = "select a.* from BsRightList a inner join tgroup b on a.fparentid=b.fid where a.FVisible=1 and b.fparentid=" & ds2.Tables("Group").Rows(j).Item("FID") & " order by b.fno,a.fid"
                            ds1 = GetDataSet(StrSql, "RightList")
                            If ds1.Tables("RightList").Rows.Count > 0 Then
                                For k = 0 To ds1.Tables("RightList").Rows.Count - 1
                                    If m_FTypeGaoJi = 0 Then
                                        _Node2 = _Node1.Nodes.Add(Trim(ds1.Tables("RightList").Rows(k).Item("FName")))
                                        _Node2.Tag = Trim(ds1.Tables("RightList").Rows(k).Item("FID"))

                                    Else
                                        ' Collapsed mode: for rows with keys A, A, A and the same
                                        ' GetTextNo key, the first becomes a node tagged with its
                                        ' own FID, the second adds one node named after the first
                                        ' with "查看" replaced by "管理" but tagged with the second
                                        ' FID, and the third adds nothing. Tmp and B1 carry this
                                        ' state from row to row.
                                        If Tmp <> GetTextNo(Trim(ds1.Tables("RightList").Rows(k).Item("FID")), "_") Then
                                            _Node2 = _Node1.Nodes.Add(Trim(ds1.Tables("RightList").Rows(k).Item("FName")))
                                            _Node2.Tag = Trim(ds1.Tables("RightList").Rows(k).Item("FID"))

                                            TmpHead = Trim(ds1.Tables("RightList").Rows(k).Item("FName")).Replace("查看", "管理")

                                            B1 = False
                                            Tmp = GetTextNo(Trim(ds1.Tables("RightList").Rows(k).Item("FID")), "_")
                                        Else
                                            If B1 = False Then
                                                _Node2 = _Node1.Nodes.Add(TmpHead)
                                                _Node2.Tag = Trim(ds1.Tables("RightList").Rows(k).Item("FID"))
                                                B1 = True
                                            End If

                                        End If
                                    End If
                                Next
                            End If
                            '加子组的权限 end
                        Next
                    End If
                    ' The group's own rights are added after its subgroups, reusing ds2 and the
                    ' same collapse rule.
                    StrSql = "select a.* from BsRightList a inner join tgroup b on a.fparentid=b.fid where a.FVisible=1 and b.fparentid=" & ds.Tables("Group").Rows(i).Item("FID") & " order by b.fno,a.fid"
                    ds2 = GetDataSet(StrSql, "RightList")
                    '加组的权限 
                    If ds2.Tables("RightList").Rows.Count > 0 Then
                        For k = 0 To ds2.Tables("RightList").Rows.Count - 1
                            If m_FTypeGaoJi = 0 Then
                                _Node1 = _Node.Nodes.Add(Trim(ds2.Tables("RightList").Rows(k).Item("FName")))
                                _Node1.Tag = Trim(ds2.Tables("RightList").Rows(k).Item("FID"))
                            Else

                                If Tmp <> GetTextNo(Trim(ds2.Tables("RightList").Rows(k).Item("FID")), "_") Then
                                    _Node1 = _Node.Nodes.Add(Trim(ds2.Tables("RightList").Rows(k).Item("FName")))
                                    _Node1.Tag = Trim(ds2.Tables("RightList").Rows(k).Item("FID"))


                                    TmpHead = Trim(ds2.Tables("RightList").Rows(k).Item("FName")).Replace("查看", "管理")

                                    B1 = False

                                    Tmp = GetTextNo(Trim(ds2.Tables("RightList").Rows(k).Item("FID")), "_")

                                Else
                                    If B1 = False Then
                                        _Node1 = _Node.Nodes.Add(TmpHead)
                                        _Node1.Tag = Trim(ds2.Tables("RightList").Rows(k).Item("FID"))
                                        B1 = True
                                    End If
                                End If

                            End If
                        Next
                    End If
                    ds2 = Nothing
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Function

    Private Sub frmRight_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Text = "权限管理"
            m_UserTableName = "BsUser"
            m_RightGrandTableName = "BsRightGrant"

            ' Marks the user-mode button as pressed to match the starting field values.
            TB.Buttons("ToolBarButton3").Pushed = True
            InitUserTree()
            InitRightList()
            ' Removes grant rows whose user or role no longer exists, for both grant tables in one
            ' batch.
            ExecNoReturn("delete from bsrightgrant where fuserid not in (select fno from bsuser) " & _
            "delete from bsrightgrantjiaose where fuserid not in (select fno from bsjiaose)")
        Catch ex As Exception

        End Try

    End Sub

    Private Sub TB_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TB.ButtonClick
        ' The JiaoSe and User cases act only when the mode actually changes, so pressing the
        ' current mode's button does not rebuild the trees or clear the selection.
        Select Case e.Button.Tag

            Case "DataRight"
                Dim frm1 As New frmDataRight
                frm1.ShowDialog()
            Case "DataRightRow"
                Dim frm2 As New frmDataRight
                frm2.m_FType = 1
                frm2.ShowDialog()
            Case "JiaoSe"
                If m_FType = 0 Then
                    ' Clears the selection so no grant can be written under the other table before
                    ' a new role is picked.
                    m_UserNo = ""
                    m_FType = 1
                    m_UserTableName = "BsJiaoSe"
                    m_RightGrandTableName = "BsRightGrantJiaoSe"
                    InitUserTree()
                    InitRightList()
                    TB.Buttons("ToolBarButton3").Pushed = False
                End If
            Case "User"
                If m_FType = 1 Then
                    m_UserNo = ""
                    m_FType = 0
                    m_UserTableName = "BsUser"
                    m_RightGrandTableName = "BsRightGrant"
                    InitUserTree()
                    InitRightList()
                    TB.Buttons("ToolBarButton4").Pushed = False
                End If
            Case "GaoJi"
                ' Pressed means advanced mode (0). Rebuilding changes the node tags, so the root
                ' of the left tree is selected; when that changes the selection, AfterSelect's
                ' root branch clears m_UserNo.
                If e.Button.Pushed Then
                    m_FTypeGaoJi = 0 '高级
                Else
                    m_FTypeGaoJi = 1
                End If
                InitRightList()
                TVUser.SelectedNode = TVUser.Nodes(0)
            Case "Exit"
                Me.Close()
        End Select
    End Sub

    Private Sub TVUser_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TVUser.AfterSelect
        Try
            m_IsChecking = True
            Dim ds As DataSet
            Dim i As Long
            Dim StrSql As String
            Try

                ' Real entries re-read their grants; the root clears the marks and the selection.
                If e.Node.Text <> "用户" And e.Node.Text <> "角色" Then
                    ' Reselecting the same entry returns early; the outer Finally still resets
                    ' m_IsChecking.
                    If m_UserNo = Trim(GetTextNo(e.Node.Text)) Then Exit Sub
                    m_UserNo = Trim(GetTextNo(e.Node.Text))
                    ' Resets the right tree with mode 0, then calls GetAllNodeText with mode 2
                    ' once for each granted FRightID.
                    GetAllNodeText(TVRight.Nodes, "", 0)
                    StrSql = "select * from " & m_RightGrandTableName & " where fuserid='" & SqlText(m_UserNo) & "' order by fuserid"
                    ds = GetDataSet(StrSql, "Rd")
                    If ds.Tables("Rd").Rows.Count > 0 Then
                        For i = 0 To ds.Tables("Rd").Rows.Count - 1
                            GetAllNodeText(TVRight.Nodes, Trim(ds.Tables("Rd").Rows(i).Item("FRightID")), 2)
                        Next
                    End If
                Else
                    GetAllNodeText(TVRight.Nodes, "", 0)
                    m_UserNo = ""
                End If

            Catch ex As Exception
                m_UserNo = ""
                ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            End Try
        Finally
            m_IsChecking = False
        End Try

    End Sub

    Private Sub TVRight_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TVRight.AfterCheck
        Try
            ' Skips events caused by the refresh in TVUser_AfterSelect.
            If m_IsChecking Then Exit Sub
            If m_UserNo = "" Then
                ShowMsgBox("请先选中用户或角色", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' Gives up silently when CheckRight returns False for "010203".
            If CheckRight("010203", True) = False Then Exit Sub
            Dim StrSql As String
            If m_FTypeGaoJi = 0 Then
                ' Group nodes (tag "G") write nothing themselves. GetAllNodeText runs on their
                ' children while m_IsChecking is false, so any AfterCheck raised for a child is
                ' handled like a click.
                If e.Node.Tag <> "G" Then
                    If e.Node.Checked = True Then
                        StrSql = "insert into " & m_RightGrandTableName & "(FUserID,FRightID) values('" & SqlText(Trim(m_UserNo)) & "','" & SqlText(Trim(e.Node.Tag)) & "')"

                    Else
                        StrSql = "delete from " & m_RightGrandTableName & " where fuserid='" & SqlText(m_UserNo) & "' and FRightID='" & SqlText(Trim(e.Node.Tag)) & "'"
                    End If
                    ExecNoReturn(StrSql)
                Else
                    If e.Node.Checked = True Then
                        GetAllNodeText(e.Node.Nodes, "", 1)
                    Else
                        GetAllNodeText(e.Node.Nodes, "", 0)
                    End If
                End If

            Else
                If e.Node.Tag <> "G" Then
                    If e.Node.Checked = True Then
                        ' A tag whose GetTextName part is "001" is granted alone. Any other tag,
                        ' such as the combined "管理" node, grants every BsRightList FID starting
                        ' with its key plus "_", except key_001. [_] makes the underscore literal
                        ' in LIKE.
                        If GetTextName(e.Node.Tag, "_") = "001" Then
                            StrSql = "insert into " & m_RightGrandTableName & "(FUserID,FRightID) values('" & SqlText(Trim(m_UserNo)) & "','" & SqlText(Trim(e.Node.Tag)) & "')"
                        Else
                            StrSql = "insert into " & m_RightGrandTableName & "(FUserID,FRightID) select '" & SqlText(Trim(m_UserNo)) & "',fid from bsrightlist where fid like '" & SqlText(GetTextNo(Trim(e.Node.Tag), "_")) & "[_]%' and FID<>'" & SqlText(GetTextNo(Trim(e.Node.Tag), "_")) & "_001'"
                        End If
                    Else
                        If GetTextName(e.Node.Tag, "_") = "001" Then
                            StrSql = "delete from " & m_RightGrandTableName & " where fuserid='" & SqlText(m_UserNo) & "' and FRightID='" & SqlText(Trim(e.Node.Tag)) & "'"
                        Else
                            ' The delete mirrors the insert: it removes either the single 001
                            ' right or the key's whole non-001 set for this user or role.
                            StrSql = "delete from " & m_RightGrandTableName & " where fuserid='" & SqlText(m_UserNo) & "' and FRightID like '" & SqlText(GetTextNo(Trim(e.Node.Tag), "_")) & "[_]%' and FRightID<>'" & SqlText(GetTextNo(Trim(e.Node.Tag), "_")) & "_001'"
                        End If
                    End If
                    ExecNoReturn(StrSql)
                Else
                    If e.Node.Checked = True Then
                        GetAllNodeText(e.Node.Nodes, "", 1)
                    Else
                        GetAllNodeText(e.Node.Nodes, "", 0)
                    End If

                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
