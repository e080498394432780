' Keeps a grid-view event source passed to Init, and handles none of its events.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor

Public Class QueryTransaction
    'New注册方法
    Private WithEvents m_Trans As BaseDGViewEvent

    Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub

End Class
