Imports Pelbenor.PingTai.SyroDor
Imports WinAppMain

''' <summary>
''' 006's acceptance end to end over the SQL Server stand-in: a base-data (card) form with two fields
''' defined in the form-definition editor (-103), put on a menu in the menu manager's editor (-100),
''' opened from the main window's menu, a record entered and saved, then seen again when the menu
''' item opens the form anew.
''' </summary>
<Collection("Database")>
Public Class Part006_EndToEndTests
    Implements IDisposable
    Private ReadOnly m_Saved As Object()

    Public Sub New(db As DatabaseFixture)
        ' Signed in as Admin in platform mode with a session row, as the login leaves it.
        PelbeNorEnum.g_SystemTime = Now
        PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
        m_Saved = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_ZhanDianID, PelbeNorEnum.g_AppPath, PelbeNorEnum.g_LoginType}
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        BaseFunction.ExecNoReturn("insert into bsdenglu(FHUserName) values('Admin')")
        PelbeNorEnum.g_ZhanDianID = CInt(BaseFunction.ExecReturnName("select max(FID) a from bsdenglu", "a"))
        PelbeNorEnum.g_UserID = "Admin"
        PelbeNorEnum.g_LoginType = "PingTai"
        ' The toolbar sets and lookup tables frmMain loads at start.
        PelbeNorEnum.g_SelectedItemTableNameDs = BaseFunction.GetDataSet("select FID, FHeadTable from bstransaction where ftype=-1 order by fid")
        For Each t As Integer In {110, 111, 112, 113, 114}
            GetType(PelbeNorEnum).GetField("g_ButtonDs_" & t).SetValue(Nothing, BaseFunction.GetDataSet("select * from bsbutton where fhtype=-" & t & " order by FHIndex,fid"))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PelbeNorEnum.g_UserID = m_Saved(0) : PelbeNorEnum.g_ZhanDianID = m_Saved(1) : PelbeNorEnum.g_AppPath = m_Saved(2) : PelbeNorEnum.g_LoginType = m_Saved(3)
    End Sub

    ' The field editor (frmSelfDefAdd) as the designer opens it for a new number field, saved.
    Private Shared Sub AddNumberField(id As Integer, headText As String, mapName As String)
        Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Using f As New Pelbenor.PingTai.BillTransaction.frmSelfDefAdd With {.m_FTempID = id, .m_FPage = 0, .m_FID = 0}
            Dim t As Type = f.GetType()
            t.GetMethod("frmSelfDefAdd_Load", Flags).Invoke(f, New Object() {f, EventArgs.Empty})
            CType(f.Controls.Find("TxtHeadText", True)(0), TextBox).Text = headText
            CType(f.Controls.Find("TxtColName", True)(0), TextBox).Text = mapName
            CType(f.Controls.Find("ComboColDataType", True)(0), ComboBox).SelectedIndex = 1
            Dim tb As ToolBar = CType(f.Controls.Find("TB", True)(0), ToolBar)
            Dim save As ToolBarButton = tb.Buttons.Cast(Of ToolBarButton).First(Function(b) b.Text = "保存")
            Dim shown As String = Nothing
            Try
                ModalDriver.Watch(Sub() t.GetMethod("TB_ButtonClick", Flags).Invoke(f, New Object() {tb, New ToolBarButtonClickEventArgs(save)}))
            Catch ex As Exception When ex.Message.StartsWith("message box: ")
                shown = ex.Message
            End Try
            Assert.Equal("message box: 保存成功", shown)
        End Using
    End Sub

    Private Shared Function FindItem(items As Menu.MenuItemCollection, name As String) As MenuItem
        For Each m As MenuItem In items
            If m.Name = name Then Return m
            Dim found = FindItem(m.MenuItems, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub CardForm_DefinedPutOnMenuOpenedFromIt_SavesARecordSeenWhenOpenedAgain()
        ' -103: a new card form, saved.
        Dim f As BaseText = Nothing, id As Integer
        ModalDriver.Watch(Sub() f = New ClsPub().ShowBaseText(Nothing, False, "BaseEdit-103", -103, New Hashtable From {{"FType", 0}, {"FParentID", 1}}))
        Try
            Dim kindBox As ComboBox = CType(f.Controls.Find("FHType", True)(0), ComboBox)
            ModalDriver.Watch(Sub() kindBox.SelectedIndex = kindBox.Items.Cast(Of Object).ToList().FindIndex(Function(o) kindBox.GetItemText(o).Contains("卡片")))
            f.SetHeadCtlText("FDescription", "货品")
            f.SetHeadCtlText("FHeadTable", "PT6Goods")
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
            id = CInt(f.GetHeadText("FID"))
        Finally
            f.Close()
        End Try
        ' Its two fields.
        AddNumberField(id, "数量", "FHQty")
        AddNumberField(id, "单价", "FHPrice")
        ' -100: a menu node linked to the form.
        BaseFunction.ExecNoReturn("insert into tgroup(FID,FNo,FName,FType,FParentID) values(9631,'9631','货品',-100,-33)")
        ModalDriver.Watch(Sub() f = New ClsPub().ShowBaseText(Nothing, False, "BaseEdit-100", -100, New Hashtable From {{"FParentID", 9631}}))
        Try
            f.SetHeadCtlText("FNo", "9631")
            f.SetHeadCtlText("FHManuNo_FTypeID", id.ToString)
            f.SetHeadCtlText("FVisible", "1")
            Assert.Equal({"保存成功"}, Click(f.TS, "Save"))
        Finally
            f.Close()
        End Try
        ' The main window as the program builds it; the menu item opens the form's list.
        Dim main As New frmMain With {.m_strCmd = "PingTai", .M_LoginText = ""}
        Try
            ModalDriver.Watch(Sub() main.AddManu())
            Dim item = FindItem(main.Menu.MenuItems, "9631")
            Assert.Equal("货品", item.Text)
            ModalDriver.Watch(Sub() item.PerformClick())
            Dim list As BaseDGView = main.MdiChildren.OfType(Of BaseDGView)().Single()
            Assert.Equal(id, list.m_TempID)
            ' Add opens a card: a record entered and saved with its Save button.
            Dim saved As List(Of String) = Nothing
            Dim boxes = ClickInto(Of BaseText)(list.DgView.TS, "Add", Sub(card)
                                                                 Assert.True(card.m_IsNewRecord)
                                                                 card.SetHeadCtlText("FHQty", "4")
                                                                 card.SetHeadCtlText("FHPrice", "2.5")
                                                                 saved = Click(card.TS, "Save")
                                                             End Sub)
            Assert.Equal({"保存成功"}, saved)
            Assert.Empty(boxes)
            ' The list refreshed itself after the save.
            Assert.Equal(1, list.DgView.m_Ds.Tables(0).Rows.Count)
            list.Close()
            Assert.Empty(main.MdiChildren)
            Assert.Equal(2.5D, CDec(BaseFunction.ExecReturnName("select FHPrice from PT6Goods where FHQty=4", "FHPrice")))
            ' Opened again from the menu, a new list shows the record.
            ModalDriver.Watch(Sub() item.PerformClick())
            Dim again As BaseDGView = main.MdiChildren.OfType(Of BaseDGView)().Single()
            Assert.NotSame(list, again)
            ' With no saved filter the list opens empty; the user refreshes it.
            Assert.Null(again.DgView.m_Ds)
            Assert.Empty(Click(again.DgView.TS, "Reflesh"))
            Dim rows = again.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().ToList()
            Assert.Equal(1, rows.Count)
            Assert.Equal(4D, CDec(rows(0)("FHQty")))
            Assert.Equal(2.5D, CDec(rows(0)("FHPrice")))
        Finally
            For Each c In main.MdiChildren : c.Close() : Next
            main.Dispose()
        End Try
    End Sub
End Class
