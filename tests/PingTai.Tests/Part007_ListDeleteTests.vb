Imports Pelbenor.PingTai.SyroDor

' 007 list (DgViewCtl) delete as the user does it: a click on a row, then 删除, answered 是.
Partial Public Class Part007_FormTests
    <Fact>
    Public Sub List_RowClickedAndDeletedIsGoneFromTableAndList()
        ' The table is created only if it is missing, then emptied and given three rows, so every
        ' run starts from the same D1, D2 and D3.
        BaseFunction.ExecNoReturn("if object_id('T7Del') is null create table T7Del(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf &
            "delete from T7Del insert into T7Del(FID,FNo,FName) values(1,'D1','甲') insert into T7Del(FID,FNo,FName) values(2,'D2','乙') insert into T7Del(FID,FNo,FName) values(3,'D3','丙')")
        Template(9830, -6, "T7Del", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FName|名称|1"})
        Buttons(9830, 1, "Delete,Reflesh,Exits")
        Dim f = OpenForm(Of BaseDGView)(9830)
        Try
            ' Click hands back the texts of the message boxes shown, so an empty result means the
            ' refresh reported nothing.
            Assert.Empty(Click(f.DgView.TS, "Reflesh"))
            Dim dg = f.DgView.DG
            ' The row is found by its FNo rather than by its index, so the grid's order does not
            ' matter.
            Dim row = dg.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("FNo").Value) = "D2")
            ' The mouse goes down and up on a cell of that row.
            Dim cell = dg.GetCellDisplayRectangle(dg.Columns("FName").Index, row.Index, False)
            ' Down and up both land 5 px inside the FName cell, so the row is selected the way a
            ' real click selects it.
            For Each m In {"OnMouseDown", "OnMouseUp"}
                ModalDriver.Mouse(dg, m, cell.X + 5, cell.Y + 5)
            Next
            ' The one expected prompt counts 1 bill, so only the clicked row was selected, and Yes
            ' confirms it.
            Assert.Equal({"总共将删除: 1 张单据.点<是>确认删除,点<否>取消删除"}, ModalDriver.Click(f.DgView.TS, "Delete", DialogResult.Yes).ToArray())
            Assert.Equal({"D1", "D3"}, BaseFunction.GetDataTable("select FNo from T7Del order by FNo").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FNo"))).ToArray())
            Assert.Equal(2, dg.Rows.Count)
        Finally
            ' The form is closed in Finally, so a failed assert does not leave it open for later
            ' tests.
            f.Close()
        End Try
    End Sub
End Class
