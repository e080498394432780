Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 006 as the program reaches it, over the SQL Server stand-in: the form-definition editor (-103,
''' TextEditTrans) makes a form's tables and default fields; the field editor adds a column; the
''' menu manager's editor (-100, ManuEditTrans) puts the form on a menu that opens it (a bill's
''' lookup templates get their rights too); its rights rows drive CheckRight; the message form (2)
''' leaves a row in the recipient's inbox; a formula saved in the formula editor computes on the form.
''' </summary>
<Collection("Database")>
Public Class Part006_DesignerTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        MyBase.New("管理员", "")
    End Sub

    ' The form-definition editor as the designer's "Add" opens it (BrowerTrans.EditTransaction),
    ' a kind picked in its FHType box, then saved.
    Friend Shared Function DefineForm(kind As String, description As String, headTable As String, Optional more As Action(Of BaseText) = Nothing) As Integer
        Dim f As BaseText = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowBaseText(Nothing, False, "BaseEdit-103", -103, New Hashtable From {{"FType", 0}, {"FParentID", 1}}))
        Try
            Dim kindBox As ComboBox = CType(f.Controls.Find("FHType", True)(0), ComboBox)
            ' The kind of that name, else the first whose name holds it.
            Dim kinds = kindBox.Items.Cast(Of Object).Select(Function(o) kindBox.GetItemText(o)).ToList()
            ModalDriver.Watch(Sub() kindBox.SelectedIndex = If(kinds.Contains(kind), kinds.IndexOf(kind), kinds.FindIndex(Function(k) k.Contains(kind))))
            f.SetHeadCtlText("FDescription", description)
            f.SetHeadCtlText("FHeadTable", headTable)
            If more IsNot Nothing Then more(f)
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            Return CInt(f.GetHeadText("FID"))
        Finally
            f.Close()
        End Try
    End Function

    <Fact>
    Public Sub FormDefinition_TreeBill_CreatesHeadAndEntryTablesAndDefaultFields()
        Dim id As Integer = DefineForm("树形单据", "订单", "PT6Order")
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BsTransaction where FID=" & id & " and FType=-3 and FHeadTable='PT6Order' and FEntryTable='PT6OrderEntry' and FFormName='订单'"))
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select c.name from syscolumns c,sysobjects o where c.id=o.id and o.name='PT6Order' and c.name='FNo'"))
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select c.name from syscolumns c,sysobjects o where c.id=o.id and o.name='PT6OrderEntry' and c.name='FEIndex'"))
        Dim rows = BaseFunction.GetDataSet("select FPage,MapName from BsTemplate where FType=" & id).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("FPage").ToString & "|" & r("MapName").ToString).ToList()
        Assert.Contains("0|FNo", rows)
        Assert.Contains("0|FParent_FParentID", rows)
        Assert.Contains("1|FEID", rows)
        Assert.Contains("1|FEIndex", rows)
    End Sub

    ' The field editor (frmSelfDefAdd) as the designer opens it for a new number field, saved.
    Friend Shared Sub AddNumberField(id As Integer, page As Integer, headText As String, mapName As String)
        AddField(id, page, headText, mapName, 1)
    End Sub

    ' A new field of the data type at index dataType (字符, 数字, 日期, 整数, ...), with what more
    ' sets in the editor before it is saved; the save shows these boxes (保存成功 unless given).
    Friend Shared Sub AddField(id As Integer, page As Integer, headText As String, mapName As String, dataType As Integer, Optional more As Action(Of Form) = Nothing, Optional expected As String() = Nothing)
        Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Using f As New Pelbenor.PingTai.BillTransaction.frmSelfDefAdd With {.m_FTempID = id, .m_FPage = page, .m_FID = 0}
            Dim t As Type = f.GetType()
            Dim shown = Boxes(
                Sub()
                    t.GetMethod("frmSelfDefAdd_Load", Flags).Invoke(f, New Object() {f, EventArgs.Empty})
                    CType(f.Controls.Find("TxtHeadText", True)(0), TextBox).Text = headText
                    CType(f.Controls.Find("TxtColName", True)(0), TextBox).Text = mapName
                    CType(f.Controls.Find("ComboColDataType", True)(0), ComboBox).SelectedIndex = dataType
                    If more IsNot Nothing Then more(f)
                    Dim tb As ToolBar = CType(f.Controls.Find("TB", True)(0), ToolBar)
                    Dim save As ToolBarButton = tb.Buttons.Cast(Of ToolBarButton).First(Function(b) b.Text = "保存")
                    t.GetMethod("TB_ButtonClick", Flags).Invoke(f, New Object() {tb, New ToolBarButtonClickEventArgs(save)})
                End Sub)
            Assert.Equal(If(expected, New String() {"保存成功"}), shown)
        End Using
    End Sub

    <Fact>
    Public Sub FieldEditor_EntryField_AddsColumnToTheEntryTable()
        Dim id As Integer = DefineForm("树形单据", "入库", "PT6Stock")
        AddNumberField(id, 1, "数量", "FEQty")
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select c.name from syscolumns c,sysobjects o where c.id=o.id and o.name='PT6StockEntry' and c.name='FEQty'"))
        Assert.Equal(0, BaseFunction.ExecReturnRowCount("select c.name from syscolumns c,sysobjects o where c.id=o.id and o.name='PT6Stock' and c.name='FEQty'"))
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BsTemplate where FType=" & id & " and FPage=1 and MapName='FEQty' and ColType=2"))
    End Sub

    ' The menu manager's editor (-100) on a new menu node (named 菜单<node> unless named), linked to form id, saved.
    Friend Shared Function PutOnMenu(id As Integer, node As Integer, Optional name As String = Nothing) As List(Of String)
        BaseFunction.ExecNoReturn("insert into tgroup(FID,FNo,FName,FType,FParentID) values(" & node & ",'" & node & "','" & If(name, "菜单" & node) & "',-100,-33)")
        Dim f As BaseText = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowBaseText(Nothing, False, "BaseEdit-100", -100, New Hashtable From {{"FParentID", node}}))
        Try
            f.SetHeadCtlText("FNo", node.ToString)
            f.SetHeadCtlText("FHManuNo_FTypeID", id.ToString)
            f.SetHeadCtlText("FVisible", "1")
            Return Click(f.TS, "Save")
        Finally
            f.Close()
        End Try
    End Function

    <Fact>
    Public Sub MenuItem_LinksTheFormAndOpensIt()
        Dim id As Integer = DefineForm("卡片", "采购", "PT6Buy")
        Assert.Equal({"保存成功"}, PutOnMenu(id, 9601))
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from sysmanu where FParentID=9601 and FTypeID=" & id))
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from bsrightlist where FID='" & id & "_001' and FParentID=9601"))
        ' A bill form (单据, not 树形单据): its lookup fields' templates (-115 group data) get their rights
        ' with no error box.
        Dim bill As Integer = DefineForm("单据", "发货", "PT6Ship")
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BsTransaction where FID=" & bill & " and FType=-4"))
        Assert.Equal({"保存成功"}, PutOnMenu(bill, 9611))
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from bsrightlist where FID='" & bill & "_002' and FParentID=9611"))
        Assert.True(BaseFunction.ExecReturnRowCount("select * from bsrightlist where FID='-115_001' and FParentID=9611") > 0)
        ' The main form opens a menu item's form this way.
        For Each form In {id, bill}
            Dim opened = OpenForm(Of Form)(form, "Frm" & form)
            Try
                Assert.Equal(form, CInt(CallByName(opened, "m_TempID", CallType.Get)))
            Finally
                opened.Close()
            End Try
        Next
    End Sub

    <Fact>
    Public Sub GrantedRight_LetsTheUserOpenTheForm()
        Dim id As Integer = DefineForm("卡片", "销售", "PT6Sale")
        Assert.Equal({"保存成功"}, PutOnMenu(id, 9602))
        BaseFunction.ExecNoReturn("insert into bsuser(FID,FNo,FName) values(9602,'u9602','王五')")
        PelbeNorEnum.g_UserID = "u9602"
        Assert.False(BaseFunction.CheckRight(id & "_001", False))
        ' What the rights dialog writes for a user's grant.
        BaseFunction.ExecNoReturn("insert into bsrightgrant(FUserID,FRightID) values('u9602','" & id & "_001')")
        Assert.True(BaseFunction.CheckRight(id & "_001", False))
        Assert.False(BaseFunction.CheckRight(id & "_003", False))
    End Sub

    <Fact>
    Public Sub Message_SentToAUser_IsInTheirInbox()
        BaseFunction.ExecNoReturn("insert into bsuser(FID,FNo,FName) values(9603,'u9603','赵六')")
        Dim f As BaseText = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowBaseText(Nothing, False, "BaseEdit2", 2, New Hashtable))
        Try
            f.SetHeadCtlText("FHAccMan", "u9603")   ' the recipient's user number; the lookup fills its id
            f.SetHeadCtlText("FHMsg", "请审核")
            f.SetHeadCtlText("FHDate", "2026-12-15")
            Assert.Equal(1, Click(f.TS, "Save").Count)   ' "保存成功"
        Finally
            f.Close()
        End Try
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select * from BsMsg where FHAccManID=9603 and FHMsg='请审核' and FHadRead=0"))
        Dim saved = PelbeNorEnum.g_UserFID
        PelbeNorEnum.g_UserFID = 9603
        Dim inbox As Form = Nothing
        Try
            ModalDriver.Watch(Sub() inbox = New ClsPub().ShowFrom(Nothing, False, "Msg", 2))
            ' The inbox rows the list form holds (the grid's table, filled by BaseQueryTrans for the user).
            Dim grid As Object = CallByName(inbox, "DgView", CallType.Get).DG
            Dim rows As DataTable = grid.m_DataTable
            Assert.Contains("请审核", rows.Rows.Cast(Of DataRow).Select(Function(r) r("FHMsg").ToString))
        Finally
            PelbeNorEnum.g_UserFID = saved
            If inbox IsNot Nothing Then inbox.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FormulaField_ComputesWhenItsSourceChanges()
        Dim id As Integer = DefineForm("卡片", "报价", "PT6Quote")
        AddNumberField(id, 0, "数量", "FHQty")
        AddNumberField(id, 0, "单价", "FHPrice")
        AddNumberField(id, 0, "金额", "FHAmount")
        ' The formula editor as the field editor opens it (Button4): when 数量 changes, 金额 = 数量*单价.
        Using fm As New Pelbenor.PingTai.BillTransaction.Formula With {.m_FTempID = id, .m_MapName = "FHQty"}
            ModalDriver.Watch(AddressOf fm.Show)
            ' The trigger field is picked in the editor's field list (it opens on the first one).
            Dim events As DataGridView = CType(fm.Controls.Find("DGFieldEvent", True)(0), DataGridView)
            Dim qty As DataGridViewRow = events.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("MapName").Value) = "FHQty")
            ModalDriver.Watch(Sub() events.CurrentCell = qty.Cells("HeadText"))
            Dim dg As DataGridView = CType(fm.Controls.Find("DG", True)(0), DataGridView)
            Dim target As DataGridViewRow = dg.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("FHMapName").Value) = "FHAmount")
            ModalDriver.Watch(Sub() dg.CurrentCell = target.Cells("FHHeadText"))
            CType(fm.Controls.Find("TextBox1", True)(0), TextBox).Text = "[数量]*[单价]"
            Dim save = GetType(Pelbenor.PingTai.BillTransaction.Formula).GetMethod("Button5_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Assert.Equal(1, Boxes(Sub() save.Invoke(fm, {fm, EventArgs.Empty})).Count)   ' "保存成功"
            fm.Close()
        End Using
        Assert.Equal("[FHQty]*[FHPrice]", BaseFunction.ExecReturnName("select * from BsFormu where FHTempID=" & id & " and FHName='FHQty' and FHMapName='FHAmount'", "FHFormu"))
        ' A new card of the form: entering 单价 and 数量 fills 金额.
        Dim f = OpenEdit(Of BaseText)(id, 0)
        Try
            ' Typed into the boxes as a user does.
            ModalDriver.Watch(Sub()
                                  f.Controls.Find("FHPrice", True)(0).Text = "2.5"
                                  f.Controls.Find("FHQty", True)(0).Text = "4"
                              End Sub)
            Assert.Equal(10D, CDec(f.GetHeadText("FHAmount")))
        Finally
            f.Close()
        End Try
    End Sub
End Class
