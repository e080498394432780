''' <summary>
''' Fast open (menu -11, right -11_001_Kuai): opens a menu by its code (tgroup FNo, the code that
''' profile FastOpenManu and the openmenu= command line also use). The menu is opened through the
''' main window's own menu click, so rights, plug-ins, built-in commands and forms behave as when
''' the menu itself is clicked.
''' </summary>
Public Class FastOpen
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As Label
    Friend WithEvents TxtNo As TextBox
    Friend WithEvents BtnOK As Button
    Friend WithEvents BtnCancel As Button

    Public Sub New()
        Label1 = New Label : TxtNo = New TextBox : BtnOK = New Button : BtnCancel = New Button
        Me.SuspendLayout()
        Label1.SetBounds(15, 18, 70, 20) : Label1.Text = "菜单编号" : Label1.Name = "Label1"
        TxtNo.SetBounds(90, 15, 190, 21) : TxtNo.Name = "TxtNo"
        BtnOK.SetBounds(110, 50, 80, 25) : BtnOK.Text = "打开" : BtnOK.Name = "BtnOK"
        BtnCancel.SetBounds(200, 50, 80, 25) : BtnCancel.Text = "取消" : BtnCancel.Name = "BtnCancel"
        BtnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {Label1, TxtNo, BtnOK, BtnCancel})
        Me.AcceptButton = BtnOK
        Me.CancelButton = BtnCancel
        Me.ClientSize = New Size(300, 90)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "快速打开"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The main window: the dialog's owner, else the open MDI container.</summary>
    Private Function MainWindow() As Form
        If Not Me.Owner Is Nothing AndAlso Me.Owner.IsMdiContainer Then Return Me.Owner
        For Each f As Form In Application.OpenForms
            If f.IsMdiContainer Then Return f
        Next
        Return Me.Owner
    End Function

    Private Shared Function FindMenuItem(ByVal Items As Menu.MenuItemCollection, ByVal Name As String) As MenuItem
        For Each m As MenuItem In Items
            If m.Name = Name Then Return m
            Dim Sub1 As MenuItem = FindMenuItem(m.MenuItems, Name)
            If Not Sub1 Is Nothing Then Return Sub1
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens menu FID on the main window: its menu item is clicked when the main menu shows it;
    ''' otherwise the main window's click routine gets a menu item made like the start path's
    ''' (Name = FID, Tag = FTransID, Text = FName). Returns False without a main window.
    ''' </summary>
    Public Shared Function OpenMenu(ByVal Main As Form, ByVal FID As Integer, ByVal FName As String, ByVal FTransID As Integer) As Boolean
        If Main Is Nothing Then Return False
        If Not Main.Menu Is Nothing Then
            Dim Item As MenuItem = FindMenuItem(Main.Menu.MenuItems, CStr(FID))
            If Not Item Is Nothing Then
                Item.PerformClick()
                Return True
            End If
        End If
        Dim Tag As New MenuItem
        Tag.Name = CStr(FID)
        Tag.Text = FName
        Tag.Tag = FTransID
        ' The main window's own click routine (025 frmMain.manuclicex), late bound.
        Dim MainObj As Object = Main
        MainObj.manuclicex(Tag, Nothing, 1)
        Return True
    End Function

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Try
            If TxtNo.Text.Trim = "" Then Exit Sub
            ' the menu rows as the main window builds them (025 MutiManuExpand): hidden menus are left out
            Dim Dt As DataTable = GetDataTableParam("select b.FID,b.FNo,b.FName,isnull(c.FTypeID,0) FTransID from tgroup b left join sysmanu c on b.fid=c.fparentid " & _
                "where b.FType=-100 and b.FNo=@FNo and b.fid not in (select fparentid from sysmanu where fvisible=0)", "@FNo", TxtNo.Text.Trim)
            If Dt.Rows.Count = 0 Then
                ShowMsgBox("没有编号为 " & TxtNo.Text.Trim & " 的菜单", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim Main As Form = MainWindow()
            Me.Hide()
            If Not OpenMenu(Main, CInt(Dt.Rows(0)("FID")), Dt.Rows(0)("FName") & "", CInt(Dt.Rows(0)("FTransID"))) Then
                ShowMsgBox("没有找到主窗口，不能打开菜单", MsgBoxStyle.OkOnly)
            End If
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
