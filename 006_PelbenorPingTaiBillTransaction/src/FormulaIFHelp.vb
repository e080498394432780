''' <summary>
''' Help window for the IF-formula feature. On load it fills Label1 with the usage rules and
''' TextBox2 with a sample script built on the [数量] field. Button1 runs a similar script after
''' replacing [数量] with Val of TextBox1, so non-numeric text becomes 0. Entering 5 gives "if
''' 5&lt;10", which takes the branch setting FEQty to 0, while 12 sets FEQty to 12. The script goes
''' to CreateAndExecFormula with FEQty as the result name, an empty parameter table and
''' FHShowFormula set to 0, and the returned value replaces TextBox1's text. Button2 closes the
''' form, and any exception is shown through ShowMsgBox.
''' </summary>
Public Class FormulaIFHelp

    Private Sub FormulaIFHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Label1.Text = "1、注意每句结束必须以回车换行" & vbCrLf & _
                            "2、本例假设在[数量]字段建立公式." & vbCrLf & _
                            "3、返回结果用[数量=]表示，返回的结果会回填到原对应的字段." & vbCrLf & _
                            "4、msgbox行表示提示信息" & vbCrLf & _
                            "5、请分别用一个小于10和一个大于10的数字测试"

            Me.TextBox2.Text = "if  [数量]<10  then " & vbCrLf & _
                                "   msgbox ""数量小于10"" " & vbCrLf & _
                                "   数量=0 " & vbCrLf & _
                                "else " & vbCrLf & _
                                "   数量=[数量] " & vbCrLf & _
                                "end if "

        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim sTempSQL As String = "if  [数量]<10  then " & vbCrLf & _
                                "msgbox ""数量小于10"" " & vbCrLf & _
                                "FEQty=0 " & vbCrLf & _
                                " else " & vbCrLf & _
                                "   FEQty=[数量] " & vbCrLf & _
                                " end if "
            sTempSQL = sTempSQL.Replace("[数量]", Val(Me.TextBox1.Text))
            Dim PrmTable As New Hashtable
            Dim PrmSystem As New Hashtable
            PrmSystem("FHShowFormula") = 0
            Me.TextBox1.Text = CreateAndExecFormula(sTempSQL, "FEQty", PrmTable, PrmSystem)
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
