' Mouse and keyboard handlers for moving or resizing a control. MouseDown records the press point
' and chooses a move or a resize from where the press lands. MouseUp applies the stored position
' or size only when isDrag and m_Moving are both set, then restores the cursor and clears both
' flags. m_ctrl is dereferenced without a check, so it must be assigned before these handlers run.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.BaseFunction
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D


Public Class ResizeControls

    Private m_ctrl As Control
    Private frm As GroupBox
    Private isDrag As Boolean
    Private m_Top, m_left As Integer
    Private m_CtlLeft, m_CtlTop, m_CtlWidth, m_CtlHeight As Integer
    Private m_Moving, IsMoving As Boolean
    Private theRectangle As Rectangle

    Private Sub MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Try

            ' With no GroupBox assigned, presses are ignored entirely.
            If frm Is Nothing Then
                Exit Sub
            End If

            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                isDrag = True
                m_Top = e.Y
                m_left = e.X
            End If

            IsMoving = False
            ' A press more than 10 pixels from both the right and bottom edges is a move. For
            ' example, on a 100×50 control, a press at (40,20) moves it, while (95,20) leaves only
            ' 5 pixels to the right edge and resizes it.
            If (m_ctrl.Width - e.X) > 10 And (m_ctrl.Height - e.Y) > 10 Then
                IsMoving = True
                Exit Sub
            End If

        Catch ee As Exception
            ShowMsgBox(ee.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If isDrag And m_Moving Then
                If IsMoving Then
                    m_ctrl.Left = m_CtlLeft
                    m_ctrl.Top = m_CtlTop
                Else
                    ' Sizes of 10 or less are discarded so a drag cannot collapse the control.
                    If m_CtlWidth > 10 And m_CtlHeight > 10 Then
                        m_ctrl.Width = m_CtlWidth
                        m_ctrl.Height = m_CtlHeight
                    End If
                End If
            End If
            m_ctrl.Cursor = Cursors.Default
            isDrag = False
            m_Moving = False
        Catch ee As Exception
            ShowMsgBox(ee.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' sender is used late-bound, so it must expose Width and Height. Right and Down grow it by 3
    ''' and 2 pixels. Left and Up shrink it only while the width exceeds 30 or the height exceeds
    ''' 20.
    ''' </summary>
    Private Sub KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Right Then
            sender.Width = sender.Width + 3
        End If
        If e.KeyCode = Keys.Left Then
            If sender.Width > 30 Then
                sender.Width = sender.Width - 3
            End If
        End If
        If e.KeyCode = Keys.Down Then
            sender.Height = sender.Height + 2
        End If
        If e.KeyCode = Keys.Up Then
            If sender.Height > 20 Then
                sender.Height = sender.Height - 2
            End If
        End If

    End Sub

End Class
