Imports Pelbenor.PingTai.SyroDor
Imports WinAppMain

''' <summary>
''' The program as the tests reach it: Admin signed in the way the login and frmMain's start leave
''' the session, the main window of a login with its menus, and the forms of the templates opened
''' as ClsPub opens them from the menus and lists.
''' </summary>
Friend Module ProgramSession
    ' Admin (user 1) signed in: a session row as the login opens it (rights are checked against
    ' bsdenglu), the session clock, the program folder (the module classes and 040's functions named by
    ' the template rows are loaded from it), and the toolbar sets and lookup tables frmMain loads at
    ' start. Gives the undo that puts back the globals it replaced.
    Function SignIn(Optional userName As String = "Admin", Optional loginType As String = "") As Action
        Dim saved As Object() = {PelbeNorEnum.g_UserID, PelbeNorEnum.g_UserFID, PelbeNorEnum.g_UserName, PelbeNorEnum.g_ZhanDianID,
                                 PelbeNorEnum.g_AppPath, PelbeNorEnum.g_LoginType, PelbeNorEnum.g_FHEmpNoID}
        PelbeNorEnum.g_SystemTime = Now
        PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
        PelbeNorEnum.g_AppPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        PelbeNorEnum.g_ZhanDianID = CInt(BaseFunction.ExecReturnName("insert into bsdenglu(FHUserID,FHUserName) values(1,'Admin') select cast(scope_identity() as int) FID", "FID"))
        PelbeNorEnum.g_UserID = "Admin" : PelbeNorEnum.g_UserFID = 1 : PelbeNorEnum.g_UserName = userName
        PelbeNorEnum.g_LoginType = loginType
        PelbeNorEnum.g_SelectedItemTableNameDs = BaseFunction.GetDataSet("select FID, FHeadTable from bstransaction where ftype=-1 order by fid")
        For Each t As Integer In {110, 111, 112, 113, 114}
            GetType(PelbeNorEnum).GetField("g_ButtonDs_" & t).SetValue(Nothing, BaseFunction.GetDataSet("select * from bsbutton where fhtype=-" & t & " order by FHIndex,fid"))
        Next
        Return Sub()
                   PelbeNorEnum.g_UserID = saved(0) : PelbeNorEnum.g_UserFID = saved(1) : PelbeNorEnum.g_UserName = saved(2) : PelbeNorEnum.g_ZhanDianID = saved(3)
                   PelbeNorEnum.g_AppPath = saved(4) : PelbeNorEnum.g_LoginType = saved(5) : PelbeNorEnum.g_FHEmpNoID = saved(6)
               End Sub
    End Function

    ' The relation and logic names of the filter grid as frmMain loads them at start (by default the
    ' relations -1000105 and the logic -1000117), each table named by its list; the ones replaced.
    Function LoadFilterNames(ParamArray lists As Integer()) As DataSet
        If lists.Length = 0 Then lists = {-1000105, -1000117}
        Dim saved = PelbeNorEnum.g_FilterDS_LuoJi
        PelbeNorEnum.g_FilterDS_LuoJi = BaseFunction.GetDataSet(String.Join(vbCrLf, lists.Select(Function(p) "select * from bssubmessage where fParentid=" & p & " order by fno")))
        For i As Integer = 0 To lists.Length - 1
            PelbeNorEnum.g_FilterDS_LuoJi.Tables(i).TableName = lists(i).ToString
        Next
        Return saved
    End Function

    ' The main window as Sub Main starts it after a login with this command line ("" a plain login,
    ' "PingTai" the platform's): its menu built by AddManu, then shown (its Load) when shown is set.
    Function MainWindow(shown As Boolean, Optional cmd As String = "") As frmMain
        Dim main As New frmMain With {.m_strCmd = cmd, .M_LoginText = ""}
        Try
            ModalDriver.Watch(Sub() main.AddManu())
            ' Shown, the lists opened in it load (the list control's Load hooks the module in).
            If shown Then ModalDriver.Watch(Sub() main.Show())
        Catch
            main.Dispose()
            Throw
        End Try
        Return main
    End Function

    Sub CloseMainWindow(main As frmMain)
        For Each c In main.MdiChildren : c.Close() : Next
        main.Dispose()
    End Sub

    ' The menu item of that name (a tgroup FID, or Exits) anywhere in the menu.
    Function FindItem(items As Menu.MenuItemCollection, name As String) As MenuItem
        For Each m As MenuItem In items
            If m.Name = name Then Return m
            Dim found = FindItem(m.MenuItems, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ' The menu item clicked in the main window; the form it opened.
    Function OpenFromMenu(main As frmMain, name As String) As Form
        Dim item = FindItem(main.Menu.MenuItems, name)
        Assert.NotNull(item)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        ModalDriver.Watch(Sub() item.PerformClick())
        Dim opened = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not known.Contains(f))
        Assert.NotNull(opened)
        Return opened
    End Function

    ' The main window of a plain login, shown; the menu item of tgroup menuFID clicked; work runs on
    ' the window it opened.
    Sub WithMenu(Of T As Form)(menuFID As Integer, work As Action(Of T))
        Dim main = MainWindow(True)
        Try
            work(CType(OpenFromMenu(main, menuFID.ToString), T))
        Finally
            CloseMainWindow(main)
        End Try
    End Sub

    ' The list's rows, refreshed by its toolbar's Reflesh.
    Function Rows(list As BaseDGView) As List(Of DataRow)
        Assert.Empty(ModalDriver.Click(list.DgView.TS, "Reflesh"))
        Return list.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().ToList()
    End Function

    ' The list's current row, once refreshed by its toolbar, is the one whose column has value.
    Sub SelectRow(list As BaseDGView, column As String, value As String)
        Dim i = Rows(list).FindIndex(Function(r) r(column).ToString = value)
        Assert.True(i >= 0, value & " is not in the list")
        ClickRow(list.DgView.DG.Rows(i))
    End Sub

    ' The list's current row, once reloaded, is the record with this FID.
    Sub SelectRow(list As BaseDGView, fid As Integer)
        list.DgView.Reflash()
        ClickRow(list.DgView.DG.Rows.Cast(Of DataGridViewRow)().First(Function(r) Val(r.Cells("FID").Value & "") = fid))
    End Sub

    ' The row made current and selected, as a click on it does.
    Private Sub ClickRow(row As DataGridViewRow)
        row.DataGridView.CurrentCell = row.Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
        row.DataGridView.ClearSelection()
        row.Selected = True
    End Sub

    ' The form of a template as its menu item opens it (ClsPub.ShowFrom), under the name the menu gives it.
    Function OpenForm(Of T As Form)(tempID As Integer, Optional name As String = Nothing) As T
        Dim f As Form = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowFrom(Nothing, False, If(name, "ShowSelf" & tempID), tempID))
        Assert.NotNull(f)
        Return CType(f, T)
    End Function

    ' A record's editor (fid 0: a new one) as a list's Add/Edit opens it (ClsPub.ShowEdit), left open beside the test.
    Function OpenEdit(Of T As Form)(tempID As Integer, fid As Integer) As T
        Dim f As Form = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowEdit(tempID, fid, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        Assert.NotNull(f)
        Return CType(f, T)
    End Function

    Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    ' The control of that name on a form (the first one found).
    Function Ctl(Of T As Control)(f As Control, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function
End Module

''' <summary>A test class whose tests each run signed in (ProgramSession.SignIn), signed out after.</summary>
Public MustInherit Class SignedInTests
    Implements IDisposable
    Private ReadOnly m_SignOut As Action

    Protected Sub New()
        Me.New("Admin", "")
    End Sub

    Protected Sub New(userName As String, loginType As String)
        m_SignOut = ProgramSession.SignIn(userName, loginType)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        m_SignOut()
    End Sub
End Class
