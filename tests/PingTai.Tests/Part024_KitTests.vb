Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 024 Pelbenor.BomTrans on the SQL Server stand-in: the kit requirement list (1001089) from the menu,
''' its Filter taken over by the BOM/quantity dialog (remembered in FilterSetting.ini) and filled by
''' MutiBomExpandForPeiTao; the item cost recalculation (frmCBPrice, which nothing in the program
''' opens) through MutiCostBomExpand.
''' </summary>
<Collection("Database")>
Public Class Part024_KitTests
    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub KitRequirement_OfFiveCakes_ListsThePartsOfEachLevelWithStock()
        Using desk As New SalesDesk
            Dim list = CType(desk.Open(917025), BaseDGView)
            ' Filled by its Filter only: no 刷新 (it has no query of its own).
            Assert.Equal({"Filter", "Exits"}, list.DgView.TS.Items.Cast(Of ToolStripItem)().Where(Function(i) TypeOf i Is ToolStripButton).Select(Function(i) i.Name).ToArray())
            ModalDriver.RunModal(Of Pelbenor.BomTrans.PeiTaoYongLiang)(
                Sub(d)
                    d.Controls("TextBox1").Text = "BOM1001"
                    d.Controls("TextBox2").Text = "5"
                    CType(d.Controls("Button1"), Button).PerformClick()
                End Sub, Sub() ModalDriver.Click(list.DgView.TS, "Filter"))
            Dim rows = list.DgView.DG.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                Select(Function(r) String.Join("|", r.Cells("FLevel").Value, r.Cells("FEItemNo").Value, CDec(r.Cells("FEQty").Value).ToString("0.##"), CDec(r.Cells("FEQueQty").Value).ToString("0.##"))).ToArray()
            Assert.Equal({"1|2001|1|0", "1|2002|0.5|0", "1|2004|0.25|0", "2|2003|1|0"}, rows)
            ' The dialog opens again with the last BOM and quantity.
            Dim shown As String = Nothing
            ModalDriver.RunModal(Of Pelbenor.BomTrans.PeiTaoYongLiang)(
                Sub(d) shown = d.Controls("TextBox1").Text & "|" & d.Controls("TextBox2").Text, Sub() ModalDriver.Click(list.DgView.TS, "Filter"))
            Assert.Equal("BOM1001|5", shown)
        End Using
    End Sub

    <Fact>
    Public Sub CostRecalculation_PricesEachItemWithABomInForceFromItsParts()
        Using desk As New SalesDesk
            Using f As New Pelbenor.BomTrans.frmCBPrice
                ModalDriver.Watch(AddressOf f.Show)
                CType(f.Controls.Find("RadioButton1", True)(0), RadioButton).Checked = True
                Assert.Equal({"更新成功"}, ModalDriver.Boxes(Sub() CType(f.Controls.Find("Button1", True)(0), Button).PerformClick()))
            End Using
        End Using
        ' Cake, a batch of 10: parts 2*4 + (cream from its BOM: 2 milk * 8) + 0.5*6 = 27, labour 10*5*0.1 + 10*1*0.1, fixed 10*2.
        Assert.Equal({"53", "16"}, {917201, 917204}.Select(Function(i) CDec(BaseFunction.ExecReturnName("select FHPrice from bsitem where FID=" & i, "FHPrice")).ToString("0.##")).ToArray())
    End Sub
End Class
