Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' Follow-on bills on bills made in the designer, over the SQL Server stand-in: an order A (head
''' 客户, lines 品名/数量) and a delivery B whose 选单类型 field names A; the lists' 生成, 联查 and 作废.
''' </summary>
<Collection("Database")>
Public Class Part007_FollowOnTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        MyBase.New("管理员", "")
        ' Designed in platform mode: its start puts the new forms' ids after the platform's.
        CloseMainWindow(MainWindow(False, "PingTai"))
    End Sub

    ' The head field fid (0: a new one) of template id in the field editor as the designer opens it,
    ' set by prepare, then saved; the boxes the save shows (a question answered 否).
    Private Shared Function SaveHeadField(id As Integer, fid As Integer, prepare As Action(Of Form)) As List(Of String)
        Dim shown As List(Of String) = Nothing
        Using f As New Pelbenor.PingTai.BillTransaction.frmSelfDefAdd With {.m_FTempID = id, .m_FPage = 0, .m_FID = fid}
            ModalDriver.RunModal(Of Pelbenor.PingTai.BillTransaction.frmSelfDefAdd)(
                Sub(dlg)
                    prepare(dlg)
                    Dim tb = Ctl(Of ToolBar)(dlg, "TB")
                    Dim save = tb.Buttons.Cast(Of ToolBarButton).First(Function(b) b.Text = "保存")
                    Dim click = GetType(Pelbenor.PingTai.BillTransaction.frmSelfDefAdd).GetMethod("TB_ButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    shown = Boxes(Sub() click.Invoke(dlg, {tb, New ToolBarButtonClickEventArgs(save)}), DialogResult.No)
                End Sub, Sub() f.ShowDialog())
        End Using
        Return shown
    End Function

    ' A head field of kind 单据关联, its source typed into the box beside 数据关联, saved (head and
    ' lines from the source: 否).
    Private Shared Sub AddSelBillField(id As Integer, source As Integer)
        Assert.Equal({"选单数据只对应表头则选YES", "保存成功"}, SaveHeadField(id, 0,
            Sub(dlg)
                Ctl(Of RadioButton)(dlg, "RadioSelBill").Checked = True
                Dim box = Ctl(Of TextBox)(dlg, "TextBoxSelbill")
                Assert.True(box.Visible AndAlso box.Enabled)
                box.Text = source.ToString
            End Sub))
    End Sub

    ' The 选单类型 field of the template reopened (修改字段), its source box enabled, and saved unchanged.
    Private Shared Sub ResaveSelBillField(id As Integer)
        Dim fid = CInt(BaseFunction.ExecReturnName("select FID from BsTemplate where FType=" & id & " and ColType=8", "FID"))
        Assert.Equal({"保存成功"}, SaveHeadField(id, fid, Sub(dlg) Assert.True(Ctl(Of TextBox)(dlg, "TextBoxSelbill").Enabled)))
    End Sub

    ' The rows of the first page of the 联查 window that the list's button opens.
    Private Shared Function Linked(list As BaseDGView, button As String) As String()
        Dim fnos As String() = Nothing
        ModalDriver.RunModal(Of BaseTab)(Sub(t) fnos = CType(Descendants(t).OfType(Of CSTabCtl)().Single().GetControlCSGridView(0), DgViewCtl).m_Ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FNo"))).ToArray(),
                                         Sub() Click(list.DgView.TS, button))
        Return fnos
    End Function

    <Fact>
    Public Sub Order_CreateMakesTheDeliveryFromIt_LinkedBothWays()
        Dim a As Integer = Part006_DesignerTests.DefineForm("单据", "订单", "PT26A")
        Part006_DesignerTests.AddField(a, 0, "客户", "FHCust", 0)
        Part006_DesignerTests.AddField(a, 1, "品名", "FEPm", 0)
        Part006_DesignerTests.AddNumberField(a, 1, "数量", "FEQty")
        Dim b As Integer = Part006_DesignerTests.DefineForm("单据", "发货", "PT26B")
        Part006_DesignerTests.AddField(b, 1, "品名", "FEPm", 0)
        Part006_DesignerTests.AddNumberField(b, 1, "数量", "FEQty")
        AddSelBillField(b, a)
        ' Saved again, the field keeps one set of source fields.
        ResaveSelBillField(b)
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BsTemplate where FType=" & b & " and MapName='FHSourNo'"))
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BsSelBills where FHSourType=" & a & " and FHDestType=" & b))
        ' The pair chosen in the designer's 生成单据, its lines mapped field to field.
        BaseFunction.ExecNoReturn("update BsSelBills set FHSelected=1 where FHDestType=" & b & vbCrLf &
            "insert into BsSelBillData(FHSourType,FHDestType,FHPage,FHSourField,FHDestField) values(" & a & "," & b & ",1,'FEPm','FEPm')" & vbCrLf &
            "insert into BsSelBillData(FHSourType,FHDestType,FHPage,FHSourField,FHDestField) values(" & a & "," & b & ",1,'FEQty','FEQty')")
        Part007_FormTests.Buttons(a, 1, "Add,Reflesh,Create,ViewDown,Exits")
        Part007_FormTests.Buttons(b, 1, "Reflesh,ViewUp,Exits")
        Part007_DesignedFormTests.InNewBill(a, Sub(bill)
                                                   bill.SetHeadCtlText("FHCust", "甲")
                                                   Part007_DesignedFormTests.SaveOneLine(bill, "DD01", "螺丝", 5)
                                               End Sub)
        Dim order As Integer = CInt(BaseFunction.ExecReturnName("select FID from PT26A where FNo='DD01'", "FID"))
        Dim orders = OpenForm(Of BaseDGView)(a)
        Try
            SelectRow(orders, order)
            Assert.Empty(ClickInto(Of BaseTextDG)(orders.DgView.TS, "Create",
                Sub(bill)
                    Assert.Equal({order.ToString, "DD01", a.ToString}, {bill.GetHeadText("FHSourID"), bill.GetHeadText("FHSourNo"), bill.GetHeadText("FHSourTypeName_FHSourTypeID")})
                    Assert.Equal({"螺丝", "5"}, {CStr(bill.DG.GetGridCellValue(0, "FEPm")), CDec(bill.DG.GetGridCellValue(0, "FEQty")).ToString})
                    bill.SetHeadCtlText("FNo", "FH01")
                    Assert.Equal({"保存成功"}, Click(bill.TS, "Save"))
                End Sub))
            Assert.Equal({"FH01"}, Linked(orders, "ViewDown"))
        Finally
            orders.Close()
        End Try
        Dim deliveries = OpenForm(Of BaseDGView)(b)
        Try
            Dim row = Rows(deliveries).Single()
            Assert.Equal({order.ToString, "DD01", a.ToString, "订单"}, {row("FHSourID").ToString, row("FHSourNo").ToString, row("FHSourTypeName_FHSourTypeID").ToString, row("FHSourTypeName").ToString})
            SelectRow(deliveries, "FNo", "FH01")
            Assert.Equal({"DD01"}, Linked(deliveries, "ViewUp"))
        Finally
            deliveries.Close()
        End Try
    End Sub

    <Fact>
    Public Sub List_VoidsTheRowSelectedByItsHeader()
        Dim id As Integer = Part006_DesignerTests.DefineForm("单据", "订单", "PT26V")
        ' The reserved field 作废 (its list of states is not saved with the record: 否).
        Part006_DesignerTests.AddField(id, 0, "作废", "", 0,
            Sub(f)
                Dim kind = Ctl(Of ComboBox)(f, "ComboFieldType")
                kind.SelectedIndex = kind.Items.IndexOf("作废/反作废")
            End Sub, {"此字段为从其他资料选择而来,通常不需要保存,<Yes>需要保存,<No>不需要保存", "保存成功"})
        Part007_FormTests.Buttons(id, 1, "Reflesh,ZuoFei,UnZuoFei,Exits")
        BaseFunction.ExecNoReturn("insert into PT26V(FID,FNo,FHZuoFeiID) values(1,'O1',56) insert into PT26V(FID,FNo,FHZuoFeiID) values(2,'O2',56)" &
                                  " insert into PT26VEntry(FEID,FEIndex) values(1,1) insert into PT26VEntry(FEID,FEIndex) values(2,1)")
        Dim list = OpenForm(Of BaseDGView)(id)
        Try
            Rows(list)
            Dim dg = list.DgView.DG
            Dim head = dg.GetCellDisplayRectangle(-1, dg.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("FNo").Value) = "O2").Index, False)
            ' The mouse goes down and up on O2's row header.
            For Each m In {"OnMouseDown", "OnMouseUp"}
                ModalDriver.Mouse(dg, m, head.X + 5, head.Y + 5)
            Next
            Assert.Equal({"作废成功"}, Click(list.DgView.TS, "ZuoFei"))
            Assert.Equal({"O1|56", "O2|57"}, BaseFunction.GetDataTable("select FNo,FHZuoFeiID from PT26V order by FNo").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1)).ToArray())
        Finally
            list.Close()
        End Try
    End Sub
End Class
