' Extends DataGridView into a grid whose columns come from m_HeadCol, a 1-based Collection of
' Hashtables with keys such as MapName, ColType, FDec and FReadOnly. The columns can be regrouped
' under two-level headers described by m_DokHeadCol. Callers set the header collections and
' options first, then call InitRun to build the columns. They then assign m_DataTable or
' m_DataView, or call FillGridDatabyDataRows; each copies values cell by cell rather than binding.
' Grid column i is read against m_HeadCol item i + 1, so readers, writers and painters depend on
' columns staying in header order.
Imports System.Windows.Forms.Keys
Imports System.Windows.Forms.DataGridViewContentAlignment
Imports System.Drawing.Drawing2D
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.baseFunction

Namespace PelbeNorDataView
Partial Public Class PelbeNorDataGridView
    Inherits DataGridView

    '以下属性需要在初始化控件后、设置Datasource之前进行设置，否则
    '设置datasource时PelbeNorDataGridView的SetGridHeadText函数不会
    '起作用，因为m_HeadCol没有设置
    Public m_HeadCol As Collection  '存储表头信息,不含双层表头
    ''' <summary>
    ''' Source table of the last m_DataTable or m_DataView assignment. FillGridDataEx reads it by
    ''' row index and column Name, and its final-row check compares against this table's row count.
    ''' </summary>
    Private m_DT As DataTable   '存储数据
    ''' <summary>
    ''' Set only by FillGridDataEx. The ReadOnlyChanged handler clears it and restores
    ''' AllowUserToAddRows when the grid becomes editable again.
    ''' </summary>
    Private m_NewRowHidden As Boolean ' the Mono row-count fix below turned the new row off for a read-only fill
    ''' <summary>
    ''' View read by FillGridDataExView. Assigning m_DataTable resets it to Nothing, so a later fill
    ''' never mixes the two sources.
    ''' </summary>
    Private m_DTView As DataView
    ''' <summary>
    ''' AddContextMenu adds the items, with Name and Tag both set to the tag text. Clicks reach
    ''' callers through AEvCMenuItemClicked.
    ''' </summary>
    Public WithEvents m_CMenu As New ContextMenuStrip   '右键菜单
    ''' <summary>
    ''' Read only by InitRun, and any value other than 1 leaves the default row colours. SetColorRow
    ''' can switch between the two schemes at any time.
    ''' </summary>
    Public m_ColorRow As Integer = 1 '=1行颜色交叠，=2只使用一种颜色
    '以下字符串默认对齐方式，具体可设置各列的属性Alignment
    '该属性需设置
    Public m_DataGridViewContentAlignment As DataGridViewContentAlignment = MiddleCenter
    Public m_MsgTitle As String '标题
    Public m_lockbill As Boolean    '锁单据
    ''' <summary>
    ''' Sets cell alignment in both header builders. 0 puts numeric-type columns right and text-type
    ''' columns left, 1 puts both left, 2 centres both, 3 puts both right, and any other value
    ''' centres.
    ''' </summary>
    Public m_Alignment As Integer   '文字对齐方式，即Alignment
    ''' <summary>
    ''' Supplies combo-column lists in SetGridHeadText: the list is the table whose name equals the
    ''' column's MapName. The four reserved SelParentID values tested there take their tables from
    ''' g_FilterDS_LuoJi instead.
    ''' </summary>
    Public m_DsCombo As DataSet  '数据集，用于下拉框选择
    ''' <summary>
    ''' True while a fill runs. SetRowHeader returns at once while it is set, so the RowsAdded
    ''' events raised by setting RowCount do not renumber the headers again and again; the fill
    ''' renumbers once in its Finally block.
    ''' </summary>
    Public m_BillLoading As Boolean    '单据正在加载
    Public m_RowIndexBeforeRowEnter As Integer  '进行行加速跳转时设置当前单元格，记录
    ''' <summary>
    ''' Fixed number of grid rows for the fills; when positive it overrides the count taken from the
    ''' data. FillGridDataEx also pads a null or empty table to this many blank rows.
    ''' </summary>
    Public m_DataGridRowCount As Integer    '设置DataGridView的显示行数
    Private m_DokCol As Collection  '存储双层表头信息
    ''' <summary>
    ''' Setting this also sets m_DoubleTitle, which becomes True only for a non-null collection with
    ''' at least one entry. Both header builders then regroup m_HeadCol through CreateNewHeadCol
    ''' before creating columns.
    ''' </summary>
    Public Property m_DokHeadCol As Collection
        Set(ByVal Value As Collection)
            m_DoubleTitle = False
            m_DokCol = Value
            If Not (m_DokCol Is Nothing) Then
                If m_DokCol.Count > 0 Then
                    m_DoubleTitle = True
                End If
            End If
        End Set
        Get
            Return m_DokCol
        End Get
    End Property
    ''' <summary>
    ''' A public field, so callers can also set it without going through the property. CellPainting
    ''' and both header builders test it to decide whether regrouping and custom header painting
    ''' happen.
    ''' </summary>
    Public m_DoubleTitle As Boolean '是否带双层标题
    ''' <summary>
    ''' Built by CreateNewHeadCol with one entry per regrouped column. The first column of a group
    ''' holds the group size, the following members hold 0, and ungrouped columns also hold 0. For
    ''' example, [0,2,0] groups columns 1 and 2.
    ''' </summary>
    Private m_DokCell As New List(Of Integer)   '列索引及合并的列数
    '上面的列索引从0开始
    Private m_DokTXT() As String    '大标题文本

    ''' <summary>
    ''' Raised after the menu has closed, with bCancel starting False. Handlers find the clicked
    ''' item in e and can tell items apart by the Tag or Name set through AddContextMenu.
    ''' </summary>
    Public Event AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    ''' <summary>
    ''' Assigning a table discards any view and refills every cell through FillGridDataEx. Assigning
    ''' Nothing empties the grid, padded to m_DataGridRowCount blank rows if that is positive.
    ''' </summary>
    Public Property m_DataTable() As DataTable '数据集
        Set(ByVal value As DataTable)
            m_DT = value
            m_DTView = Nothing
            FillGridDataEx()
            ' Mono keeps the cell being edited (EditOnEnter) through the refill: give its editor the
            ' new value, or leaving the cell writes the old text over it.
            If IsCurrentCellInEditMode Then RefreshEdit()
        End Set
        Get
            Return m_DT
        End Get
    End Property
    ''' <summary>
    ''' A view brings its underlying table along, so m_DataTable reads stay consistent.
    ''' FillGridDataExView then copies the rows in the view's filter and sort order. Nothing clears
    ''' both sources and leaves the grid with no rows.
    ''' </summary>
    Public Property m_DataView() As DataView
        Set(ByVal value As DataView)
            If value Is Nothing Then
                m_DT = Nothing
            Else
                m_DT = value.Table
            End If
            m_DTView = value
            FillGridDataExView()
        End Set
        Get
            Return m_DTView
        End Get
    End Property

    Public Sub New()
        '解决filter后定位
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Builds the columns once the header settings are in place: read-only grids get the plain
    ''' builder, and editable ones get combo, date and required-field handling. Colours, header
    ''' alignment and the context menu are applied after the columns. Any failure is shown in a
    ''' message box instead of being raised.
    ''' </summary>
    Public Sub InitRun()
        '在Setdatagrid中初始化
        Try
            Me.RowTemplate.Height = 20
            Me.AllowUserToResizeRows = False
            Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            If Me.ReadOnly Then
                SetGridHeadTextForReadOnly()
            Else
                SetGridHeadText()
            End If
            If m_ColorRow = 1 Then
                Me.RowsDefaultCellStyle.BackColor = Color.PaleTurquoise  '行颜色
                Me.AlternatingRowsDefaultCellStyle.BackColor = Color.WhiteSmoke
            End If
            Me.ColumnHeadersDefaultCellStyle.Alignment = m_DataGridViewContentAlignment
            Me.RowHeadersWidth = 50
            Me.ContextMenuStrip = m_CMenu
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Value 1 gives alternating turquoise and light-grey rows. Any other value uses the same light
    ''' grey for both, which removes the alternation.
    ''' </summary>
    Public Sub SetColorRow(ByVal Value As Integer)
        If Value = 1 Then
            Me.RowsDefaultCellStyle.BackColor = Color.PaleTurquoise  '行颜色
            Me.AlternatingRowsDefaultCellStyle.BackColor = Color.WhiteSmoke
        Else
            Me.RowsDefaultCellStyle.BackColor = Color.WhiteSmoke  '不行颜色
            Me.AlternatingRowsDefaultCellStyle.BackColor = Color.WhiteSmoke

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds every column from m_HeadCol as a read-only text or check box column. Each column is
    ''' bound by DataPropertyName to MapName and shown according to the header's Visible entry. No
    ''' combo or date editors are created, because every column is set read-only.
    ''' </summary>
    Public Sub SetGridHeadTextForReadOnly()
        Dim dgviewcol As Object     '去掉Col的dgviewcol和DataGridViewCheckBoxColumn类型定义，DataGridViewcomboBox列在.net2.0使用不灵活
        Try
            ' A null m_HeadCol throws here and the Catch turns it into a message. An empty
            ' collection exits before Columns.Clear, so the existing columns are kept.
            If m_HeadCol.Count = 0 Then Exit Sub
            ' Regrouping must run before Columns.Clear because it replaces m_HeadCol with the
            ' reordered collection that the loop below walks.
            If m_DoubleTitle = True Then
                CreateNewHeadCol()
            End If
            Columns.Clear()
            ' Collection items are 1-based, so grid column i is built from item i + 1. Columns are
            ' added in the same order, which the fill and read methods rely on.
            For i As Integer = 0 To m_HeadCol.Count - 1
                If m_HeadCol(i + 1)("ColType") = ColumnType.check Then
                    dgviewcol = New DataGridViewCheckBoxColumn  '不设置列headtext内容
                    With dgviewcol
                        .HeaderText = m_HeadCol(i + 1)("HeadText").ToString
                        .Name = m_HeadCol(i + 1)("MapName").ToString
                        .AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
                        .FlatStyle = FlatStyle.Standard
                        .CellTemplate = New DataGridViewCheckBoxCell
                        .CellTemplate.Style.BackColor = Color.Beige
                        .TrueValue = True
                        .FalseValue = False
                        .DefaultCellStyle.NullValue = False
                        .SortMode = DataGridViewColumnSortMode.NotSortable
                    End With
                Else
                    dgviewcol = New DataGridViewTextBoxColumn  '不设置列headtext内容
                    '注意dgviewcol这种类型时，必须设置NullValue=""，否则robot后行列会显示空白
                    dgviewcol.Name = m_HeadCol(i + 1)("MapName").ToString
                    dgviewcol.HeaderText = m_HeadCol(i + 1)("HeadText").ToString
                    dgviewcol.DefaultCellStyle.NullValue = ""
                End If
                dgviewcol.DataPropertyName = m_HeadCol(i + 1)("MapName").ToString
                dgviewcol.Visible = m_HeadCol(i + 1)("Visible")  '不可见
                dgviewcol.ReadOnly = True
                Select Case m_HeadCol(i + 1)("ColType")
                    Case ColumnType.time, ColumnType.Amount, ColumnType.choiceid
                        If m_Alignment = 0 Then
                            dgviewcol.DefaultCellStyle.Alignment = MiddleRight
                        ElseIf m_Alignment = 1 Then
                            dgviewcol.DefaultCellStyle.Alignment = MiddleLeft
                        ElseIf m_Alignment = 2 Then
                            dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                        ElseIf m_Alignment = 3 Then
                            dgviewcol.DefaultCellStyle.Alignment = MiddleRight
                        Else
                            dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                        End If
                    Case ColumnType.Text, ColumnType.choice, ColumnType.Date
                        If m_Alignment = 0 Or m_Alignment = 1 Then
                            dgviewcol.DefaultCellStyle.Alignment = MiddleLeft
                        ElseIf m_Alignment = 2 Then
                            dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                        ElseIf m_Alignment = 3 Then
                            dgviewcol.DefaultCellStyle.Alignment = MiddleRight
                        Else
                            dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                        End If
                    Case ColumnType.check
                        dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                    Case Else
                End Select

                ' Date columns format with the header's FHFormat, or yyyy-MM-dd when it is empty.
                ' The fill methods preformat date text with the same rule, so both paths agree.
                If m_HeadCol(i + 1)("ColType") = ColumnType.Date Then
                    dgviewcol.DefaultCellStyle.Format = IIf(m_HeadCol(i + 1)("FHFormat") = "", "yyyy-MM-dd", m_HeadCol(i + 1)("FHFormat"))
                End If

                Columns.Add(dgviewcol)  '列加入DataGridView
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Editable counterpart that maps each ColType to a column kind. Amounts, money, identity, text
    ''' and time get text columns; choice and choiceid get combo boxes; check gets a check box; Date
    ''' gets the project's date-time column. Any other ColType leaves dgviewcol Nothing, and no
    ''' column is added for that entry. Visibility comes from FVisibleEdit and read-only state from
    ''' FReadOnly. Colours and a trailing * mark lookup, read-only and required columns.
    ''' </summary>
    Public Sub SetGridHeadText()
        Dim dgviewcol As Object
        Try
            If m_HeadCol.Count = 0 Then Exit Sub
            If m_DoubleTitle = True Then
                CreateNewHeadCol()
            End If

            Columns.Clear()
            For i As Integer = 0 To m_HeadCol.Count - 1
                Select Case m_HeadCol(i + 1)("ColType")
                    Case ColumnType.Amount, ColumnType.money, ColumnType.identity, ColumnType.Text, ColumnType.time
                        dgviewcol = New DataGridViewTextBoxColumn  '不设置列headtext内容
                        dgviewcol.Name = m_HeadCol(i + 1)("MapName").ToString
                        dgviewcol.HeaderText = m_HeadCol(i + 1)("HeadText").ToString
                        dgviewcol.DefaultCellStyle.NullValue = ""
                        '20081215修改，GridView数据显示在SetGridViewValue中实现，
                        '不能使用下面的语句。11月28日修改，原因待查，
                        '无表头列时视图显示效果很差，另外输入时大小选择没有下拉框和日历控件
                        If Me.ReadOnly = False Then
                            '只读报表删除后会影响较正汇总数据,
                            '但此处在系统字段中设置是可以的，
                            '在2010.System.FieldMapping.xml中设置
                            dgviewcol.SortMode = DataGridViewColumnSortMode.NotSortable  '不要排序
                        End If
                    ' The cell value binds to SelFieldName, and the list both shows and returns
                    ' that same field, so the stored value is the displayed text.
                    Case ColumnType.choice, ColumnType.choiceid '下拉选择列
                        dgviewcol = New DataGridViewComboBoxColumn
                        dgviewcol.Name = m_HeadCol(i + 1)("MapName").ToString
                        dgviewcol.DataPropertyName = m_HeadCol(i + 1)("SelFieldName").ToString
                        dgviewcol.HeaderText = m_HeadCol(i + 1)("HeadText").ToString  '不设置列headtext内容
                        dgviewcol.FlatStyle = FlatStyle.Flat '可设置4种0-3
                        '条件顺序,bill行过滤行的列名会分到最后..


                        If m_HeadCol(i + 1)("SelParentID") = -1000117 Or _
                                m_HeadCol(i + 1)("SelParentID") = -1000118 Or _
                                m_HeadCol(i + 1)("SelParentID") = -1000119 Or _
                                m_HeadCol(i + 1)("SelParentID") = -1000105 Then
                            ' For the four listed SelParentID values, the list table is looked up
                            ' in g_FilterDS_LuoJi under the ID's text. Every other combo column
                            ' needs a table in m_DsCombo named after its MapName.
                            dgviewcol.DataSource = g_FilterDS_LuoJi.Tables(m_HeadCol(i + 1)("SelParentID").ToString)
                        Else
                            dgviewcol.DataSource = m_DsCombo.Tables(m_HeadCol(i + 1)("MapName").ToString)
                        End If
                        dgviewcol.ValueMember = m_HeadCol(i + 1)("SelFieldName").ToString
                        dgviewcol.DisplayMember = m_HeadCol(i + 1)("SelFieldName").ToString
                        dgviewcol.DefaultCellStyle.NullValue = ""
                        dgviewcol.SortMode = DataGridViewColumnSortMode.NotSortable
                    Case ColumnType.check
                        dgviewcol = New DataGridViewCheckBoxColumn  '注意不设置列headtext内容，
                        '，好像是treeview造成的
                        With dgviewcol
                            .HeaderText = m_HeadCol(i + 1)("HeadText").ToString  '不设置列headtext内容，
                            '如不输入HeaderText并设置Name可见，
                            '则显示Name;设置HeaderText的话，任何设置都显示HeaderText,
                            '设置Name不可见
                            .Name = m_HeadCol(i + 1)("MapName").ToString
                            .FlatStyle = FlatStyle.Standard
                            .CellTemplate = New DataGridViewCheckBoxCell
                            .CellTemplate.Style.BackColor = Color.Beige
                            .TrueValue = True
                            .FalseValue = False
                            .ThreeState = False
                        End With
                        dgviewcol.DefaultCellStyle.NullValue = False
                        dgviewcol.SortMode = DataGridViewColumnSortMode.NotSortable
                    ' Uses the project's DataGridViewDateTimeColumn type, bound to SelFieldName
                    ' like the combo columns. It has the same empty-FHFormat fallback as the
                    ' read-only builder.
                    Case ColumnType.Date '0,1,数字无限制,6日期
                        dgviewcol = New DataGridViewDateTime.DataGridViewDateTimeColumn
                        dgviewcol.Name = m_HeadCol(i + 1)("MapName").ToString
                        dgviewcol.DataPropertyName = m_HeadCol(i + 1)("SelFieldName").ToString
                        dgviewcol.HeaderText = m_HeadCol(i + 1)("HeadText").ToString  '不设置列headtext内容
                        dgviewcol.DefaultCellStyle.NullValue = ""
                        dgviewcol.SortMode = DataGridViewColumnSortMode.NotSortable
                        dgviewcol.DefaultCellStyle.Format = IIf(m_HeadCol(i + 1)("FHFormat") = "", "yyyy-MM-dd", m_HeadCol(i + 1)("FHFormat"))

                    Case Else
                End Select
                ' This is Nothing for unmatched ColTypes, because dgviewcol is reset at the end of
                ' every pass and Case Else assigns nothing.
                If Not dgviewcol Is Nothing Then
                    If m_HeadCol(i + 1)("ColType") = ColumnType.identity Then
                        'identity列设计时不希望显示，但是存在，使用DataReview时，
                        '库字段必须添加但不能修改，如ICITEM_ID，所以需要另外
                        'Visible指向的库字段列可见，但表头列必须不可见
                        '否则select语句不同
                        '不过系统字典时，cls为subsp_id也有问题不可见不能过滤和排序
                        '而Req_kind为ICITEM_NAME可见可排序也正常
                        '发现只要表头列设为不可见，DataRelationTable不能同时处理两个表，在ExpenseInstance中，Bill定时保存有问题
                        dgviewcol.Visible = False
                    Else
                        '正常设置
                        dgviewcol.Visible = IIf(m_HeadCol(i + 1)("FVisibleEdit") = 0, False, True) '不可见
                    End If
                    ' FReadOnly is a 0/1 header value converted to Boolean here. lockbill later
                    ' uses the same flag to decide which columns it may toggle.
                    dgviewcol.ReadOnly = m_HeadCol(i + 1)("FReadOnly")
                    Select Case m_HeadCol(i + 1)("ColType")
                        Case ColumnType.time, ColumnType.Amount, ColumnType.choiceid
                            If m_Alignment = 0 Then
                                dgviewcol.DefaultCellStyle.Alignment = MiddleRight
                            ElseIf m_Alignment = 1 Then
                                dgviewcol.DefaultCellStyle.Alignment = MiddleLeft
                            ElseIf m_Alignment = 2 Then
                                dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                            ElseIf m_Alignment = 3 Then
                                dgviewcol.DefaultCellStyle.Alignment = MiddleRight
                            Else
                                dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                            End If
                        Case ColumnType.choice, ColumnType.Date, ColumnType.Text
                            If m_Alignment = 0 Or m_Alignment = 1 Then
                                dgviewcol.DefaultCellStyle.Alignment = MiddleLeft
                            ElseIf m_Alignment = 2 Then
                                dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                            ElseIf m_Alignment = 3 Then
                                dgviewcol.DefaultCellStyle.Alignment = MiddleRight
                            Else
                                dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                            End If
                        Case ColumnType.check
                            dgviewcol.DefaultCellStyle.Alignment = MiddleCenter
                        Case Else
                    End Select
                    ' The colour rules run in order, so a read-only column ends up Bisque even
                    ' when it also qualifies for PowderBlue. PowderBlue needs either a Text column
                    ' with a non-empty SelItemCls or an FHProperty containing the
                    ' FHSelbillFromRpt^ marker.
                    If m_HeadCol(i + 1)("SelItemCls") <> "" And m_HeadCol(i + 1)("ColType") = ColumnType.Text Then
                        dgviewcol.DefaultCellStyle.BackColor = Color.PowderBlue
                    Else
                        '取数公式单元格的电色
                        If m_HeadCol(i + 1)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
                            dgviewcol.DefaultCellStyle.BackColor = Color.PowderBlue
                        End If
                    End If
                    If m_HeadCol(i + 1)("FReadOnly") = 1 Then
                        dgviewcol.DefaultCellStyle.BackColor = Color.Bisque
                    End If
                    ' Appending * changes only HeaderText; Name stays MapName, so every lookup by
                    ' column name still works.
                    If m_HeadCol(i + 1)("FMustInput") = 1 Then  '仅仅修改显示，输入完毕后就在这里
                        '输入后在判断并修改颜色


                        dgviewcol.HeaderText = dgviewcol.HeaderText & "*"
                    End If
                    Columns.Add(dgviewcol)  '列加入DataGridView
                End If
                dgviewcol = Nothing 'obj释放
            Next
            ColumnHeadersDefaultCellStyle.Alignment = MiddleCenter '中间对齐，包括选择项3个，自己的列表和下拉列表
            '不设置中间对齐后面settext时总是设置表头，双击改为Edit模式，直接输入不管表头
            EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Adds an item whose Text is FText and whose Name and Tag are both FTag. SetContextMenuEnable
    ''' and RemoveContextMenu later find items by that Text.
    ''' </summary>
    Public Sub AddContextMenu(ByVal FText As String, ByVal FTag As String)
        'Tag一般为MapName，当点击菜单时可以获得当前列TAG值
        'Name值，可查询bill的名称字段如t_part.Name
        AddContextMenuItem(FText, FTag)
    End Sub
    Private Sub AddContextMenuItem(ByVal FText As String, ByVal FTag As String)
        '添加菜单
        Dim tsm As ToolStripItem
        Try
            tsm = m_CMenu.Items.Add(FText)  'dgv的列名Name(可用于t_part.Name)
            tsm.Name = FTag    '指定菜单名称dgv改为普通形式，列名为MapName，即bill中列字段未带表名总是直接的字段
            tsm.Tag = FTag
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Copies m_DT into the grid cell by cell, reading each value through GetDsValue by column
    ''' Name. Check box columns get Booleans, combo columns trimmed text, date columns formatted
    ''' text, amount and choiceid columns rounded numbers, and the rest the raw value. The row count
    ''' comes from m_DataGridRowCount or the table size. With any FIsSum = 2 column on a read-only
    ''' grid, zero numeric cells in the table's last row are blanked.
    ''' </summary>
    Private Sub FillGridDataEx()
        'BINDING TO DATACOLLECTION,第j列单元格赋值时直接使用field可能无效
        '所以需要判断j列是checkbox整理数据为boolean类型，
        'cellpainting事件不要使用修改内容，会多次刷新
        'dgviewcell.value不能使用datarowview
        'FIndex为col对应的索引，外部自己设置
        'FDataCol包含所有输出值，自动匹配DataGrid的col
        'FDataRows表示显示行数
        '在saveto数据库中应该检查是否才正确的值
        Dim FieldName As String
        Dim FRow As Integer
        Dim bHaveNumOne As Boolean
        Try
            m_BillLoading = True
            ' Rows.Clear runs before the null and empty checks, so those cases still wipe the old
            ' data. The Finally block then renumbers the rows and restores visibility.
            Rows.Clear()
            If m_DT Is Nothing Then
                If m_DataGridRowCount > 0 Then
                    Me.RowCount = m_DataGridRowCount
                End If
                Exit Sub
            End If
            If m_DT.Rows.Count = 0 Then
                If m_DataGridRowCount > 0 Then
                    Me.RowCount = m_DataGridRowCount
                End If
                Exit Sub
            End If

            '搜索排序时隐藏DataGridView加快显示。考虑向前单选
            '可排序列需要filter后定位到第一行；所以加一个局部变量
            '不能简单加一个form私有变量到datagridview，
            '低速行要能够修改变量值，还可能需要最后计算行索引
            If m_DT.Rows.Count > 100 Then
                ' Finally makes the grid visible again whether or not the fill fails part-way.
                Me.Visible = False
            End If

            ' Editable grids get one extra row for new records: 5 table rows give RowCount 6 with
            ' rows 0 to 4 filled. A read-only grid gets exactly 5.
            If m_DataGridRowCount > 0 Then
                Me.RowCount = m_DataGridRowCount
            ElseIf Me.ReadOnly = True Then
                Me.RowCount = m_DT.Rows.Count  '行恰好覆盖,
                If Me.Rows(Me.RowCount - 1).IsNewRow Then Me.AllowUserToAddRows = False : Me.RowCount = m_DT.Rows.Count : m_NewRowHidden = True ' Mono shows the new row of a read-only grid (.NET does not) and it took the last record's place
                '只读只要行数恰好
            Else
                Me.RowCount = m_DT.Rows.Count + 1  '行数加1
            End If

            ' FRow is the last grid row index to fill. For example, 10 fixed rows with a 4-row
            ' table give FRow 3 and leave rows 4 to 9 blank. 3 fixed rows with a 5-row table give
            ' FRow 2, which keeps the loops inside the grid.
            If m_DataGridRowCount = 0 Then
                FRow = m_DT.Rows.Count - 1
            ElseIf m_DataGridRowCount > m_DT.Rows.Count Then
                FRow = m_DT.Rows.Count - 1
            Else
                FRow = m_DataGridRowCount - 1
            End If
            'vb.net中如果列中首先设置的是时间，再设置数值，
            'dataindex出错？Property访问不正确,
            'Specified cast is not valid.
            '如下列的顺序共同决定的，代码在返回调用时出错【；'不能放在后面'】
            'bHaveNumOne用来处理是否有明细行，最后一行的数字求和为空
            For i As Integer = 0 To Me.Columns.Count - 1
                '针对datatable，行和列在之前设置了，
                'row.datasource设置时自动设置相同的列，但datarow= datatable.select()
                'dataview=dataview.rowfilter时可能datatable列多于dataview，
                'rowfilter只能显示存在的列，虽然setgridheadtext没有设置
                If Me.Columns(i).CellType.ToString = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                    'boolean类型--------------check列--------------
                    FieldName = Me.Columns(i).Name
                    For j As Integer = 0 To FRow
                        ' Val reads the leading number, so a stored 1 or "1" checks the box. 0, or
                        ' text without a leading number, leaves it clear.
                        Me.Rows(j).Cells(i).Value = IIf(Val(GetDsValue(m_DT, j, FieldName)) = 0, False, True)
                    Next
                ElseIf Me.Columns(i).CellType.ToString = "System.Windows.Forms.DataGridViewComboBoxCell" Then
                    FieldName = Me.Columns(i).Name
                    'string类型--------------choose列--------------
                    For j As Integer = 0 To FRow
                        ' Combo cells receive trimmed text, so trailing padding from a fixed-width
                        ' field does not reach the cell.
                        Me.Rows(j).Cells(i).Value = GetDsValue(m_DT, j, FieldName).ToString.Trim
                    Next
                Else
                    ' The type is taken from the header entry, not from the cell type, because in
                    ' read-only grids date columns are ordinary text cells.
                    If m_HeadCol(i + 1)("ColType") = ColumnType.Date Then
                        'string类型--------------时间列--------------
                        FieldName = Me.Columns(i).Name
                        For j As Integer = 0 To FRow
                            If IsDate(GetDsValue(m_DT, j, Columns(i).Name).ToString.Trim) Then
                                ' Text that IsDate accepts is parsed and reformatted with
                                ' FHFormat, or yyyy-MM-dd when that is empty. Anything else is
                                ' shown trimmed, exactly as stored.
                                Rows(j).Cells(i).Value = Strings.Format(CDate(GetDsValue(m_DT, j, FieldName).ToString.Trim), IIf(m_HeadCol(i + 1)("FHFormat") = "", "yyyy-MM-dd", m_HeadCol(i + 1)("FHFormat")))
                            Else
                                Rows(j).Cells(i).Value = GetDsValue(m_DT, j, FieldName).ToString.Trim
                            End If

                        Next
                    Else
                        'amount数字列
                        For j As Integer = 0 To FRow
                            FieldName = Me.Columns(i).Name
                            If m_HeadCol(i + 1)("ColType") = ColumnType.choiceid Or m_HeadCol(i + 1)("ColType") = ColumnType.Amount Then
                                ' Display formatting applies only when g_DecimalDataFormat is 1,
                                ' the grid is read-only and the header's Visible is 1. In every
                                ' other case the cell holds the number rounded to FDec.
                                If PelbeNorEnum.g_DecimalDataFormat = 1 And Me.ReadOnly And m_HeadCol(i + 1)("Visible") = 1 Then
                                    ' A zero shows as an empty cell only for headers whose FPage
                                    ' is 0. Other values use the N format with FDec decimals: FDec
                                    ' 2 turns 1234.5 into 1,234.50 under a culture that groups
                                    ' with commas.
                                    If Val(GetDsValue(m_DT, j, FieldName)) = 0 And m_HeadCol(i + 1)("FPage") = 0 Then
                                        '是第0页的0数值转成空白
                                        Rows(j).Cells(i).Value = ""
                                    Else
                                        Rows(j).Cells(i).Value = String.Format("{0:N" & m_HeadCol(i + 1)("FDec") & "}", RoundDec(Val(GetDsValue(m_DT, j, FieldName)), m_HeadCol(i + 1)("FDec")))
                                    End If
                                Else
                                    '如item单价、和汇总数，合计的小数位精度自动保持全部，不截断
                                    Rows(j).Cells(i).Value = RoundDec(Val(GetDsValue(m_DT, j, FieldName)), m_HeadCol(i + 1)("FDec"))
                                End If
                            Else
                                ' Other types, such as Text, money, identity or time, take
                                ' GetDsValue's result without any conversion.
                                Rows(j).Cells(i).Value = GetDsValue(m_DT, j, FieldName)
                            End If
                        Next
                    End If
                End If
                ' Any column whose header has FIsSum = 2 turns on the last-row blanking below.
                If Me.m_HeadCol(i + 1)("FIsSum") = 2 And bHaveNumOne = False Then
                    bHaveNumOne = True
                End If
            Next
            ' Runs only on read-only grids, and only when the table's last row was actually
            ' filled, meaning FRow reached it. Then every Amount or choiceid column not itself
            ' marked FIsSum = 2 has a zero in that row replaced by an empty string; for a 5-row
            ' table this is grid row 4.
            If bHaveNumOne = True And Me.ReadOnly And FRow = Me.m_DT.Rows.Count - 1 Then
                For i As Integer = 0 To Me.Columns.Count - 1
                    If Me.m_HeadCol(i + 1)("FIsSum") <> 2 And (Me.m_HeadCol(i + 1)("ColType") = ColumnType.choiceid Or Me.m_HeadCol(i + 1)("ColType") = ColumnType.Amount) Then
                        If Val(Me.Rows(Me.m_DT.Rows.Count - 1).Cells(i).Value) = 0 Then
                            Me.Rows(Me.m_DT.Rows.Count - 1).Cells(i).Value = ""
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Visibility and m_BillLoading are restored before SetRowHeader, which would otherwise
            ' return without numbering.
            If Me.Visible = False Then
                Me.Visible = True
            End If
            m_BillLoading = False
            SetRowHeader()  '索引会变化
            ' Under Mono the cell being edited got its editor while its row was still empty; the
            ' editor shows the value filled in since, or moving on would write the empty text back.
            If IsCurrentCellInEditMode Then RefreshEdit()
        End Try
    End Sub
    ''' <summary>
    ''' Same cell-by-cell copy as FillGridDataEx, but reading m_DTView through GetDataRowViewValue,
    ''' so rows follow the view's filter and sort. It does no m_DataGridRowCount padding for a null
    ''' or empty view and applies no g_DecimalDataFormat display formatting. Its last-row blanking
    ''' works on the grid's final row.
    ''' </summary>
    Private Sub FillGridDataExView()
        'BINDING TO DATACOLLECTION,第j列单元格赋值时直接使用field可能无效
        '所以需要判断j列是checkbox整理数据为boolean类型，
        'cellpainting事件不要使用修改内容，会多次刷新
        'dgviewcell.value不能使用datarowview
        'FIndex为col对应的索引，外部自己设置
        'FDataCol包含所有输出值，自动匹配DataGrid的col
        'FDataRows表示显示行数
        '在saveto数据库中应该检查是否才正确的值
        Dim FieldName As String
        Dim FRow As Integer
        Dim bHaveNumOne As Boolean
        Try
            m_BillLoading = True
            Rows.Clear()
            ' Unlike FillGridDataEx, an absent or empty view leaves zero rows even when
            ' m_DataGridRowCount is set.
            If m_DTView Is Nothing Then
                Exit Sub
            End If

            If m_DTView.Count = 0 Then
                Exit Sub
            End If

            '搜索排序时隐藏DataGridView加快显示。考虑向前单选
            '可排序列需要filter后定位到第一行；所以加一个局部变量
            '不能简单加一个form私有变量到datagridview，
            '低速行要能够修改变量值，还可能需要最后索引
            If m_DTView.Count > 100 Then
                Me.Visible = False
            End If

            If m_DataGridRowCount > 0 Then
                Me.RowCount = m_DataGridRowCount
            ElseIf Me.ReadOnly = True Then
                Me.RowCount = m_DTView.Count  '行恰好覆盖,
                '只读只要行数恰好
            Else
                Me.RowCount = m_DTView.Count + 1  '行数加1
            End If
            If m_DataGridRowCount = 0 Then
                FRow = m_DTView.Count - 1
            ElseIf m_DataGridRowCount > m_DTView.Count Then
                FRow = m_DTView.Count - 1
            Else
                FRow = m_DataGridRowCount - 1
            End If
            'vb.net中如果列中首先设置的是时间，再设置数值，
            'dataindex出错？Property访问不正确,
            'Specified cast is not valid.
            'bHaveNumOne用来处理是否有明细行，最后一行的数字求和为空
            For i As Integer = 0 To Me.Columns.Count - 1
                '针对datatable，行和列在之前设置了，
                'row.datasource设置时自动设置相同的列，但datarow= datatable.select()
                'dataview=dataview.rowfilter时可能datatable列多于dataview，
                'rowfilter只能显示存在的列，虽然setgridheadtext没有设置
                If Me.Columns(i).CellType.ToString = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                    'boolean类型
                    FieldName = Me.Columns(i).Name
                    For j As Integer = 0 To FRow
                        ' m_DTView(j) is the j-th row in view order, which can differ from the
                        ' table's own row order.
                        Me.Rows(j).Cells(i).Value = IIf(Val(GetDataRowViewValue(m_DTView(j), FieldName)) = 0, False, True)
                    Next
                ElseIf Me.Columns(i).CellType.ToString = "System.Windows.Forms.DataGridViewComboBoxCell" Then
                    FieldName = Me.Columns(i).Name
                    'string类型
                    For j As Integer = 0 To FRow
                        Me.Rows(j).Cells(i).Value = GetDataRowViewValue(m_DTView(j), FieldName).ToString.Trim
                    Next
                Else
                    If m_HeadCol(i + 1)("ColType") = ColumnType.Date Then
                        'string类型
                        FieldName = Me.Columns(i).Name
                        For j As Integer = 0 To FRow
                            If IsDate(GetDataRowViewValue(m_DTView(j), FieldName).ToString.Trim) Then
                                Rows(j).Cells(i).Value = Strings.Format(CDate(GetDataRowViewValue(m_DTView(j), FieldName).ToString.Trim), IIf(m_HeadCol(i + 1)("FHFormat") = "", "yyyy-MM-dd", m_HeadCol(i + 1)("FHFormat")))
                            Else
                                Rows(j).Cells(i).Value = GetDataRowViewValue(m_DTView(j), FieldName).ToString.Trim
                            End If

                        Next
                    Else
                        'amount数字类型
                        For j As Integer = 0 To FRow
                            FieldName = Me.Columns(i).Name
                            If m_HeadCol(i + 1)("ColType") = ColumnType.choiceid Or m_HeadCol(i + 1)("ColType") = ColumnType.Amount Then
                                ' Amount and choiceid values are only rounded to FDec; this path
                                ' has no blank-zero or grouped display.
                                Rows(j).Cells(i).Value = RoundDec(Val(GetDataRowViewValue(m_DTView(j), FieldName)), m_HeadCol(i + 1)("FDec"))
                            Else
                                Rows(j).Cells(i).Value = GetDataRowViewValue(m_DTView(j), FieldName)
                            End If
                        Next
                    End If
                End If
                If Me.m_HeadCol(i + 1)("FIsSum") = 2 And bHaveNumOne = False Then
                    bHaveNumOne = True
                End If
            Next
            ' Uses the grid's last row, which on an editable grid would be the new-record row; the
            ' ReadOnly condition limits this to read-only grids. A cell there is blanked when it
            ' compares equal to "0" and its column is not marked FIsSum = 2.
            If bHaveNumOne = True And Me.ReadOnly Then
                For i As Integer = 0 To Me.Columns.Count - 1
                    If Me.Rows(Me.Rows.Count - 1).Cells(i).Value = "0" Then
                        If Me.m_HeadCol(i + 1)("FIsSum") <> 2 Then
                            Me.Rows(Me.Rows.Count - 1).Cells(i).Value = ""
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            If Me.Visible = False Then
                Me.Visible = True
            End If
            m_BillLoading = False
            SetRowHeader()  '索引会变化
        End Try
    End Sub
    '根据dataviewrow批量填充数据到DataGridView
    Public Sub FillGridDatabyDataRows(ByVal DataRows() As DataRow)
        ' Fills from an array of rows, such as a DataTable.Select result, with the same per-column
        ' conversions as FillGridDataEx. It does not touch m_DT or m_DTView. Grid columns whose
        ' Name is missing from the first row's table are skipped and stay empty. No FIsSum
        ' last-row blanking is applied.
        Dim FieldName As String
        Dim FRow As Integer
        Try
            m_BillLoading = True
            Rows.Clear()
            ' Null or empty input still leaves the grid cleared, because Rows.Clear already ran,
            ' and m_DataGridRowCount padding is not applied.
            If DataRows Is Nothing Then Exit Sub
            If DataRows.Length = 0 Then Exit Sub
            '搜索排序时隐藏DataGridView加快显示。考虑向前单选
            '可排序列需要filter后定位到第一行；所以加一个局部变量
            '不能简单加一个form私有变量到datagridview，
            '低速行要能够修改变量值，还可能需要最后索引
            If DataRows.Length > 100 Then
                Me.Visible = False
            End If

            If m_DataGridRowCount > 0 Then
                Me.RowCount = m_DataGridRowCount
            ElseIf Me.ReadOnly = True Then
                Me.RowCount = DataRows.Length  '行恰好覆盖,只读只要行数恰好
            Else
                Me.RowCount = DataRows.Length + 1  '行数加1
            End If
            If m_DataGridRowCount = 0 Then
                FRow = DataRows.Length - 1
            ElseIf m_DataGridRowCount > DataRows.Length Then
                FRow = DataRows.Length - 1
            Else
                FRow = m_DataGridRowCount - 1
            End If
            'vb.net中如果列中首先设置的是时间，再设置数值，
            'dataindex出错？Property访问不正确,
            'Specified cast is not valid.
            For i As Integer = 0 To Me.Columns.Count - 1
                '针对datatable，行和列在之前设置了，
                'row.datasource设置时自动设置相同的列，但datarow= datatable.select()
                'dataview=dataview.rowfilter时可能datatable列多于dataview，
                'rowfilter只能显示存在的列，虽然setgridheadtext没有设置
                If DataRows(0).Table.Columns.Contains(Me.Columns(i).Name) = True Then
                    If Me.Columns(i).CellType.ToString = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                        'boolean类型
                        FieldName = Me.Columns(i).Name
                        For j As Integer = 0 To FRow
                            Me.Rows(j).Cells(i).Value = IIf(Val(DataRows(j)(FieldName)) = 0, False, True)
                        Next
                    ElseIf Me.Columns(i).CellType.ToString = "System.Windows.Forms.DataGridViewComboBoxCell" Then
                        FieldName = Me.Columns(i).Name
                        'string类型
                        For j As Integer = 0 To FRow
                            Me.Rows(j).Cells(i).Value = DataRows(j)(FieldName).ToString.Trim
                        Next
                    Else
                        If m_HeadCol(i + 1)("ColType") = ColumnType.Date Then
                            'string类型
                            FieldName = Me.Columns(i).Name
                            For j As Integer = 0 To FRow
                                If IsDate(DataRows(j)(FieldName).ToString.Trim) Then
                                    ' The value is converted to Date, turned into text and parsed
                                    ' again before formatting with FHFormat, or yyyy-MM-dd when
                                    ' that is empty.
                                    Dim FDate As Date = CDate(DataRows(j)(FieldName))
                                    Dim FDateString As String = FDate.ToString.Trim
                                    Me.Rows(j).Cells(i).Value = Strings.Format(CDate(FDateString), IIf(m_HeadCol(i + 1)("FHFormat") = "", "yyyy-MM-dd", m_HeadCol(i + 1)("FHFormat")))
                                Else
                                    Me.Rows(j).Cells(i).Value = DataRows(j)(FieldName).ToString.Trim
                                End If

                            Next
                        Else
                            'amount数字类型
                            FieldName = Me.Columns(i).Name

                            For j As Integer = 0 To FRow
                                If m_HeadCol(i + 1)("ColType") = ColumnType.choiceid Or m_HeadCol(i + 1)("ColType") = ColumnType.Amount Then
                                    Me.Rows(j).Cells(i).Value = RoundDec(Val(DataRows(j)(FieldName)), m_HeadCol(i + 1)("FDec"))
                                Else
                                    Me.Rows(j).Cells(i).Value = DataRows(j)(FieldName)
                                End If
                            Next
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            If Me.Visible = False Then
                Me.Visible = True
            End If
            m_BillLoading = False
            SetRowHeader()  '索引会变化
        End Try
    End Sub
    ''' <summary>
    ''' Writes 1-based numbers into every row header, including the new-record row: a 5-row table on
    ''' an editable grid shows 1 to 6. It returns while m_BillLoading is set and swallows any error.
    ''' RowsAdded and RowsRemoved call it, so additions and deletions renumber.
    ''' </summary>
    Public Sub SetRowHeader()
        '执行clear，增加行，移除行，filter和删除行行序号改变
        'clear 行标题
        'datafilter总是填充空白不会触发事件
        Try
            If m_BillLoading = True Then Exit Sub
            For i As Integer = 0 To Rows.Count - 1
                Rows(i).HeaderCell.Value = (i + 1).ToString
            Next
        Catch ex As Exception
        End Try
    End Sub
    '根据条件查找行，单选
    Public Sub SetRowSelected(ByVal FFieldName As String, ByVal FValue As String, Optional ByVal bReflash As Boolean = False)
        '使部分不同的行时选择？直接使用columns.contains("").value.....=''(0)
        '每次行可根据条件决定标记为改行前景颜色
        '当搜索相同分组不连续时，需要分次编号，不仅仅标记为不同颜色
        'booln型需求转换成value
        'blockindex需求不连续,sort有序前提
        ''指定时刷新每行的标记
        Try
            '由记录行的值是否等于给定值，等于的话标记为选择
            For i As Integer = 0 To Me.Rows.Count - 1
                ' Matching uses GetGridCellValue's normalised text. A check box column must
                ' therefore be matched with "1" or "0", and a numeric column with its parsed form,
                ' such as "12.5" rather than "12.50". Each matching row is selected and made
                ' current at its first visible cell, so with several matches the last one ends up
                ' current.
                If GetGridCellValue(i, FFieldName) = FValue Then
                    Rows(i).Selected = True
                    'currentcell不作为selected的唯一依据
                    For j As Integer = 0 To Me.Columns.Count - 1
                        If Rows(i).Cells(j).Visible = True Then
                            CurrentCell = Rows(i).Cells(j)
                            Exit For
                        End If
                    Next
                ElseIf bReflash = True Then
                    '如果只是行变化，再遍历行变红，
                    'bHaveSelRows.rowfilter变化，同时是行需求
                    Rows(i).Selected = False
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Writes text to a cell by index, converting through header entry FCol + 1. Check boxes get
    ''' Val(FText) &lt;&gt; 0, amount and choiceid columns a number rounded to FDec, and everything
    ''' else the text unchanged. Errors, such as an out-of-range row, are ignored without a message.
    ''' </summary>
    Public Sub SetGridCellText(ByVal FRow As Integer, ByVal FCol As Integer, ByVal FText As String)
        '根据列名设置单元格文本
        Try
            '参数具体值可不赋值，默认即早列名查询行，此处为功能增强
            If m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.check Then
                '判断列是复选框时修改util.resetdatagridvalue
                Rows(FRow).Cells(FCol).Value = IIf(Val(FText) = 0, False, True)
            Else
                If m_HeadCol(FCol + 1)("ColType") = ColumnType.choiceid Or m_HeadCol(FCol + 1)("ColType") = ColumnType.Amount Then
                    Rows(FRow).Cells(FCol).Value = RoundDec(Val(FText), m_HeadCol(FCol + 1)("FDec"))
                ElseIf m_HeadCol(FCol + 1)("ColType") = ColumnType.Date Or m_HeadCol(FCol + 1)("ColType") = ColumnType.chinese Then
                    Rows(FRow).Cells(FCol).Value = FText
                Else
                    Rows(FRow).Cells(FCol).Value = FText
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The name of the column that a field name means, found regardless of case as on Windows (Mono
    ''' compares column names case-sensitively); the name itself when no column has it.
    ''' </summary>
    Private Function ColumnName(ByVal FField As String) As String
        ' Returns the first column whose Name matches ignoring case, so "qty" finds a column named
        ' "Qty". Unknown names come back unchanged, so callers' Contains checks still fail for
        ' them.
        For Each Col As DataGridViewColumn In Columns
            If String.Equals(Col.Name, FField, StringComparison.OrdinalIgnoreCase) Then Return Col.Name
        Next
        Return FField
    End Function
    ''' <summary>
    ''' Name-based counterpart that first resolves the name's case. A check box is written as
    ''' CDbl(FText) &lt;&gt; 0. CDbl throws on text such as "True" or an empty string, and the Catch
    ''' drops the exception, so the cell keeps its old value. An unknown column shows a message
    ''' instead of writing.
    ''' </summary>
    Public Sub SetGridCellText(ByVal FRow As Integer, ByVal FField As String, ByVal FText As String)
        '根据列名设置单元格文本
        Dim FRowIndex As Integer
        FField = ColumnName(FField)
        Try
            '参数具体值可不赋值，默认即早列名查询行，此处为功能增强
            If Me.Columns.Contains(FField) Then
                If Columns(FField).CellType.ToString = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                    'boolean类型
                    Rows(FRow).Cells(FField).Value = IIf(CDbl(FText) = 0, False, True)
                    Exit Sub
                End If

                ' The header entry is found by name through GetCtlIndex rather than by column
                ' position. It decides whether the value is rounded to FDec.
                FRowIndex = BaseFunction.GetCtlIndex(m_HeadCol, FField)
                If m_HeadCol.Item(FRowIndex)("ColType") = ColumnType.choiceid Or m_HeadCol.Item(FRowIndex)("ColType") = ColumnType.Amount Then
                    Rows(FRow).Cells(FField).Value = RoundDec(Val(FText), m_HeadCol.Item(FRowIndex)("FDec"))
                Else
                    Rows(FRow).Cells(FField).Value = FText
                End If
            Else
                ShowMsgBox("没有当前列名:" + FField)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Both current-row overloads need a current cell and show a message when there is none. The
    ''' write itself goes through the matching SetGridCellText overload.
    ''' </summary>
    Public Sub SetGridCurrentRowCellText(ByVal FCol As Integer, ByVal FText As String)
        '根据列名设置当前单元格文本
        If CurrentCell IsNot Nothing Then
            SetGridCellText(CurrentCell.RowIndex, FCol, FText)
        Else
            ShowMsgBox("没有当前行")
        End If
    End Sub
    Public Sub SetGridCurrentRowCellText(ByVal FField As String, ByVal FText As String)
        '根据列名设置当前单元格文本

        If CurrentCell IsNot Nothing Then
            SetGridCellText(CurrentCell.RowIndex, FField, FText)
        Else
            ShowMsgBox("没有当前行")
        End If
    End Sub
    ''' <summary>
    ''' Display-oriented read: check boxes give "True" or "False", with an unset cell counting as
    ''' False. Other cells give their value's ToString, or empty for Nothing. An unknown column
    ''' shows a message and returns an empty string, whereas GetGridCellValue returns empty without
    ''' a message.
    ''' </summary>
    Public Function GetGridCellValueAsString(ByVal FRow As Integer, ByVal FFieldName As String) As String
        '根据列名获取单元格文本，已知columns.name
        '复选框值在单击选中时自动为true,如果是0则原先false,数据库中保存字符串类型1或0，但显示时可能需要转化
        FFieldName = ColumnName(FFieldName)
        Try
            If Me.Columns.Contains(FFieldName) = False Then
                ShowMsgBox("无此列名：" + FFieldName)
                Return ""
            Else
                If Me.Columns(FFieldName).CellType.ToString = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                    If Rows(FRow).Cells(FFieldName).Value Is Nothing Then
                        Return "False"
                    Else
                        If Rows(FRow).Cells(FFieldName).Value = True Then
                            '字符串显示，数值为0-1
                            Return "True"
                        Else
                            Return "False"
                        End If
                    End If
                End If
            End If
            Return GetGridCellValueAsString(FRow, Columns(FFieldName).Index)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Value-oriented read, used by row matching, sums and the collection exports. Check boxes give
    ''' "1" or "0", because the Integer return is converted to String. Other columns go through the
    ''' index overload for numeric normalisation.
    ''' </summary>
    Public Function GetGridCellValue(ByVal FRow As Integer, ByVal FFieldName As String) As String
        '根据列名获取单元格文本，已知columns.name
        '复选框值在单击选中时自动为true,如果是0则原先false,数据库中保存字符串类型1或0，但显示时可能需要转化
        FFieldName = ColumnName(FFieldName)
        Try
            If Me.Columns.Contains(FFieldName) = False Then
                Return ""
            Else
                If Me.Columns(FFieldName).CellType.ToString = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                    If Rows(FRow).Cells(FFieldName).Value Is Nothing Then
                        Return 0
                    Else
                        If Rows(FRow).Cells(FFieldName).Value = True Then
                            '字符串显示，数值为0-1
                            Return 1
                        Else
                            Return 0
                        End If
                    End If
                End If
            End If
            Return GetGridCellValue(FRow, Columns(FFieldName).Index)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Normalises a cell to text. For choiceid, Amount and time columns, a Nothing, DBNull or blank
    ''' value gives "0", and anything else is parsed as Integer for time and Double otherwise, so "
    ''' 12.50 " returns "12.5". Other columns return "" for missing values and ToString otherwise. A
    ''' parse failure, such as "1.5" in a time column, shows a message and returns "".
    ''' </summary>
    Public Function GetGridCellValue(ByVal FRow As Integer, ByVal FCol As Integer) As String
        Dim FNumber As String = ""
        '根据提供行列索引获取值
        Try
            '复选框值在单击选中时自动为true,如果是0则原先false,数据库中保存字符串类型1或0，但显示时可能需要转化
            If Me.Columns(FCol).CellType.ToString = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                If Rows(FRow).Cells(FCol).Value Is Nothing Then
                    Return 0
                Else
                    If Rows(FRow).Cells(FCol).Value = True Then
                        '字符串显示，数值为0-1
                        Return 1
                    Else
                        Return 0
                    End If
                End If
            End If
            If Rows(FRow).Cells(FCol).Value Is Nothing Then
                FNumber = ""
                '检查是否未填
                If (m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.choiceid Or m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.Amount Or _
                  m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.time) Then
                    Return "0"
                Else
                    Return ""
                End If
            Else
                If IsDBNull(Rows(FRow).Cells(FCol).Value) Then
                    '可以字段null,分支时，总合计行计算时可能错误，再计算前始化为0
                    FNumber = ""
                    '检查是否未填
                    If (m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.choiceid Or m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.Amount Or _
                      m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.time) Then
                        Return "0"
                    Else
                        Return ""
                    End If
                End If

                FNumber = Rows(FRow).Cells(FCol).Value.ToString
                If (m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.choiceid Or m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.Amount Or _
                     m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.time) Then
                    If FNumber.Trim = "" Then
                        '数值为空，不是零字符返回0
                        Return "0"
                    Else
                        If m_HeadCol.Item(FCol + 1)("ColType") = ColumnType.time Then
                            Return Integer.Parse(FNumber)
                        Else
                            Return Double.Parse(FNumber)
                        End If
                    End If
                Else
                    Return FNumber
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the cell's text without numeric normalisation, so an Amount cell holding "12.50"
    ''' stays "12.50", and a DBNull value gives its empty ToString text.
    ''' </summary>
    Public Function GetGridCellValueAsString(ByVal FRow As Integer, ByVal FCol As Integer) As String
        '根据提供行列索引获取值
        Try
            Dim FNumber As String = ""
            '复选框值在单击选中时自动为true,如果是0则原先false,数据库中保存字符串类型1或0，但显示时可能需要转化
            '检查是否checkbox，显示为true或false,但不代表数值,
            '数据库中保存1或0
            If Me.Columns(FCol).CellType.ToString = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                If Rows(FRow).Cells(FCol).Value Is Nothing Then
                    Return "False"
                Else
                    If Rows(FRow).Cells(FCol).Value = True Then
                        '字符串显示，数值为0-1
                        Return "True"
                    Else
                        Return "False"
                    End If
                End If
            End If
            '未check
            If Rows(FRow).Cells(FCol).Value Is Nothing Then
                Return ""
            Else
                Return Rows(FRow).Cells(FCol).Value.ToString
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reads the current cell through the normalising index overload; with no current cell it
    ''' returns "".
    ''' </summary>
    Public Function GetGridCurrentCellValue() As String
        '获取当前单元格文本，已知columns.name
        Try
            If CurrentCell Is Nothing Then
                Return ""
            Else
                Return GetGridCellValue(CurrentCell.RowIndex, CurrentCell.ColumnIndex)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reads a named column in the current row. An unknown name makes Columns(...) throw, which is
    ''' reported by message and returns "".
    ''' </summary>
    Public Function GetGridCurrentRowCellValue(ByVal FFieldName As String) As String
        '获取当前单元格文本，已知columns.name
        Try
            If CurrentCell Is Nothing Then
                Return ""
            Else
                Return GetGridCellValue(CurrentCell.RowIndex, Columns(ColumnName(FFieldName)).Index)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Adds Val of each normalised cell over rows 0 to RowCount - 2, treating the last row as the
    ''' empty row for new records. With 4 rows the sum covers rows 0 to 2. A blank Amount cell
    ''' counts as 0, because GetGridCellValue returns "0" for it.
    ''' </summary>
    Public Function SumOneColumnData(ByVal FieldName As String) As Double
        Dim Result As Double
        Try
            For i As Integer = 0 To RowCount - 2
                Result = Result + Val(GetGridCellValue(i, FieldName))
            Next
            Return Result
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Same sum, but by column index instead of name.
    ''' </summary>
    Public Function SumOneColumnData(ByVal FCol As Integer) As Double
        Dim Result As Double
        Try
            For i As Integer = 0 To RowCount - 2
                Result = Result + Val(GetGridCellValue(i, FCol))
            Next
            Return Result
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Restores column order from DisplayIndex.ini, whose DisplayIndex section holds, under FKey, a
    ''' comma list of column names in display order; names not found in m_HeadCol are skipped. It
    ''' then freezes the FrozenCol-th visible column, read from the FKey section of
    ''' ColVisibleSetting.ini, so it and the columns left of it stay fixed while scrolling. Every
    ''' error is ignored.
    ''' </summary>
    Private Sub SetColIndex(ByVal FKey As String, Optional ByVal FDisplayIndex As String = "DisplayIndex")
        Dim csReaderCols As Object
        Dim i As Integer, FDisplayCol As Integer, j As Integer, FReturn As String, FIniFile As String
        Try

            '冻结功能:注意必须时可见列里的第N列冻结，如果都开头冻结的列不可见，则直接赋值从冻结列中选择可见的FrozenCol列为冻结列,
            '但会冻结会滚不可见会变形，貌似正好弥补了可见隐藏无法冻结的奇点??!!是否可行
            '目前不冻结不可见列，会滚列不设置
            '只设置可见列的第FrozenCol冻结
            FIniFile = GetAppPath() & "\" & "DisplayIndex.ini"
            FReturn = GetIniFileInfo(FIniFile, "DisplayIndex", FKey)     '设置列的顺序
            FIniFile = GetAppPath() & "\" & "ColVisibleSetting.ini"
            ' Val turns a missing FrozenCol entry into 0, which disables freezing below.
            FDisplayCol = Val(GetIniFileInfo(FIniFile, FKey, "FrozenCol"))  '设置冻结列
            If Trim(FReturn) = "" Then
                Exit Sub
            End If
            ' For example, "Code,Name,Qty" gives Code display index 0, Name 1 and Qty 2.
            csReaderCols = Split(FReturn, ",")
            'DisplayIndex，相当于机mapName，不是headtext,所以无论是否
            '可见，都包含在displayindex中，由下一部设置是否可见
            '即不可见列也从另一个角度确定，所以像freze可以优化
            For i = 0 To UBound(csReaderCols)
                If BaseFunction.GetCtlIndex(m_HeadCol, csReaderCols(i)) >= 0 Then
                    '列名存在
                    Columns.Item(csReaderCols(i)).DisplayIndex = i
                    '先解冻所有列。行冻结的优点?可跟踪当前单元格定位:CurrentCell.Frozen
                    If Columns(i).Frozen = True Then
                        Columns(i).Frozen = False
                    End If
                End If
            Next i
            '后设置非会滚列
            If ColumnCount > FDisplayCol And FDisplayCol > 0 Then
                For i = 0 To ColumnCount - 1
                    If Me.Columns(i).Visible Then
                        j += 1
                    End If
                    If j = FDisplayCol Then
                        '已经存在冻结
                        Columns(i).Frozen = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Public entry points for the private ini-based layout routines; FKey picks this grid's entry
    ''' in each file.
    ''' </summary>
    Public Sub SetGDColIndex(ByVal FKey As String)
        SetColIndex(FKey)
    End Sub
    Public Sub SetDGColVisible(ByVal FKey As String)
        SetColVisible(FKey)
    End Sub
    Public Sub SaveColWidth(ByVal FKey As String, Optional ByVal FSection As String = "ColWidth")
        '标准化,兼容已有思路
        SaveDgColWidth(FKey, FSection)
    End Sub

    Public Sub SetColWidth(ByVal FKey As String, Optional ByVal FSection As String = "ColWidth")
        '标准化,兼容已有思路
        SetDgColWidth(FKey, FSection)
    End Sub
    ''' <summary>
    ''' Reads the ColVisible section of ColVisibleSetting.ini under FKey as flag,name pairs. For
    ''' example, "False,Qty,True,Price" hides Qty and shows Price. Only columns whose header entry
    ''' has Visible = 1 are changed, so columns hidden by definition stay hidden.
    ''' </summary>
    Private Sub SetColVisible(ByVal FKey As String, Optional ByVal FSection As String = "ColVisible")
        '需要设置合理，bill中可能不包含部分col，导致错误
        Dim csReaderCols As Object
        Dim i As Integer, FReturn As String, FIniFile As String, FCtlIndex As Integer
        Try
            '冻结功能:注意必须时可见列里的第N列冻结，如果都开头冻结的列不可见，则直接赋值从冻结列中选择可见的FrozenCol列为冻结列,
            '但会冻结会滚不可见会变形，貌似正好弥补了可见隐藏无法冻结的奇点??!!是否可行
            '目前不冻结不可见列，会滚列不设置
            '只设置可见列的第FrozenCol冻结
            FIniFile = GetAppPath() & "\" & "ColVisibleSetting.ini"
            FReturn = GetIniFileInfo(FIniFile, "ColVisible", FKey)     '设置列的顺序
            If Trim(FReturn) = "" Then
                Exit Sub
            End If
            csReaderCols = Split(FReturn, ",")
            'DisplayIndex，相当于机mapName，不是headtext,所以无论是否
            '可见，都包含在displayindex中，由下一部设置是否可见
            '即不可见列也从另一个角度确定，所以像freze可以优化
            For i = 0 To UBound(csReaderCols)
                '隐藏格式“名称,yes|no,...."
                '如果奇数位为title,位yes或otherwise的法设置为不可见
                If i Mod 2 = 0 Then
                    ' csReaderCols(i + 1) is the column name of the pair. Its flag at i is
                    ' compared exactly with "False", and any other flag text shows the column.
                    FCtlIndex = BaseFunction.GetCtlIndex(m_HeadCol, csReaderCols(i + 1))
                    If FCtlIndex <> -1 Then
                        '列名存在，加5，32
                        If m_HeadCol(FCtlIndex)("Visible") = 1 Then
                            '原可以才判断，原不可见的果用户通过插件可见然关闭，则lastsavesetting时会设置为可见，
                            '且userlast中不含此列，用户再删除后重新插件显示为可见
                            If csReaderCols(i) = "False" Then
                                '不可见列也可设置？可见后仍可冻结便利!!(VS2005中冻结时自动变为可见)
                                If Columns.Item(csReaderCols(i + 1)).Visible = True Then 'UserLastSetting中不存在此列，
                                    '但放在bill默认中visible=true,bill重新执行时合并有此列
                                    Columns.Item(csReaderCols(i + 1)).Visible = False
                                End If
                            Else
                                If Columns.Item(csReaderCols(i + 1)).Visible = False Then
                                    Columns.Item(csReaderCols(i + 1)).Visible = True
                                End If
                            End If
                        End If
                    End If
                Else
                    '奇数位置判断是否不可见
                End If
            Next i
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Writes every column's width, hidden columns included, as a comma list with a leading comma,
    ''' such as ",80,120,60". It is stored under FKey in DataGridColWidth.ini in the startup folder.
    ''' </summary>
    Private Sub SaveDgColWidth(ByVal FKey As String, ByVal FSection As String)
        '列头已经保存在datagridview中，进行排序时需要存储？
        '原datagrid对象中保存的列不可见时
        Dim FWidth As String = "", i As Integer, FIniFile As String
        For i = 0 To Columns.Count - 1
            FWidth = FWidth + "," + Columns.Item(i).Width.ToString
        Next
        FIniFile = System.Windows.Forms.Application.StartupPath & "\" & "DataGridColWidth.ini"
        SaveSettingIniFile(FIniFile, FSection, FKey, FWidth)
    End Sub
    ''' <summary>
    ''' Reads that list back. The leading comma leaves element 0 empty, so the counter is raised
    ''' before use and the first column takes element 1: ",80,120" sets the first two columns to 80
    ''' and 120 and leaves the rest. A width changes only when both the current and the stored width
    ''' are positive.
    ''' </summary>
    Private Sub SetDgColWidth(ByVal FKey As String, Optional ByVal FSection As String = "ColWidth")
        Dim csReaderCols As Object, col As Object, i As Integer, FReturn As String, FIniFile As String
        Try
            FIniFile = GetAppPath() & "\" & "DataGridColWidth.ini"
            FReturn = GetIniFileInfo(FIniFile, FSection, FKey)
            If Trim(FReturn) = "" Then
                Exit Sub
            End If
            csReaderCols = Split(FReturn, ",")
            For Each col In Columns
                i = i + 1
                If i <= UBound(csReaderCols) Then   '配置文件中少于控件列数时，只设置与文件相同的列
                    If col.Width > 0 And Val(csReaderCols(i)) > 0 Then
                        '只有当用户实现了配置文件最后保存并在次运行时才会生效，显然存在问题，
                        'win7中列最少显示到20
                        '列不可见最小宽度15
                        col.Width = Val(csReaderCols(i))
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CMenu_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles m_CMenu.ItemClicked
        Dim bCancel As Boolean
        m_CMenu.Close() ' Mono left the menu on screen when the handler showed a message box
        RaiseEvent AEvCMenuItemClicked(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' On Backspace it hides the sending control, sets its Value to a fixed date string and empties
    ''' the current grid cell. The sender is late-bound, so it must expose Visible and Value.
    ''' </summary>
    Private Sub MyDt_KeyDow(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Back Then
            sender.Visible = False
            sender.Value = "2101-01-01"
            CurrentCell.Value = ""
        End If
    End Sub


    ''' <summary>
    ''' Locks or unlocks one cell. Locked cells turn Bisque, the colour SetGridHeadText gives
    ''' read-only columns. Unlocked cells turn WhiteSmoke, and this cell style overrides any
    ''' alternating row colour.
    ''' </summary>
    Public Sub SetCellReadOnly(ByVal FRow As Integer, ByVal FCol As Integer, ByVal FReadOnly As Boolean)
        Try
            Rows(FRow).Cells(FCol).ReadOnly = FReadOnly
            If FReadOnly = True Then
                Rows(FRow).Cells(FCol).Style.BackColor = Color.Bisque
            Else
                Rows(FRow).Cells(FCol).Style.BackColor = Color.WhiteSmoke
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Name-based version; an unknown column is ignored without a message.
    ''' </summary>
    Public Sub SetCellReadOnly(ByVal FRow As Integer, ByVal FField As String, ByVal FReadOnly As Boolean)
        FField = ColumnName(FField)
        Try
            If Me.Columns.Contains(FField) Then
                Rows(FRow).Cells(FField).ReadOnly = FReadOnly
                If FReadOnly = True Then
                    Rows(FRow).Cells(FField).Style.BackColor = Color.Bisque
                Else
                    Rows(FRow).Cells(FField).Style.BackColor = Color.WhiteSmoke
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Commits a pending edit by first moving the current cell to the first other visible column in
    ''' the same row, which ends editing of the old cell, and then calling EndEdit. EndEdit also
    ''' runs when the move throws.
    ''' </summary>
    Public Sub EndDGEdit()
        '结束编辑,再sdk2.0中dataview共享时不会在bmw.dgvdetail.endedit的current cell事件中更改
        '行过滤时索引变化自动跳到第一行，可能出错，systemtask中直接将当前单元格设置到除
        '当前列的列第一行，强行进行设置？？
        Dim dcell As DataGridViewCell, i As Integer
        Try
            If CurrentCell Is Nothing Then
            Else
                For i = 0 To Columns.Count - 1
                    '笼统修改当前单元格到第一行，不是4个独立的，可能不做其它修改到第一行时还有需要传递修改
                    '仅仅检查,还没有修改到第一行
                    If i <> CurrentCell.ColumnIndex And Columns.Item(i).Visible = True Then
                        dcell = Rows(CurrentCell.RowIndex).Cells(i)
                        CurrentCell = dcell  '触发CellEndEdit(在brw中覆盖掉,setcurrentcell事件被占有)
                        Exit For
                    End If
                Next
            End If
            EndEdit()
        Catch ex As Exception
            EndEdit()
        End Try
    End Sub
    ''' <summary>
    ''' Colours every row whose normalised value in FFieldName equals FValue. Rows that do not match
    ''' keep their colour, so the effects of earlier calls remain.
    ''' </summary>
    Public Sub SetRowColor(ByVal FFieldName As String, ByVal FValue As String, ByVal Color As Color)
        '设置某行颜色，背景色（亮色）
        Try
            '由记录行的值是否等于给定值，等于的话标记为选择
            For i As Integer = 0 To Me.Rows.Count - 1
                If GetGridCellValue(i, FFieldName) = FValue Then
                    Rows(i).DefaultCellStyle.BackColor = Color
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' FRow = -1 removes the current row; any other value removes that row. A grid with a single
    ''' row is cleared. Otherwise only rows above the last are removed, since the last is treated as
    ''' the new-record row. Returns 0 after a normal run and -1 when an exception, such as having no
    ''' current cell, is caught.
    ''' </summary>
    Public Function DeleteRow(ByVal FRow As Integer) As Integer
        Dim FDeleteRowIndex As Integer
        '移除行
        Try
            If FRow = -1 Then
                '删除行，不使用SourceBegin定义，truea会默认初始状态转换成row.state.added
                'selectedrow有但未check
                'currentrow没有，遍历读取置空，效率太低
                'currentcell.row有，即传统VFP中，单记录查看模式，第一个为
                'currentrecno;批量时checked状态下转移到另一个表，才考虑selectedrow

                '仅有一行判断是否空白，不是清空?
                '删除后应该保证还有行，才可以获取dr，setdrstate需要dr不为空
                '所以注意下面的条件

                'dt是否最后一行，当只有一行和最后一行时结果一样
                '的确不为空，为空时直接ctrl+delete没有删除两个重复的第一行
                '而且当只有当前行时，删除行都会造成datat的dgv始化空
                If Rows.Count = 1 Then
                    Rows.Clear()  '最后一行必须是空白的它由dgv自动添加
                Else
                    ' Removal stops short of the last row, so a delete while the current cell is
                    ' on the new-record row does nothing.
                    If CurrentCell.RowIndex < Rows.Count - 1 Then
                        Rows.Remove(Rows(CurrentCell.RowIndex))
                        '移除回车
                    End If
                End If
            Else
                '指定索引删除
                If Rows.Count = 1 And FRow = 0 Then
                    Rows.Clear()   '删除第一行且只有一行
                Else
                    If FRow < Rows.Count - 1 Then
                        Rows.Remove(Rows(FRow))    '非空白行删除
                    End If
                End If
            End If
        Catch ex As Exception
            FDeleteRowIndex = -1   '当前无行
        End Try
        Return FDeleteRowIndex
    End Function
    '右键菜单启用，禁用
    Public Sub SetContextMenuEnable(ByVal FText As String, ByVal FEnable As Boolean)
        '设置右键菜单可用
        Try
            If m_CMenu.Items Is Nothing Then Exit Sub
            ' Only the first item whose Text equals FText is changed.
            For i As Integer = 0 To m_CMenu.Items.Count - 1
                If m_CMenu.Items(i).Text = FText Then
                    m_CMenu.Items.Item(i).Enabled = FEnable
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    '右键菜单移除
    Public Sub RemoveContextMenu(ByVal FText As String)
        '设置右键菜单可用
        Try
            If m_CMenu.Items Is Nothing Then Exit Sub
            ' Removes only the first item with that Text and exits at once, so the loop never
            ' continues over the shortened collection.
            For i As Integer = 0 To m_CMenu.Items.Count - 1
                If m_CMenu.Items(i).Text = FText Then
                    m_CMenu.Items.Remove(m_CMenu.Items.Item(i))
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    '获取所有行数据
    Public Function GetAllGridData() As Collection
        ' Exports each row as a Hashtable mapping column Name to normalised value, in row order.
        ' Editable grids that allow new rows skip the last row; otherwise every row is included.
        ' On an error a message is shown and the function returns Nothing.
        Dim FHashCol As Hashtable
        Dim result As New Collection
        Try
            If Me.ReadOnly = False And Me.AllowUserToAddRows = True Then
                '可新增行可录入，最后一行空白而不算
                For i As Integer = 0 To Me.RowCount - 2
                    FHashCol = New Hashtable
                    For c As Integer = 0 To Me.ColumnCount - 1
                        FHashCol(Me.Columns.Item(c).Name) = GetGridCellValue(i, c)
                    Next
                    result.Add(FHashCol)
                Next
            Else
                '只读
                For i As Integer = 0 To Me.RowCount - 1
                    FHashCol = New Hashtable
                    For c As Integer = 0 To Me.ColumnCount - 1
                        '如果是只读状态所有行都应该非空
                        FHashCol(Me.Columns.Item(c).Name) = GetGridCellValue(i, c)
                    Next
                    result.Add(FHashCol)
                Next
            End If
            Return result
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Function
    '全部行的指定列值等于FvALUE的所有列
    Public Function GetAllGridData(ByVal ColumnName As String, ByVal FValue As String) As Collection
        ' Same export, limited to rows whose normalised value in ColumnName equals FValue. The
        ' parameter hides the private ColumnName function inside this method, but GetGridCellValue
        ' still resolves the name's case itself.
        Dim FHashCol As Hashtable
        Dim result As New Collection
        Try
            If Me.ReadOnly = False And Me.AllowUserToAddRows = True Then
                '可新增行可录入，最后一行空白而不算
                For i As Integer = 0 To Me.RowCount - 2
                    If GetGridCellValue(i, ColumnName) = FValue Then
                        FHashCol = New Hashtable
                        For c As Integer = 0 To Me.ColumnCount - 1
                            FHashCol(Me.Columns.Item(c).Name) = GetGridCellValue(i, c)
                        Next
                        result.Add(FHashCol)
                    End If
                Next
            Else
                '只读
                For i As Integer = 0 To Me.RowCount - 1
                    If GetGridCellValue(i, ColumnName) = FValue Then
                        FHashCol = New Hashtable
                        For c As Integer = 0 To Me.ColumnCount - 1
                            '如果是只读状态所有行都应该非空
                            FHashCol(Me.Columns.Item(c).Name) = GetGridCellValue(i, c)
                        Next
                        result.Add(FHashCol)
                    End If
                Next
            End If
            Return result
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Function

    '获取所有行数据
    Public Function GetAllGridDataAsString() As Collection
        ' Uses GetGridCellValueAsString, so check boxes export as "True" or "False" and numbers
        ' keep their cell text.
        Dim FHashCol As Hashtable
        Dim result As New Collection
        Try
            If Me.ReadOnly = False And Me.AllowUserToAddRows = True Then
                '可新增行可录入，最后一行空白而不算
                For i As Integer = 0 To Me.RowCount - 2
                    FHashCol = New Hashtable
                    For c As Integer = 0 To Me.ColumnCount - 1
                        FHashCol(Me.Columns.Item(c).Name) = GetGridCellValueAsString(i, c)
                    Next
                    result.Add(FHashCol)
                Next
            Else
                '只读
                For i As Integer = 0 To Me.RowCount - 1
                    FHashCol = New Hashtable
                    For c As Integer = 0 To Me.ColumnCount - 1
                        '如果是只读状态所有行都应该非空
                        FHashCol(Me.Columns.Item(c).Name) = GetGridCellValueAsString(i, c)
                    Next
                    result.Add(FHashCol)
                Next
            End If
            Return result
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Function

    '根据列名获取所有选定行的数据
    Public Function GetSelectedRowFieldData(ByVal FieldName As String) As Collection
        ' Returns one single-entry Hashtable per row from 0 to RowCount - 2, keyed by FieldName
        ' exactly as passed. The loop walks those rows regardless of which ones are selected.
        Dim FHashCol As Hashtable
        Dim result As New Collection
        Try
            If Me.SelectedRows Is Nothing Then Return result
            '不能是只读，必须允许增加行，遍历时不能检查空白行..杜绝危险
            '无法定计行数只能指定行这导致效率降低，可处理选中的行
            For i As Integer = 0 To Me.RowCount - 2
                FHashCol = New Hashtable
                FHashCol(FieldName) = Me.GetGridCellValue(i, FieldName)
                result.Add(FHashCol)
            Next
            Return result
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return New Collection
        End Try
    End Function
    '根据列名获取所有行的数据
    Public Function GetOneColumnData(ByVal FieldName As String) As Collection
        ' Like the method above, but it covers every row including the last, so on an editable
        ' grid the new-record row adds an entry too.
        Dim FHashCol As Hashtable
        Dim result As New Collection
        Try
            If Me.SelectedRows Is Nothing Then Return result
            For i As Integer = 0 To Me.Rows.Count - 1
                FHashCol = New Hashtable
                FHashCol(FieldName) = Me.GetGridCellValue(i, FieldName)
                result.Add(FHashCol)
            Next
            Return result
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return New Collection
        End Try
    End Function
    '该控件可以删除列，如“item.state不加入datarow”，但不能删除行,只能隐藏行
    '索引总是行的物理顺序可变，index总是逻辑顺序不可变
    '“grid display row header”
    Public Sub lockbill(ByVal bLock As Boolean)
        ' Toggles ReadOnly only on columns whose header entry, found by Name through GetCtlIndex,
        ' has FReadOnly = 0. Columns defined as read-only therefore stay locked when bLock is
        ' False.
        Dim FIndex As Integer
        Try
            m_lockbill = bLock
            For i As Integer = 0 To Columns.Count - 1
                FIndex = BaseFunction.GetCtlIndex(m_HeadCol, Columns(i).Name)
                If m_HeadCol.Item(FIndex)("FReadOnly") = 0 Then
                    Columns(i).ReadOnly = bLock
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub
    Private Sub Me_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Me.CellPainting
        'DOK形式表头合并
        If m_DoubleTitle = True Then
            ' Runs for every cell paint but hands over only when two-level headers are on;
            ' PaintHeadText itself acts only on column header cells.
            PaintHeadText(e, m_DokCell)
        End If
    End Sub

    Private Sub PaintHeadText(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs, ByVal Dokcell As List(Of Integer))
        'Dokcell代表大表头中列合并的单元格列(从0开始)所包含的列数，Dokcell(3)=2,
        '表示第3列和第4列合并，对于其它列且值=0
        '代表小列表头
        Dim FCol As Integer    '遍历列索引
        Dim FTxt As String    '绘画文本
        Dim FPen As Pen   '划线
        Dim Frect As Rectangle    '矩形
        Dim Fbrush As SolidBrush, Fforecolorbrush As SolidBrush  '填充矩形颜色
        Dim FCellCol As Integer 'dokcell遍历值
        '****************************合并单元格表头********************
        Dim Fdokcellshu As Integer, FDokCellHed As Integer    '大标题文本数，合并单元格的宽度
        Dim hsWidth As Hashtable '合并单元格(单元格滚动列索引，合并几个)
        Dim arlDokCellIndex As ArrayList '合并单元格所包含的列索引
        Dim arlnoDokCellIndex As ArrayList '合并单元格所不包含的列索引
        Dim hsDokTxt As Hashtable   '记录dock文本
        Dim hsnoDokTxt As Hashtable '记录nondock文本
        Dim FSymbolCol As Integer   'dokcell遍历列索引
        Dim FSymbolWidth As Integer '单元格左边位置
        Dim FCellWidth As Integer   '单元格宽度
        Dim FTxtLeft As Integer     '文本左边位置
        Dim FSymbolBrush As SolidBrush '合并单元格颜色
        Dim FSymbolgridPen As Pen, FSymbolRect As Rectangle, FSymbolgridrect As Rectangle  '合并图形
        Dim FGraphics As Graphics
        Dim FjuzhongCol As Integer '半个单元格高度
        Dim FDokcount As Integer   '单元格上边位置
        Try
            ' Makes sure the header is tall enough first. Then, for column header cells only, it
            ' rebuilds the group layout from Dokcell on each call and paints one of three cases:
            ' the last column of a group, an ungrouped column, or an earlier group member.
            ExDataGridView_v6_HedPaint()
            If Dokcell Is Nothing Then Exit Sub 'List
            If e.ColumnIndex >= 0 AndAlso e.RowIndex = -1 Then

                ' hsWidth maps each group's last column index to the summed width of its columns.
                ' A group of two at columns 2 and 3 with widths 80 and 60 stores 140 under key 3.
                hsWidth = New Hashtable
                For i As Integer = 0 To Dokcell.Count - 1
                    FDokCellHed = 0
                    If Dokcell(i) <> 0 Then
                        For j As Integer = i To i + Dokcell(i) - 1
                            FDokCellHed = FDokCellHed + Columns(j).Width
                        Next
                        hsWidth(i + Dokcell(i) - 1) = FDokCellHed  '重复设置最后一列索引宽度，则刷新后是大列宽度
                    End If
                Next
                FTxt = CType(e.Value, String)
                arlDokCellIndex = New ArrayList '合并单元格所包含的列索引
                arlnoDokCellIndex = New ArrayList '合并单元格所不包含的列索引
                hsDokTxt = New Hashtable  '记录dock合并单元格文本，传入行索引
                hsnoDokTxt = New Hashtable  '记录非合并单元格列文本,传入行索引
                '重新整理Dokcell中正确的值
                For Each FCellCol In Dokcell
                    If FCellCol > 1 Then
                        FSymbolCol = FCol + FCellCol - 1  '传入单元格列索引
                        '取出合并单元格所在的列
                        arlDokCellIndex.Add(FSymbolCol)
                        '取出合并单元格包含的单元格文本
                        hsDokTxt(FSymbolCol) = Columns(FCol).HeaderCell.Value
                        '取大标题文本
                        If m_DokTXT IsNot Nothing Then
                            Fdokcellshu = m_DokTXT.Length
                        End If
                        If FCol < Fdokcellshu Then
                            '有可能第一列不是DOK列，造成数组越界，加此判断
                            hsnoDokTxt(FSymbolCol) = m_DokTXT(FCol)
                        End If
                        If FCellCol > 1 Then
                            For i As Integer = FCol To FCol + FCellCol - 1
                                '取得合并包含的非合并单元格索引号
                                arlnoDokCellIndex.Add(i)
                            Next
                        End If
                    End If
                    FCol = FCol + 1 '当前遍历到的列索引
                Next
                '进行合并设置
                FSymbolCol = e.ColumnIndex
                FSymbolWidth = e.CellBounds.X
                FDokcount = e.CellBounds.Y
                ' The header is split into two halves: the upper half carries group captions and
                ' the lower half the column's own text. With a 34-pixel header each half is 17
                ' pixels.
                FjuzhongCol = e.CellBounds.Height / 2
                FCellWidth = e.CellBounds.Width
                Fbrush = New SolidBrush(e.CellStyle.BackColor)
                Frect = New Rectangle(e.CellBounds.X, e.CellBounds.Y, e.CellBounds.Width - 1, e.CellBounds.Height - 1)
                FSymbolBrush = New SolidBrush(e.CellStyle.BackColor)
                Fforecolorbrush = New SolidBrush(Me.GridColor)
                FPen = New Pen(Fforecolorbrush)
                FSymbolgridPen = New Pen(SystemColors.ControlDark)   '划线颜色
                FSymbolgridrect = New Rectangle(FSymbolWidth - 1, FDokcount + FjuzhongCol, FCellWidth, FjuzhongCol - 1)
                Try
                    ' A group's last column paints its own lower half and then the whole upper
                    ' band for the group.
                    If arlDokCellIndex.Contains(FSymbolCol) Then
                        e.Graphics.FillRectangle(Fbrush, e.CellBounds)
                        FSymbolRect = New Rectangle(FSymbolWidth - 1, FDokcount + FjuzhongCol - 1, FCellWidth, FjuzhongCol)
                        With e.Graphics
                            '小表头居中
                            If e.Graphics.MeasureString(CType(e.Value, String), Font).Width + 2 < FCellWidth Then
                                FTxtLeft = CInt(FSymbolWidth + CInt(FCellWidth / 2) - e.Graphics.MeasureString(CType(e.Value, String), Font).Width / 2 + 1)
                            Else
                                FTxtLeft = FSymbolWidth + 2
                            End If
                            .DrawString(e.Value.ToString, e.CellStyle.Font, Brushes.Black, FTxtLeft, FDokcount + FjuzhongCol + 2, StringFormat.GenericDefault)
                            '绘制单元格边框
                            .DrawLine(Pens.White, FSymbolWidth, FDokcount + FjuzhongCol, FSymbolWidth, FDokcount + FjuzhongCol + FjuzhongCol - 1)
                            '水平线
                            .DrawLine(Pens.White, FSymbolWidth, FDokcount + FjuzhongCol, FSymbolWidth + FCellWidth - 1, FDokcount + FjuzhongCol)
                        End With

                        '上半部分表头单元格绘制
                        FTxt = hsnoDokTxt(FSymbolCol)
                        If FTxt Is Nothing OrElse FTxt = "" Then
                            FTxt = hsDokTxt(FSymbolCol)
                        End If
                        ' The band starts at this cell's left edge minus the rest of the group's
                        ' width. With the widths above and this cell at X 300, that is 300 - (140
                        ' - 60) = 220, the group's first column.
                        FDokCellHed = hsWidth.Item(FSymbolCol)

                        '追加向前的宽度
                        FSymbolWidth = FSymbolWidth - (FDokCellHed - FCellWidth)
                        FSymbolgridrect = New Rectangle(FSymbolWidth - 1, FDokcount, FDokCellHed, FjuzhongCol - 1)
                        ' The band lies outside e.CellBounds, so it is drawn through
                        ' CreateGraphics on the whole control; the Finally block disposes that
                        ' Graphics.
                        FGraphics = CreateGraphics()
                        FGraphics.FillRectangle(Fbrush, FSymbolWidth, FDokcount, FDokCellHed, FjuzhongCol)
                        With FGraphics
                            .DrawRectangle(FSymbolgridPen, FSymbolgridrect)
                            .DrawRectangle(FSymbolgridPen, FSymbolRect)

                            If e.Graphics.MeasureString(FTxt, Font).Width + 2 < FCellWidth Then
                                FTxtLeft = CInt(FSymbolWidth + CInt(FDokCellHed / 2) - e.Graphics.MeasureString(FTxt, Font).Width / 2 + 1)
                            Else
                                FTxtLeft = FSymbolWidth + 2
                            End If
                            .DrawString(FTxt, e.CellStyle.Font, Brushes.Black, FTxtLeft, FDokcount + 2, StringFormat.GenericDefault)

                            '绘制单元格边框
                            .DrawLine(Pens.White, FSymbolWidth, FDokcount + 1, FSymbolWidth, FDokcount + FjuzhongCol - 1)
                            '水平线
                            .DrawLine(Pens.White, FSymbolWidth, FDokcount + 1, FSymbolWidth + FDokCellHed - 1, FDokcount + 1)
                        End With
                        ' Handled stops the default header painting, which would otherwise draw
                        ' over the custom drawing.
                        e.Handled = True

                    Else
                        '非合并表头单元格
                        If arlnoDokCellIndex.Contains(FSymbolCol) = False Then
                            ' Ungrouped columns fill the full header height. They show the
                            ' m_DokTXT entry at their own index when it is non-empty, or else
                            ' their header text.
                            e.Graphics.FillRectangle(Fbrush, e.CellBounds)
                            FSymbolgridrect = New Rectangle(FSymbolWidth - 1, FDokcount, FCellWidth, FjuzhongCol * 2 - 1)
                            e.Graphics.DrawRectangle(FSymbolgridPen, FSymbolgridrect)
                            Dim IDokNum As Integer = 0
                            If m_DokTXT IsNot Nothing Then
                                IDokNum = m_DokTXT.Length
                            End If
                            Dim Fdokname As String = Nothing
                            If FSymbolCol < IDokNum Then
                                Fdokname = m_DokTXT(FSymbolCol)
                            End If
                            If Not (Fdokname Is Nothing) AndAlso (Fdokname = "") = False Then
                                FTxt = Fdokname
                            Else
                                FTxt = CType(e.Value, String)
                            End If
                            If e.Graphics.MeasureString(FTxt, Font).Width + 2 < FCellWidth Then
                                FTxtLeft = CInt(FSymbolWidth + CInt(FCellWidth / 2) - e.Graphics.MeasureString(FTxt, Font).Width / 2 + 2)
                            Else
                                FTxtLeft = FSymbolWidth + 2
                            End If

                            With e.Graphics
                                .DrawString(FTxt, e.CellStyle.Font, Brushes.Black, FTxtLeft, FDokcount + 2, StringFormat.GenericDefault)
                                '绘制单元格边框
                                .DrawLine(Pens.White, FSymbolWidth, FDokcount + 1, FSymbolWidth, FDokcount + FjuzhongCol * 2 - 1)
                                '水平线
                                .DrawLine(Pens.White, FSymbolWidth, FDokcount + 1, FSymbolWidth + FCellWidth - 1, FDokcount + 1)
                            End With
                            e.Handled = True
                        Else
                            '合并子单元格文本
                            FSymbolgridrect = New Rectangle(FSymbolWidth - 1, FDokcount + FjuzhongCol - 1, FCellWidth, FjuzhongCol)
                            ' Earlier group members draw only their lower half; the upper half is
                            ' left to the band painted by the group's last column.
                            With e.Graphics
                                .FillRectangle(Fbrush, e.CellBounds)
                                .DrawRectangle(FSymbolgridPen, FSymbolgridrect)
                                '小表头居中
                                If e.Graphics.MeasureString(FTxt, Font).Width + 2 < FCellWidth Then
                                    FTxtLeft = CInt(FSymbolWidth + CInt(FCellWidth / 2) - e.Graphics.MeasureString(FTxt, Font).Width / 2 + 1)
                                Else
                                    FTxtLeft = FSymbolWidth + 2
                                End If

                                .DrawString(CType(e.Value, String), e.CellStyle.Font, Brushes.Black, FTxtLeft, FDokcount + FjuzhongCol + 2, StringFormat.GenericDefault)
                                .DrawLine(Pens.White, FSymbolWidth, FDokcount + FjuzhongCol, FSymbolWidth, FDokcount + FjuzhongCol * 2)
                                '水平线
                                .DrawLine(Pens.White, FSymbolWidth, FDokcount + FjuzhongCol, FSymbolWidth + FCellWidth - 1, FDokcount + FjuzhongCol)
                            End With
                            e.Handled = True
                        End If
                    End If

                Finally
                    ' Pens and brushes are disposed whichever branch ran; FGraphics exists only in
                    ' the group-end branch.
                    If FGraphics IsNot Nothing Then FGraphics.Dispose()
                    FSymbolgridPen.Dispose()
                    FSymbolBrush.Dispose()
                    FPen.Dispose()
                    Fforecolorbrush.Dispose()
                    Fbrush.Dispose()
                End Try
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Raises the header to a fixed 34 pixels, with resizing disabled, whenever any group spans
    ''' more than one column. This gives PaintHeadText room for two rows of text; otherwise the
    ''' height is left as it is.
    ''' </summary>
    Private Sub ExDataGridView_v6_HedPaint()
        'dokcell>0代表要合并单元格，大表头下所有单元格都不重绘，
        '否则不分组时所有都能重绘
        Dim FHeadHeightLocation As Integer = 0  '设置每个单元格重新定位位置
        For Each i As Integer In m_DokCell
            If i > 1 Then
                'Dokcell代表大表头中列合并的单元格列所包含的列数，Dokcell(3)=2,
                '表示第3列和第4列合并
                '方案为列表头中找dokcell最大值，设置列表头高度
                FHeadHeightLocation = 1
            End If
        Next
        If FHeadHeightLocation = 1 Then
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            ColumnHeadersHeight = 34
        End If
    End Sub
    Private Function HedTxtSet() As ArrayList
        Dim FHeadText As ArrayList = New ArrayList
        Dim FdokCellIndex As ArrayList = New ArrayList
        For i As Integer = 0 To ColumnCount - 1
            FHeadText(i) = Columns(i).HeaderText
        Next
        For Each i As Integer In m_DokCell
            For j As Integer = i To i + m_DokCell(i) - 1
                FHeadText(i) = m_DokTXT(i)
            Next
        Next
        Return FHeadText
    End Function
    ''' <summary>
    ''' Reorders m_HeadCol so that each group named by an m_DokHeadCol entry's FHGuanLian, a comma
    ''' list of MapNames, sits in adjacent columns. It also fills m_DokCell and m_DokTXT for the
    ''' painter. Entries go into a new Collection as Hashtable clones, and then the originals'
    ''' MapName is blanked to mark them consumed, so later passes skip them. The new collection
    ''' finally replaces m_HeadCol.
    ''' </summary>
    Private Sub CreateNewHeadCol()
        'dok表头存在时创建新的不显示大表头行的headercol,注意dok控件和dokcol是两套体系，动态生成的
        '静态不用
        '不存在大表头时自动调用，即不管是否静态还是dok大标题行保存，自动缺省GuanLian和headtext，
        '使保存的静态dokhead不再存在
        Try
            Dim FGuanLian As String = "", FnewBand As Collection
            Dim FHeadName As String = ""
            Dim FDokHead As String = ""

            Dim j As Integer
            Dim k As Integer
            Dim FDokTxt As String = ""
            m_DokCell.Clear()
            If m_HeadCol.Count = 0 Then Exit Sub
            If m_DokHeadCol.Count = 0 Then Exit Sub
            '找到动态创建的大表头的包含关系字符串
            For i As Integer = 1 To m_DokHeadCol.Count
                ' All FHGuanLian lists are joined, so "f2,f3" and "f5,f6" give "f2,f3,f5,f6". Each
                ' MapName can then be tested for group membership with one search.
                If FGuanLian = "" Then
                    FGuanLian = FGuanLian & m_DokHeadCol(i)("FHGuanLian")
                Else
                    FGuanLian = FGuanLian & "," & m_DokHeadCol(i)("FHGuanLian")
                End If
            Next
            FnewBand = New Collection
            For i As Integer = 1 To m_HeadCol.Count
                '只取存在mapname的列，不考虑单层title在dok的小标题字符串中，
                'dok中无则列表头为单层
                If m_HeadCol(i)("MapName") <> "" Then
                    ' IndexOf looks for the whole comma-delimited MapName in the joined
                    ' FHGuanLian text.
                    If ("," & FGuanLian & ",").IndexOf("," & m_HeadCol(i)("MapName") & ",") <> -1 Then
                        '检查是否存在大表头，如 “f1,f2,f3,f4”与“f3的合理,f4的合理”的索引号
                        FDokHead = ""
                        FnewBand.Add(CType(m_HeadCol(i), Hashtable).Clone)
                        '保存第一个列的关联属性，直到在列存在
                        For j = 1 To m_DokHeadCol.Count
                            '取第一个存在guanlian的列取其dokhead信息，即小标题列
                            If ("," & m_DokHeadCol(j)("FHGuanLian").ToString & ",").IndexOf("," & m_HeadCol(i)("MapName") & ",") <> -1 Then
                                FDokHead = m_DokHeadCol(j)("FHGuanLian")
                                FDokTxt = m_DokHeadCol(j)("FHHeadText")
                                '处理只存在一个存在guanlian的小标题，当当前是第一个列时，不应该跳过，即中间存在不定期的小表头列
                                Exit For
                            End If
                        Next
                        m_HeadCol.Item(i)("MapName") = ""
                        ' For the group's first name, m_DokCell gets the group size and FHeadName
                        ' the group caption. Each further name adds 0 and an empty caption slot,
                        ' so m_DokCell and m_DokTXT stay aligned with column positions. For
                        ' example, f1 followed by group f2,f3 captioned T gives [0,2,0] and the
                        ' captions "", T, "".
                        If FDokHead <> "" Then
                            '存储是否存在大表头的索引
                            Dim FaTempHead As String() = FDokHead.Split(CType(",", Char))
                            For j = 0 To FaTempHead.Length - 1
                                '在FHead的所有小表头中获取：映射名与当前i列相同列，如全部的小表头及包含的大表头为：“f1,f2,f3,f4”
                                '而其中f1，f2“是大表头而其它f3,f4不是大表头而是普通表头时，重置后大表头仍然为“f1  f2    f3    f4”而不是
                                ' a2、b2、c2前的“f1,f2”和“f3、f4”分组逐一合并，可能会重复!!!但可以记录前面的第一次出现的大表头的列"f1,f2",那么
                                ' aa1与ab1合并后的列表头再f1,f2合并，这样大小表头名称一致时不至于无法合并的问题。
                                ' 所以表示大表头的一列保存的Head信息应该为“f1,f2,f3,f4”而不是"FHGuanLian"值
                                If j = 0 Then
                                    '第一次存在大表头，记录现在的“f1,f2或f3,f4”
                                    m_DokCell.Add(FaTempHead.Length)
                                    If i = 1 And FHeadName = "" Then
                                        FHeadName = FDokTxt
                                    Else
                                        FHeadName = FHeadName & "," & FDokTxt
                                    End If
                                Else
                                    m_DokCell.Add(0)  '记录当前i的列为list
                                    If i = 1 And FHeadName = "" Then
                                        '第一列总是不存在
                                    Else
                                        FHeadName = FHeadName & ","
                                    End If
                                End If
                                k = BaseFunction.GetCtlIndex(m_HeadCol, FaTempHead(j))
                                If k <> -1 Then
                                    FnewBand.Add(CType(m_HeadCol(k), Hashtable).Clone)
                                    m_HeadCol(k)("MapName") = ""    '标记为已经删除
                                End If
                            Next
                        End If
                    Else
                        ' Ungrouped entries add 0 and an empty caption slot, with no leading comma
                        ' for the first entry, and move over unchanged.
                        m_DokCell.Add(0)  '记录刚刚i的列不存在dok
                        '当前不存在大表头，记录
                        If i <> 1 Then
                            FHeadName = FHeadName & ","
                        End If
                        FnewBand.Add(CType(m_HeadCol(i), Hashtable).Clone)
                        m_HeadCol(i)("MapName") = ""  '标记为已经删除
                    End If
                End If
            Next
            ' Every entry after the first added a comma, so splitting gives one caption per
            ' regrouped column.
            m_DokTXT = FHeadName.Split(CType(",", Char))
            m_HeadCol = FnewBand
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Both row-count events renumber the headers. During fills, SetRowHeader returns early because
    ''' m_BillLoading is set.
    ''' </summary>
    Private Sub PelbeNorDataGridView_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles Me.RowsAdded
        SetRowHeader()
    End Sub

    Private Sub PelbeNorDataGridView_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles Me.RowsRemoved
        SetRowHeader()
    End Sub
    ''' <summary>A grid made editable again gets back the row for new records that the read-only fill hid (as .NET shows it).</summary>
    Private Sub PelbeNorDataGridView_ReadOnlyChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReadOnlyChanged
        ' Only a grid whose new-record row was hidden by FillGridDataEx gets AllowUserToAddRows
        ' back; other grids keep whatever the caller set.
        If Not Me.ReadOnly AndAlso m_NewRowHidden Then
            m_NewRowHidden = False
            Me.AllowUserToAddRows = True
        End If
    End Sub
End Class
End Namespace
