''' <summary>
''' 027 ObreRix, the MRP run for sales orders (no caller in the program), through its public call
''' on the SQL Server stand-in: a sales order of a product made by a BOM of two bought parts gives
''' its gross requirements, one purchase order per supplier and a work order for the product.
''' </summary>
<Collection("Database")>
Public Class Part027_MrpTests
    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub MrpRunForSaOrder_MakesPurchaseOrdersPerSupplierAndAWorkOrder()
        BaseFunction.ExecNoReturn("insert into bsitem(FID,FNo,FHName) values(271,'P1','柜子')" & vbCrLf &
            "insert into bsitem(FID,FNo,FHName,FHSuppNoID,FHDanJia,FHTiQianQi) values(272,'A1','板材',501,2.5,3)" & vbCrLf &
            "insert into bsitem(FID,FNo,FHName,FHSuppNoID,FHDanJia,FHTiQianQi) values(273,'B1','螺丝',502,4,1)" & vbCrLf &
            "insert into bsbom(FID,FNo,FHItemNoID,FHQty,FHZhuangTaiID,FHDeptID) values(275,'BOM1',271,1,7,88)" & vbCrLf &
            "insert into BsBomEntry(FEID,FEIndex,FEItemNoID,FEQty) values(275,0,272,2)" & vbCrLf &
            "insert into BsBomEntry(FEID,FEIndex,FEItemNoID,FEQty) values(275,1,273,1)" & vbCrLf &
            "insert into SaOrder(FID,FNo) values(277,'SO277')" & vbCrLf &
            "insert into SaOrderEntry(FEID,FEIndex,FEItemNoID,FEQty,FEJiaoHuoTime) values(277,0,271,5,'2026-12-31')")
        Assert.Equal({"计算完成"}, ModalDriver.Boxes(Sub() Call New Pelbenor.ObreRix.MrpRun().MrpRunForSaOrder(New Hashtable From {{"FSaOrderID", "(277)"}})))
        Dim rows = Function(sql As String) BaseFunction.GetDataSet(sql).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), If(TypeOf v Is Decimal, CDec(v).ToString("0.##"), v.ToString))))).ToArray()
        Assert.Equal({"271|5|2026-12-31|1", "272|10|2026-12-28|0", "273|5|2026-12-30|0"}, rows("select FHItemID,FHQty,FHNeedDate,FPTypeID from MrpMaoXuQiu order by FHItemID"))
        Assert.Equal({"501|272|10|25|SO277", "502|273|5|20|SO277"}, rows("select a.FHBsSuppNoID,b.FEItemNoID,b.FEQty,b.FEAmount,b.FESourNo from PuOrder a,PuOrderEntry b where a.FID=b.FEID order by a.FHBsSuppNoID"))
        Assert.Equal({"271|5|88|2026-12-31|SO277"}, rows("select FHItemNoID,FHJHQty,FHDeptNoID,FHEDate,FHSaOrderNo from WorkRenWu"))
        Assert.Contains(rows("select FHMsg from MrpMsg"), Function(m) m.StartsWith("生成采购订单成功"))
    End Sub
End Class
