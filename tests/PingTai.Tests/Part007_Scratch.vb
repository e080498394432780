Imports Pelbenor.PingTai.SyroDor

<Collection("Database")>
Public Class Part007_Scratch
    Private ReadOnly m_Db As DatabaseFixture
    Public Sub New(db As DatabaseFixture)
        m_Db = db
    End Sub

    <Fact>
    Public Sub Smoke()
        Dim log As String = ""
        BaseFunction.ExecNoReturn("delete from BsTransaction where FID=9760" & vbCrLf & "delete from BsTemplate where FType=9760" & vbCrLf &
            "insert into BsTransaction(FID,FNo,FType,FParentID,FDescription,FFormName,FHeadTable) values(9760,'9760',-6,1,'日志','日志9760','BsLog')" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave) select 9760,FPage,FIndex,MapName,HeadText,ColType,Visible,FVisibleEdit,FReadOnly,NeedSave from BsTemplate where FType=1114" & vbCrLf &
            "delete from PTBaseFunction where FID in (9761,9762)" & vbCrLf & "delete from PTBaseFunctionExec where FHTempID=9760" & vbCrLf &
            "insert into PTBaseFunction(FID,FNo,FName,FHFuncName) values(9761,'F9761','按SQL填','FillRowDataBySQL')" & vbCrLf &
            "insert into PTBaseFunction(FID,FNo,FName,FHFuncName) values(9762,'E9762','加载后','AEvFormLoadEnd')" & vbCrLf &
            "insert into PTBaseFunctionExec(FID,FHTempID,FHFuncNoID,FHEventNoID,FHCanShu2,FHCanShu3) values(9763,9760,9761,9762,'FText','select ''filled'' FText')")
        PelbeNorEnum.g_AppPath = IO.Path.Combine(DatabaseFixture.RepoRoot(), "bin")
        Dim tick As New Timer With {.Interval = 3000}
        AddHandler tick.Tick, Sub()
                                  tick.Stop()
                                  For Each o As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                      If o.GetType.Name = "MessageBoxForm" Then
                                          Dim ty As Type = o.GetType
                                          Dim fi = ty.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                          log &= "MSG: " & CStr(fi?.GetValue(o)) & vbLf
                                      End If
                                      o.Close()
                                  Next
                              End Sub
        tick.Start()
        Try
            Dim f = CType(New ClsPub().ShowBaseText(Nothing, False, "T9760", 9760), BaseText)
            log &= "FText=" & f.GetHeadText("FText") & vbLf
            f.Close()
        Catch ex As Exception
            log &= "EX: " & ex.ToString
        End Try
        tick.Stop()
        IO.File.WriteAllText("/tmp/smoke007b.txt", log)
    End Sub
End Class
