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
                                      For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(AddressOf IsMessageBox).ToArray()
                                          Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                          shown = If(shown, If(fld Is Nothing, f.Text, CStr(fld.GetValue(f))))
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

    ' A toolbar click as the user makes it; the texts of the message boxes it raises (closed, or
    ' answered with answer).
    Function Click(ts As ToolStrip, name As String, Optional answer As DialogResult = DialogResult.None) As List(Of String)
        Dim item As ToolStripItem = ts.Items(name)
        Assert.NotNull(item)
        Dim raise = GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return Boxes(Sub() raise.Invoke(ts, {New ToolStripItemClickedEventArgs(item)}), answer)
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
                                      For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso (x.GetType().FullName.StartsWith("System.Windows.Forms.MessageBox") OrElse (x.Modal AndAlso Not known.Contains(x) AndAlso Not m_Awaited.Any(Function(t) t.IsInstanceOfType(x))))).ToArray()
                                          Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                          shown.Add(If(fld Is Nothing, f.Text, CStr(fld.GetValue(f))))
                                          If fld IsNot Nothing AndAlso answer <> DialogResult.None Then f.DialogResult = answer Else f.Close()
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

    ' A click on a toolbar item that opens a modal form of type T (a card, a grid editor): work runs
    ' in it while it is shown (its message boxes are closed and collected), then it is closed.
    Function ClickInto(Of T As Form)(ts As ToolStrip, name As String, work As Action(Of T)) As List(Of String)
        Dim shown As New List(Of String)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim busy As Boolean, failure As Exception = Nothing
        Dim tick As New Timer With {.Interval = 50}
        AddHandler tick.Tick, Sub()
                                  For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().FullName.StartsWith("System.Windows.Forms.MessageBox")).ToArray()
                                      Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                      shown.Add(If(fld Is Nothing, f.Text, CStr(fld.GetValue(f))))
                                      f.Close()
                                  Next
                                  If busy Then Exit Sub
                                  Dim card = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso Not known.Contains(x))
                                  If card Is Nothing Then
                                      ' Any other dialog is closed so that nothing waits.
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
                                  card.Close()
                              End Sub
        tick.Start()
        Try
            Dim raise = GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            raise.Invoke(ts, {New ToolStripItemClickedEventArgs(ts.Items(name))})
        Finally
            tick.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("in the card", failure)
        Assert.True(busy, "nothing opened")
        Return shown
    End Function
End Module
