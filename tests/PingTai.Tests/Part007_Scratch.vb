Imports Pelbenor.PingTai.SyroDor

<Collection("Database")>
Public Class Part007_Scratch
    Private ReadOnly m_Db As DatabaseFixture
    Public Sub New(db As DatabaseFixture)
        m_Db = db
    End Sub

    Private Shared Function Dump(f As Control, depth As Integer) As String
        Dim s As String = New String(" "c, depth) & f.GetType.Name & " '" & f.Text & "'" & vbLf
        If f.GetType.Name = "MessageBoxForm" Then
            For Each fi In f.GetType.GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                If fi.FieldType Is GetType(String) Then s &= "  MSG " & fi.Name & "=" & CStr(fi.GetValue(f)) & vbLf
            Next
        End If
        For Each c As Control In f.Controls
            If depth < 3 Then s &= Dump(c, depth + 1)
        Next
        Return s
    End Function

    Private Shared Function Run(work As Func(Of Object)) As String
        Dim log As String = ""
        Dim tick As New Timer With {.Interval = 1500}
        AddHandler tick.Tick, Sub()
                                  tick.Stop()
                                  For Each o As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                      log &= "OPEN: " & Dump(o, 0)
                                      o.Close()
                                  Next
                              End Sub
        tick.Start()
        Dim r As Object = Nothing
        Try
            r = work()
            log &= "RESULT: " & If(r Is Nothing, "Nothing", r.GetType.FullName) & vbLf
            Dim t As Date = Now
            Do While Now < t.AddSeconds(2.5)
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        Catch ex As Exception
            log &= "EX: " & ex.ToString & vbLf
        End Try
        Return log
    End Function

    <Fact>
    Public Sub Smoke()
        Dim log As String = ""
        PelbeNorEnum.g_UserFID = 1
        log &= "== list 1114" & vbLf & Run(Function()
                                               Dim p As New ClsPub
                                               Dim f = p.ShowFromNoRightCheck(Nothing, False, "L1114", 1114)
                                               If TypeOf f Is BaseDGView Then
                                                   Dim v = CType(f, BaseDGView)
                                                   log &= "rows=" & v.DgView.DG.RowCount & " cols=" & v.DgView.DG.ColumnCount & " ts=" & v.DgView.TS.Items.Count & " text=" & v.Text & vbLf
                                               End If
                                               Return f
                                           End Function)
        log &= "== edit 1114" & vbLf & Run(Function()
                                               Dim p As New ClsPub
                                               Dim ht As New Hashtable
                                               ht("ShowDialog") = False
                                               Return p.ShowEdit("E1114", 1114, 0, ht)
                                           End Function)
        IO.File.WriteAllText("/tmp/smoke007.txt", log)
    End Sub
End Class
