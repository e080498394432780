' Checks the grid's required columns before a save and clears a selection flag once a timer fires.
' Each entry in m_HeadCol marks whether its column is required and sets the test for that column.
' Edit and dropdown columns must be non-blank, date columns must parse as a date, and any other
' column must have a nonzero numeric value. Every row but the last is checked strictly. The last
' row is treated as a possible entry row that may be left blank or, if only partly filled, kept
' only after the user confirms.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.BaseFunction
Imports PelbeNor.PingTai.PelbeNorDataView

Partial Public Class GalriFen
    Inherits PelbeNorDataGridView

#Region "成员函数"

    ''' <summary>
    ''' 必录检查,如果电脑比较慢。可以放到延时计时器来实现立即单元格变化
    ''' </summary>
    ''' <returns>0正常 1最后一行不要保存的提示 -1必录检查失败</returns>
    ''' <remarks></remarks>
    Public Function CheckMustInput(Optional ByVal ShowMsg As Boolean = True) As Integer
        Try
            ' m_HeadCol is indexed from 1. The first required cell that fails ends the whole check
            ' with -1, so later problems show up only after that one is fixed.
            For k = 1 To m_HeadCol.Count
                If m_HeadCol(k)("FMustInput") = 1 Then
                    ' Rows.Count - 2 leaves out the last row, which is judged separately below.
                    ' With 5 rows, rows 0 to 3 are checked here and row 4 later. Messages use j +
                    ' 1 so users see row numbers counted from 1.
                    For j = 0 To Rows.Count - 2
                        '如果是编辑列或者是下拉
                        If m_HeadCol(k)("ColType") = PelbeNorEnum.ColumnType.下拉或编辑列 Or m_HeadCol(k)("ColType") = PelbeNorEnum.ColumnType.编码下拉或编辑列 Then
                            If GetGridCellValue(j, m_HeadCol(k)("MapName")).ToString.Trim = "" Then
                                If ShowMsg Then
                                    ShowMsgBox("必须录入第" & j + 1 & "行的:" & m_HeadCol(k)("HeadText"))
                                End If

                                Return -1
                            End If
                            '如果是日期列
                        ElseIf m_HeadCol(k)("ColType") = PelbeNorEnum.ColumnType.格式化日期列 Then
                            If Not IsDate(GetGridCellValue(j, m_HeadCol(k)("MapName")).ToString) Then
                                If ShowMsg Then
                                    ShowMsgBox("必须录入第" & j + 1 & "行的:" & m_HeadCol(k)("HeadText"))
                                End If

                                Return -1
                            End If
                        Else
                            ' Val returns 0 for blank or non-numeric text as well as for a real
                            ' zero, so any of these fails a required numeric column.
                            If Val(GetGridCellValue(j, m_HeadCol(k)("MapName"))) = 0 Then
                                If ShowMsg Then
                                    ShowMsgBox("必须录入第" & j + 1 & "行的:" & m_HeadCol(k)("HeadText") & ",不允许为0")
                                End If

                                Return -1
                            End If
                        End If
                    Next
                End If
            Next

            '检查最后一行是不是为空
            Dim bool_last_row_empty As Boolean = True
            ' The flag starts True, so a grid with no required columns treats its last row as
            ' empty. This loop sets the flag to False and stops at the first required cell in the
            ' last row that holds a value.
            For k = 1 To m_HeadCol.Count
                If m_HeadCol(k)("FMustInput") = 1 Then
                    Dim j As Integer = Rows.Count - 1
                    If m_HeadCol(k)("ColType") = PelbeNorEnum.ColumnType.下拉或编辑列 Or m_HeadCol(k)("ColType") = PelbeNorEnum.ColumnType.编码下拉或编辑列 Then
                        If GetGridCellValue(j, m_HeadCol(k)("MapName")).ToString.Trim = "" Then
                            bool_last_row_empty = True
                        Else
                            bool_last_row_empty = False
                            Exit For
                        End If
                    ElseIf m_HeadCol(k)("ColType") = PelbeNorEnum.ColumnType.格式化日期列 Then
                        If Not IsDate(GetGridCellValue(j, m_HeadCol(k)("MapName")).ToString) Then
                            bool_last_row_empty = True
                        Else
                            bool_last_row_empty = False
                            Exit For
                        End If
                    Else
                        If Val(GetGridCellValue(j, m_HeadCol(k)("MapName"))) = 0 Then
                            bool_last_row_empty = True
                        Else
                            bool_last_row_empty = False
                            Exit For
                        End If
                    End If
                End If
            Next
            '如果最后一行不为空
            If bool_last_row_empty = False Then
                ' Runs only when the last row has at least one required value. Here the flag turns
                ' True and the loop stops at the first required cell still missing, so True now
                ' means incomplete rather than empty.
                For k = 1 To m_HeadCol.Count
                    If m_HeadCol(k)("FMustInput") = 1 Then
                        Dim j As Integer = Rows.Count - 1
                        If m_HeadCol(k)("ColType") = PelbeNorEnum.ColumnType.下拉或编辑列 Or m_HeadCol(k)("ColType") = PelbeNorEnum.ColumnType.编码下拉或编辑列 Then
                            If GetGridCellValue(j, m_HeadCol(k)("MapName")).ToString.Trim = "" Then
                                bool_last_row_empty = True
                                Exit For
                            Else
                                bool_last_row_empty = False
                            End If
                        ElseIf m_HeadCol(k)("ColType") = PelbeNorEnum.ColumnType.格式化日期列 Then
                            If Not IsDate(GetGridCellValue(j, m_HeadCol(k)("MapName")).ToString) Then
                                bool_last_row_empty = True
                                Exit For
                            Else
                                bool_last_row_empty = False
                            End If
                        Else
                            If Val(GetGridCellValue(j, m_HeadCol(k)("MapName"))) = 0 Then
                                bool_last_row_empty = True
                                Exit For

                            Else
                                bool_last_row_empty = False
                            End If
                        End If
                    End If
                Next
                If bool_last_row_empty = True Then
                    ' The user may keep an incomplete last row: No returns -1 and Yes returns 1.
                    ' This prompt is shown whatever ShowMsg is.
                    If ShowMsgBox("最后一行数据不完整，是否继续保存", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Return -1
                    Else
                        Return 1
                    End If

                Else
                    ' 0 means every required cell of the last row is filled, so that row counts
                    ' like any other.
                    Return 0
                End If


            End If
            ' Reached when every required cell of the last row is blank, which signals that the
            ' last row should not be saved.
            Return 1
        Catch ex As Exception
            ' Any exception is shown to the user and treated as a failed check.
            ShowMsgBox(ex.ToString)
            Return -1
        End Try

    End Function

#End Region

#Region "检查必录"

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Clearing the flag and stopping the timer makes each start of Timer1 a single delayed
        ' tick.
        m_TimerSelecting = False
        Timer1.Stop()
    End Sub

#End Region

End Class
