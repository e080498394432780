' Gives the quote character for a SQL literal of a header column: empty for Numeric,
' DecimalSumText, Decimal and SumUpText, a single quote for any other type. The column is found by
' its index or by a mapping name passed through GetCtlIndex.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Module ModPub

    Public Function GetColtypeStr(ByVal Col As Collection, ByVal Findex As Integer) As String
        If Col.Item(Findex)("ColType") = ColumnType.Numeric Or Col.Item(Findex)("ColType") = ColumnType.DecimalSumText Then
            Return ""
        ElseIf Col.Item(Findex)("ColType") = ColumnType.Decimal Or Col.Item(Findex)("ColType") = ColumnType.SumUpText Then
            Return ""
        Else
            Return "'"
        End If
    End Function

    Public Function GetColtypeStr(ByVal Col As Collection, ByVal MapName As String) As String
        Dim FIndex As Integer = GetCtlIndex(Col, MapName)
        Return GetColtypeStr(Col, FIndex)
    End Function
End Module
