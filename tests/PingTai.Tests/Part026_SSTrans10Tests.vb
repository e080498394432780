Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 026, the template sample, on the SQL Server stand-in: its tree form 919026 of
''' 44_projects_receipts_help.sql opened by ClsPub.ShowFrom with SSTrans_10.QueryTransaction loaded
''' by name; its test message answered.
''' </summary>
<Collection("Database")>
Public Class Part026_SSTrans10Tests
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
    Public Sub SSTrans10_ShowsItsTestMessageWhenTheFormHasLoaded()
        Dim f As Form = Nothing
        Assert.Equal({"ajjdd"}, ModalDriver.Boxes(Sub() f = New ClsPub().ShowFrom(Nothing, False, "ShowSelf919026", 919026)))
        Assert.IsType(Of BaseTreeDG)(f)
    End Sub

End Class
