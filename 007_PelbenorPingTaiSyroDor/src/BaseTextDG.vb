Imports Microsoft.VisualBasic.Collection
Imports System.ComponentModel
Imports Pelbenor.PingTai.DataGridEdit


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class BaseTextDG
    Inherits BaseForm

    '多选一的时候 增加
    Public m_Ds, m_DsB As DataSet
    Public m_FTaoDaFileName As String   '注意,这个是用于 单数据源 多选一的时候个参数

#Region "属性窗口"

    '单行单曾表头单表使用
    Public m_SQLB As String = ""   '主要用于 传递给单据，DG的sql语句，如(SELECT * FROM GOODS)
    ''' <summary>
    ''' The SQL hooks and both table names are initialised to empty strings, while m_FDescription
    ''' and m_CmbDataSet below have no initialiser and stay Nothing until a caller assigns them.
    ''' </summary>
    Public m_SaveSqlBefore As String = ""  '保存前执行的SQl语句
    Public m_SaveSqlAfter As String = ""  '保存后执行的SQl语句
    Public m_TableName As String = ""   '主表的名称sale     
    Public m_TableNameEntry As String = ""   '分录表的名称sale     
    Public m_FDescription As String   '单据的描述mx=明细
    Public m_CmbDataSet As DataSet   '下拉框的Item

#End Region
#Region "变量定义"
    Private FGBHeight, FFormHeight As Integer

