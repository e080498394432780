''' <summary>
''' Init stores the given object as a BaseDGEvent event source; no handlers are attached here.
''' </summary>
Public Class BaseEdit
    Private WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseDGEvent
    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub
End Class
