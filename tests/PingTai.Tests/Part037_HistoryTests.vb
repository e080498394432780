Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 037 CalsaVanTrans_1001112 on the SQL Server stand-in: the history field FHSRJY of a record of
''' template 1001112 is filled from the record before it with the same key (FHSJBH): the newest one
''' for a new record when the key is entered, the one before for a saved record when it opens.
''' </summary>
<Collection("Database")>
Public Class Part037_HistoryTests
    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub HistoryComesFromThePreviousRecordOfTheSameKey()
        BaseFunction.ExecNoReturn("delete from SSSZSSCCD where FID between 917781 and 917783" & vbCrLf &
            "insert into SSSZSSCCD(FID,FNo,FHSJBHID,FHSRJY) values(917781,'J1',917201,'第一次'),(917782,'J2',917207,'另一物料'),(917783,'J3',917201,'第二次')")
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917027), BaseDGView)
            SalesDesk.Edit(Of BaseText)(list, "Add", Sub(f)
                                                        f.SetHeadCtlText("FHSJBH", "1001")
                                                        ModalDriver.Leave(f.GB, "FHSJBH")
                                                        Assert.Equal("第二次", f.GetHeadText("FHSRJY"))
                                                    End Sub)
            SelectRow(list, 917783)
            SalesDesk.Edit(Of BaseText)(list, "Edit", Sub(f) Assert.Equal("第一次", f.GetHeadText("FHSRJY")))
        End Using
    End Sub
End Class
