''' <summary>
''' Init casts the passed object to its event type and keeps it in a WithEvents field.
''' </summary>
Public Class EditTransaction
    Private WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseDGEvent
    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub
End Class
