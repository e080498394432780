''' <summary>
''' Month-end of the clothing stock (list 10223, button "月结"): the on-hand quantities and
''' amounts of fzstoreqty at the close of the chosen month are kept in FZYueJie (FNo = yyyy-MM),
''' which the list shows; closing a month again replaces its rows.
''' </summary>
Public Class StYueJie
    Inherits Form

    Friend DateTimePicker1 As New DateTimePicker
    Friend WithEvents Button1 As New Button, Button2 As New Button

    Public Sub New()
        Text = "月结"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(280, 100)
        Dim Lb As New Label With {.Text = "月份"}
        Lb.SetBounds(20, 18, 60, 20)
        DateTimePicker1.Format = DateTimePickerFormat.Custom
        DateTimePicker1.CustomFormat = "yyyy-MM"
        DateTimePicker1.SetBounds(90, 15, 170, 20)
        DateTimePicker1.Value = g_SystemTime
        Button1.Text = "确定" : Button1.SetBounds(90, 55, 80, 28)
        Button2.Text = "取消" : Button2.SetBounds(180, 55, 80, 28)
        Controls.AddRange(New Control() {Lb, DateTimePicker1, Button1, Button2})
        AcceptButton = Button1
        CancelButton = Button2
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Dim Month As String = DateTimePicker1.Value.ToString("yyyy-MM")
        ExecParam("delete from FZYueJie where FNo=@FNo" & vbCrLf &
                  "insert into FZYueJie(FNo,FStID,FItemID,FSizeID,FColorID,FQty,FAmount,FBiller) select @FNo,FStID,FID,FSizeID,FColorID,FQty,FAmount,@FBiller from fzstoreqty where FQty<>0 or FAmount<>0",
                  "@FNo", Month, "@FBiller", GetUserName())
        ShowMsgBox("月结完成", MsgBoxStyle.OkOnly)
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
