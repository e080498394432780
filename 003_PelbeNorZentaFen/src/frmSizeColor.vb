''' <summary>
''' Stock of one clothing item (m_FID) in one store (m_FStID) by colour and size: a row per colour
''' of the item (FZItemEntry; m_DtColor: FID, FEColor, FEColor_FECName), a column per size of its
''' size group (PelbeNorCMFZ, all sizes when it has none; m_DtSize: FID, FNo, FHName), the on-hand
''' quantity (fzstoreqty) in the cell. A double-click or OK on a cell picks that colour and size
''' (m_ok, m_CurrentcellRowindex, DG.CurrentCell.ColumnIndex); the stock list (001, 10076) shows it.
''' </summary>
Public Class frmSizeColor
    Inherits Form

    Public m_FID As Integer
    Public m_FStID As Integer
    Public m_Connstring As String = ""
    Public m_ok As Boolean
    Public m_DtColor As DataTable
    Public m_DtSize As DataTable
    Public m_CurrentcellRowindex As Integer
    Friend WithEvents DG As New DataGridView
    Friend WithEvents Button1 As New Button, Button2 As New Button

    Public Sub New()
        Text = "颜色尺码"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(600, 360)
        DG.Name = "DG" : Button1.Name = "Button1" : Button2.Name = "Button2"
        DG.SetBounds(10, 10, 580, 300)
        DG.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        DG.ReadOnly = True : DG.AllowUserToAddRows = False : DG.MultiSelect = False
        DG.RowHeadersWidth = 120
        Button1.Text = "确定" : Button1.SetBounds(420, 320, 80, 28)
        Button2.Text = "关闭" : Button2.SetBounds(510, 320, 80, 28)
        Button1.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Button2.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Controls.AddRange(New Control() {DG, Button1, Button2})
        CancelButton = Button2
    End Sub

    Private Sub frmSizeColor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        m_DtColor = GetDataTableParam("select c.FID,c.FNo FEColor,c.FHName FEColor_FECName from FZItemEntry b,FZColor c where b.FEColorID=c.FID and b.FEID=@FID order by c.FNo", "@FID", m_FID)
        m_DtSize = GetDataTableParam("select d.FID,d.FNo,d.FHName from fzitem a,PelbeNorCMFZ b,PelbeNorCMFZEntry c,fzsize d where a.FHSizeID=b.FHCMFZID and b.FID=c.FEID and c.FEChiMaID=d.FID and a.FID=@FID order by d.FNo", "@FID", m_FID)
        If m_DtSize.Rows.Count = 0 Then m_DtSize = GetDataTableParam("select FID,FNo,FHName from fzsize order by FNo")
        Dim Qty As DataTable = GetDataTableParam("select FColorID,FSizeID,sum(FQty) FQty from fzstoreqty where FID=@FID and FStID=@FStID group by FColorID,FSizeID", "@FID", m_FID, "@FStID", m_FStID)
        For Each Size As DataRow In m_DtSize.Rows
            DG.Columns.Add("S" & Size("FID").ToString, Size("FHName").ToString)
        Next
        For Each Color As DataRow In m_DtColor.Rows
            Dim r As Integer = DG.Rows.Add()
            DG.Rows(r).HeaderCell.Value = Color("FEColor_FECName").ToString
            For c As Integer = 0 To m_DtSize.Rows.Count - 1
                Dim Found() As DataRow = Qty.Select("FColorID=" & CInt(Color("FID")) & " and FSizeID=" & CInt(m_DtSize.Rows(c)("FID")))
                DG.Rows(r).Cells(c).Value = If(Found.Length = 0, 0, RoundDec(Val(Found(0)("FQty").ToString), 2))
            Next
        Next
    End Sub

    Private Sub Pick(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click, DG.CellDoubleClick
        If DG.CurrentCell Is Nothing Then Exit Sub
        m_CurrentcellRowindex = DG.CurrentCell.RowIndex
        m_ok = True
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
