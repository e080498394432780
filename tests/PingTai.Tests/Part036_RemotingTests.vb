Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports WinAppMain

''' <summary>
''' 036's remoting path: an account whose Account.ini entry names a remoting address (HttpUrl) sends
''' 035's SQL through the RemotDatabaseAccess host (stubs/RemotDatabaseAccess) to the SQL Server stand-in.
''' </summary>
<Collection("Database")>
Public Class Part036_RemotingTests
    Private ReadOnly m_Db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        m_Db = db
    End Sub

    Private Shared Function Rows(t As DataTable) As String()
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    <Fact>
    Public Sub Login_to_a_remote_account_runs_the_SQL_through_the_remoting_host()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' Port 0 lets the system choose a free port. The listener is stopped at once so that the
        ' host process can bind that port.
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' Standard output is redirected so that the test can wait for the host's first line before
        ' it logs in.
        Dim host = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RemotDatabaseAccess.exe") & """ --port " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' These globals hold the signed-in user and the app path, which the login overwrites;
        ' Finally writes them back from this array in the same order.
        Dim saved As Object() = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_UserName, PelbeNorEnum.g_UserFID, PelbeNorEnum.g_JiaoSeID, PelbeNorEnum.g_FHZDNoID,
                                 PelbeNorEnum.g_BranchID, PelbeNorEnum.g_ZhanDianID, PelbeNorEnum.g_CustName, PelbeNorEnum.g_AppPath}
        ' A Guid in the folder name keeps runs from sharing an Account.ini.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "Part036" & Guid.NewGuid().ToString("N"))
        Try
            ' ReadLine blocks until the host prints its first line, so the login starts only once
            ' the host reports that it is listening.
            Assert.Contains("listening", host.StandardOutput.ReadLine())
            ' Account.ini as the README describes it, in a folder of its own.
            Directory.CreateDirectory(dir)
            PelbeNorEnum.g_AppPath = dir
            ' The HttpUrl0 entry, with the chosen port, gives the account a remoting address.
            File.WriteAllText(Path.Combine(PelbeNorEnum.g_AppPath, "Account.ini"), "[Account]" & vbCrLf & "Count=1" & vbCrLf & "Name0=远程" & vbCrLf &
                              "ConnString0=" & m_Db.ConnString & vbCrLf & "LoginText0=" & vbCrLf & "HttpUrl0=127.0.0.1:" & port & vbCrLf)
            Dim login As New frmLogin With {.m_strCmd = "autologin;user=Admin;pwd=pingtai"}
            login.Run()
            login.Controls("TextBox3").Text = "Admin"
            login.Controls("TextBox4").Text = "pingtai"
            ModalDriver.Watch(Sub() login.BTClick())
            Assert.True(login.m_OK)
            ' A g_InternetServer of 1 after login marks the remoting path as the one in use.
            Assert.Equal(1, PelbeNorEnum.g_InternetServer)
            Const Sql As String = "select FID,FNo,FName,FParentID from tgroup order by FID"
            Dim remote = BaseFunction.GetDataTable(Sql)
            BaseFunction.ExecNoReturn("insert into BsLog(FRithtID,FUserName,FText) values('036','远程','经远程写入')")
            ' With the host gone the same query fails: the rows above came through it.
            host.Kill()
            host.WaitForExit()
            Assert.ThrowsAny(Of Exception)(Function() BaseFunction.GetDataTable(Sql))
            ' Set back to 0, queries go straight to the database, so the remote rows can be
            ' compared with direct ones.
            PelbeNorEnum.g_InternetServer = 0
            Assert.Equal(Rows(BaseFunction.GetDataTable(Sql)), Rows(remote))
            ' More than 10 rows keeps the comparison above from passing on two empty results.
            Assert.True(Rows(remote).Length > 10)
            ' The log row written through the host is read back directly, so the remote write
            ' reached the same database.
            Assert.Equal("经远程写入", BaseFunction.ExecReturnName("select FText from BsLog where FRithtID='036'", "FText"))
        Finally
            ' Finally restores every changed global and stops the host even when an assertion
            ' fails.
            PelbeNorEnum.g_InternetServer = 0 : PelbeNorEnum.g_HttpUrl = ""
            PelbeNorEnum.g_UserID = saved(0) : PelbeNorEnum.g_UserName = saved(1) : PelbeNorEnum.g_UserFID = saved(2)
            PelbeNorEnum.g_JiaoSeID = saved(3) : PelbeNorEnum.g_FHZDNoID = saved(4) : PelbeNorEnum.g_BranchID = saved(5)
            PelbeNorEnum.g_ZhanDianID = saved(6) : PelbeNorEnum.g_CustName = saved(7) : PelbeNorEnum.g_AppPath = saved(8)
            If Not host.HasExited Then host.Kill()
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub
End Class
