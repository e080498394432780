Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer) on a fresh data file made from the program's scripts
''' (025_WinAppMain/db) and points the program's connection globals at it, as the login does (g_LoginType as Sub Main sets it).
''' </summary>
Public Class DatabaseFixture
    Implements IDisposable

    Public ReadOnly ConnString As String
    Private ReadOnly m_Server As Process
    Private ReadOnly m_Folder As String

    Public Sub New()
        Dim root As String = RepoRoot()
        m_Folder = Path.Combine(Path.GetTempPath(), "pingtai-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Folder)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim dll As String = Path.Combine(root, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServerStandIn.dll")
        Dim psi As New ProcessStartInfo("dotnet", String.Format("""{0}"" --data ""{1}"" --port {2} --init ""{3}""",
            dll, Path.Combine(m_Folder, "test.db"), port, Path.Combine(root, "025_WinAppMain", "db")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        m_Server = Process.Start(psi)
        Dim failed As New List(Of String)
        Do
            Dim line As String = m_Server.StandardOutput.ReadLine()
            If line Is Nothing Then Throw New InvalidOperationException("the SQL Server stand-in ended before listening")
            If line.Contains("listening") Then Exit Do
            If line.Contains(" batches, ") AndAlso Not line.EndsWith(" 0 failed") Then failed.Add(line)
        Loop
        ' Every batch of the program's scripts must run on the new data file.
        If failed.Count > 0 Then Throw New InvalidOperationException("seed scripts failed: " & String.Join(vbLf, failed))
        ' Keep draining its output so the server never blocks on a full pipe.
        m_Server.StandardOutput.BaseStream.CopyToAsync(Stream.Null)
        ConnString = String.Format("Data Source=127.0.0.1,{0};Initial Catalog=PingTai;User ID=sa;Password=sa", port)
        PelbeNorEnum.g_ConnString = ConnString
        PelbeNorEnum.g_Connectionstring = New String() {ConnString}
        PelbeNorEnum.g_DbType = 0
        PelbeNorEnum.g_InternetServer = 0
        ' The command line (none: a plain login); frmMain's Load reads it.
        PelbeNorEnum.g_LoginType = ""
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
    End Sub

    Public Shared Function RepoRoot() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(dir.FullName, "PingTai.sln"))
            dir = dir.Parent
        Loop
        Return dir.FullName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        System.Data.SqlClient.SqlConnection.ClearAllPools()
        If Not m_Server.HasExited Then m_Server.Kill()
        m_Server.WaitForExit(5000)
        Try
            Directory.Delete(m_Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

<CollectionDefinition("Database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class
