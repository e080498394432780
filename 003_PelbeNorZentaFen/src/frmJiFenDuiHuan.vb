''' <summary>
''' Points paid with on the cashier bill (command "积分兑换", BillEdit.ShowJiFenDuiHuan): m_Dt is the
''' member's row (FHJIFen points, FHJifenXiaXian points that must stay on the card); TextBox4 takes
''' the points used and TextBox5 shows what they are worth (system item PelbenorXiaoFeiJiFenDuiJinE:
''' yuan per point). m_OK when the points are there.
''' </summary>
Public Class frmJiFenDuiHuan
    Inherits Form

    Public m_Dt As DataTable
    Public m_OK As Boolean
    Friend TextBox1 As New TextBox, TextBox2 As New TextBox, TextBox3 As New TextBox
    Friend WithEvents TextBox4 As New TextBox
    Friend TextBox5 As New TextBox
    Friend WithEvents Button1 As New Button, Button2 As New Button
    Private m_DuiJinE As Double

    Public Sub New()
        Text = "积分兑换"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(300, 210)
        Dim Boxes() As TextBox = {TextBox1, TextBox2, TextBox3, TextBox4, TextBox5}
        Dim Names() As String = {"会员", "可用积分", "积分下限", "兑换积分", "抵现金额"}
        For i As Integer = 0 To Boxes.Length - 1
            Dim Lb As New Label With {.Text = Names(i)}
            Lb.SetBounds(20, 15 + i * 30, 80, 20)
            Boxes(i).Name = "TextBox" & (i + 1)
            Boxes(i).SetBounds(110, 12 + i * 30, 170, 20)
            Boxes(i).ReadOnly = Boxes(i) IsNot TextBox4
            Controls.AddRange(New Control() {Lb, Boxes(i)})
        Next
        Button1.Name = "Button1" : Button2.Name = "Button2"
        Button1.Text = "确定" : Button1.SetBounds(110, 170, 80, 28)
        Button2.Text = "取消" : Button2.SetBounds(200, 170, 80, 28)
        Controls.AddRange(New Control() {Button1, Button2})
        AcceptButton = Button1
        CancelButton = Button2
    End Sub

    Private Sub frmJiFenDuiHuan_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        m_DuiJinE = Val(GetSysItem("PelbenorXiaoFeiJiFenDuiJinE", 0))
        TextBox1.Text = m_Dt.Rows(0)("FHKaNo") & " " & m_Dt.Rows(0)("FHName")
        TextBox2.Text = RoundDec(Val(m_Dt.Rows(0)("FHJIFen").ToString), 0).ToString
        TextBox3.Text = RoundDec(Val(m_Dt.Rows(0)("FHJifenXiaXian").ToString), 0).ToString
        TextBox4.Text = "0"
    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox4.TextChanged
        TextBox5.Text = RoundDec(Val(TextBox4.Text) * m_DuiJinE, 2).ToString
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        If Val(TextBox4.Text) <= 0 OrElse Val(TextBox4.Text) > Val(TextBox2.Text) - Val(TextBox3.Text) Then
            ShowMsgBox("积分不足", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        m_OK = True
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
