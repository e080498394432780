Public Class Part009_Tmp
    <Fact>
    Public Sub Probe()
        Using host As New Form
            Dim dg As New DataGridView
            host.Controls.Add(dg) : host.Show()
            For Each n In {"A", "B", "C"} : dg.Columns.Add(n, n) : Next
            Dim s As String = ""
            dg.Columns("C").DisplayIndex = 0 : s &= String.Join(",", dg.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.DisplayIndex)) & ";"
            dg.Columns("A").DisplayIndex = 1 : s &= String.Join(",", dg.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.DisplayIndex)) & ";"
            dg.Columns("B").DisplayIndex = 2 : s &= String.Join(",", dg.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.DisplayIndex)) & ";"
            s &= BaseFunction.GetIniFileInfo(Application.StartupPath & "\DisplayIndex.ini", "DisplayIndex", "x")
            Assert.Equal("", s)
        End Using
    End Sub
End Class
