' Builds the FROM part of a SQL query from the rows of BsJiSuanZiLiao, one view per row, where
' each row supplies a view code (FHFNo) and an alias (FHQianZhui). View 10018 is the base table,
' and every other row is left-joined to it. The join condition depends on the code, or else on
' FHSum.
Imports System.Data.SqlClient
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Module ModFunction
    ''' <summary>
    ''' The alias of the 10018 row is also written back through m_QianZhui so callers can qualify
    ''' columns of the base view. The result ends in " where 1=1 " so callers can append " and ..."
    ''' conditions.
    ''' </summary>
    Function CreatestrFrom(ByRef m_QianZhui As String) As String
        Try
            Dim str10018 As String = ""
            Dim str1007 As String = ""
            Dim strDateHf As String = ""
            Dim str10021 As String = ""
            Dim strFrom As String
            ' Ordering by fid fixes the order in which the joins are appended in the second loop.
            Dim strSQL As String = "select * from BsJiSuanZiLiao order by fid"
            Dim DataSetcx As DataSet = PelbeNor.PingTai.BaseFunction.GetDataSet(strSQL, "DefaultTable")
            Dim i As Integer
            ' The first pass collects the aliases of the base view and of view 1007 before any
            ' join is written, since later joins refer to them. If a code appears more than once,
            ' the last row wins. A missing code leaves its alias as "".
            For i = 0 To DataSetcx.Tables(0).Rows.Count - 1
                If DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") = "10018" Then
                    str10018 = DataSetcx.Tables(0).Rows.Item(i).Item("FHQianZhui")
                    m_QianZhui = str10018
                End If
                If DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") = "1007" Then
                    strDateHf = DataSetcx.Tables(0).Rows.Item(i).Item("FHQianZhui")
                End If
                If DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") = "10021" Then
                    str10021 = DataSetcx.Tables(0).Rows.Item(i).Item("FHQianZhui")
                End If
            Next
            strFrom = " from view10018 " & str10018
            For i = 0 To DataSetcx.Tables(0).Rows.Count - 1
                ' The 10018 row is skipped here because it is already the base of the FROM.
                If DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") <> "10018" Then
                    ' str1007 is reused as the current row's own alias in every branch, not only
                    ' for view 1007.
                    If DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") = "1007" Then
                        str1007 = DataSetcx.Tables(0).Rows.Item(i).Item("FHQianZhui")
                        strFrom = strFrom & vbCrLf & " left join view" & DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") & " " & str1007 & " on " & str10018 & ".FHEmpNo_FHEmpNoID=" & str1007 & ".FID "
                    ElseIf DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") = "1036" Then
                        str1007 = DataSetcx.Tables(0).Rows.Item(i).Item("FHQianZhui")
                        ' View 1036 links to the 1007 alias through FParentID rather than to the
                        ' base view.
                        strFrom = strFrom & vbCrLf & " left join view" & DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") & " " & str1007 & " on " & strDateHf & ".FParentID=" & str1007 & ".FID "
                    ElseIf DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") = "10026" Then
                        str1007 = DataSetcx.Tables(0).Rows.Item(i).Item("FHQianZhui")
                        strFrom = strFrom & vbCrLf & " left join view" & DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") & " " & str1007 & " on   year(" & str10018 & ".FHDate)=" & str1007 & ".FHYear and month(" & str10018 & ".FHDate)=" & str1007 & ".FHMonth"
                    ElseIf DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") = "10021" Then
                        str1007 = DataSetcx.Tables(0).Rows.Item(i).Item("FHQianZhui")
                        strFrom = strFrom & vbCrLf & " left join view" & DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") & " " & str1007 & " on   year(" & str10018 & ".FHDate)=" & str1007 & ".FHYear and month(" & str10018 & ".FHDate)=" & str1007 & ".FHMonth and " & str10018 & ".FHEmpNo_FHEmpNoID=" & str1007 & ".FHEmpNo_FHEmpNoID"
                    ElseIf DataSetcx.Tables(0).Rows.Item(i).Item("FHSum") = 0 Then
                        str1007 = DataSetcx.Tables(0).Rows.Item(i).Item("FHQianZhui")
                        strFrom = strFrom & vbCrLf & " left join view" & DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") & " " & str1007 & " on " & str10018 & ".FHEmpNo_FHEmpNoID=" & str1007 & ".FHEmpNo_FHEmpNoID and year(" & str10018 & ".FHDate)=" & "year(" & str1007 & ".FHDate) and month(" & str10018 & ".FHDate)=" & "month(" & str1007 & ".FHDate)"
                    Else
                        ' Any nonzero FHSum instead matches the base date against the view's FYear
                        ' and FMonth columns.
                        str1007 = DataSetcx.Tables(0).Rows.Item(i).Item("FHQianZhui")
                        strFrom = strFrom & vbCrLf & " left join view" & DataSetcx.Tables(0).Rows.Item(i).Item("FHFNo") & " " & str1007 & " on " & str10018 & ".FHEmpNo_FHEmpNoID=" & str1007 & ".FHEmpNo_FHEmpNoID and year(" & str10018 & ".FHDate)=" & str1007 & ".FYear and month(" & str10018 & ".FHDate)=" & str1007 & ".FMonth"
                    End If
                End If
            Next
            Return strFrom & "  where 1=1 "
        Catch ex As Exception
            ' On any error the user sees the message, and the error is passed on to the caller
            ' instead of a FROM clause.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Throw
        End Try
    End Function
End Module
