' Month-range dialog of the deposit and fee reports (QueryTrans.FillYueJieDataEx, FillFenLeiEx):
' two date pickers and OK/Cancel. m_OK tells the caller whether OK was pressed; m_TemID is the
' template the caller set before showing it.
Public Class frmYuefilter
    Inherits System.Windows.Forms.Form
    Public m_OK As Boolean = False
    Public m_TemID As Integer
    Friend WithEvents dtpDate1 As New DateTimePicker With {.Name = "dtpDate1", .Left = 12, .Top = 12, .Width = 150}
    Friend WithEvents dtpDate2 As New DateTimePicker With {.Name = "dtpDate2", .Left = 12, .Top = 42, .Width = 150}
    Friend WithEvents btnOK As New Button With {.Name = "btnOK", .Text = "确定", .Left = 12, .Top = 76}
    Friend WithEvents btnCancel As New Button With {.Name = "btnCancel", .Text = "取消", .Left = 92, .Top = 76}

    Public Sub New()
        Me.Text = "查询"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ClientSize = New Size(180, 110)
        Me.Controls.AddRange(New Control() {dtpDate1, dtpDate2, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Public ReadOnly Property Date1() As Date
        Get
            Return dtpDate1.Value
        End Get
    End Property

    Public ReadOnly Property Date2() As Date
        Get
            Return dtpDate2.Value
        End Get
    End Property

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        m_OK = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        m_OK = False
        Me.Close()
    End Sub
End Class
