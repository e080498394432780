Imports System.IO
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.DormeZo
Public Class frmMain

    ''' <summary>
    ''' Shared by EncryptData and DecryptData; each call replaces it with a fresh provider before
    ''' setting key and IV, so nothing carries over between calls.
    ''' </summary>
    Private TripleDes As New System.Security.Cryptography.TripleDESCryptoServiceProvider
    ''' <summary>
    ''' Set by Main from the login form before the form is shown; Load puts it in the non-admin
    ''' status panel.
    ''' </summary>
    Public m_AccountName As String
    ''' <summary>
    ''' Raw trimmed command line copied in by Main; empty for a plain interactive start, which
    ''' changes the status text and who may run the upgrade in GetFileName.
    ''' </summary>
    Public m_strCmd As String
    Public M_LoginText As String
    Public m_ZhanDianShu As Integer
    ''' <summary>
    ''' Menu item under which AddUserMenu rebuilds the user's shortcut entries; only set when
    ''' AddManu creates the -31 group, otherwise Nothing, and AddUserMenu then does nothing.
    ''' </summary>
    Dim m_MenuObj As MenuItem
    ''' <summary>
    ''' 1 shows every top-level group except -31; 0 shows only group -10 plus the shortcut menu.
    ''' Read from SysItem "ShowAllMenu" in AddManu.
    ''' </summary>
    Dim m_ShowAllMenu As Integer
    Dim CustName As String
    Dim m_FHHouTai As Boolean
    ''' <summary>
    ''' Registration state from the login form; drives the demo marker on the admin status panel
    ''' and, together with m_NeedZhuCe, the reminder in manuclicex.
    ''' </summary>
    Dim m_FHaveZhuCe As Boolean
    Dim m_FHZhuCeRemark As String

    ''' <summary>
    ''' Main is Shared, so it works through locals and a new frmMain instance rather than through
    ''' the instance fields of the same names.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Try

            Dim m_AccountName As String
            Dim M_LoginText As String
            Dim LoginText As String
            ' Command() gives all process arguments as one string. It also becomes g_LoginType,
            ' which later selects cashier mode ("ShouYinQianTai"), the special startup logins and
            ' openmenu= parsing in SHowQuitOpen.
            M_LoginText = Trim(Command())
            g_LoginType = M_LoginText
            Dim LoginFrom As New frmLogin
            LoginFrom.m_strCmd = M_LoginText
            LoginFrom.Run()
            ' Autologin format is "autologin;user=U;pwd=P;accountindex=N". Example:
            ' "autologin;user=a;pwd=b;accountindex=1" splits on ";" into four parts. The first
            ' part has no "=", so its Split gives one element and it is skipped. The other parts
            ' fill the user box and password box and select account entry 1, and BTClick then
            ' submits without showing the dialog.
            If M_LoginText.IndexOf("autologin") <> -1 Then
                ' IndexOf found "autologin", so the text has at least 9 characters and Substring
                ' cannot throw; it only counts as autologin when it starts with that word,
                ' otherwise the normal dialog opens.
                If M_LoginText.Substring(0, 9).ToLower = "autologin" Then
                    Dim arg() As String = M_LoginText.Split(";")
                    Dim i As Integer
                    Dim args() As String
                    For i = 0 To arg.Length - 1
                        args = arg(i).Split("=")
                        If args.Length = 2 Then
                            If args(0).Trim.ToLower = "user" Then
                                LoginFrom.TextBox3.Text = args(1).Trim
                            End If
                            If args(0).Trim.ToLower = "pwd" Then
                                LoginFrom.TextBox4.Text = args(1).Trim
                            End If
                            If args(0).Trim.ToLower = "accountindex" Then
                                ' Val turns the index text into a number; an index not below the
                                ' item count aborts the whole start after a message with the
                                ' number of accounts.
                                If LoginFrom.ComboBox1.Items.Count > Val(args(1)) Then
                                    LoginFrom.ComboBox1.SelectedIndex = Val(args(1))
                                Else
                                    MsgBox("没有当前帐套,帐套顺序:" & LoginFrom.ComboBox1.Items.Count)
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    LoginFrom.BTClick()
                Else
                    LoginFrom.ShowDialog()
                End If
            ElseIf M_LoginText.ToLower.Trim = "jinzhanggui" Then
                Dim strarr() As String = System.IO.File.ReadAllLines("c:\Third_BelneVia.ini")
                If strarr.Length = 0 Then
                    MsgBox("读取用户名错误，无法读到用户名")
                    End
                Else
                    LoginFrom.TextBox3.Text = strarr(0)
                    LoginFrom.BTClick()
                End If
            Else
                LoginFrom.ShowDialog()
            End If
            m_AccountName = LoginFrom.m_AccountName
            LoginText = LoginFrom.M_LoginText
            ' m_OK stays False when login is cancelled or fails, so the application exits without
            ' building the main form.
            If LoginFrom.m_OK = False Then
                LoginFrom = Nothing
                Exit Sub
            End If

            Dim MainManu As frmMain = Nothing
            MainManu = New frmMain
            MainManu.m_strCmd = M_LoginText
            MainManu.m_AccountName = m_AccountName
            MainManu.M_LoginText = LoginText
            MainManu.m_ZhanDianShu = LoginFrom.m_ZhanDianShu
            MainManu.m_FHHouTai = LoginFrom.m_FHHouTai
            MainManu.m_FHaveZhuCe = LoginFrom.m_FHaveZhuCe
            MainManu.m_FHZhuCeRemark = LoginFrom.m_FHZhuCeRemark
            ' The menu is built before ShowDialog because Load calls SHowQuitOpen, and later
            ' clicks read m_ManuDs, which AddManu fills.
            MainManu.AddManu()
            ' Keeps the connection string as it was right after login; Timer1 runs its heartbeat
            ' and row-count query against this copy.
            g_ConnStringOriginal = g_ConnString
            ' In cashier login the toolbar is hidden; AddManu also leaves the menu untouched in
            ' this mode.
            If g_LoginType = "ShouYinQianTai" Then
                MainManu.TB.Visible = False
            End If
            ' Blocks until the main form closes; everything after this runs at shutdown.
            MainManu.ShowDialog()
            ' At shutdown the copy tool starts with the same command line, but only when both
            ' files exist and the marker file is not blank; End then terminates the process.
            If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\CopyData.dat") = True Then
                If System.IO.File.Exists(System.Windows.Forms.Application.StartupPath & "\CalsaVanCopyData.exe") = True Then
                    Dim VersionName As String = System.IO.File.ReadAllText(System.Windows.Forms.Application.StartupPath & "\CopyData.dat")
                    If VersionName.Trim <> "" Then
                        Shell(System.Windows.Forms.Application.StartupPath & "\CalsaVanCopyData.exe " & M_LoginText, AppWinStyle.NormalFocus)
                    End If
                End If
            End If
            LoginFrom = Nothing
            End
        Catch exp As Exception
            ' Any failure during login or startup is shown as the full exception text, and Main
            ' returns.
            ShowMsgBox(exp.ToString)
        End Try
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Returns True when an MDI child with this Name is open, after activating it; False tells the
    ''' caller to create one. First it applies the idle limit when LeaveTime &gt; 0. If the last
    ''' activity stamp plus LeaveTime minutes is already past, it deletes this station's bsdenglu
    ''' row, shows a message and ends with the default False. Example: stamp 10:00 and LeaveTime 15
    ''' are expired at local time 10:20.
    ''' </summary>
    Private Function GetInstanceState(ByVal name As String) As Boolean
        If g_LeaveTime > 0 Then
            If g_DengLuUpdateTime.AddMinutes(g_LeaveTime) < Now Then
                ExecNoReturn(" delete from bsdenglu where fid=" & g_ZhanDianID)
                ShowMsgBox("您当前不在线，不能进行操作" & "时间" & g_DengLuUpdateTime.ToString & "时长" & g_LeaveTime.ToString)
                Exit Function
            Else
                ' Otherwise the activity stamp moves to the current server clock that Timer2
                ' advances.
                g_DengLuUpdateTime = g_SystemTime
            End If
        End If

        Dim Len1 As Integer
        Len1 = Me.MdiChildren.Length
        Dim i As Integer
        For i = 0 To Me.MdiChildren.Length - 1
            ' Child names equal the keys the open paths use ("ShowSelf12", "ShowDefSelf205",
            ' "frmMainForm", ...), so this match is what keeps one instance per key.
            If Me.MdiChildren(i).Name = name Then
                Me.MdiChildren(i).Activate()
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' On close this station's login row is removed and the main-form child saves its settings;
    ''' exceptions are swallowed so closing always goes ahead.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Try


            ExecNoReturn("delete from bsdenglu where fid=" & g_ZhanDianID)
            Dim i As Integer
            For i = 0 To Me.MdiChildren.Length - 1
                ' Matched by full type-name string; only the first such child is saved before
                ' returning.
                If Me.MdiChildren(i).GetType.ToString = "CalsaVan.DortaTra.frmMainForm" Then
                    CType(Me.MdiChildren(i), CalsaVan.DortaTra.frmMainForm).SaveInitSetting()
                    Exit Sub
                End If
            Next
        Catch exp As Exception

        End Try
    End Sub
    Dim m_ColMdi As New Collection
    Dim m_ColCount As Long
    ''' <summary>
    ''' Index in TB.Items of the button currently checked. Each open path unchecks that button
    ''' before adding its own, and ForMdiChildActivate and MdiChildrenClosed move the index.
    ''' </summary>
    Dim m_ButtonIndex As Integer
    ''' <summary>
    ''' Hook object that gets the load-end notice and the first chance at every menu click;
    ''' assemblies loaded by InitObj receive it through init.
    ''' </summary>
    Dim m_Trans As New SyroDor.MainFormManuclick
    ''' <summary>
    ''' SystemProfile keys naming the assembly file and the class of the hook extension that InitObj
    ''' loads.
    ''' </summary>
    Const con_Fkey As String = "MainmanuTrans"
    Const con_Fkey1 As String = "MainmanuTrans1"
    Dim m_CheckBackup As Boolean
    ''' <summary>
    ''' Expanded menu rows (FID, FParentID, FName, FNo, FTransID, FHShowEdit, FHTrans* columns), set
    ''' by AddManu and read by every open path; the main-form child gets the same DataSet.
    ''' </summary>
    Dim m_ManuDs As DataSet
    ''' <summary>
    ''' Cached result of Timer1's table-size query; Nothing means the check has not yet succeeded,
    ''' so it is retried on the next tick.
    ''' </summary>
    Dim m_TableRowCoutDt As DataTable
    ''' <summary>
    ''' Set by Timer1 when a large data table is found; it only causes a reminder message in
    ''' manuclicex.
    ''' </summary>
    Dim m_NeedZhuCe As Boolean
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CustName = g_CustName
            Dim s As String
            ' The log insert and the server-time query run as one batch; ExecReturnName reads
            ' column a of the result, and that server time seeds the local clock.
            s = "insert into BsLog(FRithtID,FUserName,FText) values('','" & Replace(g_UserName, "'", "''") & "','UserLoginSystem用户登录')"
            g_SystemTime = BaseFunction.ExecReturnName(s & "select GetDate() a ", "a")
            SenTiXingMsgEx()
            ' Timer2 ticks once a second and advances g_SystemTime, so it is started only after
            ' g_SystemTime has been read.
            Timer2.Interval = 1000
            Timer2.Start()
            g_DengLuUpdateTime = g_SystemTime
            g_FHZhuCeRemark = m_FHZhuCeRemark
            Dim StatusbarPanel1 As New StatusBarPanel
            ' Without a command line the panel shows the user, plus the branch when branch
            ' accounting is on; with a command line, Admin also sees the command text and the
            ' station count.
            If m_strCmd = "" Then
                If g_BranchAccount Then
                    StatusbarPanel1.Text = "用户:" & GetUserID() & "|" & GetUserName() & "  分支机构:" & g_BranchName
                Else
                    StatusbarPanel1.Text = "用户:" & GetUserID() & "|" & GetUserName()
                End If
            ElseIf BaseFunction.GetUserName = "Admin" Then
                StatusbarPanel1.Text = "用户:" & GetUserID() & "|" & GetUserName() & " " & m_strCmd & " 用户数：" & m_ZhanDianShu
            ElseIf g_BranchAccount Then
                StatusbarPanel1.Text = "用户:" & GetUserID() & "|" & GetUserName() & "  分支机构:" & g_BranchName
            Else
                StatusbarPanel1.Text = "用户:" & GetUserID() & "|" & GetUserName()
            End If
            StatusbarPanel1.ToolTipText = StatusbarPanel1.Text
            StatusbarPanel1.AutoSize = StatusBarPanelAutoSize.Spring
            ' Panel names "User", "FDate", "P0" and "P1" are looked up by StsBar_PanelClick and
            ' Timer2_Tick, so they must stay unique and unchanged.
            StatusbarPanel1.Name = "User"
            StsBar.ShowPanels = True
            StsBar.Panels.Add(StatusbarPanel1)
            StatusbarPanel1 = New StatusBarPanel
            StatusbarPanel1.Text = "服务器时间:" & Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss") & "   星期" & ConvertToString(g_SystemTime.DayOfWeek)
            StatusbarPanel1.ToolTipText = StatusbarPanel1.Text
            StatusbarPanel1.AutoSize = StatusBarPanelAutoSize.Spring
            StatusbarPanel1.Name = "FDate"
            StsBar.ShowPanels = True
            StsBar.Panels.Add(StatusbarPanel1)
            StatusbarPanel1 = New StatusBarPanel
            ' Admin sees server, database and a demo marker when unregistered; other users see the
            ' account and a hint that clicking opens the main interface.
            If g_UserID = "Admin" Then
                StatusbarPanel1.Text = "服务器:" & GetServerName() & "  " & "数据库:" & GetDataBaseName() & "  " & IIf(m_FHaveZhuCe, "", "演示版")
            Else
                StatusbarPanel1.Text = "帐套：" & m_AccountName & "   点击显示主界面"
            End If
            StatusbarPanel1.Name = "P0"
            StatusbarPanel1.ToolTipText = StatusbarPanel1.Text
            StatusbarPanel1.AutoSize = StatusBarPanelAutoSize.Spring
            StsBar.ShowPanels = True
            StsBar.Panels.Add(StatusbarPanel1)
            StatusbarPanel1 = New StatusBarPanel
            StatusbarPanel1.Text = "F1键获取帮助"
            StatusbarPanel1.Name = "P1"
            StatusbarPanel1.ToolTipText = StatusbarPanel1.Text
            StatusbarPanel1.AutoSize = StatusBarPanelAutoSize.Spring
            StsBar.ShowPanels = True
            StsBar.Panels.Add(StatusbarPanel1)
            Me.Text = Me.CustName


            ' Button definitions for five fixed FHType groups are cached in globals for forms
            ' opened later.
            g_ButtonDs_110 = GetDataSet("select * from bsbutton where fhtype=-110 order by FHIndex,fid")
            g_ButtonDs_111 = GetDataSet("select * from bsbutton where fhtype=-111 order by FHIndex,fid")
            g_ButtonDs_112 = GetDataSet("select * from bsbutton where fhtype=-112 order by FHIndex,fid")
            g_ButtonDs_113 = GetDataSet("select * from bsbutton where fhtype=-113 order by FHIndex,fid")
            g_ButtonDs_114 = GetDataSet("select * from bsbutton where fhtype=-114 order by FHIndex,fid")
            g_Check_Close_ZuoFei_Ds = GetDataSet("select * from bssubmessage where fparentid in (385,386,387) order by fparentid,fno")
            Dim sqlcommand As String
            ' Nine queries run in one batch and give nine result tables in the same order.
            sqlcommand = "select * from bssubmessage where fParentid=-1000117 order by fno"
            sqlcommand = sqlcommand & vbCrLf & "select * from bssubmessage where fParentid=-1000118 order by fno"
            sqlcommand = sqlcommand & vbCrLf & "select * from bssubmessage where fParentid=-1000105 order by fno"
            sqlcommand = sqlcommand & vbCrLf & "select * from bssubmessage where fParentid=-1000119 order by fno"
            sqlcommand = sqlcommand & vbCrLf & "select * from bssubmessage where fparentid=505 order by fno"
            sqlcommand = sqlcommand & vbCrLf & "select * from bssubmessage where fparentid=506 order by fno"
            sqlcommand = sqlcommand & vbCrLf & "select * from bssubmessage where fparentid=507 order by fno"
            sqlcommand = sqlcommand & vbCrLf & "select * from bssubmessage where fparentid=508 order by fno"
            sqlcommand = sqlcommand & vbCrLf & "select * from bssubmessage where fparentid=509 order by fno"
            g_FilterDS_LuoJi = GetDataSet(sqlcommand)
            Dim i As Integer
            For i = 0 To g_FilterDS_LuoJi.Tables.Count - 1
                ' Each table is renamed to its FParentID, so the table for parent 505 is found as
                ' "505". This reads Rows(0), so a query with no rows throws here, and the catch
                ' skips the rest of Load.
                g_FilterDS_LuoJi.Tables(i).TableName = g_FilterDS_LuoJi.Tables(i).Rows(0)("FParentID").ToString
            Next

            g_AccountType = GetSystemProfile("AccountType")


            g_DataAlignment = Val(GetSystemProfile("DataAlignment"))
            g_DecimalDataFormat = Val(GetSysItem("DecimalDataFormat", 0))
            g_SelectedItemTableNameDs = GetDataSet("select FID, FHeadTable from bstransaction where ftype=-1 order by fid")
            g_SelectedTemplateCol = New Collection
            ' Four result sets come back: template and transaction rows for -107 and -104, renamed
            ' below in that order so callers find them by name.
            sqlcommand = "select * from BsTemplate where ftype= -107 order by  fpage,Visible desc, FIndex,FID"
            sqlcommand = sqlcommand & vbCrLf & "select * from Bstransaction where FID=-107"
            sqlcommand = sqlcommand & vbCrLf & "select * from BsTemplate where ftype= -104 order by  fpage,Visible desc, FIndex,FID"
            sqlcommand = sqlcommand & vbCrLf & "select * from Bstransaction where FID=-104"
            g_FilterHead = GetDataSet(sqlcommand)
            g_UseBranchManageDt = GetDataTable("select FID,FHKey,FBillID,FHRealValue from SysItem where fhkey='UseBranchManage'")
            g_FilterHead.Tables(0).TableName = "BsTemplate-107"
            g_FilterHead.Tables(1).TableName = "Bstransaction-107"
            g_FilterHead.Tables(2).TableName = "BsTemplate-104"
            g_FilterHead.Tables(3).TableName = "Bstransaction-104"
            ' Startup forms open only after the globals above are loaded, because the opened forms
            ' may read them.
            SHowQuitOpen()
            Dim objMsg As New DormeZo.Msg
            objMsg.SaveMsg(0, 0, -25, "", "", Nothing)
            ' Idle limit in minutes, used by GetInstanceState and manuclicex; 0 turns the check
            ' off.
            g_LeaveTime = Val(GetSysItem("LeaveTime", 0))
            Timer1.Interval = 30000
            Timer1.Start()
            ' The hook is told that loading finished, after the startup forms are open.
            m_Trans.FormLoadEnd()
            CheckMsg(1)
        Catch exp As Exception
            ShowMsgBox(exp.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Maps DayOfWeek (0 = Sunday through 6 = Saturday) to the character shown after "星期"; any
    ''' other value gives an empty string.
    ''' </summary>
    Private Function ConvertToString(ByVal n As Long) As String
        Select Case n
            Case 0
                Return "日"
            Case 1
                Return "一"
            Case 2
                Return "二"
            Case 3
                Return "三"
            Case 4
                Return "四"
            Case 5
                Return "五"
            Case 6
                Return "六"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Opens a form by key. "Bs" keys go through ClsPub.ShowFrom as MDI children. "Sys" keys either
    ''' open built-in dialogs modally, returning without a toolbar button, or create the main-form
    ''' child. With ShowInTool, the new child gets close and activate handlers and a checked toolbar
    ''' button tagged with FKey.
    ''' </summary>
    Private Sub ShowForm(ByVal FKey As String, Optional ByVal FText As String = "", Optional ByVal FSys As String = "Bs", Optional ByVal FID As Integer = -100, Optional ByVal ShowInTool As Boolean = True)
        '首先判断窗体是否存在，存在的话激活.
        If GetInstanceState(FKey) Then
            ' Already open: GetInstanceState has activated it, so nothing new is created.
            Exit Sub
        End If
        If FSys = "Bs" Then
            Dim obj As Object
            obj = New SyroDor.ClsPub
            Dim ReturnValue As Object
            ReturnValue = obj.ShowFrom(Me, False, FKey, FID)
            ' Nothing means no form was opened, so no toolbar button is added.
            If ReturnValue Is Nothing Then
                Exit Sub
            End If
        ElseIf FSys = "Sys" Then
            Dim obj As Object
            Select Case FKey
                Case "frmBsOption"
                    obj = New GalveTia.frmBsOption
                    obj.showdialog()
                    Exit Sub
                Case "frmRight"
                    ' Dialogs behind a right code return silently when CheckRight fails.
                    If CheckRight("010201") = False Then Exit Sub
                    obj = New GalveTia.frmRight
                    obj.showdialog()
                    Exit Sub
                Case "frmDataBackUp"
                    If CheckRight("010301") = False Then Exit Sub
                    obj = New GalveTia.frmDataBackUp
                    obj.showdialog()
                    Exit Sub
                Case "frmEditPwd"
                    obj = New GalveTia.frmEditPwd
                    obj.showdialog()
                    Exit Sub
                Case "frmMainForm"
                    Dim FrmSub As CalsaVan.DortaTra.frmMainForm
                    FrmSub = New CalsaVan.DortaTra.frmMainForm
                    ' Created as an MDI child that shares m_ManuDs; its item clicks and toolbar
                    ' clicks are routed back into manuclicex and CoMenuclic. INit runs after Show.
                    FrmSub.MdiParent = Me
                    FrmSub.m_ManuDs = Me.m_ManuDs
                    FrmSub.M_LoginText = M_LoginText
                    FrmSub.m_CustName = g_CustName
                    FrmSub.Show()
                    FrmSub.INit()
                    AddHandler FrmSub.ManuItemClick, AddressOf manuclicex
                    AddHandler FrmSub.CoMenuClick, AddressOf CoMenuclic
            End Select
        End If
        ' Only "Bs" forms that opened and the main-form child reach this point, since the modal
        ' dialogs exit above.
        If ShowInTool Then
            AddMdiChildMapping()
            Dim TBButton As New ToolStripButton
            TBButton.Tag = FKey
            TBButton.Text = FText
            TBButton.Visible = True
            TBButton.ImageIndex = 5
            TBButton.Checked = True
            ' CType assumes the item at m_ButtonIndex is a ToolStripButton; the new button then
            ' becomes the checked one.
            If Me.TB.Items.Count > 0 Then
                CType(Me.TB.Items.Item(m_ButtonIndex), ToolStripButton).Checked = False
            End If
            Me.TB.Items.Add(TBButton)
            m_ButtonIndex = Me.TB.Items.Count - 1
        End If
    End Sub
    Private Sub Addsplitbutton()
        Dim TBButton As New ToolStripSeparator
        TBButton.Visible = True
        Me.TB.Items.Add(TBButton)
    End Sub
    ''' <summary>
    ''' Hooks the newest MDI child, taken to be the last entry of MdiChildren; call it right after a
    ''' child opens and before another one does.
    ''' </summary>
    Private Sub AddMdiChildMapping()
        If Me.MdiChildren.Length < 1 Then Exit Sub
        Dim i As Integer = Me.MdiChildren.Length - 1
        AddHandler Me.MdiChildren(i).Closed, AddressOf MdiChildrenClosed
        AddHandler Me.MdiChildren(i).Activated, AddressOf ForMdiChildActivate
    End Sub

    ''' <summary>
    ''' Removes the button whose Tag equals the closed child's Name; m_ButtonIndex resets to 0
    ''' because the buttons after it shift down by one.
    ''' </summary>
    Private Sub MdiChildrenClosed(ByVal sender As Object, ByVal e As EventArgs)
        For i As Integer = 0 To Me.TB.Items.Count - 1
            If sender.name = Me.TB.Items(i).Tag Then
                Me.TB.Items.Remove(Me.TB.Items(i))
                m_ButtonIndex = 0
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Opens the startup forms. Outside cashier mode the main-form child always opens first. The
    ''' three named logins open transactions -100 and -102 and stop there; all others open the
    ''' FastOpenManu shortcuts.
    ''' </summary>
    Private Sub SHowQuitOpen()
        Try
            If g_LoginType = "ShouYinQianTai" Then
            Else
                ShowForm("frmMainForm", "主界面", "Sys", 0)
            End If
            If g_LoginType = "PingTai" Or g_LoginType = "PelbeNorSys" Or g_LoginType = "WorkLogin" Then
                ClickShowForm(-100, 0)
                ClickShowForm(-102, 0)
                Exit Sub
            End If
            Dim ds As DataSet
            Dim FastOpenManu As String
            FastOpenManu = BaseFunction.GetSystemProfile("FastOpenManu")
            ' An openmenu=CODE part in the command line adds one more menu code. Example: profile
            ' "A01" with command "autologin;openmenu=B02" gives "A01,B02". Only the first
            ' non-empty openmenu part is used.
            If g_LoginType.ToLower.IndexOf("openmenu") <> -1 Then
                Dim arg() As String = g_LoginType.Split(";")
                Dim i As Integer
                Dim args() As String
                For i = 0 To arg.Length - 1
                    If arg(i).ToLower.IndexOf("openmenu") <> -1 Then
                        args = arg(i).Split("=")
                        If args.Length = 2 Then
                            If args(0).Trim.ToLower = "openmenu" Then
                                If args(1).Trim.Length > 0 Then
                                    FastOpenManu = FastOpenManu & "," & args(1)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            If FastOpenManu.Trim <> "" Then
                Dim FastOpenManuArr() As String = FastOpenManu.Split(",")
                ds = m_ManuDs
                Dim i As Integer
                Dim j As Integer
                For i = 0 To FastOpenManuArr.Length - 1
                    ' Each code is matched against the menu rows' FNo; codes with no row in
                    ' m_ManuDs are skipped without a message.
                    For j = 0 To ds.Tables(0).Rows.Count - 1
                        If FastOpenManuArr(i) = ds.Tables(0).Rows(j).Item("FNo") Then
                            ' Items with a transaction open it directly. Otherwise a MenuItem
                            ' carrying the row's FID as Name and FName as Text goes through
                            ' manuclicex as an ordinary click; its empty Tag makes ClickShowForm
                            ' do nothing there.
                            If Val(GetDsValue(ds, j, "FTransID")) <> 0 Then
                                ClickShowForm(Val(GetDsValue(ds, j, "FTransID")), Val(GetDsValue(ds, j, "FID")))
                            Else
                                Dim tag As New MenuItem
                                tag.Name = ds.Tables(0).Rows(j).Item("FID")
                                tag.Text = ds.Tables(0).Rows(j).Item("FName")
                                manuclicex(tag, Nothing, 1)
                            End If
                        End If
                    Next
                Next

            End If
        Catch exp As Exception
            ShowMsgBox(exp.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the check mark to the button tagged with the activated child's Name; if no button
    ''' matches, none stays checked and m_ButtonIndex keeps its old value.
    ''' </summary>
    Private Sub ForMdiChildActivate(ByVal sender As Object, ByVal e As EventArgs)
        Dim pos As Integer
        If Me.TB.Items.Count = 0 Then Exit Sub
        CType(Me.TB.Items.Item(m_ButtonIndex), ToolStripButton).Checked = False
        For pos = 0 To Me.TB.Items.Count - 1
            If sender.name = Me.TB.Items(pos).Tag Then
                m_ButtonIndex = pos
                CType(Me.TB.Items.Item(m_ButtonIndex), ToolStripButton).Checked = True
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds MainMenu1 from MutiManuExpand. Rows must come parent before children in depth-first
    ''' order: Manu holds the last top-level item, Manu1 the last second-level item, and a row is
    ''' attached under whichever of them its FParentID equals. Example: rows (FID -10, parent 0),
    ''' (101, -10), (201, 101) give -10 › 101 › 201. Only three levels are built.
    ''' </summary>
    Sub AddManu()
        '将菜单展开.
        Try
            Dim ManuDs As DataSet
            Dim Manu As MenuItem = Nothing
            Dim Manu1 As MenuItem = Nothing
            Dim Manu2 As MenuItem
            Dim i As Long
            m_ShowAllMenu = Val(GetSysItem("ShowAllMenu", 0))
            ManuDs = MutiManuExpand(m_strCmd, M_LoginText)
            m_ManuDs = ManuDs
            ' No rows at all: only the exit item is shown.
            If ManuDs.Tables(0).Rows.Count = 0 Then
                Manu = New MenuItem
                Manu.Name = "Exits"
                Manu.Text = "退出系统"
                MainMenu1.MenuItems.Add(Manu)
                AddHandler Manu.Click, AddressOf manuclic
                Exit Sub
            End If
            ' Cashier mode leaves the menu untouched, including the exit item.
            If g_LoginType = "ShouYinQianTai" Then
                Exit Sub
            End If
            Me.MainMenu1.MenuItems.Clear()
            For i = 0 To ManuDs.Tables(0).Rows.Count - 1
                '如果不是admin.则不需要该菜单.
                If g_UserID.ToLower <> "admin" And (ManuDs.Tables(0).Rows(i).Item("FID") = -13 Or ManuDs.Tables(0).Rows(i).Item("FID") = -12 Or ManuDs.Tables(0).Rows(i).Item("FID") = -27) Then

                Else
                    If m_ShowAllMenu = 1 Then
                        ' Rows whose parent is not the current Manu find no match and are dropped,
                        ' so with ShowAllMenu 0 only group -10's subtree appears.
                        If ManuDs.Tables(0).Rows(i).Item("FParentID") = 0 And ManuDs.Tables(0).Rows(i).Item("FID") <> -31 Then
                            Manu = New MenuItem
                            Manu.Name = ManuDs.Tables(0).Rows(i).Item("FID")
                            Manu.Text = ManuDs.Tables(0).Rows(i).Item("FName")
                            Manu.Tag = ManuDs.Tables(0).Rows(i).Item("FTransID")
                            AddHandler Manu.Click, AddressOf manuclic
                            Me.MainMenu1.MenuItems.Add(Manu)
                        End If
                    Else
                        If ManuDs.Tables(0).Rows(i).Item("FParentID") = 0 And ManuDs.Tables(0).Rows(i).Item("FID") = -10 Then
                            Manu = New MenuItem
                            Manu.Name = ManuDs.Tables(0).Rows(i).Item("FID")
                            Manu.Text = ManuDs.Tables(0).Rows(i).Item("FName")
                            Manu.Tag = ManuDs.Tables(0).Rows(i).Item("FTransID")
                            AddHandler Manu.Click, AddressOf manuclic
                            Me.MainMenu1.MenuItems.Add(Manu)
                        End If
                    End If
                    ' Val(Manu.Name) turns the FID stored as the Name string back into a number
                    ' for the FParentID comparison.
                    If Not Manu Is Nothing AndAlso ManuDs.Tables(0).Rows(i).Item("FParentID") = Val(Manu.Name) Then
                        Manu1 = New MenuItem
                        Manu1.Name = ManuDs.Tables(0).Rows(i).Item("FID")
                        Manu1.Text = ManuDs.Tables(0).Rows(i).Item("FName")
                        Manu1.Tag = GetDsValue(ManuDs, i, "FTransID")
                        AddHandler Manu1.Click, AddressOf manuclic
                        Manu.MenuItems.Add(Manu1)
                    End If
                    If Not Manu1 Is Nothing AndAlso ManuDs.Tables(0).Rows(i).Item("FParentID") = Val(Manu1.Name) Then
                        If g_UserID.ToLower = "admin" Then
                            Manu2 = New MenuItem
                            Manu2.Name = ManuDs.Tables(0).Rows(i).Item("FID")
                            Manu2.Text = ManuDs.Tables(0).Rows(i).Item("FName")
                            Manu2.Tag = GetDsValue(ManuDs, i, "FTransID")
                            AddHandler Manu2.Click, AddressOf manuclic
                            Manu1.MenuItems.Add(Manu2)
                        Else
                            Select Case ManuDs.Tables(0).Rows(i).Item("FID")
                                Case -27, -14, -13, -12
                                Case Else
                                    Manu2 = New MenuItem
                                    Manu2.Name = ManuDs.Tables(0).Rows(i).Item("FID")
                                    Manu2.Text = ManuDs.Tables(0).Rows(i).Item("FName")
                                    Manu2.Tag = GetDsValue(ManuDs, i, "FTransID")
                                    AddHandler Manu2.Click, AddressOf manuclic
                                    Manu1.MenuItems.Add(Manu2)
                            End Select
                        End If
                    End If
                End If
            Next
            ' With ShowAllMenu 0 the user's shortcuts are added either flat at top level, when
            ' that SysItem flag is 1, or under a -31 group whose title comes from tgroup.
            If m_ShowAllMenu = 0 Then
                If Val(GetSysItem("PelbeNorUseMenuPingPu", 0)) = 1 Then
                    AddUserMenuToMainManu()
                Else
                    Manu = New MenuItem
                    Manu.Name = "-31"
                    Manu.Text = ExecReturnName("select * from tgroup where fid=-31", "FName")
                    Me.MainMenu1.MenuItems.Add(Manu)
                    m_MenuObj = Manu
                    AddUserMenu()
                End If
            End If
            ' The exit item is always last; manuclicex recognises it by the Name "Exits".
            Manu = New MenuItem
            Manu.Name = "Exits"
            Manu.Text = "退出系统"
            Me.MainMenu1.MenuItems.Add(Manu)
            AddHandler Manu.Click, AddressOf manuclic
        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Menu click entry point; FType 1 means sender is a MenuItem whose Name is the menu FID, Text
    ''' the caption and Tag the transaction ID.
    ''' </summary>
    Private Sub manuclic(ByVal sender As Object, ByVal e As System.EventArgs)
        manuclicex(MainMenuItem(sender), e, 1)
    End Sub
    ' While an MDI child is active, Mono shows a merged copy of the main menu whose items have
    ' neither Name nor Tag, and the click comes from the copy: this finds the main menu's own item
    ' by the texts on its way (Windows raises the click on the original item itself).
    Private Function MainMenuItem(ByVal Item As MenuItem) As MenuItem
        ' An item with a Name is already the main menu's own item; with no main menu there is
        ' nothing to search.
        If Item.Name <> "" OrElse Me.Menu Is Nothing Then Return Item
        Dim Path As New List(Of String)
        Dim m As MenuItem = Item
        Do While m IsNot Nothing
            ' Builds the text path root first: item "B" under "A" gives ["A","B"]. The search
            ' takes the first text match at each level, and any level with no match returns the
            ' clicked item unchanged.
            Path.Insert(0, m.Text)
            m = TryCast(m.Parent, MenuItem)
        Loop
        Dim Found As Menu = Me.Menu
        For Each t As String In Path
            Dim Next1 As MenuItem = Nothing
            For Each c As MenuItem In Found.MenuItems
                If c.Text = t Then Next1 = c : Exit For
            Next
            If Next1 Is Nothing Then Return Item
            Found = Next1
        Next
        Return Found
    End Function
    ''' <summary>
    ''' Central click handler for menu items (FType 1) and main-form tree nodes (FType 2, via
    ''' e.Node). The order is exit, idle check, hook, registration reminder, reuse of an open child,
    ''' CreateManuObj for external actions, built-in ids through ShowNForm, and finally
    ''' ClickShowForm with the item's transaction ID.
    ''' </summary>
    Public Sub manuclicex(ByVal sender As Object, ByVal e As Object, ByVal FType As Integer)
        Dim manuclick As Boolean
        Dim FKey, FText As String
        Dim args As Hashtable
        Try

            ' Exit removes this station's login row and closes the form, which lets Main carry on
            ' to shutdown.
            If sender.name.ToString = "Exits" Then
                ExecNoReturn("delete from bsdenglu where fid=" & g_ZhanDianID)
                Me.Close()
                Exit Sub
            End If

            ' Same idle check as GetInstanceState; when the limit has passed, nothing opens.
            If g_LeaveTime > 0 Then
                If g_DengLuUpdateTime.AddMinutes(g_LeaveTime) < Now Then
                    ExecNoReturn(" delete from bsdenglu where fid=" & g_ZhanDianID)
                    ShowMsgBox("您当前不在线，不能进行操作        " & g_DengLuUpdateTime.ToString & " 时长 " & g_LeaveTime.ToString)
                    Exit Sub
                Else
                    g_DengLuUpdateTime = g_SystemTime
                End If
            End If
            args = New Hashtable
            FKey = ""
            FText = ""
            ' The hook may handle the click itself and set manuclick to True, which ends
            ' processing here.
            m_Trans.ManuClick(sender, e, manuclick)
            If manuclick = True Then Exit Sub
            ' Only a message; the click still goes ahead.
            If m_NeedZhuCe And Not m_FHaveZhuCe Then
                ShowMsgBox("请及时注册正版软件")
            End If
            If FType = 1 Then
                ' The key is "ShowDefSelf" plus the menu FID, and an open child with that key is
                ' only activated. CreateManuObj then runs any program, address or assembly
                ' configured on the menu row.
                FKey = "ShowDefSelf" & sender.name
                FText = sender.text
                args("FKey") = FKey
                If GetInstanceState(FKey) Then Exit Sub
                CreateManuObj(Val(sender.name))
            ElseIf FType = 2 Then
                FKey = "ShowDefSelf" & e.Node.Name
                args("FKey") = FKey
                FText = e.Node.text
                If GetInstanceState(FKey) Then Exit Sub
                CreateManuObj(Val(e.Node.Name))
            End If
            '如果是Shift+Click 则不再弹出单据.
            If manuclick Then
                Exit Sub
            End If
            '特殊处理.
            Select Case sender.name.ToString
                Case "Exits"
                    ExecNoReturn("delete from bsdenglu where fid=" & g_ZhanDianID)
                    End
                    Exit Sub
                Case Else
                    m_CheckBackup = True
            End Select


            If FType = 1 Then
                ' Built-in ids are handled first. Otherwise the Tag (FTransID) opens the
                ' transaction form, and a Tag of 0 makes ClickShowForm return at once, as for rows
                ' served only by CreateManuObj.
                If ShowNForm(Val(sender.name)) Then Exit Sub
                ClickShowForm(Val(sender.tag), Val(sender.name))
            ElseIf FType = 2 Then
                If ShowNForm(Val(e.node.name)) Then Exit Sub
                ClickShowForm(Val(e.node.tag), Val(e.node.name))
            End If
        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens transaction FID for menu FManuID. For menu clicks on a transaction of FType -1, -2,
    ''' -3, -4 or -6, FHShowEdit = 1 on the menu row opens the edit view keyed "ShowSelfEdit"+ID;
    ''' otherwise ShowFrom opens the view keyed "ShowSelf"+ID. Example: menu 205 pointing at
    ''' transaction 12 with FType -1 and FHShowEdit 1 gives "ShowSelfEdit12". A toolbar button is
    ''' added only when a form object comes back.
    ''' </summary>
    Private Sub ClickShowForm(ByVal FID As Integer, ByVal FManuID As Integer)
        Try

            Dim returnValue As Integer
            returnValue = -1
            ' 0 means the menu row has no transaction attached.
            If FID = 0 Then Exit Sub
            Dim ds As DataSet
            Dim FHKey, FText As String
            Dim ReturnObj As Object
            ds = GetBsTransaction(FID)
            If ds.Tables(0).Rows.Count > 0 Then
                ' FManuID 0, as used by the SHowQuitOpen startup calls, always takes the ShowFrom
                ' path.
                If FManuID > 0 And (ds.Tables(0).Rows(0)("FType") = -3 Or ds.Tables(0).Rows(0)("FType") = -4 Or ds.Tables(0).Rows(0)("FType") = -1 Or ds.Tables(0).Rows(0)("FType") = -6 Or ds.Tables(0).Rows(0)("FType") = -2) Then
                    Dim intValue As Integer
                    intValue = GetDsRowIndexValue(Me.m_ManuDs.Tables(0), "FID", FManuID, "FHShowEdit")
                    If intValue = 1 Then
                        Dim obj As Object
                        obj = New SyroDor.ClsPub
                        FHKey = "ShowSelfEdit" & ds.Tables(0).Rows(0)("FID")
                        FText = ds.Tables(0).Rows(0)("FDescription")
                        If GetInstanceState(FHKey) Then Exit Sub
                        Dim args3 As Hashtable = Nothing
                        args3 = New Hashtable
                        args3("BsTransactionDs") = ds
                        ' Opened non-modal with this form as parent, so it becomes an MDI child
                        ' that the mapping below can hook.
                        args3("ShowDialog") = False
                        args3("Parent") = Me
                        ReturnObj = obj.ShowEdit(FHKey, FID, 0, args3)
                    Else
                        Dim Obj As Object
                        Obj = New SyroDor.ClsPub
                        FHKey = "ShowSelf" & ds.Tables(0).Rows(0)("FID")
                        FText = ds.Tables(0).Rows(0)("FDescription")
                        If GetInstanceState(FHKey) Then Exit Sub
                        Dim Args2 As Hashtable = Nothing
                        Args2 = New Hashtable
                        Args2("BsTransactionDs") = ds
                        ReturnObj = Obj.ShowFrom(Me, False, FHKey, ds.Tables(0).Rows(0)("FID"), Args2)
                    End If
                Else
                    Dim Obj As Object
                    Obj = New SyroDor.ClsPub
                    FHKey = "ShowSelf" & ds.Tables(0).Rows(0)("FID")
                    FText = ds.Tables(0).Rows(0)("FDescription")
                    If GetInstanceState(FHKey) Then Exit Sub
                    Dim Args2 As Hashtable = Nothing
                    Args2 = New Hashtable
                    Args2("BsTransactionDs") = ds
                    ReturnObj = Obj.ShowFrom(Me, False, FHKey, ds.Tables(0).Rows(0)("FID"), Args2)
                End If
                If ReturnObj Is Nothing Then
                    returnValue = -1
                Else
                    returnValue = 0
                End If
            Else
                ' No transaction row: returnValue stays -1, so no button is added.
                ShowMsgBox("菜单没有对应到单据")
            End If
            If returnValue = -1 Then Exit Sub
            AddMdiChildMapping()
            Dim TBButton As New ToolStripButton
            TBButton.Tag = FHKey
            TBButton.Text = FText
            TBButton.Visible = True
            TBButton.ImageIndex = 5
            TBButton.Checked = True
            If Me.TB.Items.Count > 0 Then
                CType(Me.TB.Items.Item(m_ButtonIndex), ToolStripButton).Checked = False
            End If
            Me.TB.Items.Add(TBButton)
            m_ButtonIndex = Me.TB.Items.Count - 1
        Catch exp As Exception
            ShowMsgBox(exp.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Handles the built-in menu ids and returns True when it did. It returns False on an exception
    ''' or a refused right, and then manuclicex goes on to ClickShowForm with the item's Tag.
    ''' </summary>
    Private Function ShowNForm(ByVal FID As Integer) As Boolean
        '如果操作成功. 且不再需要执行余下的。
        Try


            If FID = -24 Then
                ShowForm("frmRight", "权限管理", "Sys", -100)
                Return True
            End If
            If FID = -23 Then
                ShowForm("frmEditPwd", "修改密码", "Sys", -100)
                Return True
            End If
            If FID = -22 Then
                ShowForm("frmDataBackUp", "数据备份与还原", "Sys", -100)
                Return True
            End If
            If FID = -19 Then
                ShowForm("frmMainForm", "主界面", "Sys", 0)
                Return True
            End If
            If FID = -18 Then
                Dim kk As GalveTia.frmAbout = New GalveTia.frmAbout
                kk.ShowDialog()
                Return True
            End If
            If FID = -17 Then
                If Not CheckRight("-17_001_sysOption") Then
                    Exit Function
                End If
                Dim kk As GalveTia.frmBsOption = New GalveTia.frmBsOption
                kk.ShowDialog()
                Return True
            End If
            If FID = -14 Then
                ' -14 runs the script upgrade in GetFileName.
                GetFileName()
                Return True
            End If
            If FID = -11 Then
                If Not CheckRight("-11_001_Kuai") Then
                    Exit Function
                End If
                Dim kk As GalveTia.FastOpen = New GalveTia.FastOpen
                kk.ShowDialog()
                Return True
            End If

        Catch e As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads hook extensions. The first comes from the assembly and class named by the two
    ''' SystemProfile keys, then one from each SysItem "MainmanuTrans" row whose FHRealValue reads
    ''' "path|class" (for example "Ext.dll|Ns.Hook"). Each is created with
    ''' Activator.CreateInstanceFrom and handed m_Trans through init. A value without "|" throws at
    ''' Split()(1), and the catch stops the remaining rows.
    ''' </summary>
    Private Sub InitObj()
        Try
            Dim file As String
            Dim FClass As String
            file = GetSystemProfile(con_Fkey)
            FClass = GetSystemProfile(con_Fkey1)
            If file <> "" Then
                Dim handle As System.Runtime.Remoting.ObjectHandle
                Dim obj As Object
                '首先实例化
                handle = Activator.CreateInstanceFrom(file, FClass)
                obj = handle.Unwrap
                obj.init(m_Trans)
            End If
            Dim ds As DataSet
            ds = GetDataSet("select * from sysitem where fhkey= 'MainmanuTrans'")
            Dim i As Integer
            If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                For i = 0 To ds.Tables(0).Rows.Count - 1
                    file = ds.Tables(0).Rows(i)("FHRealValue").ToString.Split("|")(0)
                    If file.Trim <> "" Then
                        FClass = ds.Tables(0).Rows(i)("FHRealValue").ToString.Split("|")(1)
                        Dim handle As System.Runtime.Remoting.ObjectHandle
                        Dim obj As Object
                        '首先实例化
                        handle = Activator.CreateInstanceFrom(file, FClass)
                        obj = handle.Unwrap
                        obj.init(m_Trans)

                    End If
                Next
            End If

        Catch exp As Exception
            ShowMsgBox(exp.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Runs a SQL script file in batches split at lines that hold only "go" (any case, spaces
    ''' trimmed), each with a timeout of 1000. Example: "create …", "go", "insert …" runs two
    ''' batches, and text after the last go runs at the end. Returns False when the file is missing
    ''' or a batch throws. The file is read in the system default encoding.
    ''' </summary>
    Private Function GetIniFileInfoEx(ByVal iniFile As String) As Boolean
        If Not File.Exists(iniFile) Then
            ShowMsgBox("文件不存在" & iniFile)
            Return False
        End If
        Dim sr As StreamReader = New StreamReader(iniFile, System.Text.Encoding.Default)
        Dim line As String = ""
        Dim sql As String = ""
        Try
            ' Peek returns -1 at end of file, which ends the loop.
            While sr.Peek() > 0
                line = sr.ReadLine
                If line.ToLower.Trim = "go" Then
                    If sql.Length > 0 Then
                        ExecCommandTimeOut(sql, 1000)
                        sql = ""
                    End If
                Else
                    sql = sql & vbCrLf & line
                End If
            End While
            If sql.Trim.Length > 0 Then ExecCommandTimeOut(sql, 1000)
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        Finally
            If Not sr Is Nothing Then sr.Close()
        End Try
    End Function
    ''' <summary>
    ''' Upgrade: Admin only when started without a command line. Each non-empty line of FileList.txt
    ''' in the startup folder names a script, which is run and then deleted. The first script that
    ''' fails stops the loop, and the scripts before it are already deleted by then.
    ''' </summary>
    Private Sub GetFileName()
        Dim sr As StreamReader = Nothing
        Try
            If GetUserID() <> "Admin" And m_strCmd = "" Then
                ShowMsgBox("只有系统管理员才能升级")
                Exit Sub
            End If
            Dim ApplicationPath As String
            ApplicationPath = System.Windows.Forms.Application.StartupPath()

            Dim filename As String = ApplicationPath & "\FileList.txt"
            If Not File.Exists(filename) Then
                Exit Sub
            End If
            sr = New StreamReader(filename, System.Text.Encoding.Default)
            Dim line As String = ""
            Dim sql As String = ""
            While sr.Peek() > 0
                line = sr.ReadLine
                If line.Length > 0 Then
                    If GetIniFileInfoEx(ApplicationPath & "\" & line) = False Then
                        Exit Sub
                    End If
                    System.IO.File.Delete(ApplicationPath & "\" & line)
                End If
            End While
            ' Records the command line under "UpdateFile" once every listed script has run.
            SetSystemProfile("UpdateFile", m_strCmd, "")
            MsgBox("升级成功")
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            If Not sr Is Nothing Then sr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' SHA-1 of the key's UTF-16 bytes gives 20 bytes, which are resized to length. For the 192-bit
    ''' TripleDES key size, 192\8 = 24, so bytes 20 to 23 are zero padding. For the 64-bit block
    ''' size, 64\8 = 8, so the first 8 bytes are kept.
    ''' </summary>
    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim sha1 As New System.Security.Cryptography.SHA1CryptoServiceProvider

        ' Hash the key.
        Dim keyBytes() As Byte =
            System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        ' Truncate or pad the hash.
        ReDim Preserve hash(length - 1)
        Return hash
    End Function
    ''' <summary>
    ''' Reverses EncryptData: the Base64 text becomes bytes, which are decrypted with the key and IV
    ''' derived the same way and read back as UTF-16. A wrong password usually throws at
    ''' FlushFinalBlock when the padding fails to check; invalid Base64 throws FormatException.
    ''' </summary>
    Private Function DecryptData( _
        ByVal encryptedtext As String, ByVal PassWord As String) _
        As String
        ' Make the object.
        TripleDes = New System.Security.Cryptography.TripleDESCryptoServiceProvider

        ' Provide the encryption key and an initialization
        ' vector.
        TripleDes.Key = TruncateHash(PassWord, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)

        ' Decrypt the data.
        ' Get the bytes to decrypt.
        Dim inputBytes() As Byte = Convert.FromBase64String(encryptedtext)

        ' Decrypt.
        Dim ms As New System.IO.MemoryStream
        Dim decStream As New System.Security.Cryptography.CryptoStream( _
            ms, TripleDes.CreateDecryptor(), _
            System.Security.Cryptography.CryptoStreamMode.Write)
        decStream.Write(inputBytes, 0, inputBytes.Length)
        ' FlushFinalBlock processes the last block and strips the padding; only after it does the
        ' MemoryStream hold the full plaintext.
        decStream.FlushFinalBlock()

        ' Convert the plaintext value into a string.
        Return System.Text.Encoding.Unicode.GetString(ms.ToArray)
    End Function
    ''' <summary>
    ''' TripleDES-encrypts the UTF-16 bytes of plaintext with a key taken from the password hash and
    ''' returns Base64; DecryptData with the same password reverses it.
    ''' </summary>
    Private Function EncryptData( _
        ByVal plaintext As String, ByVal PassWord As String) As String

        ' Make the object.
        TripleDes = New System.Security.Cryptography.TripleDESCryptoServiceProvider

        ' Provide the encryption key and an initialization
        ' vector.
        TripleDes.Key = TruncateHash(PassWord, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)

        ' Convert the plaintext string to a byte array.
        Dim plaintextBytes() As Byte = _
            System.Text.Encoding.Unicode.GetBytes(plaintext)

        ' Create the stream.
        Dim ms As New System.IO.MemoryStream
        ' Create the encoder to write to the stream.
        Dim encStream As New System.Security.Cryptography.CryptoStream( _
            ms, TripleDes.CreateEncryptor(), _
            System.Security.Cryptography.CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream.
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        ' Writes the final padded block; without it the output would be missing its last block.
        encStream.FlushFinalBlock()

        ' Convert the encrypted stream to a printable string.
        Return Convert.ToBase64String(ms.ToArray)
    End Function
    ''' <summary>
    ''' Panel "P0" opens or activates the main-form child, except in cashier mode. "P1" does
    ''' nothing. "User" opens the transaction definition form, for Admin only.
    ''' </summary>
    Private Sub StsBar_PanelClick(ByVal sender As Object, ByVal e As System.Windows.Forms.StatusBarPanelClickEventArgs) Handles StsBar.PanelClick
        If e.StatusBarPanel.Name = "P0" Then
            If g_LoginType = "ShouYinQianTai" Then Exit Sub
            ShowForm("frmMainForm", "主界面", "Sys", 0)
            Exit Sub
        ElseIf e.StatusBarPanel.Name = "P1" Then
            Return
        ElseIf e.StatusBarPanel.Name = "User" And g_UserID = "Admin" Then
            ShowForm("BaseMagager-102", "定义单据", "Bs", -102)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Every 30 seconds it deletes login rows idle for more than 20 minutes and refreshes this
    ''' station's FHCDate, both on the connection saved right after login. Exceptions are swallowed
    ''' so the timer keeps running.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try

            Dim sqlstr As String
            sqlstr = ""
            sqlstr = " delete from bsdenglu where DATEDIFF(minute,fhcdate,getdate())>20 "
            sqlstr = sqlstr & vbCrLf & "update bsdenglu set FHCDate=getdate() where fid=" & g_ZhanDianID
            ExecNoReturn(sqlstr, g_ConnStringOriginal)
            ' Runs until it first succeeds. Rows of sysindexes with indid < 2 give the row count
            ' of each transaction's head table. A table over 2998 rows whose transaction is above
            ' 1000, or is 11 or 12, and is not 1144 sets m_NeedZhuCe.
            If m_TableRowCoutDt Is Nothing Then
                sqlstr = "select a.*,c.fid FTransID from sysindexes a,sysobjects b,bstransaction c where a.id=b.id " _
                         & " and a.indid < 2 and rows>2998 and b.id=object_id(c.fheadtable) and c.fheadtable<>''"
                m_TableRowCoutDt = GetDataTable(sqlstr, g_ConnStringOriginal)
                For i As Integer = 0 To m_TableRowCoutDt.Rows.Count - 1
                    If m_TableRowCoutDt.Rows(i)("FTransID") > 1000 Or m_TableRowCoutDt.Rows(i)("FTransID") = 11 _
                       Or m_TableRowCoutDt.Rows(i)("FTransID") = 12 Then
                        If m_TableRowCoutDt.Rows(i)("FTransID") <> 1144 Then
                            m_NeedZhuCe = True
                            Exit For
                        End If
                    End If
                Next
            End If

        Catch exp As Exception

        End Try
    End Sub
    Private Sub CheckMsg(Optional ByVal FType As Integer = 0)
        Try

        Catch exp As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clicking a toolbar button activates the child whose Name equals the button's Tag; this also
    ''' runs the idle check.
    ''' </summary>
    Private Sub TB_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TB.ItemClicked
        Me.GetInstanceState(e.ClickedItem.Tag)
    End Sub

    Private Sub CreateManuObj(ByVal FID As Integer)
        Try
            Dim i As Integer
            Dim FHTransName, FHTransType As String
            For i = 0 To m_ManuDs.Tables(0).Rows.Count - 1
                If m_ManuDs.Tables(0).Rows(i).Item("FID") = FID Then
                    FHTransName = m_ManuDs.Tables(0).Rows(i).Item("FHTransName").ToString.Trim
                    FHTransType = m_ManuDs.Tables(0).Rows(i).Item("FHTransType").ToString.Trim
                    If FHTransName.ToLower.IndexOf(".exe") <> -1 And FHTransType = "" Then
                        Dim strCmd As String
                        ' FHStringFormat holds the arguments with #User#, #Pwd# and #Connstring#.
                        ' The row's own FHUserID and FHPWD fill them when FHUserID is set;
                        ' otherwise the logged-in user and that user's stored password do.
                        ' Example: "-u #User# -c #Connstring#" becomes "-u admin -c " followed by
                        ' g_ConnString.
                        strCmd = m_ManuDs.Tables(0).Rows(i).Item("FHStringFormat")
                        If strCmd <> "" Then
                            If m_ManuDs.Tables(0).Rows(i).Item("FHUserID") <> "" Then
                                strCmd = strCmd.Replace("#User#", m_ManuDs.Tables(0).Rows(i).Item("FHUserID"))
                                strCmd = strCmd.Replace("#Pwd#", m_ManuDs.Tables(0).Rows(i).Item("FHPWD"))
                                strCmd = strCmd.Replace("#Connstring#", g_ConnString)
                            Else
                                strCmd = strCmd.Replace("#User#", g_UserID)
                                strCmd = strCmd.Replace("#Pwd#", ExecReturnName("select * from bsuser where fid=" & g_UserFID, "FPWD"))
                                strCmd = strCmd.Replace("#Connstring#", g_ConnString)
                            End If
                            strCmd = System.Windows.Forms.Application.StartupPath() & "\" & m_ManuDs.Tables(0).Rows(i).Item("FHTransName") & " " & strCmd
                            Shell(strCmd, AppWinStyle.NormalFocus)
                            Exit Sub
                        Else
                            strCmd = System.Windows.Forms.Application.StartupPath() & "\" & m_ManuDs.Tables(0).Rows(i).Item("FHTransName").ToString.Trim
                            Shell(strCmd, AppWinStyle.NormalFocus)
                            Exit Sub
                        End If
                    ElseIf FHTransName.ToLower.IndexOf("http://") <> -1 And FHTransType = "" Then
                        System.Diagnostics.Process.Start(FHTransName)
                        Exit Sub
                    ElseIf FHTransName <> "" And FHTransType <> "" And m_ManuDs.Tables(0).Rows(i).Item("FHKey").ToString.Trim <> "" Then
                        ' An open child keyed "ShowSelfManu"+FID is only activated.
                        If GetInstanceState("ShowSelfManu" & m_ManuDs.Tables(0).Rows(i).Item("FID")) Then
                            Exit Sub
                        End If
                        Dim args As New Hashtable
                        args("FHKey") = m_ManuDs.Tables(0).Rows(i).Item("FHKey").ToString.Trim
                        args("Parent") = Me
                        args("FrmName") = "ShowSelfManu" & m_ManuDs.Tables(0).Rows(i).Item("FID")
                        ' The extension sets ShowMidiForm to 1 in args when it opened an MDI
                        ' child. Only then is a toolbar button added, tagged with FrmName, so the
                        ' child must carry that Name for the mapping to work.
                        args("ShowMidiForm") = 0
                        ' A right check applies only when bsrightlist has a visible right named
                        ' FHKey+"_001"; if that check fails, nothing opens.
                        If ExecReturnRowCount("SELECT * FROM bsrightlist WHERE FVisible=1 AND  FID='" & Replace(args("FHKey"), "'", "''") & "_001'") > 0 Then
                            If CheckRight(args("FHKey") & "_001") = True Then
                                Dim handle As Object
                                Dim obj1 As Object
                                '首先实例化
                                handle = Activator.CreateInstanceFrom(BaseFunction.GetAppPath & "\" & FHTransName, FHTransType)
                                obj1 = handle.Unwrap
                                obj1.ManuClick(FID, args)
                                If args("ShowMidiForm") = 1 Then
                                    AddMdiChildMapping()
                                    Dim TBButton As New ToolStripButton
                                    TBButton.Tag = "ShowSelfManu" & m_ManuDs.Tables(0).Rows(i).Item("FID")
                                    TBButton.Text = m_ManuDs.Tables(0).Rows(i).Item("FName")
                                    TBButton.Visible = True
                                    TBButton.ImageIndex = 5
                                    TBButton.Checked = True
                                    If Me.TB.Items.Count > 0 Then
                                        CType(Me.TB.Items.Item(m_ButtonIndex), ToolStripButton).Checked = False
                                    End If
                                    Me.TB.Items.Add(TBButton)
                                    m_ButtonIndex = Me.TB.Items.Count - 1
                                End If
                            End If

                        Else
                            Dim handle As Object
                            Dim obj1 As Object
                            '首先实例化
                            handle = Activator.CreateInstanceFrom(BaseFunction.GetAppPath & "\" & FHTransName, FHTransType)
                            obj1 = handle.Unwrap
                            obj1.ManuClick(FID, args)
                            If args("ShowMidiForm") = 1 Then
                                AddMdiChildMapping()
                                Dim TBButton As New ToolStripButton
                                TBButton.Tag = "ShowSelfManu" & m_ManuDs.Tables(0).Rows(i).Item("FID")
                                TBButton.Text = m_ManuDs.Tables(0).Rows(i).Item("FName")
                                TBButton.Visible = True
                                TBButton.ImageIndex = 5
                                TBButton.Checked = True
                                If Me.TB.Items.Count > 0 Then
                                    CType(Me.TB.Items.Item(m_ButtonIndex), ToolStripButton).Checked = False
                                End If
                                Me.TB.Items.Add(TBButton)
                                m_ButtonIndex = Me.TB.Items.Count - 1
                            End If
                        End If
                    End If
                    Exit Sub
                End If
            Next
        Catch exp As Exception
            ShowMsgBox(exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds up to 10 shortcut groups, ordered by FHIndex, directly to the top menu. The rows come
    ''' from the FHUserID 1 entries, groups with hidden sysmanu children are excluded, and only
    ''' groups present in m_ManuDs are added. Exceptions are swallowed.
    ''' </summary>
    Private Sub AddUserMenuToMainManu()
        Try

            Dim dt As DataTable
            Dim i As Integer
            Dim Manu As MenuItem
            Dim sqlstr As String = "select top 10 b.*,isnull(c.FTypeID,0) FTransID  from PelbeNorUseMenu a,tgroup b,sysmanu c where " _
                             & " a.FHUserID=1 AND a.fhmenuid=b.fid and b.fid=c.fparentid and"
            sqlstr = sqlstr & vbCrLf & "b.fid not in (select fparentid from sysmanu where fvisible=0)  order by FHIndex"
            dt = GetDataTable(sqlstr, "DefaultTable")
            If dt.Rows.Count = 0 Then Exit Sub
            For i = 0 To dt.Rows.Count - 1
                If GetDsRowIndex(m_ManuDs, "FID", dt.Rows(i)("FID")) <> -1 Then
                    Manu = New MenuItem
                    Manu.Name = dt.Rows(i).Item("FID")
                    Manu.Text = dt.Rows(i).Item("FName")
                    Manu.Tag = dt.Rows(i).Item("FTransID")
                    AddHandler Manu.Click, AddressOf manuclic
                    Me.MainMenu1.MenuItems.Add(Manu)
                End If
            Next
        Catch exp As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the shortcut entries under m_MenuObj for the logged-in user (g_UserFID). It clears
    ''' them first so repeated calls from CoMenuclic never duplicate entries, then adds up to 10
    ''' groups that also exist in m_ManuDs.
    ''' </summary>
    Private Sub AddUserMenu()
        Try

            Dim dt As DataTable
            Dim i As Integer
            Dim Manu As MenuItem
            If m_MenuObj Is Nothing Then Exit Sub
            Dim sqlstr As String = "select top 10 b.*,isnull(c.FTypeID,0) FTransID  from PelbeNorUseMenu a,tgroup b,sysmanu c where " _
                             & " a.FHUserID=" & g_UserFID & " AND a.fhmenuid=b.fid and b.fid=c.fparentid and"
            sqlstr = sqlstr & vbCrLf & "b.fid not in (select fparentid from sysmanu where fvisible=0)  order by FHIndex"
            dt = GetDataTable(sqlstr, "DefaultTable")
            m_MenuObj.MenuItems.Clear()
            If dt.Rows.Count = 0 Then Exit Sub
            For i = 0 To dt.Rows.Count - 1
                If GetDsRowIndex(m_ManuDs, "FID", dt.Rows(i)("FID")) <> -1 Then
                    Manu = New MenuItem
                    Manu.Name = dt.Rows(i).Item("FID")
                    Manu.Text = dt.Rows(i).Item("FName")
                    Manu.Tag = dt.Rows(i).Item("FTransID")
                    AddHandler Manu.Click, AddressOf manuclic
                    m_MenuObj.MenuItems.Add(Manu)
                End If
            Next
        Catch exp As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Raised by the main-form child; both "UserMenu" and "EditMenu" rebuild the shortcut menu so
    ''' changes show at once.
    ''' </summary>
    Private Sub CoMenuclic(ByVal sender As Object, ByVal e As Object)
        If e.ClickedItem.Name = "UserMenu" Then
            AddUserMenu()
        ElseIf e.ClickedItem.Name = "EditMenu" Then
            AddUserMenu()
        End If
    End Sub

    ''' <summary>
    ''' g_SystemTime moves forward one second per tick locally; only Load reads the server time.
    ''' This needs the "FDate" panel that Load adds.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        '显示时间
        g_SystemTime = g_SystemTime.AddSeconds(1)
        StsBar.Panels("FDate").Text = "服务器时间:" & Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss") & "   星期" & ConvertToString(g_SystemTime.DayOfWeek)
        StsBar.Panels("FDate").ToolTipText = StsBar.Panels("FDate").Text
        '显示标题
        Me.Text = Me.CustName
    End Sub
End Class
