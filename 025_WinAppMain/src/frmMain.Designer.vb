Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents TB As System.Windows.Forms.ToolStrip
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents StsBar As System.Windows.Forms.StatusBar
    Friend WithEvents Ilst As System.Windows.Forms.ImageList
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.StsBar = New System.Windows.Forms.StatusBar
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TB = New System.Windows.Forms.ToolStrip
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'StsBar
        '
        Me.StsBar.Location = New System.Drawing.Point(0, 398)
        Me.StsBar.Name = "StsBar"
        Me.StsBar.Size = New System.Drawing.Size(784, 22)
        Me.StsBar.TabIndex = 2
        Me.StsBar.Text = "StatusBar1"
        '
        'Ilst
        '
        Me.Ilst.ImageStream = CType(resources.GetObject("Ilst.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Ilst.TransparentColor = System.Drawing.Color.Transparent
        Me.Ilst.Images.SetKeyName(0, "")
        Me.Ilst.Images.SetKeyName(1, "")
        Me.Ilst.Images.SetKeyName(2, "")
        Me.Ilst.Images.SetKeyName(3, "")
        Me.Ilst.Images.SetKeyName(4, "")
        Me.Ilst.Images.SetKeyName(5, "")
        Me.Ilst.Images.SetKeyName(6, "")
        Me.Ilst.Images.SetKeyName(7, "")
        Me.Ilst.Images.SetKeyName(8, "")
        Me.Ilst.Images.SetKeyName(9, "")
        Me.Ilst.Images.SetKeyName(10, "")
        Me.Ilst.Images.SetKeyName(11, "")
        Me.Ilst.Images.SetKeyName(12, "")
        Me.Ilst.Images.SetKeyName(13, "")
        Me.Ilst.Images.SetKeyName(14, "")
        Me.Ilst.Images.SetKeyName(15, "")
        Me.Ilst.Images.SetKeyName(16, "")
        Me.Ilst.Images.SetKeyName(17, "")
        Me.Ilst.Images.SetKeyName(18, "announce.ico")
        Me.Ilst.Images.SetKeyName(19, "yellownote_import.ico")
        '
        'TB
        '
        Me.TB.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.TB.Location = New System.Drawing.Point(0, 0)
        Me.TB.Name = "TB"
        Me.TB.Size = New System.Drawing.Size(784, 25)
        Me.TB.TabIndex = 11
        Me.TB.Text = "ToolStrip1"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(784, 420)
        Me.Controls.Add(Me.TB)
        Me.Controls.Add(Me.StsBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
