' Stores Init's object as a text-event source; defines no handlers.
Imports Pelbenor.PingTai.SyroDor

Public Class YingShouKuan

    Private WithEvents m_trans As BaseTextEvent
    Public Sub Init(ByVal obj As Object)
        m_trans = obj
    End Sub
    
End Class
