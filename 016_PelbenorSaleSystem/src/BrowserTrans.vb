' Keeps an event-enabled BaseTreeBillEvent reference, which Init sets from any object passed in.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.BaseFunction

Public Class BrowserTrans
    Private WithEvents m_Trans As BaseTreeBillEvent


#Region " ≥ı ºªØ "

    Public Sub Init(ByVal obj As Object)
        ' Object converts implicitly here, so an incompatible argument fails at runtime; Nothing
        ' simply clears the reference.
        m_Trans = obj
    End Sub


#End Region

End Class
