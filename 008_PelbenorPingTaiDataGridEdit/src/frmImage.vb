' The picture viewer CSGroupBox opens on a double click of a picture field (CSGroupBox.3): a dialog
' showing the picture in Pict, scaled to the window.
Public Class frmImage
    Inherits Form

    Public WithEvents Pict As PictureBox

    Public Sub New()
        Pict = New PictureBox
        Pict.Dock = DockStyle.Fill
        Pict.SizeMode = PictureBoxSizeMode.Zoom
        Me.Controls.Add(Pict)
        Me.ClientSize = New Size(640, 480)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.KeyPreview = True
    End Sub

    Private Sub frmImage_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class
