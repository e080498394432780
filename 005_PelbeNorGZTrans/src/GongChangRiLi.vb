' Shows and saves one year's month-by-month working-day calendar for the year picked in DT. On
' load and whenever the date changes, FillData reads that year's rows. If none are stored, FillDs
' builds twelve rows whose working-day counts come from CalDates. Save replaces the year's rows
' with what the grid holds.
Imports System.Windows.Forms
Public Class GongChangRiLi

    Private Sub GongChangRiLi_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            DG.m_TempID = 10026
            DG.m_TableName = "BsRiLi"
            DG.AllowUserToAddRows = False
            ' Set before FillData so that any generated defaults use the six-day week, where only
            ' Sundays are excluded.
            RadioButton2.Checked = True
            DG.InitRun()
            FillData()
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try

    End Sub

    Private Sub FillData()
        Try
            Dim Str As String = "select * from BsRiLi where fhyear=" & DT.Value.Year
            Dim Ds As DataSet = Pelbenor.PingTai.BaseFunction.GetDataSet(Str, "DefaultTable")
            If Ds.Tables(0).Rows.Count = 0 Then
                ' Generated rows exist only in the grid until Save writes them.
                FillDs(DT.Value.Year, Ds)
            End If
            DG.m_DataTable = Ds.Tables(0)
            Ds.Tables(0).DefaultView.AllowNew = False
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub FillDs(ByVal FYear As Integer, ByRef Ds As DataSet)
        Dim i As Integer
        For i = 1 To 12
            Dim Dr As DataRow = Ds.Tables(0).NewRow
            Dr("FHYear") = FYear
            Dr("FHMonth") = i
            Dr("FHJiXin") = CalDates(FYear, i)
            Dr("FHDays") = System.DateTime.DaysInMonth(FYear, i)
            ' Non-working days are the month's length minus its working days. For example, a
            ' 30-day month with 4 Sundays in six-day mode gives 26 and 4.
            Dr("FHXinJia") = Dr("FHDays") - Dr("FHJiXin")
            Ds.Tables(0).Rows.Add(Dr)
        Next
    End Sub
    Private Function CalDates(ByVal FYear As Integer, ByVal FMonth As Integer) As Integer

        Dim AllSundays As Integer
        Try
            Dim d As Date = CDate(FYear.ToString + "-" + FMonth.ToString + "-1")
            Dim i As Integer
            ' Walks 32 dates from the 1st. The month check drops dates that spill into the next
            ' month, so each month length is counted exactly.
            For i = 0 To 31
                If d.Month = FMonth Then
                    If RadioButton2.Checked Then
                        If d.DayOfWeek <> DayOfWeek.Sunday Then
                            AllSundays += 1
                        End If
                    Else
                        ' Five-day mode excludes both Saturday and Sunday.
                        If Not (d.DayOfWeek = DayOfWeek.Sunday Or d.DayOfWeek = DayOfWeek.Saturday) Then
                            AllSundays += 1
                        End If
                    End If

                End If
                d = d.AddDays(1)
            Next
            Return AllSundays
        Catch ex As Exception
            ' After this message the function falls through and returns 0.
            MsgBox("日期计算错误" + ex.ToString)
        End Try

    End Function

    Private Sub DT_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DT.ValueChanged
        FillData()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Save()
    End Sub
    Private Sub Save()
        Try
            ' Deleting the year first makes the following insert SQL replace the stored rows
            ' instead of duplicating them.
            Dim Str As String = "delete from bsrili where fhyear=" & DT.Value.Year
            Str &= vbCrLf & DG.GetInsertUpdateSQL()
            If Str <> "" Then
                Pelbenor.PingTai.BaseFunction.ExecNoReturn(Str)
                Pelbenor.PingTai.BaseFunction.ShowMsgSaveSuccess()
            End If
        Catch ex As Exception
            Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
