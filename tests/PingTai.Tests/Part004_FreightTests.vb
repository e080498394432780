Imports Pelbenor.PingTai.SyroDor
Imports WinAppMain

''' <summary>
''' 004 freight (PelbeNor.ValmeVex.BaseEditTrans on templates 10037, 10007, 10179) as Admin reaches it
''' after a plain login: the business menu opens the list, its Add/Edit opens the card, and the class
''' named in FTransNameEdit is loaded by name and hooked to the card's events.
''' </summary>
<Collection("Database")>
Public Class Part004_FreightTests
    Implements IDisposable
    Private ReadOnly m_Saved As Object()

    Public Sub New(db As DatabaseFixture)
        m_Saved = BizDriver.SignIn()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        BizDriver.SignOut(m_Saved)
    End Sub

    <Fact>
    Public Sub ReceiptButton_OpensTheCashEntryFilledFromTheNote()
        BizDriver.WithMenu(918011, Sub(list As BaseDGView)
                                       ' A new note has to be saved before money is taken for it.
                                       Dim boxes = BizDriver.InModal(Of BaseText)(BizDriver.Clicking(list.DgView.TS, "Add"),
                                           Sub(card) Assert.Equal({"请先保存再收款"}, ModalDriver.Click(card.TS, "ShouKuan")))
                                       Assert.Empty(boxes)
                                       BizDriver.SelectRow(list, "FNo", "TY0001")
                                       Dim entry As BaseText = Nothing
                                       BizDriver.InModal(Of BaseText)(BizDriver.Clicking(list.DgView.TS, "Edit"),
                                           Sub(card)
                                                     BizDriver.InModal(Of BaseText)(BizDriver.Clicking(card.TS, "ShouKuan"),
                                                         Sub(cash)
                                                             entry = cash
                                                             Assert.Equal(1067, cash.m_TempID)
                                                             Assert.True(cash.m_IsNewRecord)
                                                             Assert.Equal("王先生", cash.GetHeadText("FHCustName"))
                                                             Assert.Equal(120.0, Val(cash.GetHeadText("FHShouRu")))
                                                             Assert.Equal("TY0001", cash.GetHeadText("FHTuoYunDanHao"))
                                                             Assert.Equal("TY0001", cash.GetHeadText("FHSourNo"))
                                                             Assert.Equal("918411", cash.GetHeadText("FHSourID"))
                                                             Assert.Equal("10037", cash.GetHeadText("FHSourTypeName_FHSourTypeID"))
                                                         End Sub)
                                                 End Sub)
                                       Assert.NotNull(entry)
                                   End Sub)
    End Sub

    <Fact>
    Public Sub Receipt_TakesTheUsersStationAndCarriesTheBalanceOn()
        ' From the menu: a new receipt gets the station of the signed-in user (bsuser.FHZDNoID).
        BizDriver.WithMenu(918012, Sub(list As BaseDGView)
                                       Assert.Empty(BizDriver.InModal(Of BaseText)(BizDriver.Clicking(list.DgView.TS, "Add"),
                                           Sub(card)
                                               Assert.Equal("001", card.GetHeadText("FHZhanDianNo"))
                                               Assert.Equal("总站", card.GetHeadText("FHZhanDianNo_FHZhanDianName"))
                                               Assert.Equal("918401", card.GetHeadText("FHZhanDianNo_FHZhanDianNoID"))
                                           End Sub))
                                   End Sub)
        ' Opened for a note (ParCol Data), the note's total is income on top of the station's last balance.
        BaseFunction.ExecNoReturn("insert into BsShouKuanDan(FID,FNo,FHZhanDianNoID,FHShouRu,FHYuE) values(918990,'SK0990',918401,500,500)")
        Try
            Dim note As DataRow = BaseFunction.GetDataTable("select * from bstuoyundan where FID=918411", "T").Rows(0)
            For Each fType As Integer In {0, 1}
                Dim t = fType
                BizDriver.InModal(Of BaseText)(Sub() Call New ClsPub().ShowBaseText(Nothing, True, "TextEdit10007", 10007, New Hashtable From {{"Data", note}, {"FType", t}}),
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
        BizDriver.WithMenu(918011, Sub(list As BaseDGView)
                                       BizDriver.InModal(Of BaseText)(BizDriver.Clicking(list.DgView.TS, "Add"),
                                           Sub(card)
                                               Dim method = CType(card.GB.GetHeadControl("FHFKFS"), ComboBox)
                                               Dim received = CType(card.GB.GetHeadControl("FHYiShouKuan"), TextBox)
                                               received.Text = "50"
                                               method.SelectedIndex = method.Items.IndexOf("到付")
                                               Assert.True(received.ReadOnly)
                                               Assert.Equal(0.0, Val(received.Text))
                                               method.SelectedIndex = method.Items.IndexOf("现金")
                                               Assert.False(received.ReadOnly)
                                           End Sub)
                                   End Sub)
    End Sub

    <Fact>
    Public Sub FreightCalculation_QuantityTimesPricePlusInsurance()
        BizDriver.WithMenu(918013, Sub(list As BaseDGView)
                                       BizDriver.InModal(Of BaseText)(BizDriver.Clicking(list.DgView.TS, "Add"),
                                           Sub(card)
                                               Dim method = CType(card.GB.GetHeadControl("FHJJFS_FName"), ComboBox)
                                               method.SelectedIndex = method.Items.IndexOf("按计费数量")
                                               Assert.Equal("01", card.GetHeadText("FHJJFS"))
                                               card.GB.GetHeadControl("FHJFSL").Text = "3"
                                               card.GB.GetHeadControl("FHSTSL").Text = "4"
                                               card.GB.GetHeadControl("FHPrice").Text = "12.5"
                                               Assert.Equal(37.5, Val(card.GetHeadText("FHYF")))
                                               card.GB.GetHeadControl("FHBF").Text = "2"
                                               Assert.Equal(39.5, Val(card.GetHeadText("FHSSFY")))
                                               ' Priced by the actual quantity: 4 x 12.5.
                                               method.SelectedIndex = method.Items.IndexOf("按实体数量")
                                               Assert.Equal(50.0, Val(card.GetHeadText("FHYF")))
                                               Assert.Equal(52.0, Val(card.GetHeadText("FHSSFY")))
                                               ' "Other" clears the freight; a typed one is kept.
                                               method.SelectedIndex = method.Items.IndexOf("其他")
                                               Assert.Equal(0.0, Val(card.GetHeadText("FHYF")))
                                               card.GB.GetHeadControl("FHYF").Text = "30"
                                               card.GB.GetHeadControl("FHPrice").Text = "10"
                                               Assert.Equal(30.0, Val(card.GetHeadText("FHYF")))
                                               Assert.Equal(32.0, Val(card.GetHeadText("FHSSFY")))
                                           End Sub)
                                   End Sub)
    End Sub

    <Fact>
    Public Sub PaidNote_OpensLockedAndCannotBeSaved()
        BizDriver.WithMenu(918011, Sub(list As BaseDGView)
                                       BizDriver.SelectRow(list, "FNo", "TY0002")
                                       Dim boxes = BizDriver.InModal(Of BaseText)(BizDriver.Clicking(list.DgView.TS, "Edit"),
                                           Sub(card)
                                               Assert.True(card.m_LockBill)
                                               Assert.Equal({"不能进行操作"}, ModalDriver.Click(card.TS, "Save"))
                                           End Sub)
                                       Assert.Empty(boxes)
                                       ' The unpaid note stays open for changes.
                                       BizDriver.SelectRow(list, "FNo", "TY0001")
                                       BizDriver.InModal(Of BaseText)(BizDriver.Clicking(list.DgView.TS, "Edit"), Sub(card) Assert.False(card.m_LockBill))
                                   End Sub)
    End Sub
End Class

''' <summary>
''' The business forms as Admin reaches them after a plain login: the main window's menu (root: the
''' business group 100), the list it opens, the modal cards and dialogs the list and modules open.
''' </summary>
Friend Module BizDriver
    ' Signed in as Admin (user 1) with a session row and the toolbar sets, as the login and frmMain leave it.
    Function SignIn() As Object()
        Dim saved As Object() = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_UserFID, PelbeNorEnum.g_ZhanDianID, PelbeNorEnum.g_AppPath, PelbeNorEnum.g_LoginType, PelbeNorEnum.g_UserName}
        PelbeNorEnum.g_SystemTime = Now
        PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        BaseFunction.ExecNoReturn("insert into bsdenglu(FHUserName) values('Admin')")
        PelbeNorEnum.g_ZhanDianID = CInt(BaseFunction.ExecReturnName("select max(FID) a from bsdenglu", "a"))
        PelbeNorEnum.g_UserID = "Admin"
        PelbeNorEnum.g_UserFID = 1
        PelbeNorEnum.g_UserName = "Admin"
        PelbeNorEnum.g_LoginType = ""
        PelbeNorEnum.g_SelectedItemTableNameDs = BaseFunction.GetDataSet("select FID, FHeadTable from bstransaction where ftype=-1 order by fid")
        For Each t As Integer In {110, 111, 112, 113, 114}
            GetType(PelbeNorEnum).GetField("g_ButtonDs_" & t).SetValue(Nothing, BaseFunction.GetDataSet("select * from bsbutton where fhtype=-" & t & " order by FHIndex,fid"))
        Next
        Return saved
    End Function

    Sub SignOut(saved As Object())
        PelbeNorEnum.g_UserID = saved(0) : PelbeNorEnum.g_UserFID = saved(1) : PelbeNorEnum.g_ZhanDianID = saved(2) : PelbeNorEnum.g_AppPath = saved(3) : PelbeNorEnum.g_LoginType = saved(4) : PelbeNorEnum.g_UserName = saved(5)
    End Sub

    Private Function FindItem(items As Menu.MenuItemCollection, name As String) As MenuItem
        For Each m As MenuItem In items
            If m.Name = name Then Return m
            Dim found = FindItem(m.MenuItems, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ' The main window of a plain login; the menu item of tgroup menuFID clicked; work runs on the
    ' window it opened (T), or on the main window when the item opens a dialog of its own.
    Sub WithMenu(Of T As Form)(menuFID As Integer, work As Action(Of T))
        Dim main As New frmMain With {.m_strCmd = "", .M_LoginText = ""}
        Try
            ModalDriver.Watch(Sub() main.AddManu())
            ' Shown, so that the lists opened in it load (the list control's Load hooks the module in).
            ModalDriver.Watch(Sub() main.Show())
            Dim item = FindItem(main.Menu.MenuItems, menuFID.ToString)
            Assert.NotNull(item)
            If GetType(T) Is GetType(frmMain) Then
                work(CType(CObj(main), T))
                Exit Sub
            End If
            ModalDriver.Watch(Sub() item.PerformClick())
            Dim child As T = main.MdiChildren.OfType(Of T)().Last()
            work(child)
        Finally
            For Each c In main.MdiChildren : c.Close() : Next
            main.Dispose()
        End Try
    End Sub

    Function ClickMenu(main As frmMain, menuFID As Integer) As Action
        Return Sub() FindItem(main.Menu.MenuItems, menuFID.ToString).PerformClick()
    End Function

    ' A toolbar click as the user makes it (the ToolStrip raises ItemClicked).
    Function Clicking(ts As ToolStrip, name As String) As Action
        Return Sub()
                   Dim raise = GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                   Assert.NotNull(ts.Items(name))
                   raise.Invoke(ts, {New ToolStripItemClickedEventArgs(ts.Items(name))})
               End Sub
    End Function

    ' Runs open(), which shows a modal T; work runs on it while it is shown, then it is closed. The
    ' texts of the message boxes raised outside work (closed) are returned; the test fails when no T
    ' was shown or work failed.
    Function InModal(Of T As Form)(open As Action, work As Action(Of T)) As List(Of String)
        Dim shown As New List(Of String)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim busy As Boolean, done As Boolean, failure As Exception = Nothing
        Dim giveUp As Date = Now.AddSeconds(30)
        Dim tick As New Timer With {.Interval = 50}
        AddHandler tick.Tick, Sub()
                                  If busy Then Exit Sub
                                  If Now > giveUp Then
                                      ' Whatever else came up instead is closed, so that the test fails rather than waits.
                                      For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not known.Contains(x)).ToArray()
                                          shown.Add(f.Text) : f.Close()
                                      Next
                                      Exit Sub
                                  End If
                                  For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().FullName.StartsWith("System.Windows.Forms.MessageBox")).ToArray()
                                      Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                      shown.Add(If(fld Is Nothing, f.Text, CStr(fld.GetValue(f))))
                                      f.Close()
                                  Next
                                  Dim target = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso x.Modal AndAlso Not known.Contains(x))
                                  If target Is Nothing OrElse done Then Exit Sub
                                  busy = True
                                  Try
                                      work(target)
                                  Catch ex As Exception
                                      failure = ex
                                  End Try
                                  done = True
                                  target.Close()
                                  busy = False
                              End Sub
        tick.Start()
        Try
            open()
        Finally
            tick.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("in the " & GetType(T).Name, failure)
        Assert.True(done, "no " & GetType(T).Name & " was shown")
        Return shown
    End Function

    ' Runs work, answering each message box it raises with answer; their texts.
    Function Answering(answer As MsgBoxResult, work As Action) As List(Of String)
        Dim shown As New List(Of String)
        Dim tick As New Timer With {.Interval = 50}
        AddHandler tick.Tick, Sub()
                                  For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().FullName.StartsWith("System.Windows.Forms.MessageBox")).ToArray()
                                      Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                      shown.Add(If(fld Is Nothing, f.Text, CStr(fld.GetValue(f))))
                                      f.DialogResult = CType(answer, DialogResult)
                                  Next
                              End Sub
        tick.Start()
        Try
            work()
        Finally
            tick.Dispose()
        End Try
        Return shown
    End Function

    ' The list's rows (refreshed), and the current row set to the one whose column has value.
    Function Rows(list As BaseDGView) As List(Of DataRow)
        Assert.Empty(ModalDriver.Click(list.DgView.TS, "Reflesh"))
        Return list.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().ToList()
    End Function

    Sub SelectRow(list As BaseDGView, column As String, value As String)
        Dim i = Rows(list).FindIndex(Function(r) r(column).ToString = value)
        Assert.True(i >= 0, value & " is not in the list")
        Dim dg = list.DgView.DG
        dg.CurrentCell = dg.Rows(i).Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
        dg.ClearSelection()
        dg.Rows(i).Selected = True
    End Sub
End Module
