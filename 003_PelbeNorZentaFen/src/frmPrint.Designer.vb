<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrint
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrint))
        Me.PrintText = New System.Drawing.Printing.PrintDocument
        Me.RichTextBox = New System.Windows.Forms.RichTextBox
        Me.ButtonPrin = New System.Windows.Forms.Button
        Me.ButtonPrintPreview = New System.Windows.Forms.Button
        Me.PPD = New System.Windows.Forms.PrintPreviewDialog
        Me.SuspendLayout()
        '
        'PrintText
        '
        Me.PrintText.DocumentName = "PrintText "
        '
        'RichTextBox
        '
        Me.RichTextBox.Location = New System.Drawing.Point(12, 2)
        Me.RichTextBox.Name = "RichTextBox"
        Me.RichTextBox.Size = New System.Drawing.Size(606, 433)
        Me.RichTextBox.TabIndex = 0
        Me.RichTextBox.Text = ""
        '
        'ButtonPrin
        '
        Me.ButtonPrin.Location = New System.Drawing.Point(543, 450)
        Me.ButtonPrin.Name = "ButtonPrin"
        Me.ButtonPrin.Size = New System.Drawing.Size(75, 23)
        Me.ButtonPrin.TabIndex = 1
        Me.ButtonPrin.Text = "打印"
        Me.ButtonPrin.UseVisualStyleBackColor = True
        '
        'ButtonPrintPreview
        '
        Me.ButtonPrintPreview.Location = New System.Drawing.Point(462, 450)
        Me.ButtonPrintPreview.Name = "ButtonPrintPreview"
        Me.ButtonPrintPreview.Size = New System.Drawing.Size(75, 23)
        Me.ButtonPrintPreview.TabIndex = 2
        Me.ButtonPrintPreview.Text = "预览"
        Me.ButtonPrintPreview.UseVisualStyleBackColor = True
        '
        'PPD
        '
        Me.PPD.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PPD.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PPD.ClientSize = New System.Drawing.Size(400, 300)
        Me.PPD.Enabled = True
        Me.PPD.Icon = CType(resources.GetObject("PPD.Icon"), System.Drawing.Icon)
        Me.PPD.Name = "PPD"
        Me.PPD.Visible = False
        '
        'frmPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(644, 485)
        Me.Controls.Add(Me.ButtonPrintPreview)
        Me.Controls.Add(Me.ButtonPrin)
        Me.Controls.Add(Me.RichTextBox)
        Me.Name = "frmPrint"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmPrint"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PrintText As System.Drawing.Printing.PrintDocument
    Friend WithEvents RichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ButtonPrin As System.Windows.Forms.Button
    Friend WithEvents ButtonPrintPreview As System.Windows.Forms.Button
    Friend WithEvents PPD As System.Windows.Forms.PrintPreviewDialog
End Class
