''' <summary>
''' Find dialog of the tree forms: the rows of m_TableName whose number or name contains the text
''' typed (m_FType 0: the form definitions, searched by FNo, FDescription and FFormName; otherwise
''' FNo and FHName). The matches are left in m_Ds, m_OK tells whether the user confirmed.
''' </summary>
Public Class FindItem
    Inherits Form

    Public m_FType As Integer
    Public m_TableName As String = ""
    Public m_OK As Boolean
    Public m_Ds As DataSet
    Public Event AEvFindItem(ByVal FParentID As Integer, ByVal FNo As String)

    Private WithEvents TxtFind As New TextBox
    Private WithEvents BtnOK As New Button
    Private WithEvents BtnCancel As New Button

    Public Sub New()
        Text = "查找"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(320, 80)
        Dim Lbl As New Label
        Lbl.Text = "编号或名称"
        Lbl.SetBounds(10, 14, 80, 20)
        TxtFind.Name = "TxtFind"
        TxtFind.SetBounds(95, 10, 215, 22)
        BtnOK.Name = "BtnOK"
        BtnOK.Text = "确定"
        BtnOK.SetBounds(150, 45, 75, 25)
        BtnCancel.Name = "BtnCancel"
        BtnCancel.Text = "取消"
        BtnCancel.SetBounds(235, 45, 75, 25)
        Controls.AddRange(New Control() {Lbl, TxtFind, BtnOK, BtnCancel})
        AcceptButton = BtnOK
        CancelButton = BtnCancel
    End Sub

    ''' <summary>Runs the search for Text and keeps the rows in m_Ds.</summary>
    Public Function Find(ByVal FindText As String) As DataSet
        Dim Fields As String() = IIf(m_FType = 0, New String() {"FNo", "FDescription", "FFormName"}, New String() {"FNo", "FHName"})
        Dim Where As String = String.Join(" or ", Array.ConvertAll(Fields, Function(F) F & " like @Text"))
        m_Ds = New DataSet
        m_Ds.Tables.Add(GetDataTableParam("select * from " & m_TableName & " where " & Where & " order by FID", "@Text", "%" & FindText & "%"))
        Return m_Ds
    End Function

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOK.Click
        Try
            If TxtFind.Text.Trim = "" Then Exit Sub
            Find(TxtFind.Text.Trim)
            m_OK = True
            If m_Ds.Tables(0).Rows.Count > 0 AndAlso m_Ds.Tables(0).Columns.Contains("FParentID") Then
                RaiseEvent AEvFindItem(Val(m_Ds.Tables(0).Rows(0)("FParentID").ToString), m_Ds.Tables(0).Rows(0)("FNo").ToString)
            End If
            Close()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancel.Click
        m_OK = False
        Close()
    End Sub
End Class
