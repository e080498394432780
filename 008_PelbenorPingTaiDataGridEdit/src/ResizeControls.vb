' Lets a design surface move and resize one child control at a time with the mouse or the arrow
' keys, and keeps a modal property-grid editor that picks a menu row. Constructing ResizeControls
' hooks the control's mouse and key events and unhooks the previous instance through the shared
' reference, so only the latest selection responds. MouseDown records the grab point and picks
' move or resize mode, and MouseMove applies that mode while the left button is held. MouseUp
' snaps a move to the grid, clears the mode and raises MouseUpEnd.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Data
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Drawing.Printing
Imports Pelbenor.PingTai.BaseFunction.ClsPublicVar
Imports Pelbenor.PingTai.BaseFunction.ClsPublicFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum.EnumInterface
Imports Pelbenor.PingTai.PelbeNorPublicEnum.EnumLogic
Imports Pelbenor.PingTai.BaseFunction
Public Class ResizeControls
    Public m_ctrl As Control ' A form or container
    Private frm As Control   ' The form or container
    Private isDrag As Boolean
    Private m_Top As Integer
    Private m_left As Integer
    Private m_CtlLeft As Integer
    Private m_CtlTop As Integer
    Private m_CtlWidth As Integer
    Private m_CtlHeight As Integer
    Private m_Moving As Boolean
    Public Event MouseUpEnd()
    Private IsMoving As Boolean
    Private theRectangle As System.Drawing.Rectangle
    ' The control that has the handles now; a new selection releases the one before.
    Private Shared s_Current As ResizeControls

    ''' <summary>
    ''' Selects ctrl inside container for moving (drag), resizing (drag within 10 px of the right or
    ''' bottom edge) and arrow-key steps; MouseUpEnd is raised when a drag ends.
    ''' </summary>
    Public Sub New(ByVal ctrl As Control, ByVal container As Control)
        ' The old instance must be released before the shared reference is replaced, or its
        ' control would keep reacting to mouse and keys.
        If s_Current IsNot Nothing Then s_Current.Release()
        s_Current = Me
        m_ctrl = ctrl
        frm = container
        AddHandler m_ctrl.MouseDown, AddressOf MouseDown
        AddHandler m_ctrl.MouseMove, AddressOf MouseMove
        AddHandler m_ctrl.MouseUp, AddressOf MouseUp
        AddHandler m_ctrl.KeyDown, AddressOf KeyDown
        m_ctrl.Focus()
    End Sub

    ''' <summary>
    ''' Removes exactly the four handlers that New added, so a released instance no longer reacts to
    ''' its control.
    ''' </summary>
    Private Sub Release()
        RemoveHandler m_ctrl.MouseDown, AddressOf MouseDown
        RemoveHandler m_ctrl.MouseMove, AddressOf MouseMove
        RemoveHandler m_ctrl.MouseUp, AddressOf MouseUp
        RemoveHandler m_ctrl.KeyDown, AddressOf KeyDown
    End Sub

    Private Sub MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not isDrag Then Exit Sub
        If IsMoving Then
            ' Mouse coordinates are relative to the control, so adding the offset from the grab
            ' point moves the control by the pointer's travel; grabbed at X 20 with the pointer
            ' now at X 35, Left grows by 15.
            m_ctrl.Left = m_ctrl.Left + e.X - m_left
            m_ctrl.Top = m_ctrl.Top + e.Y - m_Top
        Else
            ' In resize mode the pointer position becomes the new size, so the right or bottom
            ' edge follows the mouse; a width of 30 or less or a height of 20 or less is ignored,
            ' and the last larger value stays.
            If e.X > 30 Then m_ctrl.Width = e.X
            If e.Y > 20 Then m_ctrl.Height = e.Y
        End If
    End Sub

    ''' <summary>
    ''' The end of a drag snaps the control to the 8 px (left) / 7 px (top) grid of the keys.
    ''' </summary>
    Private Sub MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not isDrag Then Exit Sub
        isDrag = False
        If IsMoving Then
            ' CInt rounds to the nearest step: Left 61 gives 7.625, which rounds to 8, so Left
            ' becomes 64; Top 30 gives about 4.29, which rounds to 4, so Top becomes 28.
            m_ctrl.Left = CInt(m_ctrl.Left / 8) * 8
            m_ctrl.Top = CInt(m_ctrl.Top / 7) * 7
        End If
        IsMoving = False
        RaiseEvent MouseUpEnd()
    End Sub

    Private Sub MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If frm Is Nothing Then
                Exit Sub
            End If

            If e.Button = MouseButtons.Left Then
                isDrag = True
                m_Top = e.Y
                m_left = e.X
            End If

            ' A press more than 10 px inside both the right and the bottom edge means move,
            ' otherwise resize; on a 100 px wide control a press at X 95 leaves 5 px, so it
            ' resizes.
            If m_ctrl.Width - e.X > 10 And m_ctrl.Height - e.Y > 10 Then
                IsMoving = True
            End If
        Catch ex As Exception

            ' Any failure is shown to the user as the full exception text instead of leaving the
            ' event handler.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)

        End Try
    End Sub

    ''' <summary>
    ''' sender is typed Object, so the left, top, Width and Height accesses below are late-bound on
    ''' whichever control raised the key.
    ''' </summary>
    Private Sub KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyCode = Keys.Right And e.Control = False Then
            ' Snaps to the 8 px grid and then steps one cell, but only while the control stays
            ' more than one step short of the container's right edge; Left 61 becomes 72.
            If sender.left + 8 < frm.Width - 8 Then
                sender.left = CInt(sender.left / 8) * 8 + 8
            End If
        End If

        If e.KeyCode = Keys.Left And e.Control = False Then
            If sender.left - 8 > 0 Then
                sender.left = CInt(sender.left / 8) * 8 - 8
            End If
        End If

        If e.KeyCode = Keys.Down And e.Control = False Then

            ' The same rule applies vertically, with 7 px cells checked against the container
            ' height.
            If sender.top + 7 < frm.Height - 7 Then
                sender.top = CInt(sender.top / 7) * 7 + 7
            End If
        End If

        If e.KeyCode = Keys.Up And e.Control = False Then
            If sender.top - 7 > 0 Then
                sender.top = CInt(sender.top / 7) * 7 - 7
            End If
        End If

        If e.KeyCode = Keys.Right And e.Control = True Then
            ' Ctrl+arrows resize instead, with width in 4 px steps and height in 7 px steps;
            ' growing has no upper bound.
            sender.Width = CInt(sender.Width / 4) * 4 + 4
        End If

        If e.KeyCode = Keys.Left And e.Control = True Then
            ' Shrinking stops once the width is 30 or less, the same floor that the mouse resize
            ' keeps.
            If sender.Width > 30 Then
                sender.Width = CInt(sender.Width / 4) * 4 - 4
            End If
        End If

        If e.KeyCode = Keys.Down And e.Control = True Then

            sender.Height = CInt(sender.Height / 7) * 7 + 7
        End If

        If e.KeyCode = Keys.Up And e.Control = True Then
            If sender.Height > 20 Then
                sender.Height = CInt(sender.Height / 7) * 7 - 7
            End If
        End If

    End Sub

End Class

' SysMenuSelector is built once, in 015 (C#, namespace FlowCtl); this copy stays out of the build.
#If SYSMENUSELECTOR_IN_008 Then
Public Class SysMenuSelector
    Inherits UITypeEditor


    Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

        Dim IsOk As Integer
        Dim rowRet As DataRow

        ' Without a context, an instance and a provider, the value comes back unchanged.
        If Not context Is Nothing AndAlso Not context.Instance Is Nothing AndAlso Not provider Is Nothing Then

            rowRet = Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelItemTreeViewList(-115, "FlowCtlMenuSelected", IsOk, "", -100)

            ' Only an IsOk of 1 after the selection call counts as a choice; the chosen DataRow
            ' then replaces the value, otherwise the old value stays.
            If IsOk = 1 Then
                Return rowRet
            Else
                Return value
            End If

        Else
            Return value
        End If

    End Function

    Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
            ' Modal style makes the property grid show a button that opens EditValue; without a
            ' context, the base style applies.
            Return UITypeEditorEditStyle.Modal
        Else
            Return MyBase.GetEditStyle(context)
        End If
    End Function

    Public Overrides ReadOnly Property IsDropDownResizable() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
#End If
