Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.GalriFen
Imports PelbeNor.PingTai.ListGrid
Imports system.windows.forms

''' <summary>
''' A form that browses SysItem rows through a group tree and lets the user edit and save their
''' values. Run must be called first: it loads the template and transaction data, builds the query,
''' draws the root of the tree and sets up the CSLG grid. Selecting a node loads its child groups
''' once and fills the grid with the SysItem rows under that group. The Save button writes the
''' edited FHValue and FHRealValue back to SysItem. Grid column widths are restored on Run and
''' stored again when the form closes, under the same form-and-template key.
''' </summary>
Public Class FrmSysItem
    Public m_Ds, m_BsTransactionDs, m_BsTemplateDs As DataSet
    Public m_TempID As Integer
    Public m_SQL As String
    Public m_ParCol As Object


    Public Sub InitTree()
        Try
            Dim tNode As TreeNode
            Dim SQL As String
            Dim ds As DataSet
            TV.Nodes.Clear()
            ' Only top-level groups (fparentid=0) of the transaction's group type are read here;
            ' deeper levels are added later by FillTreeNodes when a node is selected.
            SQL = "select * from tgroup where FType=" & m_BsTransactionDs.Tables(0).Rows(0)("FGroupType") & " and fparentid=0 Order by FNo"
            ds = GetDataSet(SQL, "DefaultTable")
            ''添加根节点
            tNode = TV.Nodes.Add(m_BsTransactionDs.Tables(0).Rows(0).Item("FTreeText"))
            tNode.ImageIndex = 0
            tNode.SelectedImageIndex = 0
            ' Tag 0 marks the root, which FillData treats as "no group" and shows an empty grid
            ' for. Checked=True stops FillTreeNodes from querying children of 0 again.
            tNode.Tag = 0
            tNode.Checked = True
            ''将数据表添加到树结构
            AddTreeNode(ds.Tables(0), tNode, 0)
            TV.Nodes(0).Expand()

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Sub Run()
        Try
            ' The data sets are loaded only when the caller has not already supplied them, so they
            ' can be preset before Run.
            If m_BsTemplateDs Is Nothing Then
                m_BsTemplateDs = GetBsTemplate(m_TempID)
            End If
            If m_BsTransactionDs Is Nothing Then
                m_BsTransactionDs = GetDataSet("select * from bstransaction where fid=" & m_TempID, "BT")
            End If
            ' FID is read under the alias FNo, so the grid's FNo column carries the row id that
            ' Save matches with "where fid=".
            m_SQL = "select FID FNo,FBiller,FParentID,FHCDate,FHeadText,FHValue,FHRemark,FHRealValue,FHColTypeID,FHListValue,FBillID,FHKey,FDeleted,FHNamePingYin,FHName,FHQTKJ from SysItem a where 1=1 "
            Me.Text = m_BsTransactionDs.Tables(0).Rows(0)("FFormName")
            InitTree()
            CSLG.m_ColorRow = 0 '行单位
            CSLG.m_MsgTitle = GetCustName()
            ' Without the right built from the template id plus "_002", the grid is made
            ' read-only.
            If Not CheckRight(m_TempID.ToString & "_002", False) Then CSLG.m_ReadOnly = True
            CSLG.InitRun()
            CSLG.SetColWidth(Me.Name & m_TempID, "ColWidth")
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '树顶点选择事件
    Private Sub TV_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterSelect
        Try
            FillData()
            FillTreeNodes()
            ' Checked acts as a loaded flag. FillTreeNodes queries children only while the
            ' selected node is unchecked, and it runs before this line, so each group's children
            ' are fetched once.
            e.Node.Checked = True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    '刷新树节点
    Private Sub FillTreeNodes(Optional ByVal ReFlash As Boolean = False)
        Try
            Dim SQL As String
            Dim ds As DataSet
            If Not TV.SelectedNode.Checked Then
                Dim FNo As Integer
                FNo = CLng(TV.SelectedNode.Tag)
                ' A zero tag (the root) never loads children here, because InitTree already added
                ' the top level.
                If FNo > 0 Then
                    SQL = "select * from tgroup where FType=" & m_BsTransactionDs.Tables(0).Rows(0)("FGroupType") & " and fparentid=" & FNo & " Order by FNo"
                    ds = GetDataSet(SQL, "DefaultTable")
                    AddTreeNode(ds.Tables(0), TV.SelectedNode, 0)
                    TV.SelectedNode.Expand()
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    '填充数据
    Private Sub FillData()
        Try
            If CLng(TV.SelectedNode.Tag) = 0 Then
                Me.Text = m_BsTransactionDs.Tables(0).Rows(0)("FFormName")
                CSLG.FillData(New DataSet) '输入明细表数据
                Exit Sub
            End If
            Dim SQLwhere As String
            ' Only rows with fbillid=0 whose parent is the selected group are listed. For example,
            ' a node tagged 5 yields "and fbillid=0 and a.fparentid=5".
            SQLwhere = "  and fbillid=0 and a.fparentid=" & CLng(TV.SelectedNode.Tag)
            m_Ds = GetDataSet(m_SQL & SQLwhere & " order by a.fno", "DefaultTable")
            If m_Ds Is Nothing Then
                Me.Text = m_BsTransactionDs.Tables(0).Rows(0)("FFormName")
            Else
                ' The title appends the number of rows found to the form name.
                Me.Text = m_BsTransactionDs.Tables(0).Rows(0)("FFormName") & "      共查到" & m_Ds.Tables(0).Rows.Count & "条记录"
            End If
            CSLG.FillData(m_Ds) '输入明细表数据
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub Save()
        Try
            Dim SQL As String
            SQL = ""
            CSLG.SetCtlVisible()
            Dim Data As Collection
            Data = CSLG.GetAllGridData
            If Data Is Nothing Then Exit Sub
            ' A Nothing result leaves silently, while an empty collection tells the user there is
            ' nothing to save.
            If Data.Count = 0 Then ShowMsgBox("没有需要保存的数据", MsgBoxStyle.OkOnly) : Exit Sub
            For i As Integer = 1 To Data.Count
                ' All updates are joined into one batch for a single ExecNoReturn call. Doubling
                ' single quotes keeps a value such as O'Neil intact as O''Neil inside the SQL
                ' literal.
                SQL = SQL & vbCrLf & "update SysItem set FHValue='" & Replace(Data(i)("FHValue") & "", "'", "''") & "',FHRealValue='" & Replace(Data(i)("FHRealValue") & "", "'", "''") & "' where fid='" & Replace(Data(i)("FNo") & "", "'", "''") & "'"
            Next
            ExecNoReturn(SQL)
            ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '按钮单击事件
    Private Sub TB_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TB.ButtonClick
        Try
            ' The grid's current edit is ended before any toolbar action runs.
            CSLG.EndDGEdit()
            Select Case e.Button.Tag
                Case "Save"
                    Save()
                Case "Exit"
                    Me.Close()
                    Exit Sub
            End Select
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub FrmTreeList_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' This uses the same key as SetColWidth in Run, so the widths saved here are the ones
        ' restored next time.
        CSLG.SaveColWidth(Me.Name & m_TempID.ToString, "ColWidth")
    End Sub

    Private Sub FrmSysItem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
