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
        ' The seed is one sales order for 5 cabinets (271). Its BOM 275 takes 2 boards (272,
        ' supplier 501, price 2.5, lead time 3 days) and 1 screw set (273, supplier 502, price 4,
        ' lead time 1 day) per cabinet.
        BaseFunction.ExecNoReturn("insert into bsitem(FID,FNo,FHName) values(271,'P1','柜子')" & vbCrLf &
            "insert into bsitem(FID,FNo,FHName,FHSuppNoID,FHDanJia,FHTiQianQi) values(272,'A1','板材',501,2.5,3)" & vbCrLf &
            "insert into bsitem(FID,FNo,FHName,FHSuppNoID,FHDanJia,FHTiQianQi) values(273,'B1','螺丝',502,4,1)" & vbCrLf &
            "insert into bsbom(FID,FNo,FHItemNoID,FHQty,FHZhuangTaiID,FHDeptID) values(275,'BOM1',271,1,7,88)" & vbCrLf &
            "insert into BsBomEntry(FEID,FEIndex,FEItemNoID,FEQty) values(275,0,272,2)" & vbCrLf &
            "insert into BsBomEntry(FEID,FEIndex,FEItemNoID,FEQty) values(275,1,273,1)" & vbCrLf &
            "insert into SaOrder(FID,FNo) values(277,'SO277')" & vbCrLf &
            "insert into SaOrderEntry(FEID,FEIndex,FEItemNoID,FEQty,FEJiaoHuoTime) values(277,0,271,5,'2026-12-31')")
        ' The order ids go in as a parenthesised list under FSaOrderID. The run ends with one 计算完成
        ' message box, which Boxes closes and returns.
        Assert.Equal({"计算完成"}, ModalDriver.Boxes(Sub() Call New Pelbenor.ObreRix.MrpRun().MrpRunForSaOrder(New Hashtable From {{"FSaOrderID", "(277)"}})))
        ' Each row's values are joined by |, with dates as yyyy-MM-dd and decimals without
        ' trailing zeros, so the assertions can compare plain strings.
        Dim rows = Function(sql As String) BaseFunction.GetDataSet(sql).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), If(TypeOf v Is Decimal, CDec(v).ToString("0.##"), v.ToString))))).ToArray()
        ' Gross requirements: the cabinet is 5 on the due date with FPTypeID 1. Boards are 5*2=10,
        ' needed 3 days early (12-28). Screws are 5*1=5, needed 1 day early (12-30). Both parts
        ' have FPTypeID 0.
        Assert.Equal({"271|5|2026-12-31|1", "272|10|2026-12-28|0", "273|5|2026-12-30|0"}, rows("select FHItemID,FHQty,FHNeedDate,FPTypeID from MrpMaoXuQiu order by FHItemID"))
        ' Parts with different suppliers give one purchase order each, and the amount is quantity
        ' times item price: 10*2.5=25 and 5*4=20. FESourNo carries the sales order number.
        Assert.Equal({"501|272|10|25|SO277", "502|273|5|20|SO277"}, rows("select a.FHBsSuppNoID,b.FEItemNoID,b.FEQty,b.FEAmount,b.FESourNo from PuOrder a,PuOrderEntry b where a.FID=b.FEID order by a.FHBsSuppNoID"))
        ' The cabinet gets a work order for 5, with the BOM's department 88 and the order line's
        ' date.
        Assert.Equal({"271|5|88|2026-12-31|SO277"}, rows("select FHItemNoID,FHJHQty,FHDeptNoID,FHEDate,FHSaOrderNo from WorkRenWu"))
        ' MrpMsg may hold several messages; only one that starts with the purchase-order success
        ' text is required.
        Assert.Contains(rows("select FHMsg from MrpMsg"), Function(m) m.StartsWith("生成采购订单成功"))
    End Sub

    ''' <summary>
    ''' BOM quantities multiply down the levels. Three desks need 3 tops (1 each) and 12 legs (4
    ''' each). Wood has no BOM, so it gets no work order.
    ''' </summary>
    <Fact>
    Public Sub MrpRunForSaOrder_KeepsAWorkOrderForEachMadePartOfOneOrderLine()
        ' A desk made of a top and legs, both made in house from wood: one sales order line gives
        ' a work order for the desk, one for the top and one for the legs.
        BaseFunction.ExecNoReturn("insert into bsitem(FID,FNo,FHName) values(27201,'D1','书桌')" & vbCrLf &
            "insert into bsitem(FID,FNo,FHName) values(27202,'D2','桌面')" & vbCrLf &
            "insert into bsitem(FID,FNo,FHName) values(27203,'D3','桌腿')" & vbCrLf &
            "insert into bsitem(FID,FNo,FHName) values(27204,'D4','木料')" & vbCrLf &
            "insert into bsbom(FID,FNo,FHItemNoID,FHQty,FHZhuangTaiID,FHDeptID) values(27211,'BOMD1',27201,1,7,88)" & vbCrLf &
            "insert into bsbom(FID,FNo,FHItemNoID,FHQty,FHZhuangTaiID,FHDeptID) values(27212,'BOMD2',27202,1,7,88)" & vbCrLf &
            "insert into bsbom(FID,FNo,FHItemNoID,FHQty,FHZhuangTaiID,FHDeptID) values(27213,'BOMD3',27203,1,7,88)" & vbCrLf &
            "insert into BsBomEntry(FEID,FEIndex,FEItemNoID,FEQty) values(27211,0,27202,1)" & vbCrLf &
            "insert into BsBomEntry(FEID,FEIndex,FEItemNoID,FEQty) values(27211,1,27203,4)" & vbCrLf &
            "insert into BsBomEntry(FEID,FEIndex,FEItemNoID,FEQty) values(27212,0,27204,2)" & vbCrLf &
            "insert into BsBomEntry(FEID,FEIndex,FEItemNoID,FEQty) values(27213,0,27204,1)" & vbCrLf &
            "insert into SaOrder(FID,FNo) values(27221,'SO27221')" & vbCrLf &
            "insert into SaOrderEntry(FEID,FEIndex,FEItemNoID,FEQty,FEJiaoHuoTime) values(27221,0,27201,3,'2026-12-31')")
        Try
            Assert.Equal({"计算完成"}, ModalDriver.Boxes(Sub() Call New Pelbenor.ObreRix.MrpRun().MrpRunForSaOrder(New Hashtable From {{"FSaOrderID", "(27221)"}})))
            ' Same row formatting as above, without the date case, since only item ids and
            ' quantities are read.
            Dim rows = Function(sql As String) BaseFunction.GetDataSet(sql).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0.##"), v.ToString)))).ToArray()
            ' Filtering on FHSaOrderID keeps out the work orders left by other runs.
            Assert.Equal({"27201|3", "27202|3", "27203|12"}, rows("select FHItemNoID,FHJHQty from WorkRenWu where FHSaOrderID=27221 order by FHItemNoID"))
        Finally
            ' Removes what the run wrote for order 27221 and the seeded rows, by that order id and
            ' the ID ranges 27201–27204 and 27211–27213.
            BaseFunction.ExecNoReturn("delete from WorkRenWu where FHSaOrderID=27221 delete from MrpMaoXuQiu where FHBillID=27221" & vbCrLf &
                "delete from MrpXuQiuLaiYuan where FHBillID=27221 delete from SaOrderEntry where FEID=27221 delete from SaOrder where FID=27221" & vbCrLf &
                "delete from BsBomEntry where FEID between 27211 and 27213 delete from bsbom where FID between 27211 and 27213" & vbCrLf &
                "delete from bsitem where FID between 27201 and 27204")
        End Try
    End Sub
End Class
