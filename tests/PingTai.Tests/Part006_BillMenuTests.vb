Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 006 over the SQL Server stand-in: a bill form (-4) defined in the form-definition editor (-103)
''' put on a menu through the menu manager's editor (-100); its lookup fields' templates (-115 group
''' data) get their rights with no error box, and the menu item opens the form.
''' </summary>
<Collection("Database")>
Public Class Part006_BillMenuTests
    Implements IDisposable
    Private ReadOnly m_Saved As Object()

    Public Sub New(db As DatabaseFixture)
        ' Signed in as Admin with a session row, as the login leaves it.
        PelbeNorEnum.g_SystemTime = Now
        PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
        m_Saved = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_ZhanDianID, PelbeNorEnum.g_AppPath}
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        BaseFunction.ExecNoReturn("insert into bsdenglu(FHUserName) values('Admin')")
        PelbeNorEnum.g_ZhanDianID = CInt(BaseFunction.ExecReturnName("select max(FID) a from bsdenglu", "a"))
        PelbeNorEnum.g_UserID = "Admin"
        PelbeNorEnum.g_SelectedItemTableNameDs = BaseFunction.GetDataSet("select FID, FHeadTable from bstransaction where ftype=-1 order by fid")
        For Each t As Integer In {110, 111, 112, 113, 114}
            GetType(PelbeNorEnum).GetField("g_ButtonDs_" & t).SetValue(Nothing, BaseFunction.GetDataSet("select * from bsbutton where fhtype=-" & t & " order by FHIndex,fid"))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PelbeNorEnum.g_UserID = m_Saved(0) : PelbeNorEnum.g_ZhanDianID = m_Saved(1) : PelbeNorEnum.g_AppPath = m_Saved(2)
    End Sub

    <Fact>
    Public Sub BillForm_PutOnMenu_GetsItsRightsAndOpens()
        ' The bill kind (单据, not 树形单据) picked in -103's FHType box, saved.
        Dim f As BaseText = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowBaseText(Nothing, False, "BaseEdit-103", -103, New Hashtable From {{"FType", 0}, {"FParentID", 1}}))
        Dim id As Integer
        Try
            Dim kindBox As ComboBox = CType(f.Controls.Find("FHType", True)(0), ComboBox)
            ModalDriver.Watch(Sub() kindBox.SelectedIndex = kindBox.Items.Cast(Of Object).ToList().FindIndex(Function(o) kindBox.GetItemText(o).Contains("单据") AndAlso Not kindBox.GetItemText(o).Contains("树形")))
            f.SetHeadCtlText("FDescription", "发货")
            f.SetHeadCtlText("FHeadTable", "PT6Ship")
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            id = CInt(f.GetHeadText("FID"))
        Finally
            f.Close()
        End Try
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BsTransaction where FID=" & id & " and FType=-4"))
        ' The menu manager's editor on a new menu node, linked to the form, saved.
        BaseFunction.ExecNoReturn("insert into tgroup(FID,FNo,FName,FType,FParentID) values(9611,'9611','菜单9611',-100,-33)")
        ModalDriver.Watch(Sub() f = New ClsPub().ShowBaseText(Nothing, False, "BaseEdit-100", -100, New Hashtable From {{"FParentID", 9611}}))
        Try
            f.SetHeadCtlText("FNo", "9611")
            f.SetHeadCtlText("FHManuNo_FTypeID", id.ToString)
            f.SetHeadCtlText("FVisible", "1")
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
        Finally
            f.Close()
        End Try
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from bsrightlist where FID='" & id & "_002' and FParentID=9611"))
        Assert.True(BaseFunction.ExecReturnRowCount("select * from bsrightlist where FID='-115_001' and FParentID=9611") > 0)
        Dim opened As Form = Nothing
        ModalDriver.Watch(Sub() opened = New ClsPub().ShowFrom(Nothing, False, "Frm" & id, id))
        Try
            Assert.NotNull(opened)
            Assert.Equal(id, CInt(CallByName(opened, "m_TempID", CallType.Get)))
        Finally
            opened.Close()
        End Try
    End Sub
End Class
