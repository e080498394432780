' Dialog for picking template fields and saving the pick. On load it shows the saved comma list in
' TextBox1, with headings in place of mapping names. Button1 runs CanShu.CanShu as a query, lets
' the user select several rows, and fills TextBox1 with their headings and Value with their
' mapping names in the same order. Button3 puts Value into CanShu3 at #FValue# and executes it;
' Button2 closes without saving.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.ElsaNix.ClsSelectItem
Public Class frmShowHeadText
    Public m_TempID As Integer
    Public CanShu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim HeadCol As New Collection
            Dim RecCount As Integer
            Dim Condition As String = "SELECT * FROM BSTEMPLATE WHERE FTYPE=" + m_TempID.ToString + "  order by findex "
            Dim Ds As DataSet = GetDataSet(CanShu.CanShu, "DefaultTable")
            HeadCol.Add(PackageHeadText("HeadText", "字段名", True))
            HeadCol.Add(PackageHeadText("MapName", "字段", False))
            Dim HeadCol2 = SelectItemMutiSelect(HeadCol, Ds, Me.Name, RecCount)
            ' The selected rows are used only when RecCount comes back as 1; otherwise TextBox1
            ' and Value are left as they were.
            If RecCount = 1 Then
                Dim i As Integer
                ' The returned collection is 1-based; the first item starts both lists and each
                ' later one adds a comma, so headings A, B with names x, y give "A,B" and "x,y".
                For i = 1 To HeadCol2.Count
                    If (i = 1) Then
                        TextBox1.Text = HeadCol2.Item(i).Item("HeadText")
                        Value = HeadCol2.Item(i).Item("MapName")
                         
                    Else
                        TextBox1.Text = TextBox1.Text + "," + HeadCol2.Item(i).Item("HeadText")
                        Value = Value + "," + HeadCol2.Item(i).Item("MapName")
                    End If
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    Private Value As String
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim cmdtxt As String
        Try
            ' If Button1 produced no selection, Value is Nothing and String.Replace removes
            ' #FValue# from the command.
            cmdtxt = CanShu.CanShu3.Replace("#FValue#", Value)
            ExecNoReturn(cmdtxt)
            ShowMsgSaveSuccess()
            Me.Close()
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
       
    End Sub

    Private Sub frmShowHeadText_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim Dt As DataTable
            Dim cmdtxt As String = "select FHCanShu2 from PTBaseFunctionExec where FHTempID=" + m_TempID.ToString + " and fhfuncnoid=11 and fheventnoid=85"
            Dim str As String
            Dt = GetDataTable(cmdtxt, "DefaultTable")

            If Dt.Rows.Count > 0 Then
                str = Dt.Rows(0).Item("FHCanShu2")
                ' Commas in the saved list become "','", so "x,y" gives mapname in ('x','y').
                cmdtxt = "select * from bstemplate where ftype=" + m_TempID.ToString + "  and mapname in ('" + Dt.Rows(0).Item("FHCanShu2").ToString.Replace(",", "','") + "')"
                Dt = GetDataTable(cmdtxt, "DefaultTable")
                Dim i As Integer
                Dim names() As String = str.Split(","c)
                ' names stays unchanged for matching while parts collects the replacements, so an
                ' entry with no matching row keeps its mapping name: saved "x,y" with only x found
                ' as heading A shows "A,y".
                Dim parts() As String = str.Split(","c)
                For i = 0 To Dt.Rows.Count - 1
                    ' Each saved entry equal to a mapping name is replaced by its heading, so the
                    ' separators and the saved order are kept.
                    For j As Integer = 0 To names.Length - 1
                        If names(j) = Dt.Rows(i).Item("MapName").ToString Then parts(j) = Dt.Rows(i).Item("HeadText").ToString
                    Next
                    TextBox1.Text = String.Join(",", parts)
                Next

            End If

        Catch ex As Exception

            ShowMsgBox(ex.ToString)

        End Try

    End Sub
End Class
