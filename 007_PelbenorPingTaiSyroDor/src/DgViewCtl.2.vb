' Builds a report filter expression for one field from the filter rows stored under the "Filter"
' key of a Hashtable, appending one condition per matching row in collection order. Each condition
' is put together from the row's operator code, its value and the delimiter string returned by
' BaseFunction.GetDataTyepStr, while QuoteFilterValue doubles single quotes inside delimited
' values. Any failure is reported in a message box and an empty string is returned.
Imports Pelbenor.PingTai.FormConfig
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.DormeZo
Imports CalsaVan.PingTai.SoftTools
Imports PelbeNor.PingTai.ListGrid
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.SelvaBex
Partial Public Class DgViewCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns "" when Ht is Nothing, has no "Filter" entry, holds an empty collection or no row's
    ''' MapName equals FieldName. Otherwise each matching row adds FLuoJi, then FKuoHao, then its
    ''' condition on Fstr, then FFanKuoHao.
    ''' </summary>
    Private Function GetFilterStrForRpt(ByVal Fstr As String, ByVal FieldName As String, ByVal Ht As Hashtable) As String
        Try
            If Ht Is Nothing Then Return ""
            Dim ReStr As String = ""
            Dim FilterColl As Collection

            If Ht.Contains("Filter") Then
                FilterColl = DirectCast(Ht("Filter"), Collection)
            Else
                Return ""
            End If
            If FilterColl.Count = 0 Then Return ""
            Dim I As Integer, DataTypeStr As String
            ' The loop runs from 1 because a VB Collection is indexed from 1.
            For I = 1 To FilterColl.Count
                If FieldName = FilterColl(I)!MapName Then
                    ' DataTypeStr goes on both sides of the value, so delimited types get quoted
                    ' literals and an empty delimiter leaves the value bare.
                    DataTypeStr = BaseFunction.GetDataTyepStr(FilterColl, I)
                    ' For CbxOrOtherBase rows the comparison codes match on year and month only,
                    ' so any day within the month gives the same result.
                    If FilterColl(I)!ColType = PelbeNorEnum.ColumnType.CbxOrOtherBase Then
                        Select Case FilterColl(I)!FRe
                            Case "-306"
                                ' Both sides become Year*12+Month, so consecutive months differ by
                                ' exactly 1 even across a year boundary: December of year Y is
                                ' Y*12+12 and January of Y+1 is Y*12+13. FValue must convert to a
                                ' date, or Year throws and the Catch returns "".
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & "year(" & Fstr & ")*12 +month(" & Fstr & ") =" & Year(FilterColl(I)!FValue) * 12 + Month(FilterColl(I)!FValue) & FilterColl(I)!FFanKuoHao
                            Case "-307"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & "year(" & Fstr & ")*12 +month(" & Fstr & ") >=" & Year(FilterColl(I)!FValue) * 12 + Month(FilterColl(I)!FValue) & FilterColl(I)!FFanKuoHao
                            Case "-308"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & "year(" & Fstr & ")*12 +month(" & Fstr & ") <=" & Year(FilterColl(I)!FValue) * 12 + Month(FilterColl(I)!FValue) & FilterColl(I)!FFanKuoHao
                            Case "-309"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & "year(" & Fstr & ")*12 +month(" & Fstr & ") >" & Year(FilterColl(I)!FValue) * 12 + Month(FilterColl(I)!FValue) & FilterColl(I)!FFanKuoHao
                            Case "-310"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & "year(" & Fstr & ")*12 +month(" & Fstr & ") <" & Year(FilterColl(I)!FValue) * 12 + Month(FilterColl(I)!FValue) & FilterColl(I)!FFanKuoHao
                            Case "-311"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & "year(" & Fstr & ")*12 +month(" & Fstr & ") <>" & Year(FilterColl(I)!FValue) * 12 + Month(FilterColl(I)!FValue) & FilterColl(I)!FFanKuoHao
                            Case "-312"
                                ' The wildcards sit inside the delimiters, giving a
                                ' contains-match; with a quote delimiter and value ab this yields
                                ' like '%ab%'.
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & " like " & DataTypeStr & "%" & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & "%" & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-313"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & " not like " & DataTypeStr & "%" & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & "%" & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-314"
                                ' The null tests use neither FValue nor DataTypeStr.
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & " is null " & FilterColl(I)!FFanKuoHao
                            Case "-315"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & " is not null " & FilterColl(I)!FFanKuoHao
                            Case Else
                                ' Unknown codes fall back to month equality.
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & "year(" & Fstr & ")*12 +month(" & Fstr & ") =" & Year(FilterColl(I)!FValue) * 12 + Month(FilterColl(I)!FValue) & FilterColl(I)!FFanKuoHao
                        End Select
                    Else
                        ' For other column types the codes compare the full value: -306 =, -307
                        ' >=, -308 <=, -309 >, -310 <, -311 <>, -312 like, -313 not like, -314 is
                        ' null, -315 is not null.
                        Select Case FilterColl(I)!FRe
                            Case "-306"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & "=" & DataTypeStr & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-307"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & ">=" & DataTypeStr & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-308"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & "<=" & DataTypeStr & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-309"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & ">" & DataTypeStr & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-310"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & "<" & DataTypeStr & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-311"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & "<>" & DataTypeStr & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-312"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & " like " & DataTypeStr & "%" & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & "%" & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-313"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & " not like " & DataTypeStr & "%" & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & "%" & DataTypeStr & FilterColl(I)!FFanKuoHao
                            Case "-314"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & " is null " & FilterColl(I)!FFanKuoHao
                            Case "-315"
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & " is not null " & FilterColl(I)!FFanKuoHao
                            Case Else
                                ' Any code not listed is treated like -306, an equality test.
                                ReStr = ReStr & FilterColl(I)!FLuoJi & FilterColl(I)!FKuoHao & Fstr & "=" & DataTypeStr & QuoteFilterValue(FilterColl(I)!FValue, DataTypeStr) & DataTypeStr & FilterColl(I)!FFanKuoHao
                        End Select
                    End If
                End If
            Next
            Return ReStr
        Catch ex As Exception
            ' Exceptions, such as a Filter entry that is not a Collection or a non-date value in
            ' the month comparisons, are shown in full, and the caller gets an empty filter.
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Turns the value into text and escapes it only when it will be wrapped in single quotes.
    ''' </summary>
    Private Shared Function QuoteFilterValue(ByVal Value As Object, ByVal Delimiter As String) As String
        ' Convert.ToString turns Nothing into an empty string, so a missing value gives an empty
        ' literal and does not throw.
        Dim S As String = Convert.ToString(Value)
        ' Doubling the quote keeps the literal closed; with a quote delimiter, O'Neil becomes
        ' O''Neil, while an empty or non-quote delimiter leaves the text unchanged.
        If Not String.IsNullOrEmpty(Delimiter) AndAlso Delimiter.Contains("'") Then
            S = S.Replace("'", "''")
        End If
        Return S
    End Function

End Class
