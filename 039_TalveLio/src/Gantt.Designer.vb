<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Gantt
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Gantt))
        Me.GanttChart1 = New Pelbenor.PingTai.GanttChart
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'GanttChart1
        '
        Me.GanttChart1.AllowManualEditBar = False
        Me.GanttChart1.BackColor = System.Drawing.SystemColors.Window
        Me.GanttChart1.DateFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.GanttChart1.FromDate = New Date(CType(0, Long))
        Me.GanttChart1.HeadderType = Pelbenor.PingTai.GanttChart.HeadderTypeEnum.Day
        Me.GanttChart1.Location = New System.Drawing.Point(76, 39)
        Me.GanttChart1.Name = "GanttChart1"
        Me.GanttChart1.RowFont = New System.Drawing.Font("Verdana", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GanttChart1.Size = New System.Drawing.Size(1184, 769)
        Me.GanttChart1.TabIndex = 5
        Me.GanttChart1.Text = "GanttChart1"
        Me.GanttChart1.TimeFont = New System.Drawing.Font("Verdana", 8.0!)
        Me.GanttChart1.ToDate = New Date(CType(0, Long))
        Me.GanttChart1.ToolTipText = CType(resources.GetObject("GanttChart1.ToolTipText"), System.Collections.Generic.List(Of String))
        Me.GanttChart1.ToolTipTextTitle = ""
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(226, 7)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(122, 26)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Gantt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1288, 808)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GanttChart1)
        Me.Name = "Gantt"
        Me.Text = "Gantt"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GanttChart1 As Pelbenor.PingTai.GanttChart
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
