''' <summary>
''' Member pick of the cashier bill (command "会员", BillEdit.SelectHuiYuan): the cards in use,
''' narrowed by what is typed (card number, name or mobile); OK or a double-click returns the
''' chosen member's row in m_Dt (FHKaNo, FHName, ...).
''' </summary>
Public Class HuiYuan
    Inherits Form

    Public m_Connstring As String = ""
    Public m_ok As Boolean
    Public m_Dt As DataTable
    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents DG As New DataGridView
    Friend WithEvents Button1 As New Button, Button2 As New Button
    Private m_View As DataView

    Public Sub New()
        Text = "会员"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(560, 380)
        TextBox1.Name = "TextBox1" : DG.Name = "DG" : Button1.Name = "Button1" : Button2.Name = "Button2"
        TextBox1.SetBounds(10, 10, 360, 20)
        DG.SetBounds(10, 40, 540, 290)
        DG.ReadOnly = True : DG.AllowUserToAddRows = False : DG.MultiSelect = False
        DG.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Button1.Text = "确定" : Button1.SetBounds(380, 340, 80, 28)
        Button2.Text = "取消" : Button2.SetBounds(470, 340, 80, 28)
        Controls.AddRange(New Control() {TextBox1, DG, Button1, Button2})
        AcceptButton = Button1
        CancelButton = Button2
    End Sub

    Private Sub HuiYuan_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim Conn As String = IIf(m_Connstring = "", g_ConnString, m_Connstring)
        m_View = GetDataSet("select FHKaNo,FHName,FHMobi,FHJIFen,FHYue,FID from PelbeNorHuiYuan where FDeleted<>-151 order by FHKaNo", Conn, "HuiYuan").Tables(0).DefaultView
        DG.DataSource = m_View
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.TextChanged
        Dim s As String = TextBox1.Text.Trim.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]")
        m_View.RowFilter = IIf(s = "", "", "FHKaNo like '%" & s & "%' or FHName like '%" & s & "%' or FHMobi like '%" & s & "%'")
    End Sub

    Private Sub Pick(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click, DG.CellDoubleClick
        If DG.CurrentRow Is Nothing Then Exit Sub
        m_Dt = m_View.Table.Clone
        m_Dt.ImportRow(CType(DG.CurrentRow.DataBoundItem, DataRowView).Row)
        m_ok = True
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
