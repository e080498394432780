Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 030, the template sample, on the SQL Server stand-in: its tree form 919030 of
''' 44_projects_receipts_help.sql opened by ClsPub.ShowFrom with CalsaVanTrans_1094.QueryTransaction
''' loaded by name; its test message answered.
''' </summary>
<Collection("Database")>
Public Class Part030_Trans1094Tests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        LoadFilterNames()
    End Sub

    Public Overrides Sub Dispose()
        For Each f In Application.OpenForms.OfType(Of Form)().Where(Function(x) TypeOf x Is BaseTreeDG OrElse TypeOf x Is BaseDG).ToArray()
            ModalDriver.Boxes(Sub() f.Close())
        Next
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub CalsaVanTrans1094_ShowsItsTestMessageOnADoubleClickInTheGrid()
        Dim f As BaseTreeDG = Nothing
        Assert.Empty(ModalDriver.Boxes(Sub() f = New ClsPub().ShowFrom(Nothing, False, "ShowSelf919030", 919030)))
        Dim tv = Descendants(f).OfType(Of TreeView)().First(Function(x) x.Nodes.Count > 0)
        ModalDriver.Watch(Sub() tv.SelectedNode = tv.Nodes(0))
        Dim grid = Descendants(f).OfType(Of DataGridView)().First(Function(x) x.Name = "DG")
        Dim raise = GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Assert.Equal("a", ModalDriver.Boxes(Sub() raise.Invoke(grid, {EventArgs.Empty})).First())
    End Sub
End Class
