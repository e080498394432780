Imports System.IO

Public Class IniFileTests
    <Fact>
    Public Sub GetIniFileInfo_reads_a_key_and_gives_empty_for_missing_ones()
        ' The file holds a Main section with two keys, written with CRLF line ends as the
        ' program's own ini files have them.
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, "[Main]" & vbCrLf & "Server=db1" & vbCrLf & "Port=1433" & vbCrLf, System.Text.Encoding.Default)
        Assert.Equal("db1", BaseFunction.GetIniFileInfo(f, "Main", "Server"))
        ' A key missing from an existing section and a path that does not exist both give an empty
        ' string, not an exception.
        Assert.Equal("", BaseFunction.GetIniFileInfo(f, "Main", "User"))
        Assert.Equal("", BaseFunction.GetIniFileInfo(f & ".none", "Main", "Server"))
    End Sub

    <Fact>
    Public Sub SaveSettingIniFile_writes_what_GetIniFileInfo_reads_back()
        ' The program names its ini files as GetAppPath() & "\name.ini".
        Dim f As String = Path.GetTempPath().TrimEnd("/"c, "\"c) & "\pt_" & Guid.NewGuid().ToString("N") & ".ini"
        Try
            BaseFunction.SaveSettingIniFile(f, "Main", "Server", "db1")
            BaseFunction.SaveSettingIniFile(f, "Other", "Port", "1433")
            BaseFunction.SaveSettingIniFile(f, "Main", "User", "sa")
            ' This write differs from the first only in letter case, yet reading Main/Server gives
            ' db2, so section and key names match without regard to case and the old value is
            ' replaced rather than added again.
            BaseFunction.SaveSettingIniFile(f, "main", "server", "db2")
            Assert.Equal("db2", BaseFunction.GetIniFileInfo(f, "Main", "Server"))
            Assert.Equal("sa", BaseFunction.GetIniFileInfo(f, "Main", "User"))
            Assert.Equal("1433", BaseFunction.GetIniFileInfo(f, "Other", "Port"))
        Finally
            ' The temp file is removed even when an assertion fails.
            File.Delete(f)
        End Try
    End Sub
End Class
