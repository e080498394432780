Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.PublicFunction
Public Class frmMainForm
    Public Event ManuItemClick(ByVal sender As System.Object, ByVal e As Object, ByVal FType As Integer)
    Public Event CoMenuClick(ByVal sender As System.Object, ByVal e As Object)
    Public m_ManuDs As System.Data.DataSet
    Private m_FlowCopyDt As System.Data.DataTable '流程
    Private m_FlowGroupID As Integer
    Private m_Http() As String
    Dim m_time As Integer
    Dim m_Path As String '路径
    Public M_LoginText As String   '登入时显示的数据库信息
    Public m_CustName As String
    Dim m_Section As String
    Dim m_Trans As New MainFormEvent
    Private m_ShowHelptext As Form
    Private m_AutoExpandMenu As Integer
    Private m_Loading As Boolean
    '''' <summary> 
    '''' 启动 
    '''' </summary> 
    Public Sub INit()
        ' While m_Loading is True, Showflow returns at once. This lets the simulated root clicks
        ' below build the tree without drawing a diagram for every root.
        m_Loading = True
        ' Splitter positions live in FormSeting.ini in the application folder, under a section
        ' named after the form. SaveInitSetting writes the same keys.
        m_Path = GetAppPath() + "\FormSeting.ini"
        m_Section = Me.Name
        m_AutoExpandMenu = Val(GetSysItem("AutoExpandMenu", 0))
        Dim tempVal As Integer = Val(GetIniFileInfo(m_Path, m_Section, "SplitContainer1"))
        ' Val returns 0 for a missing key, so any stored distance below 50 falls back to the
        ' default.
        If tempVal < 50 Then
            SplitContainer1.SplitterDistance = 251
        Else
            SplitContainer1.SplitterDistance = tempVal
        End If
        tempVal = Val(GetIniFileInfo(m_Path, m_Section, "SplitContainer2"))
        If tempVal < 50 Then
            SplitContainer2.SplitterDistance = 128
        Else
            SplitContainer2.SplitterDistance = tempVal
        End If

        tempVal = Val(GetIniFileInfo(m_Path, m_Section, "SplitContainer3"))
        If tempVal < 50 Then
            SplitContainer3.SplitterDistance = 251
        Else
            SplitContainer3.SplitterDistance = tempVal
        End If
        Label1.Text = m_CustName
        TreeManu.ImageList = Ilst
        Dim i As Integer
        TreeManu.Nodes.Clear()
        For i = 0 To m_ManuDs.Tables(0).Rows.Count - 1
            ' Non-admin users never see root rows with FID -13, -12, -27 or -10.
            If g_UserID.ToLower() <> "admin" And (m_ManuDs.Tables(0).Rows(i).Item("FID") = -13 Or m_ManuDs.Tables(0).Rows(i).Item("FID") = -12 Or m_ManuDs.Tables(0).Rows(i).Item("FID") = -27 Or m_ManuDs.Tables(0).Rows(i).Item("FID") = -10) Then Continue For
            ' FParentID 0 marks a root row. Roots always get the book icon.
            If m_ManuDs.Tables(0).Rows(i).Item("FParentID") = 0 Then
                Dim ChildNode As New TreeNode
                ' Name holds FID, which is matched against FParentID by Val when children load.
                ' Tag holds FTransID, which the favourites menu checks.
                ChildNode.Name = m_ManuDs.Tables(0).Rows(i).Item("FID")
                ChildNode.Text = m_ManuDs.Tables(0).Rows(i).Item("FName")
                ChildNode.Tag = m_ManuDs.Tables(0).Rows(i).Item("FTransID")
                ChildNode.ImageKey = "book2_2.ico"
                ChildNode.SelectedImageKey = "book2_2.ico"
                Dim fnt As New Font("宋体", 12)
                ChildNode.NodeFont = fnt
                TreeManu.Nodes.Add(ChildNode)
                If m_AutoExpandMenu = 1 Then
                    ' MouseButtons.None keeps the right-click branch from opening CoMenu during
                    ' the simulated click.
                    Dim e3 As New TreeNodeMouseClickEventArgs(ChildNode, MouseButtons.None, 0, 0, 0)
                    TreeManu_NodeMouseClick(TreeManu, e3)
                End If
            End If
        Next
        Dim tpItem As ToolStripItem
        tpItem = New ToolStripButton
        tpItem.Name = "UserMenu"
        tpItem.Text = "添加到常用菜单"
        CoMenu.Items.Add(tpItem)
        tpItem = New ToolStripButton
        tpItem.Name = "EditMenu"
        tpItem.Text = "管理常用菜单"
        CoMenu.Items.Add(tpItem)
        GroupBox1.Text = "使用技巧(单击显示下一条) F1帮助"
        Label3.Text = GetJiQiao()
        InitmsgGrid()

        ' Only the panel is collapsed here. The grid is still loaded, and Timer1 keeps refreshing
        ' it.
        If GetSysItem("MainFormNotShowMsg", 0) = "1" Then
            Me.GroupBox1.Visible = False
            Me.DGMSG.Visible = False
            Me.SplitContainer2.IsSplitterFixed = False
            SplitContainer2.Panel1Collapsed = True
        End If
        m_Loading = False
        If Me.TreeManu.Nodes.Count > 0 Then
            Me.TreeManu.SelectedNode = Me.TreeManu.Nodes(0)
        End If
        
        If Me.TreeManu.SelectedNode IsNot Nothing Then
            Showflow(TreeManu.SelectedNode.Name)
        Else
            If TreeManu.Nodes.Count > 0 Then
                Showflow(TreeManu.Nodes(0).Name)
            End If

        End If
        

    End Sub

    Private Sub TreeManu_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeManu.NodeMouseClick
        Dim bLoadingChildren As Boolean = False
        Try
            ' The favourites menu opens only on a right-click of a leaf node.
            If e.Node.ImageKey = "DefaultPanel.ico" And e.Button = MouseButtons.Right Then
                Me.CoMenu.Show(TreeManu, e.X, e.Y)
            End If
            ' A book node shows its own flow. A leaf shows its parent's flow.
            If e.Node.ImageKey = "book2_2.ico" Then
                Showflow(e.Node.Name)
            ElseIf e.Node.ImageKey = "DefaultPanel.ico" Then
                If e.Node.Parent IsNot Nothing Then
                    Showflow(e.Node.Parent.Name)
                End If
            End If
            Dim i As Integer, j As Integer
            ' Checked marks a node whose children are already loaded. It is set before loading so
            ' that later clicks do not add the children again. Children are built only on the
            ' first click.
            If e.Node.Checked = False Then
                e.Node.Checked = True
                bLoadingChildren = True
                For j = 0 To m_ManuDs.Tables(0).Rows.Count - 1
                    If g_UserID.ToLower() <> "admin" And (m_ManuDs.Tables(0).Rows(j).Item("FID") = -13 Or m_ManuDs.Tables(0).Rows(j).Item("FID") = -12 Or m_ManuDs.Tables(0).Rows(j).Item("FID") = -27) Then Continue For
                    If m_ManuDs.Tables(0).Rows(j).Item("FParentID") = Val(e.Node.Name) Then
                        Dim TempNode As New TreeNode
                        TempNode.Name = m_ManuDs.Tables(0).Rows(j).Item("FID")
                        TempNode.Text = m_ManuDs.Tables(0).Rows(j).Item("FName")
                        TempNode.Tag = m_ManuDs.Tables(0).Rows(j).Item("FTransID")
                        Dim fnt As New Font("宋体", 9)
                        TempNode.NodeFont = fnt
                        ' A row with FTransID gets the leaf icon. With FTransID 0, a row gets the
                        ' book icon when FHTransName is set or when any row names it as parent.
                        ' Otherwise it gets the leaf icon. The icon key later decides right-click
                        ' and flow handling.
                        If m_ManuDs.Tables(0).Rows(j).Item("FTransID") <> 0 Then
                            If (j Mod 2) = 0 Then

                                TempNode.ImageKey = "DefaultPanel.ico"
                                TempNode.SelectedImageKey = "DefaultPanel.ico"
                            Else

                                TempNode.ImageKey = "DefaultPanel.ico"
                                TempNode.SelectedImageKey = "DefaultPanel.ico"
                            End If

                        ElseIf m_ManuDs.Tables(0).Rows(j).Item("FTransID") = 0 And m_ManuDs.Tables(0).Rows(j).Item("FHTransName").ToString().Trim() <> "" Then
                            TempNode.ImageKey = "book2_2.ico"
                            TempNode.SelectedImageKey = "book2_2.ico"
                        Else
                            If (j Mod 2) = 0 Then
                                TempNode.ImageKey = "DefaultPanel.ico"
                                TempNode.SelectedImageKey = "DefaultPanel.ico"
                            Else

                                TempNode.ImageKey = "DefaultPanel.ico"
                                TempNode.SelectedImageKey = "DefaultPanel.ico"
                            End If
                            For i = 0 To m_ManuDs.Tables(0).Rows.Count - 1

                                If m_ManuDs.Tables(0).Rows(i).Item("FParentID") = m_ManuDs.Tables(0).Rows(j).Item("FID") Then

                                    TempNode.ImageKey = "book2_2.ico"
                                    TempNode.SelectedImageKey = "book2_2.ico"
                                    Exit For
                                End If
                            Next
                        End If
                        e.Node.Nodes.Add(TempNode)
                    End If
                Next
                e.Node.Expand()
                bLoadingChildren = False

            End If
            ' Help for a node with FTransID is looked up by that template id with group 0. Help
            ' for any other node is looked up by its own FID as group with template 0.
            For i = 0 To m_ManuDs.Tables(0).Rows.Count - 1
                If m_ManuDs.Tables(0).Rows(i).Item("FID") = Val(e.Node.Name) Then

                    If m_ManuDs.Tables(0).Rows(i).Item("FTransID") <> 0 Then
                        GetHelp(m_ManuDs.Tables(0).Rows(i).Item("FTransID"), "Title", 0)
                    Else

                        GetHelp(0, "Title", Val(e.Node.Name))

                    End If
                End If

            Next

        Catch ex As Exception
            If bLoadingChildren Then
                e.Node.Nodes.Clear()
                e.Node.Checked = False
            End If
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Public Sub SaveInitSetting()
        Try
            ' Errors while saving settings are ignored, so closing the form is never blocked.
            DGMSG.SaveColWidth(Me.Name + "2", "ColWidth")
            '保存宽度
            SaveSettingIniFile(m_Path, m_Section, "SplitContainer1", SplitContainer1.SplitterDistance)
            SaveSettingIniFile(m_Path, m_Section, "SplitContainer2", SplitContainer2.SplitterDistance)
            SaveSettingIniFile(m_Path, m_Section, "SplitContainer3", SplitContainer3.SplitterDistance)
        Catch ex As Exception

        End Try
    End Sub


    Private Sub frmMainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.SaveInitSetting()
    End Sub

    Private Sub frmMainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F1 Then
            ShowSystemHelp(0, 0, "0", Nothing)
        End If
    End Sub

    Private Sub frmMainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' KeyPreview lets F1 reach the form's KeyDown even when a child control has focus.
            Me.KeyPreview = True
            Me.WindowState = FormWindowState.Maximized
            '--------------以下为设置要登入的中间层
            Dim DS As DataSet = GetDataSet("select * from bssystemprofile where fkey='MainFormTransName' or fkey='MainFormTransClass'", "DefaultTable")
            Dim TransID As String
            Dim ChuAnID As String
            If DS IsNot Nothing Then
                If DS.Tables(0).Rows.Count > 0 Then
                    ' The two profile rows can come back in either order, so the first row's FKey
                    ' decides which row holds which value. Both keys must exist.
                    If DS.Tables(0).Rows(0).Item("FKey").trim() = "MainFormTransName" Then
                        ChuAnID = DS.Tables(0).Rows(0).Item("FValue").trim()
                        TransID = DS.Tables(0).Rows(1).Item("FValue").trim()
                    Else
                        TransID = DS.Tables(0).Rows(0).Item("FValue").trim()
                        ChuAnID = DS.Tables(0).Rows(1).Item("FValue").trim()
                    End If
                    If ChuAnID <> "" Then
                        Dim h As System.Runtime.Remoting.ObjectHandle
                        ' ChuAnID is an assembly file in the application folder, and TransID is a
                        ' type in it. The instance is late-bound and receives m_Trans, through
                        ' which it can cancel or take over grid filling, menu items and
                        ' double-clicks.
                        h = Activator.CreateInstanceFrom(GetAppPath() & "\" & ChuAnID, TransID)
                        Dim PelbeNorHelpForm6 As Object
                        PelbeNorHelpForm6 = h.Unwrap
                        Call PelbeNorHelpForm6.init(m_Trans)
                      
                    End If
                End If
            End If
            m_Trans.m_DG = Me.DGMSG
            m_Trans.FormLoadEnd()
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try

    End Sub

  
    Private Sub TreeManu_NodeMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeManu.NodeMouseDoubleClick
        ' A double-click opens the item only after a single click has loaded and checked the node.
        If e.Node.Checked Then
            RaiseEvent ManuItemClick(sender, e, 2)
        End If
    End Sub

    Private Sub CoMenu_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CoMenu.ItemClicked
        Try
            Dim SqlStr As String
            If e.ClickedItem.Name = "UserMenu" Then
                If Me.TreeManu.SelectedNode IsNot Nothing Then
                    ' Only nodes tied to a transaction (a nonzero Tag) can become favourites.
                    If Val(Me.TreeManu.SelectedNode.Tag) <> 0 Then
                        '增加到用户菜单
                        SqlStr = "delete from PelbeNorUseMenu where FHMenuID=" & Val(Me.TreeManu.SelectedNode.Name) & " and FHUserID=" & g_UserFID & vbCrLf _
                        & "insert into PelbeNorUseMenu(FHMenuID,FHUserID) values(" & Val(Me.TreeManu.SelectedNode.Name) & "," & g_UserFID & ")"
                        ExecNoReturn(SqlStr)
                    Else
                        ShowMsgBox("未对应到单据，不能添加到常用菜单", MsgBoxStyle.OkOnly)
                    End If
                End If
            ElseIf e.ClickedItem.Name = "EditMenu" Then
                '弹出管理常用菜单界面
                Dim tpfrm As New Pelbenor.PingTai.GalveTia.frmUserManu
                tpfrm.ShowDialog()
            End If
            ' CoMenuClick is raised after the built-in handling for every item clicked.
            RaiseEvent CoMenuClick(sender, e)
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try

    End Sub
    Private Sub Flow_SubFuncClickEvent(ByVal sender As Object, ByVal e As FlowCtl.SubFuncClickEventArgs)

    End Sub
    Private Sub Showflow(ByVal FID As String)
        Try
            If m_Loading Then Return

            ' The flow copy table is loaded once per form instance, and only its first 500 rows.
            If m_FlowCopyDt Is Nothing Then
                m_FlowCopyDt = GetDataTable("select top 500 * from PelbeNorFlowCopy", "DefaultTable")
            End If
            ' A menu found as FHGroupID in the flow copy table is redirected to its FHPGroupID.
            ' Any other menu uses its own FID as the group. iRow is reused to hold that group id.
            Dim iRow As Integer = GetDsRowIndex(m_FlowCopyDt, "FHGroupID", FID)
            If iRow <> -1 Then
                iRow = m_FlowCopyDt.Rows(iRow).Item("FHPGroupID")
                ' This returns when the group is unchanged, so the diagram is redrawn only when
                ' the group actually changes.
                If iRow = m_FlowGroupID Then Return
                m_FlowGroupID = iRow
            Else
                If Val(FID) = m_FlowGroupID Then Return
                m_FlowGroupID = Val(FID)
            End If

            ' Group 0 draws nothing, and the previous diagram stays on screen.
            If m_FlowGroupID <> 0 Then
                Me.FlowCtl1.m_MenuID = m_FlowGroupID
                Me.FlowCtl1.ShowFlow()
            End If
        Catch ex As Exception
            m_FlowGroupID = 0
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try


    End Sub
    '获取起用技巧
    Private Function GetJiQiao() As String
        Try
            Dim SqlStr As String
            ' The current tip is the row with fparentid=1. Each call moves that marker to the next
            ' higher fid, or wraps to the lowest fid when none is higher. With fids 3, 5 and 9 and
            ' the marker on 9, the next call returns tip 3. If no row has the marker, the subquery
            ' yields NULL, the NOT EXISTS test is true, and the rotation starts from the lowest
            ' fid. Because the marker is stored in the table, every call changes shared state.
            SqlStr = "set nocount on if not exists(select * from PelbeNorJiQiao where fid >(select fid from PelbeNorJiQiao where fparentid=1))"
            SqlStr = SqlStr & vbCrLf & "begin"
            SqlStr = SqlStr & vbCrLf & "update PelbeNorJiQiao set fparentid=0 where fparentid=1"
            SqlStr = SqlStr & vbCrLf & "update PelbeNorJiQiao set fparentid=1 where fid=(select top 1 fid from PelbeNorJiQiao  order by fid)"
            SqlStr = SqlStr & vbCrLf & "select top 1 * from PelbeNorJiQiao  order by fid"
            SqlStr = SqlStr & vbCrLf & "End"
            SqlStr = SqlStr & vbCrLf & "else"
            SqlStr = SqlStr & vbCrLf & "begin"
            SqlStr = SqlStr & vbCrLf & "declare @FID INT"
            SqlStr = SqlStr & vbCrLf & "SELECT TOP 1 @FID=FID from PelbeNorJiQiao where fid >(select fid from PelbeNorJiQiao where fparentid=1) order by fid"
            SqlStr = SqlStr & vbCrLf & "update PelbeNorJiQiao set fparentid=0 where fparentid=1"
            SqlStr = SqlStr & vbCrLf & "update PelbeNorJiQiao set fparentid=1 where fid=@FID"
            SqlStr = SqlStr & vbCrLf & "select  * from PelbeNorJiQiao where fid =@fid "
            SqlStr = SqlStr & vbCrLf & "end  set nocount off "
            GetJiQiao = ExecReturnName(SqlStr, "FHJiQiao")
        Catch ex As Exception
            GetJiQiao = ""
        End Try
    End Function

    Private Sub GetHelp(ByVal FHTempID As Integer, ByVal FHMapName As String, ByVal FHGroupID As Integer)
        Try
            GroupBox1.Text = "简介"
            Label3.Text = ""
            RichTextBox1.Clear()
            Dim helpstring As String = "select FHText from PelbeNorHelp where FHTempID=@FHTempID and FHMapName=@FHMapName and FHGroupID=@FHGroupID"
            Dim connt As New SqlClient.SqlConnection(GetConnString())
            Dim adapt As New SqlClient.SqlDataAdapter(helpstring, connt)
            adapt.SelectCommand.Parameters.AddWithValue("@FHTempID", FHTempID)
            adapt.SelectCommand.Parameters.AddWithValue("@FHMapName", If(FHMapName, ""))
            adapt.SelectCommand.Parameters.AddWithValue("@FHGroupID", FHGroupID)
            Dim sqlcom As New SqlClient.SqlCommandBuilder(adapt)
            Dim MyDs As New DataSet("WenJianGuanLi")
            adapt.Fill(MyDs, "WenJianGuanLi")
            ' With no help row, Label3 stays blank under the title 简介.
            If MyDs.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If
            Dim rowdel As DataRow = MyDs.Tables("WenJianGuanLi").Rows(0)
            Dim by() As Byte = rowdel("FHText")
            ' FHText holds RTF as bytes in the system ANSI code page. The hidden RichTextBox turns
            ' that RTF into plain text for Label3.
            Dim tempStr As String = System.Text.Encoding.Default.GetString(by, 0, by.Length)
            RichTextBox1.Rtf = tempStr
            Label3.Text = Me.RichTextBox1.Text
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub InitmsgGrid()
        Try


            DGMSG.m_ColorRow = 1

            DGMSG.ReadOnly = True
            DGMSG.m_HeadCol = PackageHeadTextEx(2)
            DGMSG.ReadOnly = True
            DGMSG.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            DGMSG.m_DokHeadCol = PackageDatableToCollection(GetDataSet("select * from PelbeNorDbTitle where FHTempID =2", "DefaultTable").Tables(0))
            Dim i As Integer
            ' m_HeadCol is walked from 1. Every column except FBiller, FHMsg and FHCDate is
            ' hidden.
            For i = 1 To Me.DGMSG.m_HeadCol.Count
                If Me.DGMSG.m_HeadCol(i)("MapName") = "FBiller" Or DGMSG.m_HeadCol(i)("MapName") = "FHMsg" Or Me.DGMSG.m_HeadCol(i)("MapName") = "FHCDate" Then
                    Continue For
                End If
                Me.DGMSG.m_HeadCol(i)("Visible") = 0
            Next

            DGMSG.InitRun()
            ' The key Me.Name + "2" must match the one used in SaveInitSetting, or saved widths
            ' are lost.
            DGMSG.SetColWidth(Me.Name + "2", "ColWidth")

            InitMsg()

            DGMSG.AddContextMenu("刷新", "FHReflash")
            DGMSG.AddContextMenu("已读", "FHadRead")
            DGMSG.AddContextMenu("查看单据", "ViewBill")
            DGMSG.AddContextMenu("查看信息", "ViewMsg")
            DGMSG.AddContextMenu("关闭定期提醒", "CloseDT")

            ' 300000 ms is five minutes between message refreshes.
            Timer1.Interval = 300000
            Timer1.Start()
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

        Label3.Text = GetJiQiao()
        GroupBox1.Text = "使用技巧(单击显示下一条) F1帮助"
    End Sub

    Private Sub DGMSG_AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles DGMSG.AEvCMenuItemClicked
        Try
            ' A plug-in can set bCancel to handle any menu item itself.
            Me.m_Trans.CMenuItemClicked(sender, e, bCancel)
            If bCancel Then Return
            Dim SqlStr As String = ""
            If e.ClickedItem.Name = "ViewBill" Then
                Dim FHTempID As Integer
                FHTempID = Val(DGMSG.GetGridCurrentRowCellValue("FHTempID"))
                Dim FID As Integer
                FID = Val(DGMSG.GetGridCurrentRowCellValue("FHBillID"))
                If FID = 0 Or FHTempID = 0 Then Return
                Dim tpShow As New ClsPub
                tpShow.ShowEdit(FHTempID, FID, Nothing)


            ElseIf e.ClickedItem.Name = "FHadRead" Then
                If DGMSG.SelectedRows Is Nothing Then Return
                Dim i As Integer
                For i = 0 To DGMSG.SelectedRows.Count - 1
                    ' One update per selected row is sent in a single batch.
                    SqlStr = SqlStr & vbCrLf & "update BsMsg set FHadRead=1 where  FID=" & Val(DGMSG.SelectedRows(i).Cells("FID").Value)
                Next
                If SqlStr.Trim <> "" Then
                    ExecNoReturn(SqlStr)
                    InitMsg()
                End If
            ElseIf e.ClickedItem.Name = "ViewMsg" Then
                Dim FHTempID As Integer
                FHTempID = 2
                Dim FID As Integer
                FID = Val(DGMSG.GetGridCurrentRowCellValue("FID"))
                If FID = 0 Or FHTempID = 0 Then Return
                Dim tpShow As New ClsPub
                tpShow.ShowEdit(FHTempID, FID, Nothing)
            ElseIf e.ClickedItem.Name = "CloseDT" Then
                If DGMSG.SelectedRows Is Nothing Then Return
                Dim i As Integer
                For i = 0 To DGMSG.SelectedRows.Count - 1
                    ' This closes the reminder definition the message came from, not the message
                    ' row.
                    SqlStr = SqlStr & vbCrLf & "update a set FHClosedID=55 from PelbeNorDingQiTiXing a,BsMsg b where a.fid=b.FHTiXingID and b.fid=" & Val(DGMSG.SelectedRows(i).Cells("FID").Value)
                Next
                If SqlStr <> "" Then
                    ExecNoReturn(SqlStr)
                    ShowMsgBox("关闭成功", MsgBoxStyle.OkOnly)
                End If
            ElseIf e.ClickedItem.Name = "FHReflash" Then
                InitMsg()
            End If


        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try


    End Sub
    Public Sub InitMsg()

        Dim bCancel As Boolean
        ' A plug-in that sets bCancel supplies or skips the grid data itself.
        Me.m_Trans.FillData(bCancel)
        If bCancel Then Return
        ' The query lists unread messages sent to this user or to everyone (FHAccManID 0) whose
        ' send date is empty or already past. It returns at most 10000 rows, oldest fid first.
        Dim SqlStr As String = "select top 10000 1 FInDb,t1.FNo FHAccMan,a.FNo,a.FHMsg,t1.FName FHAccMan_FHFHAccName,a.FHCDate,a.FHDate,a.FID,a.FBiller,a.FParentID,t1.FID FHAccMan_FHAccManID,a.FHBillID,a.FHTempID" & _
        " from BsMsg a" & _
        " left join BsUser t1 on a.FHAccManID=t1.FID WHERE 1=1 and a.FHadRead=0 and (fhaccmanid=" & g_UserFID & " or fhaccmanid=0)" & " and (FHSendDate is null or FHSendDate<=getdate()) order by a.fid"
        Me.DGMSG.m_DataTable = GetDataSet(SqlStr, "DefaultTable").Tables(0)
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '定期获取消息
        InitMsg()
    End Sub

    Private Sub DGMSG_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGMSG.DoubleClick
        Try
            Dim bCancel As Boolean
            Me.m_Trans.DGDoubleClick(sender, e, bCancel)
            If bCancel Then Return
            Dim FHTempID As Integer
            FHTempID = Val(DGMSG.GetGridCurrentRowCellValue("FHTempID"))
            Dim FID As Integer
            FID = Val(DGMSG.GetGridCurrentRowCellValue("FHBillID"))
            ' A message with no linked bill opens the message itself as template 2, the same as
            ' ViewMsg.
            If FID = 0 Or FHTempID = 0 Then
                FHTempID = 2
                FID = Val(DGMSG.GetGridCurrentRowCellValue("FID"))
                Dim tpShow As New ClsPub
                tpShow.ShowEdit(FHTempID, FID, Nothing)
                Return
            End If

            Dim tpClass As New ClsPub
            tpClass.ShowEdit(FHTempID, FID, Nothing)

        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try


    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If m_ShowHelptext IsNot Nothing Then
            m_ShowHelptext.Close()
            m_ShowHelptext = Nothing
        End If
        ' The timer fires once. It closes the help popup if one is open, then stops.
        Timer2.[Stop]()


    End Sub

  
    Private Sub FlowCtl1_AEvHeadLabelClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles FlowCtl1.AEvHeadLabelClick
        Dim sTreeNode As New TreeNode
        If sender.tag Is Nothing Then Return
        ' The sender's Tag is a DataRow carrying FMenuID, FTempID and FName. A detached node built
        ' from it gives ManuItemClick listeners the same arguments as a menu double-click, with
        ' FType 2.
        sTreeNode.Name = CType(sender.tag, DataRow).Item("FMenuID")
        sTreeNode.Tag = CType(sender.tag, DataRow).Item("FTempID")
        sTreeNode.Text = CType(sender.tag, DataRow).Item("FName")
        If Val(sTreeNode.Tag) = 0 Then
            ShowMsgBox("没有对用到单据", MsgBoxStyle.OkOnly)
            Return
        End If
        Dim e3 As New TreeNodeMouseClickEventArgs(sTreeNode, MouseButtons.Left, 1, 0, 0)
        RaiseEvent ManuItemClick(sender, e3, 2)

    End Sub
End Class
