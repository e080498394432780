Imports System.Data.SqlClient

''' <summary>
''' SQL with values passed as parameters (@p0, @p1, ...), for the dialogs written for 006
''' (EditButton, SelBillSql); runs on the program's connection string.
''' </summary>
Friend Module ParamSql
    Private Function NewCommand(ByVal Conn As SqlConnection, ByVal SQL As String, ByVal Values() As Object) As SqlCommand
        Dim Cmd As New SqlCommand(SQL, Conn)
        For i As Integer = 0 To Values.Length - 1
            Cmd.Parameters.AddWithValue("@p" & i, IIf(Values(i) Is Nothing, DBNull.Value, Values(i)))
        Next
        Return Cmd
    End Function

    Public Sub ExecParam(ByVal SQL As String, ByVal ParamArray Values() As Object)
        Using Conn As New SqlConnection(g_ConnString)
            Conn.Open()
            NewCommand(Conn, SQL, Values).ExecuteNonQuery()
        End Using
    End Sub

    Public Function GetDataTableParam(ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
        Using Conn As New SqlConnection(g_ConnString)
            Dim Dt As New DataTable("DefaultTable")
            Using Da As New SqlDataAdapter(NewCommand(Conn, SQL, Values))
                Da.Fill(Dt)
            End Using
            Return Dt
        End Using
    End Function
End Module
