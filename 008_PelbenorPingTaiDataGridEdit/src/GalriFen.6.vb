Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Partial Public Class GalriFen
    Inherits Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView
#Region "属性或方法"

#End Region

    ''' <summary>
    ''' Builds the INSERT script for the grid's detail rows. Each column whose MapName contains the
    ''' given name followed by "_" is pivoted into a separate statement. Each grid row contributes
    ''' its shared columns once, then one statement per pivot column carrying the pivot identifier,
    ''' quantity and a running FEIndex. Returns "-1" when CheckMustInput gives anything but 0 or 1,
    ''' "" when no table name is set, and otherwise the statements joined by line breaks followed by
    ''' CreateTextBoxRemarkSQL().
    ''' </summary>
    Public Function GetEntrySqlForHeadTextFromBaseItem(ByVal FID As Integer, ByVal FHHeadTextFromBaseItemMapName As String) As String
        Dim ListInsertED, ListInsert, ListValue As String
        ListValue = ""
        ListInsertED = ""
        ListInsert = ""

        Dim TmpFirst As Boolean

        Dim TmpListContent As String
        Dim ReturnSQL As String

        Dim MustInput, RowF As Integer
        Dim ValChar As String
        Dim TextRowF As Integer
        ReturnSQL = ""
        TmpListContent = ""
        ValChar = ""

        ' RowF becomes FEIndex. It starts at 1 and grows across all rows rather than per row, so
        ' indexes are unique in the whole script.
        RowF = 1


        ' Committing the pending cell edit first makes the cell values read below current.
        EndDGEdit()
        If (FID > 0) Then
            SetFID(FID)
        End If


        Dim I As Integer = 0
        ' FERow is renumbered from 1 on every row before validation, so row numbers follow the
        ' grid's current order; for example, three rows get 1, 2 and 3.
        For I = 0 To Me.Rows.Count - 1
            TextRowF += 1
            Me.Rows(I).Cells("FERow").Value = TextRowF
        Next


        MustInput = CheckMustInput(True)
        If ((MustInput <> 0) AndAlso (MustInput <> 1)) Then
            Return "-1"
        End If

        If (Me.m_TableName = "") Then
            ShowMsgBox("没有表名", MsgBoxStyle.OkOnly)
            Return ""
        End If

        ' The last grid row is excluded from the output.
        For I = 0 To (Me.Rows.Count - 1) - 1
            ListInsert = "insert into " & Me.m_TableName & "("
            ListValue = " Values("
            ' TmpFirst records whether a column has already been added, so only later columns get
            ' a leading comma.
            TmpFirst = False

            Dim J As Integer = 1
            For J = 1 To Me.m_HeadCol.Count
                ' The first pass collects only the shared columns. Pivot columns and FEIndex/FEQty
                ' are left out because the second pass supplies them per statement.
                If ((Me.m_HeadCol(J)("MapName").ToString.IndexOf(FHHeadTextFromBaseItemMapName & "_") = -1) And (Me.m_HeadCol(J)("MapName") <> "FEIndex") And (Me.m_HeadCol(J)("MapName") <> "FEQty")) Then
                    '1）在设置到单据头中的引入表中的前面加上：FHHeadTextFromBaseItem必需的前缀
                    If (Me.m_HeadCol(J)("NeedSave") = 1) Then

                        If (Me.m_HeadCol(J)("SelFieldName") <> "") Then
                            ListInsertED = GetTextName(Me.m_HeadCol(J)("MapName"), "_")
                        Else
                            ListInsertED = Me.m_HeadCol(J)("MapName")
                        End If
                        TmpListContent = Me.m_HeadCol(J)("MapName")
                        ' DBNull cells add neither a column nor a value, so the column list and
                        ' value list stay aligned.
                        If (Not IsDBNull(Me.GetGridCellValue(I, TmpListContent))) Then

                            ValChar = GetDataTyepStr(Me.m_HeadCol, J)

                            If (Me.m_HeadCol(J)("ColType") <> PelbeNorEnum.ColumnType.ESM_EComboDate) Then
                                ' Numeric types go through Val, so unparseable text becomes 0
                                ' instead of breaking the statement.
                                If ((Me.m_HeadCol(J)("ColType") = PelbeNorEnum.ColumnType.ESM_EMoney) Or (Me.m_HeadCol(J)("ColType") = PelbeNorEnum.ColumnType.ESM_ENumber) Or (Me.m_HeadCol(J)("ColType") = PelbeNorEnum.ColumnType.ESM_ETaxes) Or (Me.m_HeadCol(J)("ColType") = PelbeNorEnum.ColumnType.ESM_EPrice)) Then
                                    If (Not TmpFirst) Then
                                        ListInsert = ListInsert & GetTextName(ListInsertED, "_")
                                        ListValue = ListValue & ValChar & Val(Me.GetGridCellValue(I, TmpListContent)) & ValChar
                                        TmpFirst = True
                                    Else
                                        ListInsert = ListInsert & "," & ListInsertED
                                        ListValue = ListValue & "," & ValChar & Val(Me.GetGridCellValue(I, TmpListContent)) & ValChar
                                    End If
                                ElseIf (Not TmpFirst) Then
                                    ListInsert = ListInsert & GetTextName(ListInsertED, "_")
                                    ' Doubling single quotes keeps text values from ending the SQL
                                    ' literal early.
                                    ListValue = ListValue & ValChar & Trim(Me.GetGridCellValue(I, TmpListContent)).Replace("'", "''") & ValChar
                                    TmpFirst = True
                                Else
                                    ListInsert = ListInsert & "," & ListInsertED
                                    ListValue = ListValue & "," & ValChar & Trim(Me.GetGridCellValue(I, TmpListContent)).Replace("'", "''") & ValChar
                                End If
                            ElseIf (Not TmpFirst) Then
                                ListInsert = ListInsert & ListInsertED
                                ' Blank dates are written as SQL null. Other dates are cast to
                                ' DateTime and written as yyyy-MM-dd between ValChar.
                                If (Trim(Me.GetGridCellValue(I, TmpListContent)) = "") Then
                                    ListValue = ListValue & "null"
                                Else
                                    ListValue = ListValue & ValChar & Format(CType(Me.GetGridCellValue(I, TmpListContent), DateTime), "yyyy-MM-dd") & ValChar
                                End If
                                TmpFirst = True
                            Else
                                ListInsert = ListInsert & "," & ListInsertED
                                If (Trim(Me.GetGridCellValue(I, TmpListContent)) = "") Then
                                    ListValue = ListValue & ",null"
                                Else
                                    ListValue = ListValue & "," & ValChar & Format(CType(Me.GetGridCellValue(I, TmpListContent), DateTime), "yyyy-MM-dd") & ValChar
                                End If
                            End If
                        End If
                    End If
                End If
            Next J


            ''进行数据保存操做
            For J = 1 To Me.m_HeadCol.Count
                ' In the second pass the column and value lists are still open, and each matching
                ' pivot column closes them with its own three extra values.
                If (Me.m_HeadCol(J)("MapName").ToString.IndexOf(FHHeadTextFromBaseItemMapName & "_") <> -1) Then

                    ' With m_SaveZeroRowData off, zero quantities emit nothing. Example: pivot
                    ' columns X_1 = 4 and X_2 = 0 on one row give a single statement with FEQty 4
                    ' and FEIndex equal to RowF, and RowF advances once.
                    If (Me.m_SaveZeroRowData = True) Then

                        ReturnSQL = ReturnSQL & vbCrLf & ListInsert & "," & FHHeadTextFromBaseItemMapName & ",FEQty,FEIndex)" & vbCrLf & ListValue & "," & GetTextName(Me.m_HeadCol(J)("MapName"), "_") & "," & Val(Me.GetGridCellValue(I, Me.m_HeadCol(J)("MapName"))) & "," & RowF & ")"
                        RowF += 1
                    Else

                        If (Val(Me.GetGridCellValue(I, Me.m_HeadCol(J)("MapName"))) <> 0) Then
                            ReturnSQL = ReturnSQL & vbCrLf & ListInsert & "," & FHHeadTextFromBaseItemMapName & ",FEQty,FEIndex)" & vbCrLf & ListValue & "," & GetTextName(Me.m_HeadCol(J)("MapName"), "_") & "," & Val(Me.GetGridCellValue(I, Me.m_HeadCol(J)("MapName"))) & "," & RowF & ")"
                            RowF += 1
                        End If
                    End If

                End If
            Next
        Next


        Return ReturnSQL & CreateTextBoxRemarkSQL()
    End Function

    ''' <summary>
    ''' Recomputes formula columns on one row after a cell change. The column's FAction holds
    ''' entries separated by "|", each in the form "target,left,operator,right". The target cell
    ''' becomes left op right, rounded to the target's FDec, and DoAction then recurses on the
    ''' target column so dependent formulas cascade. FTimes counts applications along the chain and
    ''' stops at 15 with a message, which guards against circular formulas.
    ''' </summary>
    Public Sub DoAction(ByVal FCol As Integer, ByVal FRow As Integer, Optional ByVal FColOrg As Integer = 0, Optional ByVal FTimes As Integer = 0)
        If (FCol < 0) Then Exit Sub
        If (FRow < 0) Then Exit Sub
        If m_BillLoading = True Then Exit Sub
        Try
            Dim TmpStr As String
            Dim TmpStrArry(), TmpEntryArry() As String
            Dim TmpIndex As Integer
            Dim ItemCnt As Double
            Dim ItemIndex As Integer

            TmpStrArry = Nothing
            TmpEntryArry = Nothing
            ' The last row is ignored, as in the SQL builder.
            If FRow >= Me.Rows.Count - 1 Then Exit Sub
            SetDValue(FRow, False)
            ItemCnt = 0

            TmpIndex = GetCtlIndex(Me.m_HeadCol, Me.Columns(FCol).Name)
            TmpStr = Me.m_HeadCol(TmpIndex)("FAction")
            If TmpStr = "" Then Exit Sub
            TmpStrArry = TmpStr.Split("|")

            For ItemIndex = 0 To TmpStrArry.Length - 1
                TmpEntryArry = TmpStrArry(ItemIndex).Split(",")
                ' m_DoActionColIndexStr records operand pairs inside "#...#" markers. An entry is
                ' skipped when its target is already found wrapped in those markers.
                If Me.m_DoActionColIndexStr.IndexOf("#" & TmpEntryArry(0).Trim & "#") < 0 Then
                    Me.m_DoActionColIndexStr &= ",#" & TmpEntryArry(1).Trim & "," & TmpEntryArry(3).Trim & "#"
                    ' GetCtlIndex returns a 1-based m_HeadCol position. Subtracting 1 gives the
                    ' grid column index, which is why FDec is read at TmpIndex + 1 below.
                    TmpIndex = GetCtlIndex(Me.m_HeadCol, TmpEntryArry(0).Trim) - 1
                    '运算符号
                    If TmpEntryArry(2).Trim = "*" Then
                        ' Example: "FAmount,FQty,*,FPrice" with FQty 3 and FPrice 2.5 sets FAmount
                        ' to 7.5 before rounding.
                        ItemCnt = Val(Me.GetGridCellValue(FRow, TmpEntryArry(1).Trim)) * Val(Me.GetGridCellValue(FRow, TmpEntryArry(3).Trim))
                    ElseIf TmpEntryArry(2).Trim = "+" Then
                        ItemCnt = Val(Me.GetGridCellValue(FRow, TmpEntryArry(1).Trim)) + Val(Me.GetGridCellValue(FRow, TmpEntryArry(3).Trim))
                    ElseIf TmpEntryArry(2).Trim = "-" Then
                        ItemCnt = Val(Me.GetGridCellValue(FRow, TmpEntryArry(1).Trim)) - Val(Me.GetGridCellValue(FRow, TmpEntryArry(3).Trim))
                    ElseIf TmpEntryArry(2).Trim = "/" Then
                        ' A zero divisor yields 0 instead of raising an error.
                        If (Val(Me.GetGridCellValue(FRow, TmpEntryArry(3).Trim)) = 0) Then
                            ItemCnt = 0
                        Else
                            ItemCnt = Val(Me.GetGridCellValue(FRow, TmpEntryArry(1).Trim)) / Val(Me.GetGridCellValue(FRow, TmpEntryArry(3).Trim))
                        End If
                    End If


                    ' An unrecognised operator leaves ItemCnt at its previous value, which is 0 on
                    ' the first entry.
                    Me.Rows(FRow).Cells(TmpEntryArry(0).Trim).Value = RoundDec(ItemCnt, (Me.m_HeadCol(TmpIndex + 1)("FDec")))
                    FTimes += 1
                    If FTimes = 15 Then
                        ShowMsgBox("计算出现循环，请检查本单据的计算公式" & TmpStrArry(ItemIndex), MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    ' The recursion uses the target column as the new source and passes the
                    ' current column as FColOrg along with the raised count.
                    Me.DoAction(GetCtlIndex(Me.m_HeadCol, TmpEntryArry(0).Trim) - 1, FRow, FCol, FTimes)
                End If
            Next
        Catch ex As Exception
            ' Any exception during evaluation is reported in a message box instead of reaching the
            ' caller.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '''''增加键盘的事件，使DG为只读时，不能通过键盘进行Ctrl+C的处理
    Private Sub DG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles Me.KeyDown
        If e.Control = True And e.KeyCode = Windows.Forms.Keys.C And Me.ReadOnly = True Then
            ' Marking the key as handled stops the grid's default copy, while editable grids keep
            ' normal Ctrl+C.
            e.Handled = True
        End If
    End Sub

End Class
