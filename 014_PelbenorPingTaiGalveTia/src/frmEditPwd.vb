''' <summary>
''' Change password (menu -23): changes the logged-in user's password, bsuser.FPWD of the row
''' g_UserFID. FPWD is clear text; the login compares it as it is, so the next login takes the
''' new password.
''' </summary>
Public Class frmEditPwd
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabUser As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtOld As TextBox
    Friend WithEvents TxtNew As TextBox
    Friend WithEvents TxtNew2 As TextBox
    Friend WithEvents BtnOK As Button
    Friend WithEvents BtnCancel As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        LabUser = New Label : Label1 = New Label : Label2 = New Label : Label3 = New Label
        TxtOld = New TextBox : TxtNew = New TextBox : TxtNew2 = New TextBox
        BtnOK = New Button : BtnCancel = New Button
        Me.SuspendLayout()
        LabUser.SetBounds(20, 15, 280, 20) : LabUser.Name = "LabUser"
        Label1.SetBounds(20, 48, 80, 20) : Label1.Text = "原密码" : Label1.Name = "Label1"
        Label2.SetBounds(20, 80, 80, 20) : Label2.Text = "新密码" : Label2.Name = "Label2"
        Label3.SetBounds(20, 112, 80, 20) : Label3.Text = "确认新密码" : Label3.Name = "Label3"
        TxtOld.SetBounds(105, 45, 190, 21) : TxtOld.PasswordChar = "*"c : TxtOld.Name = "TxtOld"
        TxtNew.SetBounds(105, 77, 190, 21) : TxtNew.PasswordChar = "*"c : TxtNew.Name = "TxtNew"
        TxtNew2.SetBounds(105, 109, 190, 21) : TxtNew2.PasswordChar = "*"c : TxtNew2.Name = "TxtNew2"
        BtnOK.SetBounds(125, 150, 80, 25) : BtnOK.Text = "确定" : BtnOK.Name = "BtnOK"
        BtnCancel.SetBounds(215, 150, 80, 25) : BtnCancel.Text = "取消" : BtnCancel.Name = "BtnCancel"
        BtnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {LabUser, Label1, Label2, Label3, TxtOld, TxtNew, TxtNew2, BtnOK, BtnCancel})
        Me.AcceptButton = BtnOK
        Me.CancelButton = BtnCancel
        Me.ClientSize = New Size(320, 190)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "修改密码"
        Me.ResumeLayout(False)
    End Sub

    Private Sub frmEditPwd_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' g_UserID and g_UserName are the user code and name that frmLogin stored at login.
        LabUser.Text = "用户：" & g_UserID & "(" & g_UserName & ")"
    End Sub

    ''' <summary>
    ''' Checks the entries and writes the new password. Returns True when bsuser was updated; every
    ''' refusal shows its message and leaves the database as it was.
    ''' </summary>
    Public Function SavePwd() As Boolean
        ' Checked first, before any database read. The comparison is exact with no trimming, and
        ' two empty entries pass, which sets an empty password.
        If TxtNew.Text <> TxtNew2.Text Then
            ShowMsgBox("两次输入的新密码不一致", MsgBoxStyle.OkOnly)
            TxtNew2.Focus()
            Return False
        End If
        ' The row is found by g_UserFID, the bsuser FID that frmLogin set.
        Dim Dt As DataTable = GetDataTableParam("select FPWD from bsuser where FID=@FID", "@FID", g_UserFID)
        If Dt.Rows.Count = 0 Then
            ShowMsgBox("当前用户不存在", MsgBoxStyle.OkOnly)
            Return False
        End If
        ' A NULL FPWD reads as "", so an empty old-password entry matches it.
        If (Dt.Rows(0)("FPWD") & "") <> TxtOld.Text Then
            ShowMsgBox("原密码错误", MsgBoxStyle.OkOnly)
            TxtOld.Focus()
            Return False
        End If
        ExecParam("update bsuser set FPWD=@FPWD where FID=@FID", "@FPWD", TxtNew.Text, "@FID", g_UserFID)
        Return True
    End Function

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Try
            If SavePwd() Then
                ShowMsgBox("密码修改成功", MsgBoxStyle.OkOnly)
                ' Tells a ShowDialog caller that the change succeeded; on any refusal or exception
                ' the form stays open for another try.
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
