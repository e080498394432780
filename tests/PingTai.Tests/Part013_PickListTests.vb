Imports System.Reflection
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.SelectItem

''' <summary>
''' 013 pick lists over rows the caller already has (no database), opened through ClsSelectItem as
''' their callers open them: 031's frmSelectItem for one row and for several rows, 013's
''' frmGroupSelectItem for the tree and list pick. Picks by template id, group picks and the
''' pinyin pick read the database and wait for the SQL Server stand-in.
''' </summary>
Public Class Part013_PickListTests

    ' The "选择" button of frmSelectItem's tool bar, pressed as a click would.
    Friend Shared Sub PressSelect(f As frmSelectItem)
        Dim tb = CType(f.Controls.Find("TB", True)(0), ToolBar)
        Dim btn = tb.Buttons.Cast(Of ToolBarButton)().First(Function(b) b.Text = "选择")
        GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tb, New Object() {New ToolBarButtonClickEventArgs(btn)})
    End Sub

    Private Shared Function Items() As DataSet
        Dim dt As New DataTable("DefaultTable")
        dt.Columns.Add("FNo") : dt.Columns.Add("FName") : dt.Columns.Add("FHSelected", GetType(Integer))
        dt.Rows.Add("A01", "现金", 1)
        dt.Rows.Add("A02", "银行", 0)
        dt.Rows.Add("A03", "票据", 0)
        Dim ds As New DataSet
        ds.Tables.Add(dt)
        Return ds
    End Function

    Private Shared Function HeadCol() As Collection
        Dim col As New Collection
        col.Add(BaseFunction.PackageHeadText("FNo", "编号", True))
        col.Add(BaseFunction.PackageHeadText("FName", "名称", True))
        Return col
    End Function

    <Fact>
    Public Sub SelectItem_returns_the_row_picked_in_the_list()
        Dim ds = Items()
        Dim selected As Integer
        Dim row = ModalDriver.RunModal(Of frmSelectItem, DataRow)(
            Sub(f)
                Dim dg = CType(f.Controls.Find("DG", True)(0), DataGrid)
                Assert.Equal(3, CType(dg.DataSource, DataTable).Rows.Count)
                dg.CurrentCell = New DataGridCell(1, 0)
                PressSelect(f)
            End Sub,
            Function() ClsSelectItem.SelectItem(HeadCol(), ds, "", selected))
        Assert.Equal(1, selected)
        Assert.Same(ds.Tables(0).Rows(1), row)
    End Sub

    <Fact>
    Public Sub SelectItemMutiSelect_keeps_preselected_rows_and_marks_the_picked_ones()
        ' As 042's quick-filter field pick: FHSelected = 1 rows start selected, and the caller
        ' keeps the returned rows whose FHSelected is 1.
        Dim ds = Items()
        Dim selected As Integer
        Dim rows = ModalDriver.RunModal(Of frmSelectItem, Collection)(
            Sub(f)
                Dim dg = CType(f.Controls.Find("DG", True)(0), DataGrid)
                Assert.True(dg.IsSelected(0))
                dg.Select(2)
                PressSelect(f)
            End Sub,
            Function() ClsSelectItem.SelectItemMutiSelect(HeadCol(), ds, "", selected))
        Assert.Equal(1, selected)
        Assert.Equal({"A01", "A03"}, rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FNo"))).ToArray())
        Assert.Equal({1, 0, 1}, ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("FHSelected"))).ToArray())
    End Sub

    <Fact>
    Public Sub SelItemTreeViewList_returns_the_row_picked_beside_the_tree()
        PelbeNorEnum.g_UseSelectedBsItem = 0   ' the UseSelectedBsItem system item, as already read (off)
        Dim ds = Items()
        Dim selected As Integer
        Dim row = ModalDriver.RunModal(Of frmGroupSelectItem, DataRow)(
            Sub(f)
                Dim tv = CType(f.Controls.Find("TV", True)(0), TreeView)
                Dim dg = CType(f.Controls.Find("DG", True)(0), DataGridView)
                Assert.Equal("全部", tv.Nodes(0).Text)
                Assert.Equal("银行", dg.Rows(1).Cells("FName").Value)
                dg.CurrentCell = dg.Rows(2).Cells("FNo")
                CType(f.Controls.Find("TS", True)(0), ToolStrip).Items("TsSelect").PerformClick()
            End Sub,
            Function()
                Dim ht As New Hashtable From {{"Ds", ds}, {"HeadCol", HeadCol()}, {"RootTreeText", "全部"}}
                Return ClsSelectItem.SelItemTreeViewList(ht, selected)
            End Function)
        Assert.Equal(1, selected)
        Assert.Same(ds.Tables(0).Rows(2), row)
    End Sub
