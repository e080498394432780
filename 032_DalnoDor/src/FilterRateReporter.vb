' Recomputes the grid's filter result: Init must first bind the event source, then the filter-end
' handler re-runs the bill's SQL, counts rows checked in FHSFYLXYX, stamps every row with the
' total, and appends a summary row.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.BaseFunction
Public Class FilterRateReporter

    Private WithEvents m_Trans As BaseDGViewEvent

    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub

    Private Sub m_Trans_AEvShowFilterEnd(ByVal Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles m_Trans.AEvShowFilterEnd
        Try
            ' Cancelling the default fill lets this handler fill the grid itself.
            bCancel = True
            Dim ii As Integer
            Dim j As Integer = 0
            Dim d As DataSet = GetDataSet(m_Trans.m_Bill.m_SQLOrg, "DefaultTable")
            For ii = 0 To d.Tables(0).Rows.Count - 1
                If d.Tables(0).Rows(ii).Item("FHSFYLXYX").ToString() = "√" Then
                    j = j + 1
                End If

                ' The summary row is added after this loop, so it gets no total.
                d.Tables(0).Rows(ii).Item("FHZS") = d.Tables(0).Rows.Count
            Next
            Dim xs As Double
            If d.Tables(0).Rows.Count <> 0 Then
                ' For example, 3 checked of 8 rows gives 37.5%; with no rows xs stays 0.
                xs = RoundDec(j / d.Tables(0).Rows.Count * 100, 2)

            End If
            d.Tables(0).Rows.Add()
            d.Tables(0).Rows(d.Tables(0).Rows.Count - 1).Item("FHSJBH") = "有效率:" & xs & "%"
            d.AcceptChanges()
            Me.m_Trans.m_Bill.FillDataToGrid(d)
        Catch ex As Exception
           
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
