' Customizes a tree-and-grid bill form by handling the events of the object passed to Init, and
' branches on the form's template ID. For template -100 (menu groups) it renames and adds toolbar
' buttons, marks one top-level group visible for the front end, colours that group red in the
' tree, deletes menu links and rebuilds user rights from the expanded menu tree. Template -105
' toggles group visibility, 1142 adds export and an example form, and -116 narrows the grid query.
' Init must run before any event arrives, because every handler reads m_Trans.m_Bill. Most click
' branches set bCancel to suppress the form's own handling of the button.
Imports System.Data.OleDb
Imports System.Drawing
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.RalteZa
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.FlowCtl
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.PelbeNorPublicEnum


Public Class BaseManage
    ''' <summary>
    ''' The event source, and the way in to the bill form (m_Bill) whose tree TV, grid DG and
    ''' toolbar the handlers read and change. WithEvents lets the Handles clauses below bind to it.
    ''' </summary>
    Private WithEvents m_Trans As BaseTreeDGEvnet

    Public Sub Init(ByVal obj As Object)
        ' Assigning to a WithEvents field attaches the handlers. obj is converted implicitly to
        ' BaseTreeDGEvnet, so an object of another type throws here.
        m_Trans = obj
    End Sub
    '删除功能
    Private Sub Delete(ByVal FID As Integer)
        Try
            ' Removes the menu links of group FID after the user confirms. When the grid's current
            ' row has an FNo, bsrightlist rows whose fid starts with that FNo followed by at least
            ' one more character are deleted too (LIKE 'FNo_%': FNo "0102" removes "01021" but not
            ' "0102"). Quotes in FNo are doubled so the literal stays intact. Both statements go
            ' in one batch.
            If ShowDelMsg() = MsgBoxResult.No Then
                Exit Sub
            End If
            Dim StrSql As String
            '删除功能时把节点ID下的子节点的所有功能关联删除掉...

            If (m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FNo").Trim <> "") Then
                StrSql = "delete from bsrightlist where fid like '" & m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FNo").Replace("'", "''") & "_%'"
            Else
                StrSql = ""
            End If
            ' With an empty FNo, the batch begins with a bare line break, so only the sysmanu
            ' delete runs.
            StrSql = StrSql & vbCrLf & "delete from sysmanu where fparentid=" & FID
            ExecNoReturn(StrSql)
            ' The cached rows no longer match the database after the delete, so the form's
            ' references to them are cleared.
            m_Trans.m_Bill.m_Ds = Nothing
            m_Trans.m_Bill.DG.m_DataTable = Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    Private Sub m_Trans_AEvButtonClick1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        ' Menu-group template. Each tree node's Tag holds a group fid and is read with Val, and
        ' the root has Tag 0. Button names are matched exactly here, while some later checks
        ' lower-case the name first.
        If m_Trans.m_Bill.m_TempID = -100 Then
            Select Case e.ClickedItem.Name
                Case "Delete" '删除功能
                    bCancel = True
                    If Not (m_Trans.m_Bill.TV.SelectedNode Is Nothing) Then
                        Delete(Val(m_Trans.m_Bill.TV.SelectedNode.Tag))
                    End If
                Case "Use" '使能菜单组显示
                    bCancel = True
                    If Not (m_Trans.m_Bill.TV.SelectedNode Is Nothing) Then
                        If (Val(m_Trans.m_Bill.TV.SelectedNode.Tag) <> 0) Then
                            ' Only a direct child of the root (parent Tag 0) may become the
                            ' front-end group. The batch hides every top-level -100 group except
                            ' -10, then shows the chosen one. Among the top-level groups other
                            ' than -10, only the chosen one stays visible. The two updates are
                            ' separated only by a space, which SQL Server accepts as two
                            ' statements. Rights entries with fparentid>0 are then hidden.
                            If Val(m_Trans.m_Bill.TV.SelectedNode.Parent.Tag) = 0 Then
                                Dim strSql As String
                                strSql = "update tgroup set fvisible=0 where FType=-100 and fparentid=0 and fid<>-10 " & _
                                "update tgroup set fvisible=1 where fid=" & Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                                strSql += vbCrLf + "update BsRightList set FVisible=0 where fparentid>0"
                                Call ExecNoReturn(strSql)
                                ' Order matters here. ShowVisiblemenu re-reads the newly visible
                                ' group to recolour the tree. ReSetRightlist then expands the menu
                                ' under that group to regrant rights.
                                m_Trans.m_Bill.ReNameTreeTsButton("ShowText", m_Trans.m_Bill.TV.SelectedNode.Text)
                                Call ShowVisiblemenu()
                                Call ReSetRightlist()
                                Call ShowMsgBox("修改成功", MsgBoxStyle.OkOnly)
                            Else
                                Call ShowMsgBox("只有顶层的菜单组才能设置为可见", MsgBoxStyle.Critical)
                            End If
                        Else
                            ' Selecting the root hides every top-level group except -10 and leaves
                            ' the rights untouched.
                            Dim strSql As String
                            strSql = "update tgroup set fvisible=0 where FType=-100 and fparentid=0 and fid<>-10 "
                            Call ExecNoReturn(strSql)
                            m_Trans.m_Bill.ReNameTreeTsButton("ShowText", "当前系统:无")
                            Call ShowVisiblemenu()
                            Call ShowMsgBox("修改成功", MsgBoxStyle.OkOnly)
                        End If
                    End If
                Case "LiuCheng" '流程图
                    If Not (m_Trans.m_Bill.TV.SelectedNode Is Nothing) Then
                        Dim MyFrm As New frmFlowDesigner()
                        MyFrm.m_MenuID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                        MyFrm.ShowDialog()
                    End If
                Case "QuanXian" '权限
                    ' The root node (Tag 0) has no parent and is no menu.
                    If Not (m_Trans.m_Bill.TV.SelectedNode Is Nothing OrElse m_Trans.m_Bill.TV.SelectedNode.Parent Is Nothing) Then
                        Dim MyPub As New SyroDor.ClsPub
                        Dim Hs As New Hashtable
                        ' Opens the edit form of template -123 with the selected menu id, the grid
                        ' row's FHKey and the parent group's id, passed in the Hashtable.
                        Hs("TempID") = Val(m_Trans.m_Bill.TV.SelectedNode.Tag) '切换主菜单
                        Hs("FHKey") = m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHKey").Trim
                        Hs("FHParentID") = Val(m_Trans.m_Bill.TV.SelectedNode.Parent.Tag) '子菜单对应的父菜单
                        MyPub.ShowEdit(-123, 0, Hs)
                    End If

                Case "Cut" '剪切
                    ' Cut goes ahead only when the grid is the active control. From the tree it is
                    ' cancelled.
                    If m_Trans.m_Bill.m_ActiveCtl <> ActiveCtl.DG Then
                        bCancel = True
                    End If
                Case "Export" '导出
                    bCancel = True
                    ' Export writes the selected group out through ExportOneRow, using its fid.
                    If Not (m_Trans.m_Bill.TV.SelectedNode Is Nothing) Then
                        ExportOneRow(Val(m_Trans.m_Bill.TV.SelectedNode.Tag))
                    End If
            End Select
        End If
        ' In template -105, Use and UnUse set fvisible to 1 or 0 on a top-level group of type
        ' -105. Unlike template -100, other groups are not touched, so several can be visible.
        ' "UnUse" is matched case-insensitively, while "Use" is matched exactly.
        If m_Trans.m_Bill.m_TempID = -105 Then
            If e.ClickedItem.Name = "Use" Then
                bCancel = True
                If Not (m_Trans.m_Bill.TV.SelectedNode Is Nothing) Then
                    If (Val(m_Trans.m_Bill.TV.SelectedNode.Tag) <> 0) Then
                        If Val(m_Trans.m_Bill.TV.SelectedNode.Parent.Tag) = 0 Then
                            Dim strSql As String
                            strSql = "update tgroup set fvisible=1 where FType=-105 and fid=" & Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                            Call ExecNoReturn(strSql)
                            Call ShowMsgBox("修改成功", MsgBoxStyle.OkOnly)
                        End If
                    End If
                End If
            End If
            If e.ClickedItem.Name.ToLower = "unuse" Then
                bCancel = True
                If Not (m_Trans.m_Bill.TV.SelectedNode Is Nothing) Then
                    If (Val(m_Trans.m_Bill.TV.SelectedNode.Tag) <> 0) Then
                        If Val(m_Trans.m_Bill.TV.SelectedNode.Parent.Tag) = 0 Then
                            Dim strSql As String
                            strSql = "update tgroup set fvisible=0 where FType=-105 and fid=" & Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                            Call ExecNoReturn(strSql)
                            Call ShowMsgBox("修改成功", MsgBoxStyle.OkOnly)
                        End If
                    End If
                End If
            End If
        End If
        ' Template 1142 works on PTBaseFunction. Export loads the row for the grid's FID and hands
        ' ExportOneRow the data, the table name and a delete statement for the same fid. Nothing
        ' happens when no row matches.
        If m_Trans.m_Bill.m_TempID = 1142 Then
            If e.ClickedItem.Name.ToLower = "export" Then
                bCancel = True
                If Not (m_Trans.m_Bill.DG.CurrentCell Is Nothing) Then
                    If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then
                        Exit Sub
                    End If
                    Dim ds As DataSet = GetDataSet("select * from PTBaseFunction where fid=" & (Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FID"))), "DefaultTable")
                    If ds.Tables(0).Rows.Count = 0 Then
                        Exit Sub
                    End If
                    Call ExportOneRow(ds, "PTBaseFunction", "delete from PTBaseFunction where fid=" & (Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FID"))))
                End If
            End If
            ' LiZi opens form EventFunction1143 (template 1143) under the bill's parent control,
            ' passing the current row's FID as FHFuncNoID.
            If e.ClickedItem.Name = "LiZi" Then
                If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then
                    Exit Sub
                End If
                Dim MyPub As New SyroDor.ClsPub
                Dim Hs As New Hashtable
                Hs("FHFuncNoID") = Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FID"))
                MyPub.ShowFrom(CType(m_Trans.m_Bill, Control).Parent, True, "EventFunction1143", 1143, Hs)
            End If
        End If
    End Sub

    Private Sub m_Trans_AEvButtonClickEnd(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClickEnd
        ' Runs after the form has done its own work for a button. Adding or editing a group may
        ' change the top-level groups, so the tree is rebuilt when needed and the red highlight
        ' redone. After a delete, only the highlight and the label are refreshed. Any error is
        ' swallowed.
        Try
            If m_Trans.m_Bill.m_TempID = -100 Then
                If e.ClickedItem.Name = "AddGroup" Then
                    Call ReInit()
                    Call ShowVisiblemenu()
                ElseIf e.ClickedItem.Name = "EditGroup" Then
                    Call ReInit()
                    Call ShowVisiblemenu()
                ElseIf e.ClickedItem.Name = "DelGroup" Then
                    Call ShowVisiblemenu()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If m_Trans.m_Bill.m_TempID = -100 Then
                ' Template -100 setup: Use is shown and relabelled, flow-chart and rights buttons
                ' are added, the group and link buttons are renamed, and Add is hidden.
                m_Trans.m_Bill.SetButtonVisible("Use", True)
                m_Trans.m_Bill.ReNameButton("Use", "使可见")
                m_Trans.m_Bill.AddButton("流程图", "LiuCheng", PelbeNorStripButton.Button, "", "", True)
                m_Trans.m_Bill.AddButton("权限管理", "QuanXian", PelbeNorStripButton.Button, "", "", True)

                m_Trans.m_Bill.ReNameButton("AddGroup", "新增菜单")
                m_Trans.m_Bill.ReNameButton("EditGroup", "修改菜单")
                m_Trans.m_Bill.ReNameButton("DelGroup", "删除菜单")

                m_Trans.m_Bill.SetButtonVisible("Add", False)
                m_Trans.m_Bill.ReNameButton("Edit", "关联单据")
                m_Trans.m_Bill.ReNameButton("Delete", "删除关联")
                ' For PingTai login the tree is left as the form built it. Other logins get a tree
                ' of top-level groups from InitTree.
                If g_LoginType = "PingTai" Then
                Else
                    InitTree()
                End If

                ' ShowVisiblemenu runs again after the ShowText label is added, so the label
                ' receives the visible group's name.
                m_Trans.m_Bill.AddTreeTsButton("", "ShowText", PelbeNorStripButton.Label, "", "", True)
                Call ShowVisiblemenu()
            End If
            If m_Trans.m_Bill.m_TempID = -105 Then
                ' The listed login types get Use and UnUse. Any other login loses the group, find,
                ' cut and paste buttons, and the tree is reloaded with only the -105 groups that
                ' have FVisible=1.
                If g_LoginType = "WorkLogin" Or g_LoginType = "PingTai" Or g_LoginType = "PelbeNorSys" Then
                    m_Trans.m_Bill.SetButtonVisible("Use", True)
                    m_Trans.m_Bill.SetButtonVisible("UnUse", True)
                Else
                    m_Trans.m_Bill.SetButtonVisible("AddGroup", False)
                    m_Trans.m_Bill.SetButtonVisible("EditGroup", False)
                    m_Trans.m_Bill.SetButtonVisible("DelGroup", False)


                    m_Trans.m_Bill.SetButtonVisible("Find", False)
                    m_Trans.m_Bill.SetButtonVisible("Cut", False)
                    m_Trans.m_Bill.SetButtonVisible("Past", False)

                    m_Trans.m_Bill.TV.TV.Nodes.Clear()
                    Dim StrSql As String
                    StrSql = "select * from tgroup where FType=-105 and FVisible=1 "
                    m_Trans.m_Bill.TV.m_SQL = StrSql
                    m_Trans.m_Bill.TV.InitTree()
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 1142 Then
                m_Trans.m_Bill.AddButton("例子", "LiZi", "", "", True)
            End If
            If m_Trans.m_Bill.m_TempID = -116 Then
                ' Template -116 narrows both the original and the current query to rows with
                ' a.FBillID=0. The clause starts with "and", so both strings must already hold a
                ' WHERE on a table aliased a.
                m_Trans.m_Bill.m_SQLOrg += " and a.FBillID=0 "
                m_Trans.m_Bill.m_SQL += " and a.FBillID=0 "
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub InitTree()
        Try
            ' Rebuilds the root's children from the top-level -100 groups, ordered by FNo and
            ' excluding -31, -10 and -32. The root is selected first, and its old children are
            ' cleared before AddTreeNode so groups are not duplicated. The highlight is then
            ' reapplied to the new nodes.
            m_Trans.m_Bill.TV.SelectedNode = m_Trans.m_Bill.TV.TV.Nodes(0)
            Dim StrSql As String
            Dim Ds As DataSet
            StrSql = "select * from tgroup where ftype=-100 and fparentid=0 and fid not in (-31,-10,-32) order by fno"
            Ds = GetDataSet(StrSql, "DefaultTable")
            m_Trans.m_Bill.TV.TV.Nodes(0).Nodes.Clear()
            AddTreeNode(Ds.Tables(0), m_Trans.m_Bill.TV.TV.Nodes(0))
            Call ShowVisiblemenu()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the visible group found by the last ShowVisiblemenu call, so the next call can find
    ''' its node and turn it back to black. It is Nothing until the first call.
    ''' </summary>
    Dim m_DtMenuVisible As DataTable
    Private Sub ShowVisiblemenu()
        Try
            ' First the previous highlight is undone: the old group's node goes back to black if
            ' it is still in the tree. Only row 0 is used, so one visible group is assumed.
            If Not (m_DtMenuVisible Is Nothing) Then
                If m_DtMenuVisible.Rows.Count > 0 Then
                    Dim Node As TreeNode
                    Node = m_Trans.m_Bill.FindNode(m_Trans.m_Bill.TV.TV.Nodes(0), m_DtMenuVisible.Rows(0)("FID").ToString)
                    If Not (Node Is Nothing) Then
                        Node.ForeColor = Color.Black
                    End If
                Else
                    m_Trans.m_Bill.ReNameTreeTsButton("ShowText", "前台可见菜单组：无")
                End If
            End If
            Dim strSql As String = ""
            ' Next the table is re-read. The first top-level -100 group with fvisible=1 (other
            ' than -10) has its name shown on the ShowText label and its node coloured red; with
            ' no such group, the label reads "none". Example: if group 5 was red and Use made
            ' group 7 visible, 5 turns black and 7 turns red.
            m_DtMenuVisible = GetDataTable("select * from tgroup where FType=-100 and fparentid=0 and fvisible=1 and fid<>-10", "FName")
            If m_DtMenuVisible.Rows.Count > 0 Then
                strSql = "前台可见菜单组：" & m_DtMenuVisible.Rows(0)("FName")
                m_Trans.m_Bill.ReNameTreeTsButton("ShowText", strSql)
                Dim Node As TreeNode
                Node = m_Trans.m_Bill.FindNode(m_Trans.m_Bill.TV.TV.Nodes(0), m_DtMenuVisible.Rows(0)("FID").ToString)
                If Not (Node Is Nothing) Then
                    Node.ForeColor = Color.Red
                End If
            Else
                m_Trans.m_Bill.ReNameTreeTsButton("ShowText", "前台可见菜单组：无")
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub ReInit()
        Try
            '比如修改时将前台的菜单组属性改变了
            Dim Node As TreeNode
            ' The tree is rebuilt only when a node tagged -31 is found under the root, and, as at
            ' load, not for PingTai login (its tree keeps -31/-10/-32). Errors here are ignored.
            Node = m_Trans.m_Bill.FindNode(m_Trans.m_Bill.TV.TV.Nodes(0), "-31")
            If Not (Node Is Nothing) And g_LoginType <> "PingTai" Then
                InitTree()
            End If
        Catch ex As Exception

        End Try
    End Sub
    '刷新权限中用户权限
    Private Sub ReSetRightlist()
        Try
            Dim Ds As DataSet
            ' Rebuilds user rights for the menu tree under the visible group. The cleanup batch
            ' removes rows from both grant tables whose right or user no longer exists. Each
            ' expanded row with a nonzero FTransID is then passed to SetRightList with its parent
            ' id, FTransID as text, its own fid, right type 1 and True.
            Ds = MutiManuExpand()
            Dim I As Integer
            Dim StrSql As String = ""
            '把缓存中的所有不在BsRightlist中的数据删掉.
            StrSql = "delete from bsRightGrant where frightid not in (select fid from bsrightlist)"
            StrSql = StrSql & vbCrLf & "delete from bsRightGrant where fuserid not in (select fno from bsuser)"
            StrSql = StrSql & vbCrLf & "delete from bsrightgrantjiaose where frightid not in (select fid from bsrightlist)"
            StrSql = StrSql & vbCrLf & "delete from bsrightgrantjiaose where fuserid not in (select fno from bsuser)"
            ExecNoReturn(StrSql)
            For I = 0 To Ds.Tables(0).Rows.Count - 1
                If Ds.Tables(0).Rows(I)("FTransID") <> 0 Then
                    Dim FParentID As Integer = Ds.Tables(0).Rows(I)("FParentID")
                    Dim FUserID As String = Ds.Tables(0).Rows(I)("FTransID")
                    Dim FFindID As Integer = Ds.Tables(0).Rows(I)("FID")
                    Dim FRightType As Integer = 1
                    SetRightList(FParentID, FUserID, FFindID, FRightType, True)
                End If
            Next
            ' StrSql still holds the cleanup batch, so the same deletes run once more after the
            ' SetRightList calls.
            If StrSql.Trim <> "" Then
                ExecNoReturn(StrSql)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

#Region "菜单关联明细Start"
    '数据的主体数据是由菜单组 ,没有登记菜单关联数据的菜单也显示出来,数据中的 fhtransname ,fhtranstype 为空即可..
    Function MutiManuExpand() As DataSet
        ' Expands the groups under the visible top-level group into a depth-first list. A group
        ' with several sysmanu rows yields one row per link. On an error the message is shown and
        ' the function returns Nothing.
        Dim StrSql As String = ""
        Dim Ds As DataSet
        Try
            ' #TBom works as a stack. Its seeds are the children of @FPID (the first visible
            ' top-level group other than -10 and -32), skipping groups that are the parent of a
            ' hidden sysmanu row. They are inserted in descending FNo order, and -10 is added
            ' last. Each pass moves the row with the highest fiid into #TBom1 and pushes its
            ' children, again in descending FNo order. Example: children 02 and 01 get fiid 1 and
            ' 2, and -10 gets 3. Output is -10 and its subtree first, then 01 and its subtree,
            ' then 02.
            StrSql = "Set nocount on      " _
                & vbCrLf & "create table #TBom (fiid int not null identity(1,1),FID int ,Expend int not null default(0))      " _
                & vbCrLf & "create table #TBom1 (fiid int not null identity(1,1),FID int ,Expend int not null default(0))    " _
                & vbCrLf & "declare @FPID int   " _
                & vbCrLf & "select top 1 @FPID=fid from tgroup where FType=-100 and fparentid=0 and fvisible=1 and fid<>-10  and fid<>-32 " _
                & vbCrLf & "insert into #TBom(FID,Expend)  " _
                & vbCrLf & "select FID ,0 Expend  from tgroup where FType=-100 and fparentid=@FPID and fid not in       " _
                & vbCrLf & "(select fparentid from sysmanu where fvisible=0) Order by FNo desc      " _
                & vbCrLf & "insert into #TBom(FID,Expend)   values(-10,0)   " _
                & vbCrLf & "declare @FID int      " _
                & vbCrLf & "while exists(select * from #TBom where Expend=0 )      " _
                & vbCrLf & "begin" _
                & vbCrLf & "select top 1 @FID=FID from #TBom where Expend=0 order by fiid desc      " _
                & vbCrLf & "insert into #TBom1(FID,Expend)      " _
                & vbCrLf & "select FID,Expend from #TBom where FID=@FID       " _
                & vbCrLf & "delete from  #TBom  where FID=@FID      " _
                & vbCrLf & "insert into #TBom(FID,Expend)      " _
                & vbCrLf & "select FID ,0 Expend  from tgroup where FType=-100 and fparentid=@FID  and fid not in (select fparentid from sysmanu where fvisible=0) Order by FNo desc      " _
                & vbCrLf & "End" _
                & vbCrLf & "select b.FID,b.FNo,b.FName,(case when b.fparentid=@FPID then 0 else b.fparentid end) FParentID,isnull(c.FTypeID,0) FTransID,isnull(c.FHTransName,'') FHTransName,isnull(c.FHTransType,'') FHTransType,isnull(c.FHKey,'') FHKey from #TBom1 a inner join tgroup b on a.fid=b.fid left join sysmanu " _
                & vbCrLf & "c on b.fid=c.fparentid      " _
                & vbCrLf & "order by a.fiid      " _
                & vbCrLf & "drop table #TBom      " _
                & vbCrLf & "drop table #TBom1      " _
                & vbCrLf & "Set nocount off      "
            ' In the result, direct children of @FPID report FParentID 0. If no group is visible,
            ' @FPID stays null and only the subtree of -10 is returned.
            Ds = GetDataSet(StrSql, "DefaultTable")
            Return Ds
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function

#End Region
End Class
