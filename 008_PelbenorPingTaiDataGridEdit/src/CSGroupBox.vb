' A GroupBox subclass that loads a document header template and its data, and keeps both in public
' fields that callers set before calling Run. Run resolves the template settings, the template
' dataset and the main table from m_TempID, unless a caller has already filled them in. It then
' prepares the header controls, builds the select SQL if none was given, and branches on m_FID.
' Zero means a new record with default values; any other value loads that row. The Public events
' let code outside this class react to the header's controls.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data
Imports Pelbenor.PingTai.DormeZo
Imports Microsoft.VisualBasic

Partial Public Class CSGroupBox
    Inherits GroupBox


    ''' <summary>
    ''' Template id, concatenated into every query Run issues and into m_ModifyRight, so it must be
    ''' set before Run.
    ''' </summary>
    Public m_TempID As Integer
    Public m_BsTransactionDs As DataSet                 '单据模板设置表
    Public m_BsTemplateDs As DataSet                    '表头数据集
    Public m_Headcol As Collection                      '表头PackageHeadTextEx的数据
    Public m_EditControl As Boolean = False           '是否可编辑
    Public m_CmbDataSet As DataSet                      '下拉表
    '单据权限
    Public m_RightListDs As DataSet
    Public m_RightGrandDs As DataSet
    Public m_RightDataRow As DataSet

    Public m_FNo As String                              '载入表头的单号
    Public m_FID As Integer                             '单据编号id
    Public m_ParentID As Integer                        '父档id
    Public m_ParentFNo As String                        '父档单号
    ''' <summary>
    ''' Left empty, Run fills it from FHeadTable in the first row of m_BsTransactionDs.
    ''' </summary>
    Public m_TableName As String = ""                        '主表名
    Public m_ParCol As Hashtable                        '在没有表头的情况下传的参数，Bill模板反查明细栏用
    Public m_SaveSqlBefore As String = ""                    '保存前执行的sql
    Public m_SaveSqlAfter As String = ""                     '保存后执行的sql
    Private m_SaveSqlBefore1 As String = ""           'tag的保存前执行的Sql
    Private m_SaveSqlAfter1 As String = ""    '保存后执行的sql
    ''' <summary>
    ''' Set by Run: True when m_FID is 0 or the query returns no rows, and left unchanged if the
    ''' dataset comes back Nothing.
    ''' </summary>
    Public m_IsNewRecord As Boolean                     '是否新建记录
    ''' <summary>
    ''' Run appends " and a.fid=" to this text, so a caller-supplied query must already end inside a
    ''' WHERE clause that uses table alias a.
    ''' </summary>
    Public m_SQL As String                              '主SQL
    Public m_CMenu As ContextMenuStrip  '右键菜单 
    Public m_NeedSaveImage As Boolean   '是否要保存Image到数据库
    Public m_DeleteImageSQL As Hashtable = New Hashtable
    Public m_Ds As DataSet  '表头的DataSet
    Private m_FDescription As String
    Private m_AutoNo As String                          '自动定位的控件
    Private LbHeight As Integer                     '下拉型控件的高度
    Private CTop As Integer                             '底层控件的top
    Private m_bFormat As Boolean '设计用于保存控件状态
    Public m_BillLoading As Boolean
    Public m_LockBill As Boolean   '单据锁定

    Private m_bEnter As Boolean

    '单据权限
    Private m_ModifyRight As String

    Private WithEvents m_EditObj As ResizeControls
    Private ActiveControl As Control

    Public m_FormulaDt As DataTable '保存计算公式的临时表

    Public m_FormulaMapName As String = "" '保存公式的映射名称集合  格式：#gcl#gcts#smdj#

    '自用下拉列表
    Private WithEvents m_SelftSoft_ListBox As New ListBox
    Private m_CalsaVan_ListBox_ParentControl As Control '当前需要下拉列表的控件
    Private m_CalsaVan_ListItem As New Collection '所有listbox的内容数据  控件名  Listbox DataSet   '  
    '提示框
    Private m_CalsaVan_ToolTip As New ToolTip
    Private m_CalsaVan_ToolTipControls As New Collection
    Public m_TabIndexCol As Collection  '一个Tab中的控件 在Calsavan_ListBox移动到下一个控件时同步 

    Public m_KeyCode_Enter_SendTab As Boolean = True '按下enter键 是否执行Tab键

    Public Event AEvHeadTeaxtboxkeypress As AEvHeadTeaxtboxkeypressEventHandler
    Public Event AEvHeadTextboxKeyDown As AEvHeadTextboxKeyDownEventHandler
    Public Event AEvHeadTextboxLeave As AEvHeadTextboxLeaveEventHandler
    Public Event AEvHeadTextboxLeaveEnd As AEvHeadTextboxLeaveEndEventHandler
    Public Event AEvheadTextboxDoubleClick As AEvheadTextboxDoubleClickEventHandler
    Public Event AEvheadTextboxClick As AEvheadTextboxClickEventHandler
    Public Event AEvHeadTextChanged As AEvHeadTextChangedEventHandler
    Public Event AEvHeadTextEnter As AEvHeadTextEnterEventHandler
    Public Event AEvHeadTextSelectItemBefore As AEvHeadTextSelectItemBeforeEventHandler
    Public Event AEvHeadDateTimePickLeave As AEvHeadDateTimePickLeaveEventHandler
    Public Event AEvHeadDateTimePickGotFocus As AEvHeadDateTimePickGotFocusEventHandler
    Public Event AEvHeadDateTimePickValueChanged As AEvHeadDateTimePickValueChangedEventHandler
    Public Event AEvHeadDateTimePickKeyDown As AEvHeadDateTimePickKeyDownEventHandler
    Public Event AEvHeadButtonClick As AEvHeadButtonClickEventHandler
    Public Event AEvHeadComboboxSelectedIndexChanged As AEvHeadComboboxSelectedIndexChangedEventHandler
    Public Event AEvHeadComboboxLeave As AEvHeadComboboxLeaveEventHandler
    Public Event AEvHeadComboboxClick As AEvHeadComboboxClickEventHandler
    Public Event AEvHeadComboboxKeyDown As AEvHeadComboboxKeyDownEventHandler
    Public Event AEvHeadCheckedChange As AEvHeadCheckedChangeEventHandler
    Public Event AEvHeadCheckBoxClick As AEvHeadCheckBoxClickEventHandler
    Public Event AEvHeadPictureBoxClick As AEvHeadPictureBoxClickEventHandler
    Public Event AEvHeadPictureBoxDbClick As AEvHeadPictureBoxDbClickEventHandler
    Public Event AEvHeadLabelClick As AEvHeadLabelClickEventHandler
    Public Event AEvCMenuItemClicked As AEvCMenuItemClickedEventHandler

    ''' <summary>
    ''' Wraps the inherited Text property, so setting it changes the group box caption.
    ''' </summary>
    Public Property M_GBText() As String  '标题 (Text)
        Get
            Return [Text]
        End Get
        Set(ByVal Value As String)
            [Text] = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Loads settings, builds the controls and then fills them, in that order. Datasets, SQL or
    ''' table name set beforehand are reused instead of queried.
    ''' </summary>
    Public Sub Run()
        ' For example, m_TempID = 15 gives "15_002".
        m_ModifyRight = m_TempID.ToString + "_002"
       
        If m_BsTransactionDs Is Nothing Then
            m_BsTransactionDs = GetDataSet("select * from bstransaction where fid=" & m_TempID, "BT")
        End If

        If m_TableName.Length = 0 Then
            ' Expects the template row to exist; with no rows, Rows(0) throws.
            m_TableName = m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable")
        End If

        ' Both branches end in PackageHeadTextEx, so m_Headcol is always rebuilt from whichever
        ' template dataset is in place.
        If m_BsTemplateDs Is Nothing Then
            m_BsTemplateDs = PackageHeadText(m_TempID, 0, 0)

            m_Headcol = PackageHeadTextEx(m_BsTemplateDs, 0, 0)
        Else
            m_Headcol = PackageHeadTextEx(m_BsTemplateDs, 0, 0)
        End If

        ' These four steps run before the record branch below, so whatever they set up is in place
        ' when filling starts.
        InitComboDataset()
        AddNewCtl()
        Initm_CalsaVan_ListItem() '初始化下拉列表
        Initm_CalsaVan_ToolTipControls()
       
        If m_SQL = "" Then
            ' Hands over the datasets already loaded, under fixed keys, along with the template
            ' id.
            Dim ParamHash As New Hashtable()
            ParamHash("BsTransactionDs") = m_BsTransactionDs
            ParamHash("BsTemplateDs") = m_BsTemplateDs
            m_SQL = GetSelectSQLByTemplateIDEx(m_TempID, 0, ParamHash)
        End If
        ' A zero m_FID means a new record: header defaults are applied and FillDataPre runs
        ' instead of a database load.
        If m_FID = 0 Then
            SetDefaultValueHead()
            FillDataPre()
            m_IsNewRecord = True
        Else
            ' For example, m_FID = 42 appends " and a.fid=42", and the result table is named after
            ' m_TableName.
            m_Ds = GetDataSet(m_SQL & " and a.fid=" & m_FID, m_TableName)
            If Not m_Ds Is Nothing Then
                If m_Ds.Tables(0).Rows.Count > 0 Then
                    m_IsNewRecord = False
                Else
                    m_IsNewRecord = True
                End If
            End If
            ' Called even when m_Ds is Nothing or has no rows.
            FillData(m_Ds, 0)
        End If
        ' VB's And does not short-circuit, so GetCtlIndex is evaluated even when m_ParentID is 0.
        ' Because this runs last, a positive parent id replaces whatever the earlier steps put in
        ' FParentID.
        If m_ParentID > 0 And GetCtlIndex(m_Headcol, "FParentID") >= 0 Then
            SetHeadCtlText("FParentID", m_ParentID.ToString)
        End If
    End Sub


End Class
