Imports System.IO

Public Class IniFileTests
    <Fact>
    Public Sub GetIniFileInfo_reads_a_key_and_gives_empty_for_missing_ones()
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, "[Main]" & vbCrLf & "Server=db1" & vbCrLf & "Port=1433" & vbCrLf, System.Text.Encoding.Default)
        Assert.Equal("db1", BaseFunction.GetIniFileInfo(f, "Main", "Server"))
        Assert.Equal("", BaseFunction.GetIniFileInfo(f, "Main", "User"))
        Assert.Equal("", BaseFunction.GetIniFileInfo(f & ".none", "Main", "Server"))
    End Sub
End Class
