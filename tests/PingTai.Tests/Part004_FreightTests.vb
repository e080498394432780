Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 004 freight (PelbeNor.ValmeVex.BaseEditTrans on templates 10037, 10007, 10179) as Admin reaches it
''' after a plain login: the business menu opens the list, its Add/Edit opens the card, and the class
''' named in FTransNameEdit is loaded by name and hooked to the card's events.
''' </summary>
<Collection("Database")>
Public Class Part004_FreightTests
    Inherits SignedInTests

    ''' <summary>
    ''' xUnit supplies the Database collection's shared DatabaseFixture through this parameter, so
    ''' these tests run in sequence with the other database collections.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
    End Sub

    ''' <summary>
    ''' The same ShouKuan button is tried twice. On an unsaved new note it only shows a message. On
    ''' saved note TY0001 it opens a second card, stacked over the first, that is already filled in
    ''' from the note.
    ''' </summary>
    <Fact>
    Public Sub ReceiptButton_OpensTheCashEntryFilledFromTheNote()
        ' WithMenu opens the list behind menu item 918011 and hands the list form to the callback.
        ' Every step below runs while that list is open.
        WithMenu(918011, Sub(list As BaseDGView)
                             ' A new note has to be saved before money is taken for it.
                             Dim boxes = ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Add"),
                                 Sub(card) Assert.Equal({"请先保存再收款"}, ModalDriver.Click(card.TS, "ShouKuan")))
                             ' Click has already captured the one expected message, so InModal
                             ' must record nothing else while the Add card was open.
                             Assert.Empty(boxes)
                             ' A saved note is needed because the unsaved card above refuses to
                             ' take money.
                             SelectRow(list, "FNo", "TY0001")
                             ' This is set inside the innermost callback and checked at the end.
                             ' If the cash card never opened, that callback would not run and the
                             ' test would still fail.
                             Dim entry As BaseText = Nothing
                             ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Edit"),
                                 Sub(card)
                                           ' The cash entry is its own modal, opened from the edit
                                           ' card while that card is still showing. That is why
                                           ' two InModal calls are nested here.
                                           ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(card.TS, "ShouKuan"),
                                               Sub(cash)
                                                   entry = cash
                                                   Assert.Equal(1067, cash.m_TempID)
                                                   Assert.True(cash.m_IsNewRecord)
                                                   Assert.Equal("王先生", cash.GetHeadText("FHCustName"))
                                                   ' Head text is a string, so Val turns it into a
                                                   ' number. The 120 is the note's total; the receipt
                                                   ' test below adds the same 120 as income.
                                                   Assert.Equal(120.0, Val(cash.GetHeadText("FHShouRu")))
                                                   Assert.Equal("TY0001", cash.GetHeadText("FHTuoYunDanHao"))
                                                   Assert.Equal("TY0001", cash.GetHeadText("FHSourNo"))
                                                   ' 918411 is the FID of the note. The receipt test
                                                   ' reads that row from bstuoyundan, so the cash entry
                                                   ' points back to its source note by id, number and
                                                   ' template.
                                                   Assert.Equal("918411", cash.GetHeadText("FHSourID"))
                                                   Assert.Equal("10037", cash.GetHeadText("FHSourTypeName_FHSourTypeID"))
                                               End Sub)
                                       End Sub)
                             ' This fails if the nested cash callback never ran.
                             Assert.NotNull(entry)
                         End Sub)
    End Sub

    <Fact>
    Public Sub Receipt_TakesTheUsersStationAndCarriesTheBalanceOn()
        ' From the menu: a new receipt gets the station of the signed-in user (bsuser.FHZDNoID).
        WithMenu(918012, Sub(list As BaseDGView)
                             ' Assert.Empty wraps the whole modal run: opening a new receipt from
                             ' the menu must raise no message box.
                             Assert.Empty(ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Add"),
                                 Sub(card)
                                     Assert.Equal("001", card.GetHeadText("FHZhanDianNo"))
                                     Assert.Equal("总站", card.GetHeadText("FHZhanDianNo_FHZhanDianName"))
                                     ' 918401 is the station id that the seeded receipt below uses
                                     ' as FHZhanDianNoID. That seeded row is the station's last
                                     ' balance.
                                     Assert.Equal("918401", card.GetHeadText("FHZhanDianNo_FHZhanDianNoID"))
                                 End Sub))
                         End Sub)
        ' Opened for a note (ParCol Data), the note's total is income on top of the station's last balance.
        BaseFunction.ExecNoReturn("insert into BsShouKuanDan(FID,FNo,FHZhanDianNoID,FHShouRu,FHYuE) values(918990,'SK0990',918401,500,500)")
        ' The seeded receipt 918990 is removed in Finally, so a failed assertion does not leave an
        ' extra balance for later tests.
        Try
            Dim note As DataRow = BaseFunction.GetDataTable("select * from bstuoyundan where FID=918411", "T").Rows(0)
            ' Worked case: FHYuE1 is the last balance, 500. With FType 0 the note's 120 is income,
            ' so FHYuE is 500 + 120 = 620. With FType 1 there is no income, so it stays 500.
            For Each fType As Integer In {0, 1}
                Dim t = fType
                ' The card is opened directly through ClsPub.ShowBaseText for template 10007, not
                ' from the menu. The note row is passed under the "Data" key and the mode under
                ' "FType".
                ModalDriver.InModal(Of BaseText)(Sub() Call New ClsPub().ShowBaseText(Nothing, True, "TextEdit10007", 10007, New Hashtable From {{"Data", note}, {"FType", t}}),
                    Sub(card)
                        Assert.Equal("王先生", card.GetHeadText("FHCustName"))
                        Assert.Equal("TY0001", card.GetHeadText("FHTuoYunDanHao"))
                        Assert.Equal(500.0, Val(card.GetHeadText("FHYuE1")))
                        Assert.Equal(If(t = 0, 620.0, 500.0), Val(card.GetHeadText("FHYuE")))
                        Assert.Equal(If(t = 0, 120.0, 0.0), Val(card.GetHeadText("FHShouRu")))
                    End Sub)
            Next
        Finally
            BaseFunction.ExecNoReturn("delete from BsShouKuanDan where FID=918990")
        End Try
    End Sub

    <Fact>
    Public Sub PaymentMethod_CollectOnDeliveryClearsAndLocksTheAmountReceived()
        WithMenu(918011, Sub(list As BaseDGView)
                             ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Add"),
                                 Sub(card)
                                     ' GB.GetHeadControl finds a head control by field name. The
                                     ' casts expose the combo's items and the text box's ReadOnly
                                     ' flag.
                                     Dim method = CType(card.GB.GetHeadControl("FHFKFS"), ComboBox)
                                     Dim received = CType(card.GB.GetHeadControl("FHYiShouKuan"), TextBox)
                                     received.Text = "50"
                                     method.SelectedIndex = method.Items.IndexOf("到付")
                                     Assert.True(received.ReadOnly)
                                     Assert.Equal(0.0, Val(received.Text))
                                     ' Only the unlock is checked on switching back; the amount is
                                     ' not expected to return to 50.
                                     method.SelectedIndex = method.Items.IndexOf("现金")
                                     Assert.False(received.ReadOnly)
                                 End Sub)
                         End Sub)
    End Sub

    <Fact>
    Public Sub FreightCalculation_QuantityTimesPricePlusInsurance()
        WithMenu(918013, Sub(list As BaseDGView)
                             ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Add"),
                                 Sub(card)
                                     ' The combo shows the method's name, while FHJJFS holds its
                                     ' code; choosing "按计费数量" sets that code to "01".
                                     Dim method = CType(card.GB.GetHeadControl("FHJJFS_FName"), ComboBox)
                                     method.SelectedIndex = method.Items.IndexOf("按计费数量")
                                     Assert.Equal("01", card.GetHeadText("FHJJFS"))
                                     card.GB.GetHeadControl("FHJFSL").Text = "3"
                                     card.GB.GetHeadControl("FHSTSL").Text = "4"
                                     card.GB.GetHeadControl("FHPrice").Text = "12.5"
                                     ' Worked case: under this method the billed quantity FHJFSL
                                     ' is used, so 3 × 12.5 = 37.5. The actual quantity of 4 is
                                     ' ignored.
                                     Assert.Equal(37.5, Val(card.GetHeadText("FHYF")))
                                     card.GB.GetHeadControl("FHBF").Text = "2"
                                     ' The total is freight plus insurance: 37.5 + 2 = 39.5.
                                     Assert.Equal(39.5, Val(card.GetHeadText("FHSSFY")))
                                     ' Priced by the actual quantity: 4 x 12.5.
                                     method.SelectedIndex = method.Items.IndexOf("按实体数量")
                                     ' Only the method changed, yet the freight is recalculated
                                     ' from the values already typed: 4 × 12.5 = 50, and 50 + 2 =
                                     ' 52.
                                     Assert.Equal(50.0, Val(card.GetHeadText("FHYF")))
                                     Assert.Equal(52.0, Val(card.GetHeadText("FHSSFY")))
                                     ' "Other" clears the freight; a typed one is kept.
                                     method.SelectedIndex = method.Items.IndexOf("其他")
                                     Assert.Equal(0.0, Val(card.GetHeadText("FHYF")))
                                     card.GB.GetHeadControl("FHYF").Text = "30"
                                     card.GB.GetHeadControl("FHPrice").Text = "10"
                                     ' Under "其他" a typed freight of 30 survives a price change to
                                     ' 10. Under the other two methods it would have become 3 × 10
                                     ' or 4 × 10.
                                     Assert.Equal(30.0, Val(card.GetHeadText("FHYF")))
                                     Assert.Equal(32.0, Val(card.GetHeadText("FHSSFY")))
                                 End Sub)
                         End Sub)
    End Sub

    <Fact>
    Public Sub PaidNote_OpensLockedAndCannotBeSaved()
        WithMenu(918011, Sub(list As BaseDGView)
                             SelectRow(list, "FNo", "TY0002")
                             Dim boxes = ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Edit"),
                                 Sub(card)
                                     ' TY0002 is the paid sample note. m_LockBill is set as the
                                     ' card opens, and Save then shows only the refusal.
                                     Assert.True(card.m_LockBill)
                                     Assert.Equal({"不能进行操作"}, ModalDriver.Click(card.TS, "Save"))
                                 End Sub)
                             Assert.Empty(boxes)
                             ' The unpaid note stays open for changes.
                             SelectRow(list, "FNo", "TY0001")
                             ' The same Edit path on unpaid TY0001 leaves the lock off.
                             ModalDriver.InModal(Of BaseText)(ModalDriver.Clicking(list.DgView.TS, "Edit"), Sub(card) Assert.False(card.m_LockBill))
                         End Sub)
    End Sub
End Class
