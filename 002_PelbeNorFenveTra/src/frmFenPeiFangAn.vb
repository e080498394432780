Imports System.Windows.Forms
Imports Pelbenor.PingTai.BaseFunction

''' <summary>
''' The allocation scheme of the loading bill (1104, button 分配): the key customer and whether
''' stock-in above the ordered quantity goes to that customer (会批). Kept in the profiles
''' FenveTraPengFenPeiCustID and FenveTraPengJunFenPei (2 = 会批), which the bill reads when it opens.
''' </summary>
Public Class frmFenPeiFangAn
    Inherits Form

    Friend WithEvents cbCust As New ComboBox With {.Name = "cbCust", .DropDownStyle = ComboBoxStyle.DropDownList, .Left = 90, .Top = 14, .Width = 180}
    Friend WithEvents ckHuiPi As New CheckBox With {.Name = "ckHuiPi", .Text = "入库超出订单数量加给重点客户(会批)", .Left = 12, .Top = 48, .Width = 280}
    Friend WithEvents btnOK As New Button With {.Name = "btnOK", .Text = "确定", .Left = 110, .Top = 84, .Width = 75}
    Friend WithEvents btnCancel As New Button With {.Name = "btnCancel", .Text = "取消", .Left = 195, .Top = 84, .Width = 75}
    Private m_CustDt As DataTable

    Public Sub New()
        Text = "分配方案"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(290, 120)
        Controls.AddRange(New Control() {New Label With {.Text = "重点客户", .Left = 12, .Top = 17, .Width = 76}, cbCust, ckHuiPi, btnOK, btnCancel})
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    Private Sub frmFenPeiFangAn_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        m_CustDt = GetDataTable("select FID,FNo,FHName from bscust order by fno", "DefaultTable")
        cbCust.Items.Add("")
        Dim CustID As Integer = Val(GetSystemProfile("FenveTraPengFenPeiCustID"))
        For i As Integer = 0 To m_CustDt.Rows.Count - 1
            cbCust.Items.Add(m_CustDt.Rows(i)("FNo") & " " & m_CustDt.Rows(i)("FHName"))
            If m_CustDt.Rows(i)("FID") = CustID Then cbCust.SelectedIndex = i + 1
        Next
        ckHuiPi.Checked = Val(GetSystemProfile("FenveTraPengJunFenPei")) = 2
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        SetSystemProfile("FenveTraPengFenPeiCustID", If(cbCust.SelectedIndex > 0, m_CustDt.Rows(cbCust.SelectedIndex - 1)("FID").ToString, "0"), "分配方案:重点客户")
        SetSystemProfile("FenveTraPengJunFenPei", IIf(ckHuiPi.Checked, "2", "0"), "分配方案:2 会批")
        DialogResult = DialogResult.OK
    End Sub
End Class
