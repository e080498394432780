Namespace Global.Pelbenor.PingTai
    ''' <summary>What the card dialog of the member card list does; callers name it
    ''' PelbeNorPublicEnum.KaGuanLiFlag (PelbeNorPublicEnum = Pelbenor.PingTai).</summary>
    Public Enum KaGuanLiFlag
        HuanKa = 1
        GuaShi = 2
    End Enum
End Namespace

''' <summary>
''' Card dialog of the member card list (1094 buttons 换卡/挂失, TreeManage): HuanKa moves the member
''' of card m_FKaNo to the new card number typed in; GuaShi reports the card lost, which stops it
''' (FDeleted -151, the "此卡已停用" state the list checks).
''' </summary>
Public Class CardMana
    Inherits Form

    Public m_FType As KaGuanLiFlag
    Public m_FKaNo As String = ""
    Friend TextBox1 As New TextBox, TextBox2 As New TextBox
    Friend WithEvents Button1 As New Button, Button2 As New Button

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(300, 120)
        Dim Lb1 As New Label With {.Text = "卡号"}, Lb2 As New Label With {.Text = "新卡号", .Name = "Label2"}
        Lb1.SetBounds(20, 15, 80, 20) : Lb2.SetBounds(20, 45, 80, 20)
        TextBox1.Name = "TextBox1" : TextBox2.Name = "TextBox2" : Button1.Name = "Button1" : Button2.Name = "Button2"
        TextBox1.SetBounds(110, 12, 170, 20) : TextBox1.ReadOnly = True
        TextBox2.SetBounds(110, 42, 170, 20)
        Button1.Text = "确定" : Button1.SetBounds(110, 80, 80, 28)
        Button2.Text = "取消" : Button2.SetBounds(200, 80, 80, 28)
        Controls.AddRange(New Control() {Lb1, Lb2, TextBox1, TextBox2, Button1, Button2})
        AcceptButton = Button1
        CancelButton = Button2
    End Sub

    Private Sub CardMana_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Text = IIf(m_FType = KaGuanLiFlag.HuanKa, "换卡", "挂失")
        TextBox1.Text = m_FKaNo
        TextBox2.Visible = m_FType = KaGuanLiFlag.HuanKa
        Controls("Label2").Visible = TextBox2.Visible
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        If m_FType = KaGuanLiFlag.HuanKa Then
            Dim NewNo As String = TextBox2.Text.Trim
            If NewNo = "" OrElse GetDataTableParam("select FID from PelbeNorHuiYuan where FHKaNo=@No", "@No", NewNo).Rows.Count > 0 Then
                ShowMsgBox("新卡号为空或已被使用", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ExecParam("update PelbeNorHuiYuan set FHKaNo=@New where FHKaNo=@Old", "@New", NewNo, "@Old", m_FKaNo)
            ShowMsgBox("换卡成功", MsgBoxStyle.OkOnly)
        Else
            ExecParam("update PelbeNorHuiYuan set FDeleted=-151 where FHKaNo=@Old", "@Old", m_FKaNo)
            ShowMsgBox("挂失成功", MsgBoxStyle.OkOnly)
        End If
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
