Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.RalteZa
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.FlowCtl
Public Class BillTran
    ''' <summary>
    ''' WithEvents lets this class handle events raised by the object given to Init; the field stays
    ''' Nothing until Init runs.
    ''' </summary>
    Dim WithEvents m_Trans As BaseTextDGEvent

    ''' <summary>
    ''' Calling Init again replaces the event source.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        ' The cast throws unless obj is a BaseTextDGEvent.
        m_Trans = CType(obj, BaseTextDGEvent)
    End Sub
End Class
