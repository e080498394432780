''' <summary>
''' Every member is Shared, so each value exists once per process and is seen by every form. Nothing
''' here locks them.
''' </summary>
Public Class PelbeNorEnum

    Public Shared g_UserID As String
    Public Shared g_UserName As String
    Public Shared g_ConnString As String
    Public Shared g_ConnStringOriginal As String
    Public Shared g_DataBaseName As String
    Public Shared g_AppPath As String
    Public Shared g_ServerName As String
    Public Shared g_CustName As String
    Public Shared g_DbType As Integer
    Public Shared g_InternetServer As Integer
    Public Shared g_HttpUrl As String
    Public Shared g_UserFID As Integer
    Public Shared g_ZhanDianID As Integer
    Public Shared g_CheckDatabase As Integer
    Public Shared g_ZhanDianNumber As Integer
    Public Shared g_DengLuUpdateTime As Date
    Public Shared g_LeaveTime As Integer

    Public Shared g_FHZDNoID As Integer
    Public Shared g_FHZDNo As String
    Public Shared g_FHZDName As String
    Public Shared g_FHEmpNoID As Integer
    Public Shared g_FHEmpNo As String
    Public Shared g_FHEmpNoName As String


    Public Shared g_LoginType As String

    Public Shared g_DecimalDataFormat As Integer
    ''' <summary>
    ''' The cached DataSets are shared references, so a change made through one caller is seen by
    ''' all. They are Nothing until assigned.
    ''' </summary>
    Public Shared g_ButtonDs_110 As DataSet '业务用按钮
    Public Shared g_ButtonDs_111 As DataSet '基础资料用按钮
    Public Shared g_ButtonDs_112 As DataSet '处理类用按钮
    Public Shared g_ButtonDs_113 As DataSet '查询类用按钮
    Public Shared g_ButtonDs_114 As DataSet '导入类用按钮
    Public Shared g_BillNoFrontDs As DataSet
    Public Shared g_Check_Close_ZuoFei_Ds As DataSet
    Public Shared g_SelectedItemTableNameDs As DataSet '被选中的
    Public Shared g_SelectedTemplateCol As Collection
    Public Shared g_SelectedBsItem As Object
    Public Shared g_AccountType As String
    Public Shared g_Connectionstring() As String
    Public Shared g_DataAlignment As Integer
    Public Shared g_BsTemplate_120 As DataSet '自定义栏目
    Public Shared g_FilterDS_LuoJi As DataSet
    Public Shared g_FilterHead As DataSet


    ''' <summary>
    ''' These four start at -1 rather than the Integer default of 0, so an assigned 0 is a distinct
    ''' value.
    ''' </summary>
    Public Shared g_BaseItemNoAutoCreate As Integer = -1
    Public Shared g_BaseItemNoLength As Integer = -1
    Public Shared g_JiaoSeID As Integer = -1
    Public Shared g_UseSelectedBsItem As Integer = -1


    Public Shared g_BranchID As Integer '分支平台
    Public Shared g_BranchNo As String '分支平台
    Public Shared g_BranchName As String '分支平台
    Public Shared g_BranchAccount As Boolean '分支平台
    Public Shared g_UseBranchManageDt As DataTable '使用分支管理的实体信息

    ''' <summary>
    ''' This starts as "", so callers read an empty string instead of Nothing before it is set. The
    ''' other String fields start as Nothing.
    ''' </summary>
    Public Shared g_FHZhuCeRemark As String = ""


    ''' <summary>
    ''' This holds Date.MinValue until it is assigned.
    ''' </summary>
    Public Shared g_SystemTime As Date

    Public Enum TabCtlType
        DgViewCtl = 1
        DgViewList = 2
    End Enum

    Public Enum PelbeNorStripButton
        ToolStripButton = 1
        ToolStripSeparator = 2
        ToolStripTextBox = 3
        ToolStripComboBox = 4
        ToolStripLabel = 5
    End Enum

    Public Enum ActiveCtl
        TreeView = 1
        TopGrid = 2
        BottomGrid = 3
    End Enum

    Public Enum CtlType
        SplitContainer = 1
        TextGroupBox = 2
        DataGridViewEdit = 3
        DataGridViewReadonly = 4
        TreeView = 5
    End Enum

    ''' <summary>
    ''' The values run from -1 to -15 with no gaps.
    ''' </summary>
    Public Enum BillType
        TreeDg = -1 '用在单据里面,暂时没用
        Dg = -2
        TreeBill = -3
        Bill = -4
        Rpt = -5
        Text = -6
        SelBillTemplate = -7
        ImportTemplate = -8
        GroupProperty = -9
        TextTab = -10
        TreeDgTab = -11 '用在单据里面
        TabDg = -12
        TabProperty = -13
        Filter = -14
        DGFilter = -15 '过滤器现在写死为DataGridView
    End Enum

    Public Enum ColumnType
        TextBoxString = 1
        TextBoxDecimal = 2
        ComBoxString = 3
        ComBoxDecimal = 4
        CheckBox = 5
        DatePick = 6
        TextBoxInt = 7
        SelBills = 8
        DatePickShort = 9
        GroupBox = 10
        RadioButton = 11
        Button = 12
        PictureBox = 13
    End Enum

    ''' <summary>
    ''' This is a Structure, so assignment copies its fields. Changing a copy leaves the original
    ''' unchanged.
    ''' </summary>
    Public Structure EventFunctionEventArgs
        Public FunctionName As String
        Public CanShu As String
        Public CanShu2 As String
        Public CanShu3 As String
        Public EventName As String
        Public ObjForm As Object
        Public EventDataRow As DataRow
    End Structure

    Public Structure QuitFindKeyEventArgs
        Public HeadText As String
        Public QuitFindMapName As String
        Public QuitFindLuoJi As String
        Public QuitFindColType As String
        Public QuitFindSelFieldName As String
    End Structure

    ''' <summary>
    ''' The leading spaces are part of the displayed text.
    ''' </summary>
    Public Const g_BaseItemHelpText As String = "   双击 或 F7 选择基础资料"
    Public Const g_BaseItemHelpTextPingYin As String = "   双击 或 F7 或 输入名称拼音首字母选择基础资料"

    Public Const g_FilterHelpText As String = "   双击<名称>列选择字段，<关系>选择过滤判断关系，输入<值>实现过滤"
    Public Const g_GridHelpText As String = "F4取上一单元格的值"
    Public Const g_PictureBoxHelpText As String = "鼠标右键添加图片，双击放大图片"


End Class
