' Arrears dialog (QueryTrans.FillQianFei, Query1000007): frmFilterZLHY's date, trade group number and
' OK/Cancel, with the "arrears only" check box above the buttons.
Public Class frmfilterQianfei
    Inherits frmFilterZLHY
    Friend WithEvents chkShowQianFei As New CheckBox With {.Name = "chkShowQianFei", .Text = "只显示欠费", .Left = 12, .Top = 70, .Width = 150}

    Public Sub New()
        btnOK.Top = 100
        btnCancel.Top = 100
        Me.ClientSize = New Size(180, 134)
        Me.Controls.Add(chkShowQianFei)
    End Sub

    Public ReadOnly Property m_ShowQianFei() As Boolean
        Get
            Return chkShowQianFei.Checked
        End Get
    End Property
End Class
