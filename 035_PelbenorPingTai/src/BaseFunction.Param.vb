Imports System.Data.SqlClient

Partial Public Class BaseFunction
    ''' <summary>
    ''' Parameterised SQL on g_ConnString through SqlClient (as 036 does for g_DbType 0), for the code
    ''' written around the first commit's text-only helpers. Parameters are name/value pairs:
    ''' ("@FID", 1, "@FPWD", "x"); a value of Nothing is sent as NULL.
    ''' </summary>
    Private Shared Sub AddParams(ByVal Cmd As SqlCommand, ByVal NameValue() As Object)
        If NameValue Is Nothing Then Exit Sub
        For i As Integer = 0 To NameValue.Length - 2 Step 2
            Cmd.Parameters.AddWithValue(CStr(NameValue(i)), If(NameValue(i + 1) Is Nothing, DBNull.Value, NameValue(i + 1)))
        Next
    End Sub

    Public Shared Function GetDataTableParam(ByVal SQL As String, ByVal ParamArray NameValue() As Object) As DataTable
        Using Conn As New SqlConnection(g_ConnString)
            Using Cmd As New SqlCommand(SQL, Conn)
                AddParams(Cmd, NameValue)
                Dim Dt As New DataTable("DefaultTable")
                Using Da As New SqlDataAdapter(Cmd)
                    Da.Fill(Dt)
                End Using
                Return Dt
            End Using
        End Using
    End Function

    Public Shared Function ExecParam(ByVal SQL As String, ByVal ParamArray NameValue() As Object) As Integer
        Return ExecParamOn(g_ConnString, 0, SQL, NameValue)
    End Function

    ''' <summary>Runs SQL on the given connection string; TimeOut 0 keeps the default.</summary>
    Public Shared Function ExecParamOn(ByVal ConnString As String, ByVal TimeOut As Integer, ByVal SQL As String, ByVal ParamArray NameValue() As Object) As Integer
        Using Conn As New SqlConnection(ConnString)
            Using Cmd As New SqlCommand(SQL, Conn)
                If TimeOut > 0 Then Cmd.CommandTimeout = TimeOut
                AddParams(Cmd, NameValue)
                Conn.Open()
                Return Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function
End Class
