<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PelbeNorListGrid
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DG = New System.Windows.Forms.DataGridView
        Me.DT = New System.Windows.Forms.DateTimePicker
        Me.CB = New System.Windows.Forms.ComboBox
        Me.CBC = New System.Windows.Forms.ComboBox
        CType(Me.DG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DG
        '
        Me.DG.AllowUserToOrderColumns = True
        Me.DG.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DG.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DG.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DG.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.DG.Location = New System.Drawing.Point(0, 0)
        Me.DG.Name = "DG"
        Me.DG.RowTemplate.Height = 23
        Me.DG.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DG.Size = New System.Drawing.Size(628, 344)
        Me.DG.TabIndex = 1
        '
        'DT
        '
        Me.DT.CustomFormat = "yyyy-MM-dd"
        Me.DT.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DT.Location = New System.Drawing.Point(447, 219)
        Me.DT.Name = "DT"
        Me.DT.Size = New System.Drawing.Size(143, 21)
        Me.DT.TabIndex = 2
        Me.DT.Visible = False
        '
        'CB
        '
        Me.CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB.FormattingEnabled = True
        Me.CB.Location = New System.Drawing.Point(434, 271)
        Me.CB.Name = "CB"
        Me.CB.Size = New System.Drawing.Size(121, 20)
        Me.CB.TabIndex = 3
        Me.CB.Visible = False
        '
        'CBC
        '
        Me.CBC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBC.FormattingEnabled = True
        Me.CBC.Items.AddRange(New Object() {"是", "否"})
        Me.CBC.Location = New System.Drawing.Point(447, 310)
        Me.CBC.Name = "CBC"
        Me.CBC.Size = New System.Drawing.Size(121, 20)
        Me.CBC.TabIndex = 4
        Me.CBC.Visible = False
        '
        'PelbeNorListGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CBC)
        Me.Controls.Add(Me.CB)
        Me.Controls.Add(Me.DT)
        Me.Controls.Add(Me.DG)
        Me.Name = "PelbeNorListGrid"
        Me.Size = New System.Drawing.Size(628, 344)
        CType(Me.DG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents DG As System.Windows.Forms.DataGridView
    Friend WithEvents DT As System.Windows.Forms.DateTimePicker
    Friend WithEvents CB As System.Windows.Forms.ComboBox
    Friend WithEvents CBC As System.Windows.Forms.ComboBox

End Class
