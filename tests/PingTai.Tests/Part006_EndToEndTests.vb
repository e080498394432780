Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 006's acceptance end to end over the SQL Server stand-in: a base-data (card) form with two fields
''' defined in the form-definition editor (-103), put on a menu in the menu manager's editor (-100),
''' opened from the main window's menu, a record entered and saved, then seen again when the menu
''' item opens the form anew.
''' </summary>
<Collection("Database")>
Public Class Part006_EndToEndTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        MyBase.New("Admin", "PingTai")
    End Sub

    <Fact>
    Public Sub CardForm_DefinedPutOnMenuOpenedFromIt_SavesARecordSeenWhenOpenedAgain()
        ' -103: a new card form, saved; its two fields.
        Dim id As Integer = Part006_DesignerTests.DefineForm("卡片", "货品", "PT6Goods")
        Part006_DesignerTests.AddNumberField(id, 0, "数量", "FHQty")
        Part006_DesignerTests.AddNumberField(id, 0, "单价", "FHPrice")
        ' -100: a menu node linked to the form.
        Assert.Equal({"保存成功"}, Part006_DesignerTests.PutOnMenu(id, 9631, "货品"))
        ' The main window as the program builds it; the menu item opens the form's list.
        Dim main = MainWindow(False, "PingTai")
        Try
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
            CloseMainWindow(main)
        End Try
    End Sub
End Class
