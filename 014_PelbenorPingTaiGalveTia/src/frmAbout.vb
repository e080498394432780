''' <summary>
''' About (menu -18): company name, program version and the current session (account server,
''' database, user).
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabInfo As Label
    Friend WithEvents BtnOK As Button

    ''' <summary>
    ''' Controls are built in code. Enter and Escape both act as BtnOK, whose DialogResult closes
    ''' the dialog.
    ''' </summary>
    Public Sub New()
        LabInfo = New Label
        BtnOK = New Button
        Me.SuspendLayout()
        LabInfo.SetBounds(20, 20, 330, 130) : LabInfo.Name = "LabInfo"
        BtnOK.SetBounds(270, 160, 80, 25) : BtnOK.Text = "确定" : BtnOK.Name = "BtnOK"
        BtnOK.DialogResult = DialogResult.OK
        Me.Controls.AddRange(New Control() {LabInfo, BtnOK})
        Me.AcceptButton = BtnOK
        Me.CancelButton = BtnOK
        Me.ClientSize = New Size(370, 200)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "关于"
        Me.ResumeLayout(False)
    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Ver As String = ""
        ' Version of the started program; with no entry assembly, it falls back to the assembly
        ' holding this form.
        Dim Asm As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
        If Asm Is Nothing Then Asm = GetType(frmAbout).Assembly
        Ver = Asm.GetName().Version.ToString()
        ' Company name and a blank line come first. Then version, server, database, and user id
        ' with the user name in brackets, one per line.
        LabInfo.Text = g_CustName & vbCrLf & vbCrLf & _
            "版本：" & Ver & vbCrLf & _
            "服务器：" & g_ServerName & vbCrLf & _
            "数据库：" & g_DataBaseName & vbCrLf & _
            "用户：" & g_UserID & "(" & g_UserName & ")"
    End Sub

End Class
