' Formula fields (job 035-8): BaseFunction.ExecFormula / CreateAndExecFormula as 006, 007 and 008 call them.
Public Class Part035_FormulaTests
    ''' <summary>
    ''' This is the last argument of every CreateAndExecFormula call here, and it holds only
    ''' FHShowFormula set to 0.
    ''' </summary>
    Private Shared Function NoShow() As Hashtable
        Dim ht As New Hashtable
        ht("FHShowFormula") = 0
        Return ht
    End Function

    <Fact>
    Public Sub ExecFormula_evaluates_a_VBScript_expression()
        Assert.Equal(7.5, BaseFunction.ExecFormula("3*2.5"))
        ' VBScript precedence: ^ before unary minus and * /, \ and Mod after them; ` stands for ".
        Assert.Equal(-4.0, BaseFunction.ExecFormula("-2^2"))
        ' Traced: (1+2)=3 and 3^2=9, so 3*9=27; 27\2=13; 13 Mod 5=3; Len("ab")=2; 3-2=1.
        Assert.Equal(1.0, BaseFunction.ExecFormula("(1+2)*3^2 \ 2 Mod 5 - Len(`ab`)"))
    End Sub

    <Fact>
    Public Sub ExecFormula_gives_zero_for_a_script_error()
        Assert.Equal(0.0, BaseFunction.ExecFormula("3*"))
    End Sub

    <Fact>
    Public Sub CreateAndExecFormula_puts_field_values_in_place_of_their_names()
        Dim v As New Hashtable
        v("Qty") = "3"
        v("Price") = "2.5"
        ' [Qty] and [Price] are replaced by "3" and "2.5", so the formula run is 3*2.5 and gives
        ' 7.5.
        Assert.Equal(7.5, BaseFunction.CreateAndExecFormula("[Qty]*[Price]", "FEAmount", v, NoShow()))
    End Sub

    <Fact>
    Public Sub CreateAndExecFormula_runs_an_If_body_that_assigns_the_result_name()
        Dim body As String = "Dim amount" & vbCrLf &
                             "amount = [Qty]*[Price]" & vbCrLf &
                             "If [Qty] >= 100 Then" & vbCrLf &
                             "   FEAmount = Round(amount * 0.9, 2)" & vbCrLf &
                             "ElseIf [Qty] < 0 Then" & vbCrLf &
                             "   FEAmount = 0" & vbCrLf &
                             "Else" & vbCrLf &
                             "   FEAmount = amount" & vbCrLf &
                             "End If"
        Dim v As New Hashtable
        v("Price") = "2.5"
        v("Qty") = "120"
        ' Qty 120 takes the first branch: 120*2.5=300, then Round(300*0.9, 2)=270. Qty 12 takes
        ' the Else branch and gives 12*2.5=30.
        Assert.Equal(270.0, BaseFunction.CreateAndExecFormula(body, "FEAmount", v, NoShow()))
        v("Qty") = "12"
        Assert.Equal(30.0, BaseFunction.CreateAndExecFormula(body, "FEAmount", v, NoShow()))
    End Sub
End Class
