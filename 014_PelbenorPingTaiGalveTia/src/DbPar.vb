Imports System.Data.SqlClient

''' <summary>
''' Parameterised SQL for the dialogs of this part (the shared helpers of 035 take SQL text only).
''' Runs on the current connection string g_ConnString through SqlClient, as 036 does for g_DbType 0.
''' Parameters are given as name/value pairs: ("@FID", 1, "@FPWD", "x").
''' </summary>
Friend Module DbPar

    Private Sub AddPars(ByVal Cmd As SqlCommand, ByVal Pars() As Object)
        If Pars Is Nothing Then Exit Sub
        For i As Integer = 0 To Pars.Length - 2 Step 2
            Cmd.Parameters.AddWithValue(CStr(Pars(i)), If(Pars(i + 1) Is Nothing, DBNull.Value, Pars(i + 1)))
        Next
    End Sub

    Friend Function ParTable(ByVal Sql As String, ByVal ParamArray Pars() As Object) As DataTable
        Using Conn As New SqlConnection(g_ConnString)
            Using Cmd As New SqlCommand(Sql, Conn)
                AddPars(Cmd, Pars)
                Dim Dt As New DataTable("DefaultTable")
                Using Da As New SqlDataAdapter(Cmd)
                    Da.Fill(Dt)
                End Using
                Return Dt
            End Using
        End Using
    End Function

    Friend Function ParExec(ByVal Sql As String, ByVal ParamArray Pars() As Object) As Integer
        Return ParExecOn(g_ConnString, 0, Sql, Pars)
    End Function

    ''' <summary>Runs Sql on the given connection string; TimeOut 0 keeps the default.</summary>
    Friend Function ParExecOn(ByVal ConnString As String, ByVal TimeOut As Integer, ByVal Sql As String, ByVal ParamArray Pars() As Object) As Integer
        Using Conn As New SqlConnection(ConnString)
            Using Cmd As New SqlCommand(Sql, Conn)
                If TimeOut > 0 Then Cmd.CommandTimeout = TimeOut
                AddPars(Cmd, Pars)
                Conn.Open()
                Return Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

End Module
