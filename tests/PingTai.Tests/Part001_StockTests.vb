Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' The shop as Admin finds it after login (globals frmMain sets, the seeded branch 总店 with its
''' stores S01/S02, the sample clothing of 41_clothing_pos_sn.sql), shared by the 001, 003 and 017 tests.
''' </summary>
Friend Module ShopSession
    Public Const S01 As Integer = 916021, S02 As Integer = 916022, FZ001 As Integer = 916061, FZ002 As Integer = 916062
    Public Const Red As Integer = 916051, Black As Integer = 916052, White As Integer = 916053, SizeM As Integer = 916032, SizeL As Integer = 916033

    Sub SignIn()
        PelbeNorEnum.g_SystemTime = Now
        PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        BaseFunction.ExecNoReturn("insert into bsdenglu(FHUserName) values('Admin')")
        PelbeNorEnum.g_ZhanDianID = CInt(BaseFunction.ExecReturnName("select max(FID) a from bsdenglu", "a"))
        PelbeNorEnum.g_UserID = "Admin" : PelbeNorEnum.g_UserName = "Admin" : PelbeNorEnum.g_UserFID = 1
        PelbeNorEnum.g_BranchID = CInt(BaseFunction.ExecReturnName("select FHBranchID from bsuser where FNo='Admin'", "FHBranchID"))
        PelbeNorEnum.g_SelectedItemTableNameDs = BaseFunction.GetDataSet("select FID, FHeadTable from bstransaction where ftype=-1 order by fid")
        PelbeNorEnum.g_Check_Close_ZuoFei_Ds = BaseFunction.GetDataSet("select * from bssubmessage where fparentid in (385,386,387) order by fparentid,fno")
        PelbeNorEnum.g_UseBranchManageDt = BaseFunction.GetDataTable("select FID,FHKey,FBillID,FHRealValue from SysItem where fhkey='UseBranchManage'")
        For Each t As Integer In {110, 111, 112, 113, 114}
            GetType(PelbeNorEnum).GetField("g_ButtonDs_" & t).SetValue(Nothing, BaseFunction.GetDataSet("select * from bsbutton where fhtype=-" & t & " order by FHIndex,fid"))
        Next
    End Sub

    Function Qty(item As Integer, store As Integer, color As Integer, size As Integer) As Decimal
        Return CDec(Val(BaseFunction.ExecReturnName("select isnull(sum(FQty),0) q from fzstoreqty where FID=" & item & " and FStID=" & store & " and FColorID=" & color & " and FSizeID=" & size, "q")))
    End Function

    ' A new bill of the template as its menu opens it (the list's editor, BaseTextDG with the module class).
    Function NewBill(tempID As Integer) As BaseTextDG
        Dim f As BaseTextDG = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowEdit(tempID, 0, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        Return f
    End Function

    Function OpenBill(tempID As Integer, fid As Integer) As BaseTextDG
        Dim f As BaseTextDG = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowEdit(tempID, fid, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        Return f
    End Function

    Function OpenList(tempID As Integer) As BaseDGView
        Dim f As BaseDGView = Nothing
        ModalDriver.Watch(Sub() f = CType(New ClsPub().ShowFrom(Nothing, False, "L" & tempID, tempID), BaseDGView))
        Return f
    End Function

    ' A head lookup filled as a pick leaves it (code, id, name).
    Sub SetStore(f As BaseTextDG, field As String, idField As String, store As Integer)
        f.SetHeadCtlText(field, BaseFunction.ExecReturnName("select FNo from BsStore where FID=" & store, "FNo"))
        f.SetHeadCtlText(field & "_" & idField, store.ToString)
    End Sub

    ' One grid line: item (when the bill has FEItemNo), colour and quantities by size id.
    Sub Line(f As BaseTextDG, row As Integer, item As Integer, color As Integer, ParamArray sizeQty() As Integer)
        While f.DG.Rows.Count <= row + 1
            f.DG.Rows.Add()
        End While
        If f.DG.Columns.Contains("FEItemNo_FEItemNoID") Then f.DG.Rows(row).Cells("FEItemNo_FEItemNoID").Value = item
        f.DG.Rows(row).Cells("FEColorNo_FEColorNoID").Value = color
        For i As Integer = 0 To sizeQty.Length - 1 Step 2
            f.DG.Rows(row).Cells("FESize_" & sizeQty(i)).Value = sizeQty(i + 1)
        Next
    End Sub
End Module

''' <summary>
''' 001 (PelbeNor.LorvoNia) on the stock bills, loaded by name from their BsTransaction rows by the
''' list (BaseDGViewEvent) and the bill editor (TextDgEvent).
''' </summary>
<Collection("Database")>
Public Class Part001_StockTests
    Public Sub New(db As DatabaseFixture)
        SignIn()
    End Sub

    <Fact>
    Public Sub Transfer_AuditedFromTheList_MovesStockFromOneStoreToTheOther()
        Dim f = NewBill(10100), fid As Integer
        Try
            SetStore(f, "FHStNoChu", "FHStNoIDChu", S01)
            SetStore(f, "FHStNo", "FHStNoID", S02)
            Line(f, 0, FZ001, Red, SizeM, 4)
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            fid = f.m_FID
        Finally
            f.Close()
        End Try
        Dim before = Qty(FZ001, S01, Red, SizeM)
        Dim l = OpenList(10100)
        Try
            l.DgView.Reflash()
            Dim row = l.DgView.DG.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells("FID").Value) = fid)
            l.DgView.DG.CurrentCell = row.Cells("FNo")
            Assert.Equal({"审核成功"}, Click(l.DgView.TS, "Check"))
            Assert.Equal(before - 4, Qty(FZ001, S01, Red, SizeM))
            Assert.Equal(0D, Qty(FZ001, S02, Red, SizeM))
            l.DgView.DG.CurrentCell = l.DgView.DG.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells("FID").Value) = fid).Cells("FNo")
            Assert.Equal({"审核成功"}, Click(l.DgView.TS, "Check"))
            Assert.Equal(4D, Qty(FZ001, S02, Red, SizeM))
        Finally
            l.Close()
        End Try
    End Sub
End Class