End Class

''' <summary>
''' Drives the program's modal dialogs in tests. A message box is the program's error path
''' (ShowMsgBox in every Catch): it is closed and the test fails with its text instead of hanging.
''' </summary>
Friend Module ModalDriver
    Private Function IsMessageBox(f As Form) As Boolean
        Return f.Visible AndAlso f.GetType().FullName.StartsWith("System.Windows.Forms.MessageBox")
    End Function

    ' The message boxes shown now.
    Function MessageBoxes() As Form()
        Return Application.OpenForms.Cast(Of Form)().Where(AddressOf IsMessageBox).ToArray()
    End Function

    ' The text of a message box (the title of another dialog).
    Function BoxText(f As Form) As String
        Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(fld Is Nothing, f.Text, CStr(fld.GetValue(f)))
    End Function

    ' How many Boxes calls are running: only the innermost collects (a click made inside a dialog
    ' that another click or Watch opened).
    Private m_Collecting As Integer
    ' The dialog types RunModal waits for: Boxes leaves them open.
    Private ReadOnly m_Awaited As New List(Of Type)

    ' Runs action while closing any message box it raises; throws with the box's text.
    Sub Watch(action As Action)
        Dim shown As String = Nothing
        Dim watchdog As New Timer With {.Interval = 100}
        AddHandler watchdog.Tick, Sub()
                                      If m_Collecting > 0 Then Exit Sub
                                      For Each f As Form In MessageBoxes()
                                          shown = If(shown, BoxText(f))
                                          f.Close()
                                      Next
                                  End Sub
        watchdog.Start()
        Try
            action()
        Finally
            watchdog.Dispose()
        End Try
        If shown IsNot Nothing Then Throw New Exception("message box: " & shown)
    End Sub

    ' Runs work on the first shown form of type T while open() is in its modal loop, then closes
    ' what it left open.
    Function RunModal(Of T As Form, R)(work As Action(Of T), open As Func(Of R)) As R
        Dim result As R
        RunModal(GetType(T), Sub(f) work(CType(f, T)), Sub() result = open())
        Return result
    End Function

    ' The same for a dialog whose class can't be named (Mono's own file dialog form).
    Sub RunModal(dialogType As Type, work As Action(Of Form), open As Action)
        Dim failure As Exception = Nothing, seen As Boolean
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim tick As New Timer With {.Interval = 50}
        AddHandler tick.Tick, Sub()
                                  Dim target = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso dialogType.IsInstanceOfType(x))
                                  If target Is Nothing Then Exit Sub
                                  tick.Stop()
                                  seen = True
                                  Try
                                      work(target)
                                  Catch ex As Exception
                                      failure = ex
                                  End Try
                                  For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not known.Contains(x)).ToArray()
                                      f.Close()
                                  Next
                              End Sub
        tick.Start()
        m_Awaited.Add(dialogType)
        Try
            Watch(open)
        Finally
            m_Awaited.Remove(dialogType)
            tick.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("in the dialog", failure)
        If Not seen Then Throw New Exception("no " & dialogType.Name & " was shown")
    End Sub

    ' The same for a dialog that open (an action) shows.
    Sub RunModal(Of T As Form)(work As Action(Of T), open As Action)
        RunModal(GetType(T), Sub(f) work(CType(f, T)), open)
    End Sub

    ' The file named in the open or save file dialog (Mono's own dialog form) that open shows.
    Sub PickFile(path As String, open As Action)
        Const Flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        RunModal(GetType(CommonDialog).GetNestedType("DialogForm", Flags),
            Sub(dlg)
                Dim fd = dlg.GetType().GetField("owner", Flags).GetValue(dlg)
                CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(fd), ComboBox).Text = path
                CType(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(fd), Button).PerformClick()
            End Sub, open)
    End Sub

    ' A click on a toolbar (or menu strip) item as the user makes it: the strip raises ItemClicked.
    Sub Press(ts As ToolStrip, item As ToolStripItem)
        GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ts, {New ToolStripItemClickedEventArgs(item)})
    End Sub

    Sub Press(ts As ToolStrip, name As String)
        Assert.NotNull(ts.Items(name))
        Press(ts, ts.Items(name))
    End Sub

    ' That click, to be made by a driver that waits for the dialog it opens.
    Function Clicking(ts As ToolStrip, name As String) As Action
        Return Sub() Press(ts, name)
    End Function

    ' The user leaves a field (after typing into it): its Leave handlers run.
    Sub Leave(c As Control)
        Watch(Sub() GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty}))
    End Sub

    Sub Leave(f As Control, name As String)
        Leave(f.Controls.Find(name, True)(0))
    End Sub

    ' A mouse event raised on a control as WinForms would (OnMouseDown/OnMouseMove/OnMouseUp/OnMouseClick).
    Sub Mouse(ctl As Control, name As String, x As Integer, y As Integer)
        GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ' A toolbar click as the user makes it; the texts of the message boxes it raises (closed, or
    ' answered with answer).
    Function Click(ts As ToolStrip, name As String, Optional answer As DialogResult = DialogResult.None) As List(Of String)
        Return Boxes(Clicking(ts, name), answer)
    End Function

    ' Runs work; the texts of the message boxes (or titles of other modal dialogs) it raises, each
    ' closed so that nothing waits for a click (a message box is answered with answer when one is given).
    Function Boxes(work As Action, Optional answer As DialogResult = DialogResult.None) As List(Of String)
        Dim shown As New List(Of String)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim watchdog As New Timer With {.Interval = 50}
        Dim level As Integer = m_Collecting + 1
        AddHandler watchdog.Tick, Sub()
                                      If m_Collecting <> level Then Exit Sub
                                      For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) IsMessageBox(x) OrElse (x.Visible AndAlso x.Modal AndAlso Not known.Contains(x) AndAlso Not m_Awaited.Any(Function(t) t.IsInstanceOfType(x)))).ToArray()
                                          shown.Add(BoxText(f))
                                          If IsMessageBox(f) AndAlso answer <> DialogResult.None Then f.DialogResult = answer Else f.Close()
                                      Next
                                  End Sub
        watchdog.Start()
        m_Collecting += 1
        Try
            work()
        Finally
            m_Collecting -= 1
            watchdog.Dispose()
        End Try
        Return shown
    End Function

    ' Runs open, which shows a form of type T (a card, a grid editor, a dialog): work runs in it while
    ' it is shown, then it is closed. The texts of the message boxes raised meanwhile outside work
    ' (closed) and the titles of other dialogs (closed so that nothing waits) are returned; the test
    ' fails when no T was shown or work failed.
    Function InModal(Of T As Form)(open As Action, work As Action(Of T)) As List(Of String)
        Dim shown As New List(Of String)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim busy As Boolean, failure As Exception = Nothing
        Dim tick As New Timer With {.Interval = 50}
        AddHandler tick.Tick, Sub()
                                  For Each f As Form In MessageBoxes()
                                      shown.Add(BoxText(f))
                                      f.Close()
                                  Next
                                  If busy Then Exit Sub
                                  Dim card = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso Not known.Contains(x))
                                  If card Is Nothing Then
                                      For Each other As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not known.Contains(x)).ToArray()
                                          shown.Add(other.Text) : other.Close()
                                      Next
                                      Exit Sub
                                  End If
                                  busy = True
                                  Try
                                      work(card)
                                  Catch ex As Exception
                                      failure = ex
                                  End Try
                                  If Not card.IsDisposed AndAlso card.Visible Then card.Close()
                              End Sub
        tick.Start()
        ' As in RunModal: a click that open makes through Boxes leaves the awaited form to this tick.
        m_Awaited.Add(GetType(T))
        Try
            open()
        Finally
            m_Awaited.Remove(GetType(T))
            tick.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("in the " & GetType(T).Name, failure)
        Assert.True(busy, "no " & GetType(T).Name & " was shown")
        Return shown
    End Function

    ' A click on a toolbar item that opens a form of type T, driven as InModal drives it.
    Function ClickInto(Of T As Form)(ts As ToolStrip, name As String, work As Action(Of T)) As List(Of String)
        Return InModal(Of T)(Clicking(ts, name), work)
    End Function
End Module
