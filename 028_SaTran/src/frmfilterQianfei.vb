' Arrears dialog (QueryTrans.FillQianFei, Query1000007): a date, a trade group number, the
' "arrears only" check box and OK/Cancel. m_OK tells the caller whether OK was pressed.
Public Class frmfilterQianfei
    Inherits System.Windows.Forms.Form
    Public m_OK As Boolean = False
    Friend WithEvents dtpDate1 As New DateTimePicker With {.Name = "dtpDate1", .Left = 12, .Top = 12, .Width = 150}
    Friend WithEvents txtFNo As New TextBox With {.Name = "txtFNo", .Left = 12, .Top = 42, .Width = 150}
    Friend WithEvents chkShowQianFei As New CheckBox With {.Name = "chkShowQianFei", .Text = "只显示欠费", .Left = 12, .Top = 70, .Width = 150}
    Friend WithEvents btnOK As New Button With {.Name = "btnOK", .Text = "确定", .Left = 12, .Top = 100}
    Friend WithEvents btnCancel As New Button With {.Name = "btnCancel", .Text = "取消", .Left = 92, .Top = 100}

    Public Sub New()
        Me.Text = "查询"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ClientSize = New Size(180, 134)
        Me.Controls.AddRange(New Control() {dtpDate1, txtFNo, chkShowQianFei, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Public ReadOnly Property m_Date1() As Date
        Get
            Return dtpDate1.Value
        End Get
    End Property

    Public ReadOnly Property m_FNo() As String
        Get
            Return txtFNo.Text
        End Get
    End Property

    Public ReadOnly Property m_ShowQianFei() As Boolean
        Get
            Return chkShowQianFei.Checked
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