#End Region
#Region "属性窗口定义"
    Private DlHeight As Integer    '下拉时窗口的当前高度          
    Private LbHeight As Integer    '下拉时窗口的当前高度
    Private CTop As Integer
    Private m_AutoNo As String '自动编号    
    Private m_InitCtl As Boolean = False '窗体是否已初始化        
    Public m_FNo As String         'GRAND的编号
    ''' <summary>
    ''' An Integer field defaults to 0, so until a value is passed in, this id reads as 0.
    ''' </summary>
    Public m_ParentID As Integer '有时候新单的id需要是从其它单传过来的
    ''' <summary>
    ''' 是否需要优化..对比Base是区别是:shown事件.....
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Trans As New BaseTextDGEvent
#End Region

    Public m_PreCellValue As String              'Cell编辑前的值
    Public m_ToolWindow As BaseDGView 'BaseDGView       '在DG中的弹弹出框
    Private m_bFormat As Boolean         'DG的定制问题
    Private m_bEnter As Boolean               '是否可以按回车
    Private m_ActiveCtl As Integer               '标识当前按下的是哪个控件
    Private m_DgGridTextObject As Object         'DG中Cell编辑时的实例化对象 

    Public m_IsNewRecord As Boolean        '编辑框是否刚刚对应新记录,主要用于后面的单据是否可以删除或前面的时候价格的打开
    Public m_BsSelBillsDs As DataSet       '要选择的源单
    Public m_SelbillType As String
    Public m_LockBill As Boolean                 '主要标识，是否锁定当前单据，一般是在暂存时锁定
    Public m_FNeedUpdateQty As Integer           '标识是否需要更新了当月的发生量 基础资料设置表 1代表需要更新 0表示不需要
    Public m_FMutiCheck As Integer               '是否检查

    Public m_FUpdateStoreQty As Integer      '是否执行更新库存表的存储过程
    ''' <summary>
    ''' 单据是否允许负库存.-100未初始化,0不允许负库存,1允许负库存.0表示初始化
    ''' </summary>
    ''' <remarks></remarks>
    Public m_YunXuFuKunCun As Integer = -100


#Region "报表用到的参数"

    Private m_PrintRows As Integer   '打印的当前也的记录数

#End Region

#Region "窗体模板表头Text加载 FHHeadTextFromBaseItemTempID"

    ''' <summary>
    ''' 窗体模板表头Text加载uid
    ''' </summary>
    ''' <remarks></remarks>
    Public m_FHHeadTextFromBaseItemTempID As Integer

    ''' <summary>
    ''' 窗体模板表头Text加载的表
    ''' </summary>
    ''' <remarks></remarks>
    Public m_FHHeadTextFromBaseItemMapName As String

    ''' <summary>
    ''' 窗体模板表头的Text数据源
    ''' </summary>
    ''' <remarks></remarks>
    Public m_FHHeadTextFromBaseItemTemplateDs As DataSet

#End Region

#Region "定义公式"

    ''' <summary>
    ''' The formula table has no initialiser and stays Nothing until assigned, while its map name
    ''' starts as an empty string.
    ''' </summary>
    Public m_FormulaDt As DataTable  '公式表
    Public m_FormulaMapName As String = "" '公式表明

#End Region

#Region "数据辅助窗口扩展属性"
    ''' <summary>
    ''' Both arrays are declared without a size, so they are Nothing until assigned and must be
    ''' created or checked before any element is indexed.
    ''' </summary>
    Public m_ToolWindowFilter() As String
    Public m_ToolWindowFieldName() As String
#End Region


    Private m_DoActioning As Boolean '是否处理执行新增。修改。删除中
    ''' <summary>
    ''' Starts True, unlike every other Boolean flag in this class, which all begin False.
    ''' </summary>
    Public m_ShowSuccessMsg As Boolean = True
    ''' <summary>
    ''' 当点击工具栏保存新增修改删除时，如果有更新数据成功，就设为true
    ''' </summary>
    ''' <remarks></remarks>
    Public m_HadUpdateData As Boolean

    ''' <summary>
    ''' The designer setup runs here, before any derived constructor body, so DG, GB and the totals
    ''' row already exist when subclasses use them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is created only in InitializeComponent, so this check covers a form whose
        ' designer setup never ran.
        If disposing AndAlso components IsNot Nothing Then
            ' Disposing the container also disposes each component that was added to it.
            components.Dispose()
        End If
        ' The base form is disposed even when disposing is False, so its cleanup always runs.
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.GB = New Pelbenor.PingTai.DataGridEdit.CSGroupBox
        Me.DataGridViewSumRow = New PelbeNorDataGridView
        Me.DG = New Pelbenor.PingTai.DataGridEdit.GalriFen
        Me.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.DataGridViewSumRow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.SplitContainer1)
        Me.Panel1.Location = New System.Drawing.Point(0, 32)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(810, 314)
        Me.Panel1.TabIndex = 3
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GB)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.DataGridViewSumRow)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DG)
        Me.SplitContainer1.Size = New System.Drawing.Size(810, 314)
        Me.SplitContainer1.SplitterDistance = 101
        Me.SplitContainer1.TabIndex = 0
        '
        'GB
        '
        Me.GB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GB.Location = New System.Drawing.Point(0, 0)
        Me.GB.M_GBText = ""
        Me.GB.Name = "GB"
        Me.GB.Size = New System.Drawing.Size(810, 101)
        Me.GB.TabIndex = 0
        Me.GB.TabStop = False
        '
        'DataGridViewSumRow
        '
        Me.DataGridViewSumRow.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.DataGridViewSumRow.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewSumRow.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewSumRow.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewSumRow.DefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridViewSumRow.Location = New System.Drawing.Point(0, 165)
        Me.DataGridViewSumRow.m_DataTable = Nothing
        Me.DataGridViewSumRow.m_DataView = Nothing
        Me.DataGridViewSumRow.m_DokHeadCol = Nothing
        Me.DataGridViewSumRow.Name = "DataGridViewSumRow"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewSumRow.RowHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewSumRow.RowTemplate.Height = 23
        Me.DataGridViewSumRow.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.DataGridViewSumRow.Size = New System.Drawing.Size(810, 38)
        Me.DataGridViewSumRow.TabIndex = 5
        '
        'DG
        '
        Me.DG.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DG.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DG.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DG.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DG.DefaultCellStyle = DataGridViewCellStyle1
        Me.DG.Location = New System.Drawing.Point(0, 2)
        Me.DG.m_DataTable = Nothing
        Me.DG.m_DataView = Nothing
        Me.DG.m_DokHeadCol = Nothing
        Me.DG.MultiSelect = False
        Me.DG.Name = "DG"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DG.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DG.RowTemplate.Height = 23
        Me.DG.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DG.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DG.Size = New System.Drawing.Size(810, 162)
        Me.DG.TabIndex = 4
        '
        'BaseTextDG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.ClientSize = New System.Drawing.Size(810, 343)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "BaseTextDG"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.DataGridViewSumRow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' Panel1 starts at y 32 with height 314 and is anchored on all four sides, so it keeps those
    ''' edge offsets as the form resizes; SetChildIndex(Panel1, 0) in the designer setup brings it
    ''' to the front of the form's z-order.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    ''' <summary>
    ''' GB fills SplitContainer1.Panel1, so the header fields get the 101 pixels above the splitter
    ''' (SplitterDistance).
    ''' </summary>
    Public WithEvents GB As Pelbenor.PingTai.DataGridEdit.CSGroupBox
    ''' <summary>
    ''' With horizontal orientation the two panels stack vertically: the top panel gets the 101
    ''' pixels of SplitterDistance, and with the default 4-pixel splitter the bottom panel gets 314
    ''' - 101 - 4 = 209 pixels for DG and the totals row.
    ''' </summary>
    Public WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    ''' <summary>
    ''' DG and DataGridViewSumRow share SplitContainer1.Panel2. DG spans y 2 to 164 (2 + 162), and
    ''' the totals row starts at 165 with a height of 38. DG scrolls only vertically and the totals
    ''' row only horizontally.
    ''' </summary>
    Public WithEvents DG As Pelbenor.PingTai.DataGridEdit.GalriFen
    ''' <summary>
    ''' Anchored to the bottom, left and right but not the top, so when Panel2 grows the totals row
    ''' stays pinned to its bottom edge while DG, anchored on all sides, takes the extra height.
    ''' </summary>
    Public WithEvents DataGridViewSumRow As PelbeNorDataGridView

End Class
