''' <summary>
''' Checkout of the cashier bill (BillEdit.ShouYin). In: the amount due (TextBox1), the member's
''' points (TextBox11), the points that must stay on the card (TextBox12) and the points a yuan of
''' points payment costs (TextBox9). The cashier enters points used (TextBox8, worth TextBox10),
''' voucher (TextBox7), card (TextBox6) and cash (TextBox4); TextBox3 is the change. m_OK only when
''' the payment covers the amount; "确定并打印" also sets m_Print.
''' </summary>
Public Class ShouKuan
    Inherits Form

    Public m_OK As Boolean
    Public m_Print As Boolean
    Friend TextBox1 As New TextBox, TextBox3 As New TextBox, TextBox4 As New TextBox, TextBox6 As New TextBox, TextBox7 As New TextBox
    Friend TextBox8 As New TextBox, TextBox9 As New TextBox, TextBox10 As New TextBox, TextBox11 As New TextBox, TextBox12 As New TextBox
    Friend WithEvents Button1 As New Button, Button2 As New Button, Button3 As New Button

    Public Sub New()
        Text = "收款"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(320, 390)
        Dim Boxes() As TextBox = {TextBox1, TextBox11, TextBox12, TextBox9, TextBox8, TextBox10, TextBox7, TextBox6, TextBox4, TextBox3}
        Dim Names() As String = {"应收金额", "会员积分", "积分下限", "每元积分", "使用积分", "积分抵现", "购物券", "刷卡", "现金", "找零"}
        For i As Integer = 0 To Boxes.Length - 1
            Dim Lb As New Label With {.Text = Names(i)}
            Lb.SetBounds(20, 15 + i * 30, 90, 20)
            Dim Tb As TextBox = Boxes(i)
            Tb.Name = "TextBox" & {1, 11, 12, 9, 8, 10, 7, 6, 4, 3}(i)
            Tb.Text = "0" : Tb.TextAlign = HorizontalAlignment.Right
            Tb.SetBounds(120, 12 + i * 30, 180, 20)
            Tb.ReadOnly = Not {TextBox4, TextBox6, TextBox7, TextBox8}.Contains(Tb)
            If Not Tb.ReadOnly Then AddHandler Tb.TextChanged, AddressOf Recalc
            Controls.AddRange(New Control() {Lb, Tb})
        Next
        Button1.Name = "Button1" : Button2.Name = "Button2" : Button3.Name = "Button3"
        Button1.Text = "确定" : Button1.SetBounds(20, 320, 85, 28)
        Button3.Text = "确定并打印" : Button3.SetBounds(115, 320, 95, 28)
        Button2.Text = "取消" : Button2.SetBounds(220, 320, 80, 28)
        Controls.AddRange(New Control() {Button1, Button3, Button2})
        AcceptButton = Button1
        CancelButton = Button2
    End Sub

    ' Cash starts at the amount due, so Enter takes the exact amount.
    Private Sub ShouKuan_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        TextBox4.Text = TextBox1.Text
        Recalc(Nothing, Nothing)
        TextBox4.Focus()
        TextBox4.SelectAll()
    End Sub

    Private Sub Recalc(ByVal sender As Object, ByVal e As EventArgs)
        TextBox10.Text = If(Val(TextBox9.Text) = 0, 0, RoundDec(Val(TextBox8.Text) / Val(TextBox9.Text), 2)).ToString
        TextBox3.Text = RoundDec(Val(TextBox4.Text) + Val(TextBox6.Text) + Val(TextBox7.Text) + Val(TextBox10.Text) - Val(TextBox1.Text), 2).ToString
    End Sub

    Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click, Button3.Click
        Recalc(Nothing, Nothing)
        If Val(TextBox8.Text) > 0 AndAlso Val(TextBox8.Text) > Val(TextBox11.Text) - Val(TextBox12.Text) Then
            ShowMsgBox("积分不足", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        If Val(TextBox3.Text) < 0 Then
            ShowMsgBox("付款金额不足", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        m_OK = True
        m_Print = sender Is Button3
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
