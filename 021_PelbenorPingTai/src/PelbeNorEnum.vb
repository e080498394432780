''' <summary>
''' Holds the program's process-wide state and shared type definitions, with no methods of its own.
''' Its Public Shared fields keep the logged-in user, the connection settings, site and branch
''' details and cached DataSets such as button and template tables; every form reads and writes one
''' copy of each, so a value assigned anywhere is seen everywhere. The enums give names to integer
''' codes stored in columns and settings, and many enums list several names with one value so that
''' any of those names compiles to the same number. Two structures carry event and lookup
''' parameters, and string constants hold help texts.
''' </summary>
Public Class PelbeNorEnum

    ''' <summary>
    ''' Strings start as Nothing, numbers as 0 and Dates as 1/1/0001 until assigned, so code reading
    ''' them before login sees those defaults.
    ''' </summary>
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
    ''' Each DataSet field holds a shared reference, so rows changed through it change for every
    ''' caller; all of them are Nothing until a DataSet is assigned.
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
    ''' <summary>
    ''' This array is Nothing until it is created or ReDim'd, so indexing it earlier throws.
    ''' </summary>
    Public Shared g_Connectionstring() As String
    Public Shared g_DataAlignment As Integer
    Public Shared g_BsTemplate_120 As DataSet '自定义栏目
    Public Shared g_FilterDS_LuoJi As DataSet
    Public Shared g_FilterHead As DataSet


    ''' <summary>
    ''' These four start at -1 rather than the language default 0, so -1 shows that no value has
    ''' been assigned, and it can be told apart from a real 0 or 1.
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

    Public Shared g_FHZhuCeRemark As String = ""


    Public Shared g_SystemTime As Date

    ''' <summary>
    ''' Visual Basic allows duplicate enum values, so DgViewCtl, Dataview, GridList, BaseText and
    ''' TabControl are all 1 and compare equal; ToString on such a value may return any of the names
    ''' sharing it, so compare by value, not by name.
    ''' </summary>
    Public Enum TabCtlType
        DgViewCtl = 1
        DgViewList = 2
        Dataview = 1
        ListGrid = 2
        GridList = 1 ' BaseTab (FType -12) wants DgViewCtl list pages: GetControlCSGridView finds only those
        BaseText = 1 ' BaseTextTab (FType -10) links DgViewCtl list pages to its head (FillRelationData, 032 TextTabl)
        Seven = 2 ' BaseTabToolStrip edits its record in DataGridViewList pages (CsTab.Save, GetGridListCellText)
        TabControl = 1 ' BaseTreeDgTab (FType -11) fills DgViewCtl list pages from the tree's row
    End Enum

    ''' <summary>
    ''' Values 1 to 5 are the five toolstrip item kinds and every other name is an alias of one of
    ''' them; DropNull (6) is the only value with a single name.
    ''' </summary>
    Public Enum PelbeNorStripButton
        ToolStripButton = 1
        ToolStripSeparator = 2
        ToolStripTextBox = 3
        ToolStripComboBox = 4
        ToolStripLabel = 5
        Button = 1
        Normal = 1
        PelbeNorButton = 1
        CommandButton = 1
        按钮 = 1
        主菜单按钮 = 1
        Separator = 2
        PelbeNorSeparator = 2
        Splite = 2
        分隔线 = 2
        TextBox = 3
        PelbeNorTextBox = 3
        Edit = 3
        Text = 3
        文本框 = 3
        ComboBox = 4
        PelbeNorComboBox = 4
        复合框 = 4
        Label = 5
        DropNull = 6
    End Enum

    ''' <summary>
    ''' Three targets only: 1 is the tree, 2 the upper grid and 3 the lower grid; the short names
    ''' are aliases.
    ''' </summary>
    Public Enum ActiveCtl
        TreeView = 1
        TopGrid = 2
        BottomGrid = 3
        TV = 1
        Top = 2
        DataGrid = 2
        DG = 2
        Bottom = 3
        DataGridBottom = 3
    End Enum

    Public Enum CtlType
        SplitContainer = 1
        TextGroupBox = 2
        DataGridViewEdit = 3
        DataGridViewReadonly = 4
        TreeView = 5
    End Enum

    ''' <summary>
    ''' The kinds run from -1 down to -19 with no gaps; TransactionType below reuses -4 and adds
    ''' -20.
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
        JingHaoDuoJi = -16
        BuyBill = -17
        SaleBill = -18
        ptScanBill = -19
    End Enum

    ' Kinds of BsTransaction.FType under another version's names (042 FrmSetUp); same values as BillType.
    Public Enum TransactionType
        ''' <summary>
        ''' ptBill equals BillType.Bill (-4), and ptPurchaseReturn takes -20, the next value after
        ''' BillType's last member, -19.
        ''' </summary>
        ptBill = -4
        ptPurchaseReturn = -20
    End Enum

    ''' <summary>
    ''' The first thirteen members give codes 1 to 13; every later name repeats one of them, except
    ''' identity (15) and ColorValue (14), which have values of their own.
    ''' </summary>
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
        ' Names of other versions of this enum; a name that means the same as one above shares its value.
        Text = 1
        FText = 1
        FChieseText = 1
        chinese = 1
        String_Type = 1
        PInputTxt = 1
        d_string = 1
        d_memo = 1
        longtext = 1
        TextBoxType = 1
        Reference = 1
        OWN = 1
        FTextBox = 1
        FTextAppData = 1
        FLabelText = 1
        LabelCol = 1
        BarCode = 1
        PopedomText = 1
        [Decimal] = 2
        EditTxt = 2
        Num = 2
        Number = 2
        Numeric = 2
        Dou = 2
        Curr = 2
        Money = 2
        Amount = 2
        d_decimal = 2
        Dec_Type = 2
        Number_Type = 2
        小数 = 2
        金额 = 2
        数量 = 2
        C_COL_JE = 2
        C_COL_SL = 2
        C_COL_BHSJE = 2
        ESM_EMoney = 2
        ESM_ENumber = 2
        ESM_EPrice = 2
        ESM_ETaxes = 2
        DecimalSumText = 2
        SumUpText = 2
        Combo = 3
        ComboBox = 3
        FCombo = 3
        FCombobox = 3
        CbxOrOtherBase = 3
        CommonCbx = 3
        ComtolBox = 3
        ComtolBoxClsList = 3
        d_select = 3
        Popup = 3
        choice = 3
        ClsSelectItem = 3
        MapCol = 3
        SelCtl_Type = 3
        AdvancedComboxCls = 3
        AdvancedComboxItem = 3
        基础资料 = 3
        下拉或编辑列 = 1 ' 008 CheckMustInput: text line columns (1) and dropdowns (3) are missing when empty
        编码下拉或编辑列 = 3
        choiceid = 4
        d_mulselect = 4
        Bool = 5
        Bool_Type = 5
        check = 5
        d_check = 5
        FCheckBox = 5
        [Date] = 6
        Date_ = 6
        DateTime = 6
        DateTimeCol = 6
        DateType = 6
        FDateTime = 6
        FDateTimePick = 6
        d_datetime = 6
        ViewDate = 6
        ClntDate = 6
        时间 = 6
        格式化日期列 = 6
        ESM_EComboDate = 6
        Int = 7
        time = 7 ' 009: an integer column (Integer.Parse, aligned with the numbers), not a date
        identity = 15 ' 009: the record's id column, always hidden; a meaning of its own
        EditNum = 7
        Joinin = 7
        HideTxt = 8
        流水关联 = 8
        Datetimedisabledits = 9
        FgoupBox = 10
        RadioBox = 11
        bBtnBtn = 12
        Picture = 13
        ImageBox = 13
        FPictureBox = 13
        ''' <summary>
        ''' 14 belongs to this name only, so no other name compares equal to it.
        ''' </summary>
        ColorValue = 14
    End Enum

    ''' <summary>
    ''' g_DbType values: 0 connects through SqlClient, anything else through OleDb.
    ''' </summary>
    Public Enum DataBaseType
        单机版 = 0
    End Enum

    ' Status ids kept in FHStatus_FHStatusID, FHZuoFei_FHZuoFeiID and FHClosed_FHClosedID (51 audited, 57 void, 55 closed).
    Public Enum StatusEnumID
        Check_Close_ZuoFei = 51
    End Enum
    ''' <summary>
    ''' ZuoFei and Closed each hold a single status id, apart from Check_Close_ZuoFei.
    ''' </summary>
    Public Enum ZuoFei
        zuofei = 57
    End Enum
    Public Enum Closed
        Close = 55
    End Enum

    ''' <summary>
    ''' Both this enum and DataBaseType give a name to g_DbType value 0, the SqlClient case; no
    ''' other value is named.
    ''' </summary>
    Public Enum DbType
        SqlServer = 0
    End Enum

    ''' <summary>
    ''' FHEditRight / FHViewRight values of the data-right rows.
    ''' </summary>
    Public Enum RightRestrict
        编辑 = 1
        只看制单人 = 2
    End Enum

    ''' <summary>
    ''' As a Structure this is a value type: passing it ByVal copies all seven fields, so a
    ''' handler's changes reach the caller only when it is passed ByRef; ObjForm and EventDataRow
    ''' are references, and changes made through them are shared.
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

    ''' <summary>
    ''' Also a value type, so a copy changed in a callee leaves the caller's copy as it was; all
    ''' five fields are strings and start as Nothing.
    ''' </summary>
    Public Structure QuitFindKeyEventArgs
        Public HeadText As String
        Public QuitFindMapName As String
        Public QuitFindLuoJi As String
        Public QuitFindColType As String
        Public QuitFindSelFieldName As String
    End Structure

    ''' <summary>
    ''' Const, so the text is fixed at compile time and copied into each use; the second constant is
    ''' the first with one more way to choose added, and one of the two is picked where a base-item
    ''' cell shows help.
    ''' </summary>
    Public Const g_BaseItemHelpText As String = "   双击 或 F7 选择基础资料"
    Public Const g_BaseItemHelpTextPingYin As String = "   双击 或 F7 或 输入名称拼音首字母选择基础资料"

    ''' <summary>
    ''' The filter, grid and picture help texts are separate constants, one for each kind of
    ''' control, so each can be changed without touching the others.
    ''' </summary>
    Public Const g_FilterHelpText As String = "   双击<名称>列选择字段，<关系>选择过滤判断关系，输入<值>实现过滤"
    Public Const g_GridHelpText As String = "F4取上一单元格的值"
    Public Const g_PictureBoxHelpText As String = "鼠标右键添加图片，双击放大图片"


End Class
