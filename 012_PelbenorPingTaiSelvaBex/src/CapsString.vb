' ConvertToCapsString, which TaoDaExcelEx (￥name￥ cells) and TaoDaWord (￥HeadText￥ for amounts) call and no file
' defines: an amount written in Chinese capital numerals, as on bills and cheques.
Imports System.Text

Friend Module CapsString

    Private Const Digits As String = "零壹贰叁肆伍陆柒捌玖"

    ''' <summary>
    ''' 1234.56 gives 壹仟贰佰叁拾肆元伍角陆分, 100 gives 壹佰元整, 100010000.05 gives 壹亿零壹万元零伍分,
    ''' 0.5 gives 伍角整 and 0 gives 零元整; a negative amount starts with 负. The amount is rounded to fen
    ''' (two places). Nothing, DBNull or text that is no number gives "".
    ''' </summary>
    Public Function ConvertToCapsString(ByVal Amount As Object) As String
        If Amount Is Nothing OrElse IsDBNull(Amount) OrElse Not IsNumeric(Amount) Then Return ""
        Dim d As Decimal = Math.Round(CDec(Amount), 2, MidpointRounding.AwayFromZero)
        Dim Result As String = IIf(d < 0, "负", "")
        d = Math.Abs(d)
        Dim IntPart As Decimal = Decimal.Truncate(d)
        Dim Fen As Integer = CInt((d - IntPart) * 100)
        Dim Jiao As Integer = Fen \ 10
        Fen = Fen Mod 10
        If IntPart > 0 Then Result &= IntegerCaps(IntPart) & "元"
        If Jiao = 0 And Fen = 0 Then
            If IntPart = 0 Then Result &= "零元"
            Return Result & "整"
        End If
        If Jiao > 0 Then
            Result &= Digits(Jiao) & "角"
        ElseIf IntPart > 0 Then
            Result &= "零"
        End If
        If Fen > 0 Then
            Result &= Digits(Fen) & "分"
        Else
            Result &= "整"
        End If
        Return Result
    End Function

    ' Whole yuan: groups of four digits take 万, 亿, 万亿; a run of zeros between digits reads as one 零.
    Private Function IntegerCaps(ByVal n As Decimal) As String
        Dim Units() As String = {"", "拾", "佰", "仟"}
        Dim GroupUnits() As String = {"", "万", "亿", "万亿"}
        Dim s As String = n.ToString("0")
        Dim sb As New StringBuilder
        Dim Zero As Boolean = False
        Dim GroupHasDigit As Boolean = False
        For i As Integer = 0 To s.Length - 1
            Dim Pos As Integer = s.Length - 1 - i
            Dim Dgt As Integer = AscW(s(i)) - 48
            If Dgt = 0 Then
                Zero = True
            Else
                If Zero And sb.Length > 0 Then sb.Append("零")
                Zero = False
                GroupHasDigit = True
                sb.Append(Digits(Dgt)).Append(Units(Pos Mod 4))
            End If
            If Pos Mod 4 = 0 Then
                If GroupHasDigit And Pos \ 4 > 0 Then sb.Append(GroupUnits(Math.Min(Pos \ 4, 3)))
                GroupHasDigit = False
            End If
        Next
        Return sb.ToString()
    End Function

End Module
