<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSN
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
        Me.components = New System.ComponentModel.Container()
        Me.GB = New Pelbenor.PingTai.DataGridEdit.CSGroupBox()
        Me.DG = New Pelbenor.PingTai.DataGridEdit.GalriFen()
        Me.DG1 = New Pelbenor.PingTai.DataGridEdit.GalriFen()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'GB
        '
        Me.GB.Location = New System.Drawing.Point(12, 12)
        Me.GB.M_GBText = ""
        Me.GB.Name = "GB"
        Me.GB.Size = New System.Drawing.Size(947, 150)
        Me.GB.TabIndex = 0
        Me.GB.TabStop = False
        '
        'DG
        '
        Me.DG.Location = New System.Drawing.Point(12, 195)
        Me.DG.m_DataTable = Nothing
        Me.DG.m_DataView = Nothing
        Me.DG.MultiSelect = False
        Me.DG.Name = "DG"
        Me.DG.Size = New System.Drawing.Size(448, 345)
        Me.DG.TabIndex = 1
        '
        'DG1
        '
        Me.DG1.Location = New System.Drawing.Point(476, 195)
        Me.DG1.m_DataTable = Nothing
        Me.DG1.m_DataView = Nothing
        Me.DG1.MultiSelect = False
        Me.DG1.Name = "DG1"
        Me.DG1.Size = New System.Drawing.Size(483, 345)
        Me.DG1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 173)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 12)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "已生产条码"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(486, 173)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "错误条码"
        '
        'Timer1
        '
        '
        'Timer2
        '
        '
        'frmSN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(971, 552)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DG1)
        Me.Controls.Add(Me.DG)
        Me.Controls.Add(Me.GB)
        Me.Name = "frmSN"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSN"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GB As Pelbenor.PingTai.DataGridEdit.CSGroupBox
    Friend WithEvents DG As Pelbenor.PingTai.DataGridEdit.GalriFen
    Friend WithEvents DG1 As Pelbenor.PingTai.DataGridEdit.GalriFen
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
End Class
