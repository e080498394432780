' Builds a master-detail form from template rows: the visible row with FPage 0 configures the
' master tree and grid (TreeDg), and every other visible row becomes a detail page in CsTab. Run
' must be called before the form is shown, because it loads the transaction and template datasets,
' sets the ini path and section, and wires the row-enter and tree-select handlers. When the master
' row changes, FillRelationData filters and refills each detail page by the master's key value.
' The first pass builds and stores the filters; later passes only update the stored values.
' m_Trans sees most events first and can stop them through bCancel, and splitter and column layout
' are saved to an ini file on close and restored on Load and Shown.
Imports Pelbenor.PingTai.SyroDor.PelbeNorTreeView

Public Class BaseTreeDgTab
    ''' <summary>
    ''' Template type id, used in the template and button queries and appended to every ini key and
    ''' section name.
    ''' </summary>
    Public m_TempID As Integer
    ''' <summary>
    ''' Parameter table shared with TreeDg and CsTab; FillRelationData also stores the
    ''' "PelbeNorPreFillData" collection in it.
    ''' </summary>
    Public m_ParCol As Collections.Hashtable
    ''' <summary>
    ''' A caller may set this before Run to skip the query; only the first row of its first table is
    ''' read (caption, FTransPos, FTransName).
    ''' </summary>
    Public m_BsTransactionDs As DataSet
    ''' <summary>
    ''' Rows come ordered by fpage then fid; FillRelationData starts its loops at row 1, treating
    ''' row 0 as the master row that this ordering puts first.
    ''' </summary>
    Public m_BsTemplateDs As DataSet
    ''' <summary>
    ''' True only while Run executes, so TreeDg_AEvChangTile ignores title changes raised during
    ''' setup.
    ''' </summary>
    Public m_BillLoading As Boolean
    Public m_Path As String '配置文件目录
    Public m_Section As String
    ''' <summary>
    ''' Receives a back-reference and the event table in Run, and in Load may be handed to an
    ''' external class's init.
    ''' </summary>
    Dim m_Trans As New BaseTreeDGTabEvnet() '事件程序
    Dim m_Parent_SelFieldName As String '主要用于效验外键
    ''' <summary>
    ''' Stays False until a pass of FillRelationData completes; it decides between building filters
    ''' and updating the stored ones.
    ''' </summary>
    Private m_InitFilterEnd As Boolean '用于初始化过滤字段
    ''' <summary>
    ''' One hashtable per detail page whose template SelFieldName is not empty, kept in template
    ''' order so FillRelationData can read it back by a 1-based counter.
    ''' </summary>
    Dim m_FilterCol As New Collection
    Sub Run()
        Try
            m_BillLoading = True '标记表单装载过程中，不出发其它事件
            '选择事件接口
            m_Trans.m_Bill = Me
            ' The event table is keyed by the same template id, so each form type can carry its
            ' own event definitions.
            m_Trans.m_EventDt = GetEventDatable(m_TempID) '获取事件定义表信息
            '配置文件获取
            m_Path = System.Windows.Forms.Application.StartupPath + "\FormSeting.ini"
            m_Section = "BaseTreeDgTab" + m_TempID.ToString
            '表单事物 中表信息
            If m_BsTransactionDs Is Nothing Then
                m_BsTransactionDs = GetBsTransaction(Me.m_TempID)
            End If
            ' Throws if the transaction query returns no row; the Catch below reports it and
            ' Finally still clears the loading flag.
            Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FDescription")
            If Me.m_BsTemplateDs Is Nothing Then
                m_BsTemplateDs = GetDataSet("select * from bstemplate where ftype=" + m_TempID.ToString + " and Visible=1 order by fpage,fid", "DefaultTable")
            End If
            '处理主表
            TreeDg.m_TempID = Val(GetDsRowIndexValue(m_BsTemplateDs.Tables(0), "FPage", "0", "SelItemCls"))
            TreeDg.m_ParCol = m_ParCol
            TreeDg.TS = TS
            '按钮取值
            TreeDg.m_ButtonDs = GetButtonDs(m_TempID)
            ' TreeDg.Run comes after all its properties are assigned, because it builds from them.
            TreeDg.Run()

            Dim bTempCol As Collection
            Dim bTemp As Collections.Hashtable
            bTempCol = New Collection
            ' Splits template rows: each detail row becomes a page description, and the FPage 0
            ' row only supplies the master's key field name.
            For i As Integer = 0 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                If m_BsTemplateDs.Tables(0).Rows(i).Item("FPage") <> 0 Then
                    bTemp = New Collections.Hashtable
                    bTemp.Item("TempID") = m_BsTemplateDs.Tables(0).Rows(i).Item("SelItemCls")
                    bTemp.Item("ColType") = m_BsTemplateDs.Tables(0).Rows(i).Item("ColType")
                    bTemp.Item("FVisibleEdit") = m_BsTemplateDs.Tables(0).Rows(i).Item("FVisibleEdit")
                    bTempCol.Add(bTemp)
                Else
                    ' If several rows have FPage 0, the last one read wins.
                    m_Parent_SelFieldName = m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName")
                End If
            Next
            '处理从表
            CsTab.m_FTabCtlType = PelbeNorEnum.TabCtlType.TabControl
            ' Pages are created in bTempCol order, which follows template order, so page i-1
            ' corresponds to template row i.
            CsTab.m_TabCol = bTempCol
            CsTab.m_ParCol = m_ParCol
            CsTab.Run()

            ' Handlers are attached only after both children have run, so events raised during
            ' their setup never reach FillRelationData.
            AddHandler Me.TreeDg.DG.RowEnter, AddressOf DG_RowEnter
            AddHandler TreeDg.TV.AEvTreeViewAfterSelect, AddressOf TV_AfterSelect
            Me.KeyPreview = True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            m_BillLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' The event object can veto the selection; otherwise detail pages are cleared (-1) when the
    ''' master has no dataset or no rows, and filled from master row 0 otherwise.
    ''' </summary>
    Private Sub TV_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean)
        m_Trans.TreeViewAfterSelect(sender, e, bCancel)
        If bCancel Then
            Exit Sub
        End If
        If Me.TreeDg.m_Ds Is Nothing Then
            Me.FillRelationData(-1)
        ElseIf Me.TreeDg.m_Ds.Tables(0).Rows.Count = 0 Then
            Me.FillRelationData(-1)
        Else
            Me.FillRelationData(0)
        End If
    End Sub
    Private Sub TreeDg_AEvChangTile() Handles TreeDg.AEvChangTile
        If m_BillLoading Then Exit Sub
        If Me.CsTab.TabCount > 0 Then
            ' The caption joins the master's text with the selected page's text.
            Me.Text = Me.TreeDg.Text & " | " & CsTab.GetControlCSGridView(CsTab.SelectedIndex).text
        Else
            Me.Text = Me.TreeDg.Text
        End If
    End Sub
    Private Sub TreeDg_AEvQuickFindAfter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean) Handles TreeDg.AEvQuickFindAfter
        ' After a quick find, the details are refilled from master row 0.
        Me.FillRelationData(0)
    End Sub
    Private Sub TreeDg_AEvTreeViewTBClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles TreeDg.AEvTreeViewTBClick
        m_Trans.TreeViewTBClick(sender, e, bCancel)
    End Sub
    Private Sub TreeDg_AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles TreeDg.AEVTsItemClicked
        Dim name As String
        name = e.ClickedItem.Name
        ' Only the "Exits" item is handled here.
        Select Case name
            Case "Exits"
                Me.Close()
        End Select
    End Sub
    ''' <summary>
    ''' Refills every detail page for master row FRowIndex, with -1 meaning clear all pages. Errors
    ''' are shown in a message box rather than thrown.
    ''' </summary>
    Public Sub FillRelationData(ByVal FRowIndex As Integer)
        Try
            Dim tempcstab As DgViewCtl
            Dim section As String
            Dim cstabindex As Integer
            ' cstabindex is advanced for every template row, including those with an empty
            ' SelFieldName, so it stays aligned with the page order built in Run.
            If FRowIndex < 0 Then
                For i As Integer = 1 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                    section = m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName")
                    If section <> "" Then
                        tempcstab = CsTab.GetControlCSGridView(cstabindex)
                        Dim bm_FilterCollection As New Collection
                        Dim bm_FilterHashTable As New Collections.Hashtable
                        tempcstab.FillDataToGrid(Nothing)
                    End If
                    cstabindex = cstabindex + 1
                Next
                Exit Sub
            End If

            ' Without a master table, each page's table is detached instead of filtered.
            If Me.TreeDg.DG.m_DataTable Is Nothing Then
                For i As Integer = 1 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                    section = m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName")
                    If section <> "" Then
                        tempcstab = CsTab.GetControlCSGridView(cstabindex)
                        tempcstab.DG.m_DataTable = Nothing
                    End If
                    cstabindex = cstabindex + 1
                Next
                Exit Sub
            End If
            cstabindex = 0
            ' For example, with 3 master rows a row index of 3 exits here without touching any
            ' page.
            If FRowIndex >= Me.TreeDg.DG.m_DataTable.Rows.Count Then '防出错
                Exit Sub
            End If
            Dim FieldName As String = GetDsRowIndexValue(m_BsTemplateDs.Tables(0), "FPage", "0", "SelFieldName")
            ' FValue is the master key taken from the current row of the master grid's table; it
            ' becomes the equality value of each page's filter.
            Dim FValue As String = GetDsValue(Me.TreeDg.DG.m_DataTable, FRowIndex, FieldName).ToString
            Dim index As Integer
            '将主表信息放入从表
            '如果没有打开过表单，就必须赋值,加入查询索引
            If m_Parent_SelFieldName.ToUpper = "FID" Then
                Dim m_CCol As New Collection
                Dim m_ChildHashTable As Collections.Hashtable
                If m_InitFilterEnd = False Then
                    For i As Integer = 1 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                        ' For each page, header columns whose GetTextNo of MapName equals that of
                        ' the template SelFieldName are collected, with their value read from
                        ' TreeDg.m_Ds at the same row.
                        tempcstab = CsTab.GetControlCSGridView(i - 1)
                        section = GetTextNo(m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName"), "_") '按表取
                        For k As Integer = 1 To tempcstab.DG.m_HeadCol.Count
                            If GetTextNo(tempcstab.DG.m_HeadCol(k).Item("MapName"), "_") = section Then
                                m_ChildHashTable = New Collections.Hashtable
                                m_ChildHashTable.Item("FiledName") = tempcstab.DG.m_HeadCol(k).Item("MapName")
                                m_ChildHashTable.Item("SelFieldName") = tempcstab.DG.m_HeadCol(k).Item("SelFieldName")
                                m_ChildHashTable.Item("FValue") = Me.TreeDg.m_Ds.Tables(0).Rows(FRowIndex).Item(tempcstab.DG.m_HeadCol(k).Item("SelFieldName"))
                                m_CCol.Add(m_ChildHashTable)
                            End If
                        Next
                    Next
                Else
                    ' Later passes reuse the stored collection and only refresh each entry's
                    ' FValue from the new master row.
                    m_CCol = m_ParCol("PelbeNorPreFillData") '直接用主表取值过程中，用量集过滤的值
                    For i As Integer = 1 To m_CCol.Count
                        m_CCol(i).Item("FValue") = Me.TreeDg.m_Ds.Tables(0).Rows(FRowIndex).Item(m_CCol(i).Item("SelFieldName"))
                    Next
                End If
                '加入过滤的字段到主字段
                m_ParCol("PelbeNorPreFillData") = m_CCol

            End If
            For i As Integer = 1 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                section = m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName")
                If section <> "" Then
                    '初始化过滤字段
                    tempcstab = CsTab.GetControlCSGridView(cstabindex)
                    Dim bm_FilterCollection As Collection
                    Dim bm_FilterHashTable As New Collections.Hashtable
                    ' index counts only pages with a non-empty SelFieldName, which is the same
                    ' order in which m_FilterCol was filled.
                    index = index + 1
                    If m_InitFilterEnd = False Then
                        bm_FilterCollection = New Collection '重新初始化
                        ' The page's initial filter package is the starting point; if it has no
                        ' "Filter" entry, an empty collection is stored under that key so the page
                        ' sees the key condition.
                        bm_FilterHashTable = tempcstab.PackageInitFileFilter()
                        If bm_FilterHashTable.Contains("Filter") Then
                            bm_FilterCollection = bm_FilterHashTable.Item("Filter")
                        Else
                            bm_FilterHashTable.Item("Filter") = bm_FilterCollection
                        End If
                        If bm_FilterCollection Is Nothing Then
                            bm_FilterCollection = New Collection
                        End If
                        Dim m_FiledIndex As Integer '获取字段列属性
                        ' The column whose map name matches the template field supplies the
                        ' caption, type and lookup attributes of the new condition.
                        m_FiledIndex = GetCtlIndex(tempcstab.DG.m_HeadCol, section)
                        If bm_FilterCollection.Count > 0 Then
                            ' When filters already exist, the key condition is inserted before the
                            ' first one (position 1) so it leads the " and " chain; otherwise it
                            ' is simply added.
                            bm_FilterCollection.Add(PackageFilter(tempcstab.DG.m_HeadCol(m_FiledIndex).Item("HeadText"), "=", FValue, section, tempcstab.DG.m_HeadCol(m_FiledIndex).Item("ColType"), tempcstab.DG.m_HeadCol(m_FiledIndex).Item("SelItemCls"), tempcstab.DG.m_HeadCol(m_FiledIndex).Item("SelParentID"), tempcstab.DG.m_HeadCol(m_FiledIndex).Item("SelFieldName"), " and ", "", ""), , 1)
                        Else
                            bm_FilterCollection.Add(PackageFilter(tempcstab.DG.m_HeadCol(m_FiledIndex).Item("HeadText"), "=", FValue, section, tempcstab.DG.m_HeadCol(m_FiledIndex).Item("ColType"), tempcstab.DG.m_HeadCol(m_FiledIndex).Item("SelItemCls"), tempcstab.DG.m_HeadCol(m_FiledIndex).Item("SelParentID"), tempcstab.DG.m_HeadCol(m_FiledIndex).Item("SelFieldName"), " and ", "", ""))
                        End If
                        m_FilterCol.Add(bm_FilterHashTable)
                    Else
                        '如果主表主要赋值后的值改变后要进行赋值
                        bm_FilterHashTable = m_FilterCol(index)
                        bm_FilterCollection = bm_FilterHashTable("Filter")
                        For j As Integer = 1 To bm_FilterCollection.Count
                            ' Only conditions whose MapName equals this page's field get the new
                            ' master value; other stored conditions keep theirs.
                            If bm_FilterCollection(j)("MapName") = section Then
                                bm_FilterCollection(j)("FValue") = FValue
                            End If
                        Next j
                    End If

                    ' Each page is refilled with its own filter package, either new or updated.
                    tempcstab.FillData(bm_FilterHashTable)

                End If
                cstabindex = cstabindex + 1
            Next
            If CsTab.TabCount > 0 Then
                Me.Text = Me.TreeDg.Text & " | " & CsTab.GetControlCSGridView(CsTab.SelectedIndex).text
            Else
                Me.Text = Me.TreeDg.Text
            End If
            ' Set after all pages are processed; a pass that throws before this point leaves the
            ' flag unchanged.
            m_InitFilterEnd = True '前全部加入过滤进行
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub DG_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Try
            Dim bCancel As Boolean
            ' The event object runs first and can cancel the refill for this row.
            m_Trans.DGRowEnter(sender, e, bCancel)
            If bCancel Then Exit Sub
            FillRelationData(e.RowIndex)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub CsTab_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CsTab.SelectedIndexChanged
        If CsTab.m_Loading Then Exit Sub ' the pages are being cleared and added (Mono raises this then); no page to name yet
        Try
            '刷新标题
            Me.Text = Me.TreeDg.Text & " | " & CsTab.GetControlCSGridView(CsTab.SelectedIndex).text
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    '关闭是保存      
    Private Sub BaseTreeDgTab_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Orientation, splitter distance and page column widths are written under the same keys
        ' that Load and Shown read back.
        If Me.SplitContainer1.Orientation = Windows.Forms.Orientation.Vertical Then
            SaveSettingIniFile(m_Path, m_Section, "Orientation" + Me.m_TempID.ToString, "Vertical")
        Else
            SaveSettingIniFile(m_Path, m_Section, "Orientation" + Me.m_TempID.ToString, "Horizontal")
        End If
        SaveSettingIniFile(m_Path, m_Section, Me.Name + "SplitterDistance" + Me.m_TempID.ToString, Me.SplitContainer1.SplitterDistance.ToString)
        Me.CsTab.SaveDGColWidth(Me.Name + m_TempID.ToString, m_Section)
    End Sub

    Private Sub BaseForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview, set in Run, lets the form see keys before its controls so they can be
        ' forwarded to TreeDg.
        Me.TreeDg.FormKeyDown(sender, e)
    End Sub

    Private Sub SplitMenu_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles SplitMenu.ItemClicked
        ' ToolStripMenuItem1 selects vertical; any other item in the menu selects horizontal.
        If e.ClickedItem.Name = "ToolStripMenuItem1" Then
            Me.SplitContainer1.Orientation = Windows.Forms.Orientation.Vertical
        Else
            Me.SplitContainer1.Orientation = Windows.Forms.Orientation.Horizontal
        End If
    End Sub

    Private Sub BaseTreeDgTab_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim Value As String
            Value = GetIniFileInfo(m_Path, m_Section, "Orientation" + Me.m_TempID.ToString)
            ' Any stored value other than these two leaves the designer's orientation.
            If Value = "Vertical" Then
                Me.SplitContainer1.Orientation = Windows.Forms.Orientation.Vertical
            End If
            If Value = "Horizontal" Then
                Me.SplitContainer1.Orientation = Windows.Forms.Orientation.Horizontal
            End If
            Dim m_Transds As DataSet = m_BsTransactionDs
            If Not m_Transds Is Nothing Then
                If m_Transds.Tables(0).Rows.Count > 0 Then
                    ' A non-empty FTransPos names an assembly file under the application path; the
                    ' class named by FTransName is created from it and, by late binding, given
                    ' m_Trans through init.
                    If m_Transds.Tables(0).Rows(0).Item("FTransPos") <> "" Then
                        '创建对象
                        Dim objclsname As Runtime.Remoting.ObjectHandle
                        Dim obj As Object
                        objclsname = Activator.CreateInstanceFrom(GetAppPath() & "\" & m_Transds.Tables(0).Rows(0).Item("FTransPos"), m_Transds.Tables(0).Rows(0).Item("FTransName"))
                        obj = objclsname.Unwrap
                        obj.init(Me.m_Trans)
                    End If
                End If
            End If
            ' Column widths are restored before FormLoadEnd, so the event object sees the final
            ' grid layout.
            CsTab.SetDGColWidth(Me.Name + Me.m_TempID.ToString, m_Section)
            m_Trans.FormLoadEnd()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub BaseTreeDgTab_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            Dim value As String
            value = GetIniFileInfo(Me.m_Path, m_Section, Me.Name + "SplitterDistance" + Me.m_TempID.ToString)
            ' Only distances above 10 are applied, so a missing or tiny stored value keeps the
            ' designer's splitter position.
            If Val(value) > 10 Then
                Me.SplitContainer1.SplitterDistance = Val(value)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub TS_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS.ItemClicked
        Try
            Dim bCancel As Boolean
            ' Toolbar clicks go to the event object first and reach TreeDg only if not cancelled.
            m_Trans.ButtonClick(sender, e, bCancel)
            If bCancel Then Exit Sub
            Me.TreeDg.TsItemClicked(sender, e)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
End Class
