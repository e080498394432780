' Partial GalriFen class that fills configured default values into a grid row, usually the newly
' added last one. SetDValue walks the column descriptors in m_HeadCol and reads each one's
' MapName, DValue, ColType and FHFormat. It writes a default only into a cell that still counts as
' empty. DValue is either a keyword, resolved from the system time, the previous row or session
' globals, or a literal that is copied as is.
Option Explicit On 

Imports System.Data.SqlClient
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Microsoft.VisualBasic

Partial Public Class GalriFen
    Inherits PelbeNorDataGridView

    ''' <summary>
    ''' Writes defaults into row FRow; ReSet lets a row other than the last be filled again, and the
    ''' m_DisableSetDValue flag suppresses the whole fill.
    ''' </summary>
    Private Sub SetDValue(ByVal FRow As Integer, Optional ByVal ReSet As Boolean = False)
        Try
            If Me.ReadOnly Then Exit Sub
            If m_DisableSetDValue = True Then Exit Sub

            Dim Rtn As String
            Dim HIndex As Integer
            Dim IsFixed As Boolean
            ' Only the last row is filled unless ReSet is set or the grid has one row. With
            ' RowCount 5, FRow 3 gives 3 <= 3 and exits, while FRow 4 continues.
            If FRow <= Me.RowCount - 2 And Me.RowCount <> 1 And Not ReSet Then Exit Sub

            '设置登记分行
            For HIndex = 1 To m_HeadCol.Count
                ' The branch column is overwritten on every call, even when it already holds a
                ' value or has no DValue.
                If m_HeadCol(HIndex)("MapName") = "FHBranch_FHBranchID" Then
                    SetGridCellText(FRow, "FHBranch_FHBranchID", g_BranchID.ToString)
                End If

                ' An empty DValue means the column has no default. IsFixed marks a cell that
                ' counts as empty, so existing entries are never overwritten by a default.
                If m_HeadCol(HIndex)("DValue").ToString <> "" Then
                    IsFixed = False
                    If m_HeadCol(HIndex)("ColType") = ColumnType.LabelCol Or m_HeadCol(HIndex)("ColType") = ColumnType.date Or m_HeadCol(HIndex)("ColType") = ColumnType.combo Or m_HeadCol(HIndex)("ColType") = ColumnType.longtext Then
                        ' For these types a value whose Val is 0 counts as empty, so a text such
                        ' as "abc" is treated as empty too.
                        If Val(GetGridCellValue(FRow, m_HeadCol(HIndex)("MapName"))) = 0 Then IsFixed = True
                    Else
                        ' The cell itself: GetGridCellValue reads an empty number cell as "0".
                        If Trim(Rows(FRow).Cells(m_HeadCol(HIndex)("MapName")).Value & "") = "" Then IsFixed = True
                    End If
                    If IsFixed = True Then
                        ' Keyword checks here and below are case-insensitive because DValue is
                        ' lowered first.
                        If m_HeadCol(HIndex)("ColType") = ColumnType.datetime Then
                            If m_HeadCol(HIndex)("DValue").ToString.ToLower = "getdate" Then
                                If m_HeadCol(HIndex)("FHFormat") = "" Then
                                    ' A blank FHFormat falls back to yyyy-MM-dd.
                                    SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), Format(PelbeNorEnum.g_SystemTime, "yyyy-MM-dd"))
                                Else
                                    SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), Format(PelbeNorEnum.g_SystemTime, m_HeadCol(HIndex)("FHFormat")))
                                End If

                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "prerow" Then
                                '设置为上一行同列的值
                                If FRow - 1 >= 0 Then
                                    ' The previous row's value is copied only when it parses as a
                                    ' date; otherwise the cell stays empty. Row 0 never gets a
                                    ' value because FRow - 1 is -1.
                                    Rtn = GetGridCellValue(FRow - 1, m_HeadCol(HIndex)("MapName")).ToString.Trim
                                    If Rtn <> "" Then
                                        If IsDate(Rtn) Then
                                            If m_HeadCol(HIndex)("FHFormat") = "" Then
                                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), Format(CDate(Rtn), "yyyy-MM-dd"))
                                            Else
                                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), Format(CDate(Rtn), m_HeadCol(HIndex)("FHFormat")))
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' Any other DValue on a datetime column is written literally.
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), m_HeadCol(HIndex)("DValue"))
                            End If
                        Else
                            ' On non-datetime columns, prerow copies the previous row's value
                            ' unchecked, with no date parsing or formatting.
                            If m_HeadCol(HIndex)("DValue").ToString.ToLower = "prerow" Then
                                '设置为上一行同列的值
                                If FRow - 1 >= 0 Then
                                    SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), GetGridCellValue(FRow - 1, m_HeadCol(HIndex)("MapName")))
                                End If
                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "billerupdate" Then
                                ' Both billerupdate and biller write the current user name.
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), GetUserName)
                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "biller" Then
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), GetUserName)
                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "g_userfid" Then
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), g_UserFID.ToString)
                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "g_fhzdnoid" Then
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), g_FHZDNoID.ToString)
                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "g_fhzdno" Then
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), g_FHZDNo)
                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "g_fhzdname" Then
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), g_FHZDName)
                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "g_fhzdname" Then
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), g_FHZDName)
                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "g_fhempno" Then
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), g_FHEmpNo)
                            ElseIf m_HeadCol(HIndex)("DValue").ToString.ToLower = "g_fhempnoname" Then
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), g_FHEmpNoName)
                            Else
                                ' An unmatched DValue is written as literal text; for example,
                                ' DValue "1" puts "1" in the cell.
                                SetGridCellText(FRow, m_HeadCol(HIndex)("MapName"), m_HeadCol(HIndex)("DValue").ToString)

                            End If
                        End If
                    End If
                End If
            Next


        Catch ex As Exception
            ' Exceptions are shown in full and swallowed, so the caller continues and cells
            ' written before the error keep their values.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
