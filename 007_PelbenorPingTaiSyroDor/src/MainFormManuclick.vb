''' <summary>
''' Relays menu-click notifications as events. ManuClick takes bCancel ByVal, so a subscriber's
''' change never reaches the caller. ManuClickEx passes bCancel, ShowInMidi and Parcol ByRef, so
''' subscribers can change them and the caller reads them after the call.
''' </summary>
Public Class MainFormManuclick

    Public Event AEvManuClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal bCancel As Boolean)
    Public Event AEvManuClickEx(ByVal FID As Integer, ByRef bCancel As Boolean, ByRef ShowInMidi As Integer, ByVal FParent As Object, ByRef Parcol As Hashtable)
    Public Event AEvFormLoadEnd()

    Public Sub ManuClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal bCancel As Boolean)
        RaiseEvent AEvManuClick(sender, e, bCancel)
    End Sub

    Public Sub ManuClickEx(ByVal FID As Integer, ByRef bCancel As Boolean, ByRef ShowInMidi As Integer, ByVal FParent As Object, ByRef Parcol As Hashtable)
        RaiseEvent AEvManuClickEx(FID, bCancel, ShowInMidi, FParent, Parcol)
    End Sub

    Public Sub FormLoadEnd()
        RaiseEvent AEvFormLoadEnd()
    End Sub

End Class
