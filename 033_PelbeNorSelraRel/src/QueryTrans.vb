''' <summary>
''' Listens to a grid-view event source set through Init and reacts when its filter dialog closes.
''' For template 10085, if the bill's current query returns no rows, it builds a query from the
''' filter's FHMenZen value, cancels the default handling and fills the grid itself.
''' </summary>
Public Class QueryTrans
    Private WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseDGViewEvent

    Public Sub Init(ByVal o As Object)
        ' Init must run before events arrive, because assigning the WithEvents field is what
        ' connects the handler below.
        m_Trans = o
    End Sub

    Private Sub m_Trans_AEvShowFilterEnd(ByVal Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles m_Trans.AEvShowFilterEnd
        Try
            If m_Trans.m_Bill.m_TempID = 10085 Then
                ' The fallback runs only when the current query returns no rows.
                If Pelbenor.PingTai.BaseFunction.ExecReturnRowCount(m_Trans.m_Bill.m_SQL) = 0 Then
                    Dim Filter As Collection = CType(Ht("Filter"), Collection)
                    If Filter Is Nothing = False Then
                        Dim i As Integer
                        For i = 1 To Filter.Count
                            If Filter(i)("MapName") = "FHMenZen" And Filter(i)("FValue") <> "" Then
                                Dim strSQL As String
                                strSQL = "select 0 FID, a.FID FHMenZen_FHMenZenID, a.FNo FHMenZen,b.FHName FHItemNo_FHItemName,a.FName FHMenZen_FName,b.FID FHItemNo_FHItemNoID,b.fno FHItemNo," & Pelbenor.PingTai.PelbeNorEnum.g_BranchID & "FHBranch_FHBranchID"
                                ' Single quotes are doubled so the filter value stays inside its
                                ' string literal.
                                strSQL = strSQL & vbCrLf & "from TGroup a ,BsItem b where a.ftype=9 and a.fno='" & Replace(Filter(i)("FValue") & "", "'", "''") & "'"
                                bCancel = True
                                m_Trans.m_Bill.m_SQL = strSQL
                                m_Trans.m_Bill.FillDataToGrid(Pelbenor.PingTai.BaseFunction.GetDataSet(strSQL, "DefaultTable"))
                                ' Only the first matching filter entry is used.
                                Exit For
                            End If
                        Next i
                    End If
                End If
            End If
        Catch ex As Exception
            Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
