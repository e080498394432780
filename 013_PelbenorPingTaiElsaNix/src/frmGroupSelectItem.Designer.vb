<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGroupSelectItem
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TS = New System.Windows.Forms.ToolStrip
        Me.TsSelect = New System.Windows.Forms.ToolStripButton
        Me.TsExit = New System.Windows.Forms.ToolStripButton
        Me.SC = New System.Windows.Forms.SplitContainer
        Me.TV = New System.Windows.Forms.TreeView
        Me.DG = New Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView
        Me.TS.SuspendLayout()
        Me.SC.Panel1.SuspendLayout()
        Me.SC.Panel2.SuspendLayout()
        Me.SC.SuspendLayout()
        CType(Me.DG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TS
        '
        Me.TS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsSelect, Me.TsExit})
        Me.TS.Location = New System.Drawing.Point(0, 0)
        Me.TS.Name = "TS"
        Me.TS.Size = New System.Drawing.Size(720, 25)
        Me.TS.TabIndex = 0
        '
        'TsSelect
        '
        Me.TsSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TsSelect.Name = "TsSelect"
        Me.TsSelect.Text = "选择"
        '
        'TsExit
        '
        Me.TsExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TsExit.Name = "TsExit"
        Me.TsExit.Text = "退出"
        '
        'SC
        '
        Me.SC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SC.Location = New System.Drawing.Point(0, 25)
        Me.SC.Name = "SC"
        Me.SC.Panel1.Controls.Add(Me.TV)
        Me.SC.Panel2.Controls.Add(Me.DG)
        Me.SC.Size = New System.Drawing.Size(720, 415)
        Me.SC.SplitterDistance = 200
        Me.SC.TabIndex = 1
        '
        'TV
        '
        Me.TV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TV.HideSelection = False
        Me.TV.Name = "TV"
        Me.TV.TabIndex = 0
        '
        'DG
        '
        Me.DG.AllowUserToAddRows = False
        Me.DG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DG.Name = "DG"
        Me.DG.TabIndex = 0
        '
        'frmGroupSelectItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 440)
        Me.Controls.Add(Me.SC)
        Me.Controls.Add(Me.TS)
        Me.Name = "frmGroupSelectItem"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "选择"
        Me.TS.ResumeLayout(False)
        Me.TS.PerformLayout()
        Me.SC.Panel1.ResumeLayout(False)
        Me.SC.Panel2.ResumeLayout(False)
        Me.SC.ResumeLayout(False)
        CType(Me.DG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TS As System.Windows.Forms.ToolStrip
    Friend WithEvents TsSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents TsExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents SC As System.Windows.Forms.SplitContainer
    Friend WithEvents TV As System.Windows.Forms.TreeView
    Friend WithEvents DG As Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView

End Class
