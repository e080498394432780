Namespace CalsaVanPublicFormItem
    ''' <summary>
    ''' Shows a help text (m_FText) or an RTF document (m_FRtf) read-only, for BaseFunction.ShowHelpText / ShowHelpRFT.
    ''' </summary>
    Public Class frmHelpText
        Inherits Form

        Public m_FText As String = ""
        ''' <summary>
        ''' When not empty it takes precedence over m_FText.
        ''' </summary>
        Public m_FRtf As String = ""
        Friend WithEvents RichTextBox1 As New RichTextBox

        Public Sub New()
            Me.Size = New Size(600, 420)
            Me.StartPosition = FormStartPosition.CenterParent
            RichTextBox1.Dock = DockStyle.Fill
            RichTextBox1.ReadOnly = True
            Me.Controls.Add(RichTextBox1)
        End Sub

        Private Sub frmHelpText_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            If m_FRtf <> "" Then
                ' The Rtf setter throws ArgumentException for text that is not valid RTF. The
                ' string is then shown as plain text so the help still opens.
                Try
                    RichTextBox1.Rtf = m_FRtf
                Catch ex As ArgumentException
                    RichTextBox1.Text = m_FRtf
                End Try
            Else
                RichTextBox1.Text = m_FText
            End If
        End Sub
    End Class
End Namespace
