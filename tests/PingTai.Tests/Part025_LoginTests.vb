Imports System.IO
Imports WinAppMain

''' <summary>
''' 025, the program's start: the login form (accounts from Account.ini, user checked against bsuser,
''' a bsdenglu session row, the session globals), the menu tree of the seeded menu (MutiManuExpand)
''' and the change-password dialog (-23) against the SQL Server stand-in.
''' </summary>
<Collection("Database")>
Public Class Part025_LoginTests
    Implements IDisposable
    Private ReadOnly m_Db As DatabaseFixture
    Private ReadOnly m_Saved As Object()

    Public Sub New(db As DatabaseFixture)
        m_Db = db
        ' The session as the other tests of the collection have it, put back afterwards.
        m_Saved = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_UserName, PelbeNorEnum.g_UserFID, PelbeNorEnum.g_JiaoSeID, PelbeNorEnum.g_FHZDNoID,
                   PelbeNorEnum.g_BranchID, PelbeNorEnum.g_ZhanDianID, PelbeNorEnum.g_CustName, PelbeNorEnum.g_AppPath}
        ' Account.ini as the README describes it, in a folder of its own, pointing at the stand-in.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "Part025" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "Account.ini"), "[Account]" & vbCrLf & "Count=1" & vbCrLf & "Name0=测试帐套" & vbCrLf &
                          "ConnString0=" & db.ConnString & vbCrLf & "LoginText0=" & vbCrLf)
        PelbeNorEnum.g_AppPath = dir
    End Sub

    ' Logs in as the command line "autologin;user=..;pwd=.." does; message boxes are closed and counted.
    Friend Shared Function Login(user As String, pwd As String, ByRef boxes As Integer) As frmLogin
        Dim f As New frmLogin
        f.m_strCmd = "autologin;user=" & user & ";pwd=" & pwd
        f.Run()
        f.Controls("TextBox3").Text = user
        f.Controls("TextBox4").Text = pwd
        Dim n As Integer = 0
        Dim tick As New Timer With {.Interval = 50}
        AddHandler tick.Tick, Sub()
                                  For Each o As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                      If o.Visible Then n += 1 : o.Close()
                                  Next
                              End Sub
        tick.Start()
        f.BTClick()
        tick.Dispose()
        boxes = n
        Return f
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        PelbeNorEnum.g_UserID = m_Saved(0) : PelbeNorEnum.g_UserName = m_Saved(1) : PelbeNorEnum.g_UserFID = m_Saved(2)
        PelbeNorEnum.g_JiaoSeID = m_Saved(3) : PelbeNorEnum.g_FHZDNoID = m_Saved(4) : PelbeNorEnum.g_BranchID = m_Saved(5)
        PelbeNorEnum.g_ZhanDianID = m_Saved(6) : PelbeNorEnum.g_CustName = m_Saved(7) : PelbeNorEnum.g_AppPath = m_Saved(8)
    End Sub

    <Fact>
    Public Sub Login_sets_the_session_globals_and_opens_a_session_row()
        BaseFunction.ExecNoReturn("insert into bsuser(FID,FNo,FName,FPWD,FHJiaoSeID,FHZDNoID) values(25001,'u25001','张三','abc',7,3)")
        Dim boxes As Integer
        Dim f = Login("u25001", "abc", boxes)
        Assert.True(f.m_OK)
        Assert.Equal(0, boxes)
        Assert.Equal("测试帐套", f.m_AccountName)
        Assert.Equal(m_Db.ConnString, PelbeNorEnum.g_ConnString)
        Assert.Equal(New String() {m_Db.ConnString}, PelbeNorEnum.g_Connectionstring)
        Assert.Equal(25001, PelbeNorEnum.g_UserFID)
        Assert.Equal("u25001", PelbeNorEnum.g_UserID)
        Assert.Equal("张三", PelbeNorEnum.g_UserName)
        Assert.Equal(7, PelbeNorEnum.g_JiaoSeID)
        Assert.Equal(3, PelbeNorEnum.g_FHZDNoID)
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from bsdenglu where FHUserID=25001 and fid=" & PelbeNorEnum.g_ZhanDianID))
        ' Registration stays as the code has it: nothing registers a copy.
        Assert.False(f.m_FHaveZhuCe)
    End Sub

    <Fact>
    Public Sub Wrong_password_or_unknown_user_is_refused_with_a_message()
        PelbeNorEnum.g_UserID = "before"
        Dim boxes As Integer
        Assert.False(Login("Admin", "wrong", boxes).m_OK)
        Assert.Equal(1, boxes)
        Assert.False(Login("nobody", "", boxes).m_OK)
        Assert.Equal(1, boxes)
        Assert.Equal("before", PelbeNorEnum.g_UserID)
    End Sub

    <Fact>
    Public Sub Seeded_menu_tree_is_the_system_menu_depth_first_in_code_order()
        Dim expand = GetType(frmMain).Assembly.GetType("WinAppMain.MainModule").GetMethod("MutiManuExpand")
        Dim ds As DataSet = expand.Invoke(Nothing, New Object() {"PingTai", ""})
        ' Platform mode: roots -32 (platform) and -10 (system); -10 is pushed last, so it comes first.
        Dim fids = ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("FID"))).ToArray()
        Assert.Equal(New Integer() {-10, -20, -19, -24, -23, -22, -17, -11, -14, -21, -18, 914001, -32, -33, -12, -13, -27, -15}, fids.Take(18).ToArray())
        ' Depth first: every row's parent came before it.
        For i As Integer = 0 To fids.Length - 1
            Dim parent As Integer = ds.Tables(0).Rows(i)("FParentID")
            If parent <> 0 Then Assert.Contains(parent, fids.Take(i))
        Next
        Dim row = ds.Tables(0).Select("FID=-15")(0)
        Assert.Equal(-33, CInt(row("FParentID")))
        Assert.Equal("SysItem", row("FHKey"))
        Assert.Equal(-102, CInt(ds.Tables(0).Select("FID=-12")(0)("FTransID")))
    End Sub

    <Fact>
    Public Sub Changed_password_is_accepted_at_the_next_login()
        BaseFunction.ExecNoReturn("insert into bsuser(FID,FNo,FName,FPWD) values(25002,'u25002','李四','old')")
        Dim boxes As Integer
        Assert.True(Login("u25002", "old", boxes).m_OK)
        Using f As New Pelbenor.PingTai.GalveTia.frmEditPwd
            f.Controls("TxtOld").Text = "old"
            f.Controls("TxtNew").Text = "new"
            f.Controls("TxtNew2").Text = "new"
            Assert.True(f.SavePwd())
        End Using
        Assert.False(Login("u25002", "old", boxes).m_OK)
        Assert.True(Login("u25002", "new", boxes).m_OK)
        Assert.Equal(25002, PelbeNorEnum.g_UserFID)
    End Sub
End Class
