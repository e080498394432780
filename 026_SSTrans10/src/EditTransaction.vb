' Holds an event source given to Init in a WithEvents field.
Imports Pelbenor.PingTai.SyroDor

Public Class EditTransaction
    Private WithEvents m_Trans As BaseDGEvent
    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub

End Class
