Namespace PelbeNorDataView
Partial Class PelbeNorDataGridView
    Inherits System.Windows.Forms.DataGridView

    Private Sub InitializeComponent()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PelbeNorDataGridView
        '
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.RowTemplate.Height = 23
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
