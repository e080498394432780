Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 045 on the SQL Server stand-in: the fabric bills (10159 receipts, 10163 issues, 10166 transfers)
''' opened by ClsPub.ShowEdit from their rows, CalsaVan.RalveVik.BillTrans loaded by name; the
''' sample receipt RK001 (lines 1 and 2 of 55 m at 3.00) of 44_projects_receipts_help.sql is the stock.
''' </summary>
<Collection("Database")>
Public Class Part045_ReceiptTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        ' Filter names are loaded for each test, because xUnit makes a new instance of the class
        ' per test.
        LoadFilterNames()
    End Sub

    ''' <summary>
    ''' Runs after each test. It deletes every issue and transfer and every receipt except RK001
    ''' (FID 1), clears the issued and locked flags on RK001's lines and drops store 919222. Each
    ''' test therefore starts with RK001 as the only stock.
    ''' </summary>
    Public Overrides Sub Dispose()
        BaseFunction.ExecNoReturn("delete from BPOutStore delete from BPOutStoreEntry delete from BPDiaoBoStore delete from BPDiaoBoStoreEntry" & vbCrLf &
            "delete from BPInStoreEntry where FEID<>1 delete from BPInStore where FID<>1 update BPInStoreEntry set FEIsOutStore=0,FESuoKu=0 delete from bsstore where FID=919222")
        MyBase.Dispose()
    End Sub

    ' An issue-type bill (10163, 10166, ...) with one line per receipt line (FEIndex) of RK001.
    Private Shared Function Issue(tempID As Integer, ParamArray sourceLines As Integer()) As BaseTextDG
        Dim f = OpenEdit(Of BaseTextDG)(tempID, 0)
        f.SetHeadCtlText("FHStNo", "K01") : f.SetHeadCtlText("FHStNo_FHStNoID", "919221")
        For i As Integer = 0 To sourceLines.Length - 1
            ' Row(i) exists only once a row has been added past the last one, as in SetLine.
            If i >= f.DG.Rows.Count - 1 Then f.DG.Rows.Add()
            f.DG.Rows(i).Cells("FEKCXZ").Value = "G00" & sourceLines(i)
            f.DG.Rows(i).Cells("FEKCXZ_FESourBillID").Value = 1
            f.DG.Rows(i).Cells("FEKCXZ_FESourBillIndex").Value = sourceLines(i)
            f.DG.Rows(i).Cells("FEKCXZ_FEQty").Value = 55
            f.DG.Rows(i).Cells("FEKCXZ_FEPrice").Value = 3
        Next
        Return f
    End Function

    <Fact>
    Public Sub Receipt_LineAndHeadTotalsFollowThePieces()
        Dim f = OpenEdit(Of BaseTextDG)(10159, 0)
        Try
            f.DG.Rows(0).Cells("FEQtyEx_FEQtyEx_1").Value = 12.3
            f.DG.Rows(0).Cells("FEQtyEx_FEQtyEx_2").Value = 0
            f.DG.Rows(0).Cells("FEQtyEx_FEQtyEx_3").Value = 8.25
            f.DG.Rows(0).Cells("FEPrice").Value = 2
            ' The pieces 12.3, 0 and 8.25 add up to a line quantity of 20.55. Only the two nonzero
            ' pieces count toward the piece count of 2. The amount is 20.55 × 2 = 41.1, and FEQty
            ' takes the line quantity.
            Assert.Equal({20.55, 2, 41.1, 20.55}, {"FERowQty", "FERowTiaoShu", "FEAmount", "FEQty"}.Select(Function(c) Val(f.DG.GetGridCellValue(0, c))).ToArray())
            ' The head quantity follows the piece count (2), not the metres, while the head amount
            ' sums the line amounts.
            Assert.Equal(2, Val(f.GetHeadText("FHQty")))
            Assert.Equal(41.1, Val(f.GetHeadText("FHAmount")))
            ' Saved, the line is numbered: issues point at it by bill and line number.
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Dim line = BaseFunction.GetDataTable("select FEIndex,FEQty,FEQtyEx_1,FEQtyEx_3 from BPInStoreEntry where FEID=" & f.m_FID, "T").Rows.Cast(Of DataRow).Single()
            ' The first saved line gets FEIndex 1. The stored pieces keep their decimals, and the
            ' zero piece adds nothing to FEQty.
            Assert.Equal({1D, 20.55D, 12.3D, 8.25D}, line.ItemArray.Select(Function(v) CDec(v)).ToArray())
        Finally
            ModalDriver.Boxes(Sub() f.Close())
        End Try
        ' Reopened, it shows its pieces, and a piece changed adds to the others.
        Dim g = OpenEdit(Of BaseTextDG)(10159, f.m_FID)
        Try
            g.DG.Rows(0).Cells("FEQtyEx_FEQtyEx_2").Value = 5
            ' After the reload, setting piece 2 to 5 gives 12.3 + 5 + 8.25 = 25.55 m over 3
            ' pieces, and 25.55 × 2 = 51.1.
            Assert.Equal({25.55, 3, 51.1}, {"FERowQty", "FERowTiaoShu", "FEAmount"}.Select(Function(c) Val(g.DG.GetGridCellValue(0, c))).ToArray())
        Finally
            ModalDriver.Boxes(Sub() g.Close())
        End Try
    End Sub

    <Fact>
    Public Sub Receipt_DyeLotTypedWhenSaved_IsKeptThroughTheNextSave()
        Dim f = OpenEdit(Of BaseTextDG)(10159, 0)
        Try
            ' The values are typed into the cells as a user would, so the dye lot G009 must
            ' survive the reload after the first save.
            Part008_DefectTests.TypeInto(f.DG, 0, "FEQtyEx_FEQtyEx_1", "12")
            Part008_DefectTests.TypeInto(f.DG, 0, "FEGangHao", "G009")
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            ' The user moves on in the reloaded line and saves again.
            ModalDriver.Watch(Sub() f.DG.CurrentCell = f.DG.Rows(0).Cells("FEPrice"))
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Assert.Equal("G009", BaseFunction.ExecReturnName("select FEGangHao from BPInStoreEntry where FEID=" & f.m_FID, "FEGangHao"))
        Finally
            ModalDriver.Boxes(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub Issue_StockPickedWithF7_FillsTheLine()
        PelbeNorEnum.g_SelectedTemplateCol = New Collection
        Dim f = OpenEdit(Of BaseTextDG)(10163, 0)
        Try
            ' The cell is put into edit mode so that EditingControl exists to receive F7.
            ' OnKeyDown is protected, so it is invoked through reflection.
            f.DG.CurrentCell = f.DG.Rows(0).Cells("FEKCXZ")
            f.DG.BeginEdit(True)
            Assert.Empty(InDialog(Of Pelbenor.PingTai.SelectItem.frmSelectItem)(
                Sub(p)
                    Dim dg = CType(p.Controls.Find("DG", True)(0), DataGrid)
                    dg.CurrentCell = New DataGridCell(CType(dg.DataSource, DataTable).Rows.IndexOf(CType(dg.DataSource, DataTable).Select("FEGangHao='G002'")(0)), 0)
                    Part013_PickListTests.PressSelect(p)
                End Sub,
                Sub() GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.DG.EditingControl, {New KeyEventArgs(Keys.F7)})))
            ' Kept when the user moves on.
            ModalDriver.Watch(Sub() f.DG.CurrentCell = f.DG.Rows(0).Cells("FEKCXZ_FEPrice"))
            Assert.Equal({"G002", "1", "2"}, {"FEKCXZ", "FEKCXZ_FESourBillID", "FEKCXZ_FESourBillIndex"}.Select(Function(c) f.DG.GetGridCellValue(0, c)).ToArray())
        Finally
            ModalDriver.Boxes(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub Receipt_NewBillTakesTheFirstStoreOfTheBranch()
        ' A branch of its own with one store (other modules keep stores in branch 0 too).
        BaseFunction.ExecNoReturn("insert into bsstore(FID,FNo,FHName,FHBuMenID,FParentID) values(919223,'K03','分部仓',919230,919115)")
        ' The branch is saved here and restored in Finally, since later tests rely on the global
        ' branch.
        Dim branch = PelbeNorEnum.g_BranchID
        PelbeNorEnum.g_BranchID = 919230
        Dim f = OpenEdit(Of BaseTextDG)(10159, 0)
        Try
            Assert.Equal({"K03", "分部仓", "919223"}, {f.GetHeadText("FHStNo"), f.GetHeadText("FHStNo_FHName"), f.GetHeadText("FHStNo_FHStNoID")})
        Finally
            ModalDriver.Boxes(Sub() f.Close())
            PelbeNorEnum.g_BranchID = branch
            BaseFunction.ExecNoReturn("delete from bsstore where FID=919223")
        End Try
    End Sub

    <Fact>
    Public Sub Receipt_WithAnIssuedLineOpensLocked()
        BaseFunction.ExecNoReturn("update BPInStoreEntry set FEIsOutStore=1 where FEID=1 and FEIndex=2")
        Dim f = OpenEdit(Of BaseTextDG)(10159, 1)
        Try
            Assert.True(f.m_LockBill)
            Assert.Equal({"不能进行操作"}, Click(f.TS, "Save"))
        Finally
            ModalDriver.Boxes(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub Issue_TwoLinesOfOneReceiptLineAreRefused()
        Dim f = Issue(10163, 1, 1)
        Try
            Assert.Equal({"第0行和第1行物料重复"}, Click(f.TS, "Save"))
            Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from BPOutStore"))
        Finally
            ModalDriver.Boxes(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub Issue_FlagsItsReceiptLines_AndAReceiptLineAlreadyIssuedIsRefused()
        Dim f = Issue(10163, 1), g As BaseTextDG = Nothing
        Try
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Assert.Equal("1", BaseFunction.ExecReturnName("select FEIsOutStore from BPInStoreEntry where FEID=1 and FEIndex=1", "FEIsOutStore"))
            ' Saved again, the bill does not trip over its own flags.
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            ' A second bill for the same receipt line is refused, and BPOutStore keeps only the
            ' first issue.
            g = Issue(10163, 1)
            Dim shown = Click(g.TS, "Save")
            Assert.Contains("有重复出库的物料，保存失败", Assert.Single(shown))
            Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BPOutStore"))
        Finally
            ModalDriver.Boxes(Sub() f.Close())
            If g IsNot Nothing Then ModalDriver.Boxes(Sub() g.Close())
        End Try
    End Sub

    <Fact>
    Public Sub Transfer_RebuildsTheReceiptInTheOtherStore()
        ' Store K02 is the receiving store, and Dispose removes it.
        BaseFunction.ExecNoReturn("insert into bsstore(FID,FNo,FHName,FHBuMenID,FParentID) values(919222,'K02','分仓',0,919115)")
        Dim f = Issue(10166, 2)
        Try
            f.SetHeadCtlText("FHStNoIn", "K01") : f.SetHeadCtlText("FHStNoIn_FHStNoInID", "919221")
            ' The transfer leaves K01 (from Issue), so K01 as the receiving store is refused.
            Assert.Equal({"调出仓库和调入仓库不能相同"}, Click(f.TS, "Save"))
            f.SetHeadCtlText("FHStNoIn", "K02") : f.SetHeadCtlText("FHStNoIn_FHStNoInID", "919222")
            ' The new receipt line is priced from the transfer: 55 m × 4 = 220, and it is not
            ' issued yet.
            f.DG.Rows(0).Cells("FEKCXZ_FEPrice").Value = 4
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            ' FHFInStorBillID holds the FID of the receipt built in K02. That receipt is numbered
            ' "DB_" plus the transfer's number and has in-type 3.
            Dim inFID = CInt(f.GetHeadText("FHFInStorBillID"))
            Dim head = BaseFunction.GetDataTable("select FNo,FHStNoID,FHInType from BPInStore where FID=" & inFID, "T").Rows(0)
            Assert.Equal({"DB_" & f.GetHeadText("FNo"), "919222", "3"}, {head(0).ToString, head(1).ToString, head(2).ToString})
            Dim line = BaseFunction.GetDataTable("select FEGangHao,FEQty,FEPrice,FEAmount,FEIsOutStore from BPInStoreEntry where FEID=" & inFID, "T").Rows.Cast(Of DataRow).Single()
            Assert.Equal("G002", line("FEGangHao"))
            Assert.Equal({55D, 4D, 220D, 0D}, {CDec(line("FEQty")), CDec(line("FEPrice")), CDec(line("FEAmount")), CDec(line("FEIsOutStore"))})
            Assert.Equal("1", BaseFunction.ExecReturnName("select FEIsOutStore from BPInStoreEntry where FEID=1 and FEIndex=2", "FEIsOutStore"))
            ' Saved again, the receipt is rebuilt, not doubled.
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            ' A second save replaces the receipt's lines, so the receipt still holds one line.
            Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BPInStoreEntry where FEID=" & inFID))
        Finally
            ModalDriver.Boxes(Sub() f.Close())
        End Try
    End Sub

    <Fact>
    Public Sub Transfer_FromTwoReceiptsWithTheSameLineNumber_KeepsBothLinesApart()
        ' A second receipt whose only line has number 2, as RK001's second line has.
        BaseFunction.ExecNoReturn("insert into bsstore(FID,FNo,FHName,FHBuMenID,FParentID) values(919222,'K02','分仓',0,919115)" & vbCrLf &
            "insert into BPInStore(FID,FNo,FHDate,FHStNoID,FHQty,FHAmount,FBiller) values(919240,'RK002','2026-01-12',919221,1,165,'Admin')" & vbCrLf &
            "insert into BPInStoreEntry(FEID,FEIndex,FEGangHao,FEFuKuan,FEQtyEx_1,FEQtyEx_2,FERowQty,FERowTiaoShu,FEQty,FEPrice,FEAmount) values(919240,2,'G003','150',30,25,55,2,55,3,165)")
        Dim f = Issue(10166, 2, 2)
        Try
            f.DG.Rows(1).Cells("FEKCXZ").Value = "G003"
            f.DG.Rows(1).Cells("FEKCXZ_FESourBillID").Value = 919240
            f.SetHeadCtlText("FHStNoIn", "K02") : f.SetHeadCtlText("FHStNoIn_FHStNoInID", "919222")
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            ' The new receipt holds the two lines under two different line numbers.
            Dim lines = BaseFunction.GetDataTable("select FEIndex,FEGangHao from BPInStoreEntry where FEID=" & CInt(f.GetHeadText("FHFInStorBillID")) & " order by FEGangHao", "T").Rows.Cast(Of DataRow).ToArray()
            Assert.Equal({"G002", "G003"}, lines.Select(Function(r) r("FEGangHao").ToString).ToArray())
            Assert.Equal(2, lines.Select(Function(r) CInt(r("FEIndex"))).Distinct().Count())
        Finally
            ModalDriver.Boxes(Sub() f.Close())
        End Try
    End Sub
End Class
