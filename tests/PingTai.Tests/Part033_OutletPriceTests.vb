Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 033 PelbeNor.SelraRel on the SQL Server stand-in: the outlet price list (10085) opened from the
''' menu reruns the user's saved filter; when it finds no prices for the outlet, every item is listed
''' for it (item x outlet); its grid editor (033's BaseEdit, loaded by the template's row) opens on them.
''' </summary>
<Collection("Database")>
Public Class Part033_OutletPriceTests
    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub OutletWithoutPrices_ListsEveryItemForIt_AndItsGridEditorOpensOnThem()
        BaseFunction.ExecNoReturn("delete from YQSFilterProfile where FHTempID=10085 delete from PelbeNorFDYPPrice where FHMenZenID=917801" & vbCrLf &
            "insert into YQSFilterProfile(FHeadText,FHRe,FHValue,FHMapName,FHColType,FHSelItemCls,FHSelFieldName,FHUserID,FHTempID,FHType) values('门诊','=','MZ01','FHMenZen',1,'-115','FNo',1,10085,0)")
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917026), BaseDGView)
            Dim items = BaseFunction.ExecReturnRowCount("select * from bsitem")
            Dim rows = list.DgView.DG.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).ToArray()
            Assert.Equal(items, rows.Length)
            Assert.All(rows, Sub(r) Assert.Equal("MZ01|门诊一|0", String.Join("|", r.Cells("FHMenZen").Value, r.Cells("FHMenZen_FName").Value, r.Cells("FID").Value)))
            Assert.Contains(rows, Function(r) CStr(r.Cells("FHItemNo").Value) = "1001")
            ' Edit: the grid editor (its hook 033 BaseEdit loaded by the row) opens on those rows.
            SalesDesk.Edit(Of BaseDG)(list, "Edit", Sub(f)
                                                       Assert.Equal(items, f.DG.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
                                                       Assert.Equal("MZ01", f.DG.Rows(0).Cells("FHMenZen").Value)
                                                   End Sub)
        End Using
    End Sub
End Class
