''' <summary>
''' One bar of the Gantt chart: the row it is drawn in (Index, labelled RowText), its time span,
''' its colours and the data row it stands for.
''' </summary>
Public Class BarInformation
    Public RowText As String
    Public FromTime As DateTime
    Public ToTime As DateTime
    Public Color As Color
    Public HoverColor As Color
    Public Index As Integer
    Public m_DataRow As DataRow

    Public Sub New(ByVal RowText As String, ByVal FromTime As DateTime, ByVal ToTime As DateTime, ByVal Color As Color, ByVal HoverColor As Color, ByVal Index As Integer, Optional ByVal Row As DataRow = Nothing)
        Me.RowText = RowText
        Me.FromTime = FromTime
        Me.ToTime = ToTime
        Me.Color = Color
        Me.HoverColor = HoverColor
        Me.Index = Index
        Me.m_DataRow = Row
    End Sub
End Class
