Imports System.IO
Imports System.Data.SqlClient
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.BaseFunction
''' <summary>
''' The login dialog: the accounts (帐套) and their connection strings come from Account.ini beside the
''' program (section [Account]: Count, Name0.., ConnString0.., optional LoginText0.., and HttpUrl0..: an
''' address host:port there sends the SQL through the remoting server at that address); BTClick checks the
''' user against bsuser, opens a bsdenglu session row and sets the session globals.
''' </summary>
Public Class frmLogin
    Inherits Form

    ''' <summary>
    ''' BTClick trims and lower-cases this value and compares it with "jinzhanggui"; a match skips
    ''' the password check.
    ''' </summary>
    Public m_strCmd As String = ""
    Public m_OK As Boolean
    Public m_AccountName As String = ""
    Public M_LoginText As String = ""
    Public m_ZhanDianShu As Integer
    Public m_FHHouTai As Boolean
    Public m_FHaveZhuCe As Boolean
    Public m_FHZhuCeRemark As String = ""

    Friend WithEvents Label1 As New Label
    Friend WithEvents Label2 As New Label
    Friend WithEvents Label3 As New Label
    Friend WithEvents ComboBox1 As New ComboBox
    Friend WithEvents TextBox3 As New TextBox
    Friend WithEvents TextBox4 As New TextBox
    Friend WithEvents Button1 As New Button
    Friend WithEvents Button2 As New Button

    ''' <summary>
    ''' Parallel to ComboBox1.Items: Run fills all three in the same order, and BTClick reads each
    ''' at ComboBox1.SelectedIndex.
    ''' </summary>
    Private m_ConnStrings As New List(Of String)
    Private m_LoginTexts As New List(Of String)
    Private m_HttpUrls As New List(Of String)

    Public Sub New()
        Me.Text = "登录"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(300, 150)
        Label1.Text = "帐套" : Label1.SetBounds(15, 18, 60, 20)
        Label2.Text = "用户" : Label2.SetBounds(15, 48, 60, 20)
        Label3.Text = "密码" : Label3.SetBounds(15, 78, 60, 20)
        ' DropDownList allows only listed accounts, so SelectedIndex stays a valid index into the
        ' three lists.
        ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList : ComboBox1.SetBounds(80, 15, 200, 20)
        TextBox3.SetBounds(80, 45, 200, 20)
        TextBox4.SetBounds(80, 75, 200, 20) : TextBox4.PasswordChar = "*"c
        Button1.Text = "确定" : Button1.SetBounds(120, 110, 75, 25)
        Button2.Text = "取消" : Button2.SetBounds(205, 110, 75, 25)
        ' Enter runs the Button1 login, and Esc runs Button2_Click.
        Me.AcceptButton = Button1
        Me.CancelButton = Button2
        ComboBox1.Name = "ComboBox1" : TextBox3.Name = "TextBox3" : TextBox4.Name = "TextBox4"
        Button1.Name = "Button1" : Button2.Name = "Button2"
        Me.Controls.AddRange(New Control() {Label1, Label2, Label3, ComboBox1, TextBox3, TextBox4, Button1, Button2})
    End Sub

    ''' <summary>Loads the account list from Account.ini beside the program.</summary>
    Public Sub Run()
        ' The program's folder, unless the caller has set one already.
        If g_AppPath = "" Then g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        ' Reset on every run; BTClick sets g_InternetServer again for the chosen account.
        g_DbType = 0
        g_InternetServer = 0
        Dim iniFile As String = g_AppPath & "\Account.ini"
        ComboBox1.Items.Clear()
        m_ConnStrings.Clear()
        m_LoginTexts.Clear()
        m_HttpUrls.Clear()
        ' Val reads the leading number of Count. A missing or blank Count gives 0 and an empty
        ' list, which BTClick answers with its no-account message; Count 3 reads Name0 to Name2
        ' and their matching keys.
        For i As Integer = 0 To Val(GetIniFileInfo(iniFile, "Account", "Count")) - 1
            ComboBox1.Items.Add(GetIniFileInfo(iniFile, "Account", "Name" & i))
            m_ConnStrings.Add(GetIniFileInfo(iniFile, "Account", "ConnString" & i))
            m_LoginTexts.Add(GetIniFileInfo(iniFile, "Account", "LoginText" & i))
            ' Trimmed so that a value of only spaces counts as empty and gives g_InternetServer 0
            ' in BTClick.
            m_HttpUrls.Add(GetIniFileInfo(iniFile, "Account", "HttpUrl" & i).Trim)
        Next
        If ComboBox1.Items.Count > 0 Then ComboBox1.SelectedIndex = 0
    End Sub

    ''' <summary>Logs in as if OK was clicked; m_OK tells whether it succeeded.</summary>
    Public Sub BTClick()
        ' Cleared first so that a failed retry is not reported as success.
        m_OK = False
        If ComboBox1.SelectedIndex < 0 Then
            MsgBox("没有帐套", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        Dim conn As String = m_ConnStrings(ComboBox1.SelectedIndex)
        Try
            Dim user As New DataTable
            ' Queried with the account's own connection string, since g_ConnString is set only
            ' after this check. The user code is trimmed and passed as a parameter.
            Using da As New SqlDataAdapter("select FID, FNo, FName, FPWD, FHJiaoSeID, FHZDNoID, FHEmpNoID, FHBranchID from bsuser where FNo=@FNo", conn)
                da.SelectCommand.Parameters.AddWithValue("@FNo", TextBox3.Text.Trim)
                da.Fill(user)
            End Using
            ' The jinzhanggui start hands over only the user code from the third-party program.
            Dim noPassword As Boolean = m_strCmd.Trim.ToLower = "jinzhanggui"
            ' If several rows share the code, only the first is used. Unknown user and wrong
            ' password give the same message, and a NULL FPWD reads as "", so an empty entry
            ' matches it.
            If user.Rows.Count = 0 OrElse (Not noPassword AndAlso user.Rows(0)("FPWD").ToString <> TextBox4.Text) Then
                MsgBox("用户名或密码错误", MsgBoxStyle.Exclamation, Me.Text)
                Exit Sub
            End If
            Dim row As DataRow = user.Rows(0)
            Dim csb As New SqlConnectionStringBuilder(conn)
            g_ConnString = conn
            g_Connectionstring = New String() {conn}
            g_ServerName = csb.DataSource
            g_DataBaseName = csb.InitialCatalog
            g_UserFID = row("FID")
            g_UserID = row("FNo").ToString
            g_UserName = row("FName").ToString
            g_JiaoSeID = row("FHJiaoSeID")
            g_FHZDNoID = row("FHZDNoID")
            g_FHEmpNoID = row("FHEmpNoID")
            g_BranchID = row("FHBranchID")
            ' Branch globals are reset so that values from an earlier login do not carry over.
            g_BranchAccount = False
            g_BranchName = ""
            m_AccountName = ComboBox1.Text
            M_LoginText = m_LoginTexts(ComboBox1.SelectedIndex)
            g_HttpUrl = m_HttpUrls(ComboBox1.SelectedIndex)
            g_InternetServer = IIf(g_HttpUrl = "", 0, 1)
            g_CustName = GetSystemProfile("CustName")
            ' A blank profile value falls back to the account's display name.
            If g_CustName = "" Then g_CustName = m_AccountName
            ' The insert and the identity read run in one batch. scope_identity returns the key of
            ' this insert, not one made by a trigger, and row 0, column 0 carries it into
            ' g_ZhanDianID.
            g_ZhanDianID = GetDataTableParam("insert into bsdenglu(FHUserID,FHUserName,FHComputer) values(@FHUserID,@FHUserName,@FHComputer) select cast(scope_identity() as int)",
                                             "@FHUserID", g_UserFID, "@FHUserName", g_UserName, "@FHComputer", Environment.MachineName).Rows(0)(0)
            ' Set only after every step above. An exception leaves m_OK False, although globals
            ' assigned before it keep their new values.
            m_OK = True
            ' Closes a modal dialog with OK; Button1_Click also closes the form itself on success.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        BTClick()
        ' On failure the form stays open so the user can try again.
        If m_OK Then Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        ' Close on a modal dialog gives DialogResult Cancel.
        m_OK = False
        Me.Close()
    End Sub
End Class
