' Supplies the editing behaviour of a grid that is described by the 1-based column-definition
' collection m_HeadCol, where grid cell index = m_HeadCol index − 1. Text-box key handlers track
' the Ctrl key, limit decimal input and run a pinyin lookup that fills linked columns through
' SetSelectMapping. The CellValueChanged handler first runs a column's configured action and then,
' from a lazily loaded formula table, any formula keyed on the changed column. The flags
' m_CellValueChanged and m_DoActioning keep these cascades from re-entering themselves.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports System.Data
Imports System.Windows.Forms

Partial Public Class GalriFen
    Inherits PelbeNorDataGridView
    '保存动作时的目标cellIndex;
    '例如： #MJ+SL# 表示点击运算符触发对目标列进行计算
    '记录目标列mapName

    '是否正在执行动作


    '失去焦点时重新设置控件
    '缓存目标公式数据

    '缓存目标公式对应MAPNAME
    '例如FHFormu字段值为[SL]*[DJ]+[AMT],则对应该字段m_FormulaMapName=[SL]*[DJ]+[AMT]

    Private Sub SetReturnRowValue(ByVal Frow As Integer, _
                                    ByVal FCol As Integer, _
                                    ByVal Drow As Object)

        Dim I As Integer

        Dim FCurrentMapName As String

        Dim nIndex As Integer
        Try
            ' Looks up the definition of the chosen column. Every column whose MapName, passed
            ' through GetTextNo with "_", equals this MapName is treated as a column that depends
            ' on it.
            nIndex = GetCtlIndex(m_HeadCol, Columns(FCol).Name)
            FCurrentMapName = m_HeadCol(nIndex)("MapName")
            For I = 1 To m_HeadCol.Count
                If m_HeadCol(I)("MapName") <> FCurrentMapName And FCurrentMapName = GetTextNo(m_HeadCol(I)("MapName"), "_") Then
                    If Drow Is Nothing Then
                        ' When no row is given, all dependent cells are cleared.
                        Me.Rows(Frow).Cells(I - 1).Value = ""
                    Else
                        ' When NeedSave is 0, the cell is always overwritten. Otherwise it is only
                        ' filled if it is still zero or empty, hidden, or read-only, so a value
                        ' the user typed is kept.
                        If m_HeadCol(I)("NeedSave") = 0 Then
                            '将金额类型或数量类型值进行四舍五入
                            If m_HeadCol(I)("ColType") = PelbeNorEnum.ColumnType.C_COL_JE Or m_HeadCol(I)("ColType") = PelbeNorEnum.ColumnType.C_COL_SL Then
                                Me.Rows(Frow).Cells(I - 1).Value = Pelbenor.PingTai.BaseFunction.RoundDec(Val(Drow(m_HeadCol(I)("SelFieldName"))), m_HeadCol(I)("FDec"))
                            Else
                                Me.Rows(Frow).Cells(I - 1).Value = Drow(m_HeadCol(I)("SelFieldName"))
                            End If
                        Else
                            If m_HeadCol(I)("ColType") = PelbeNorEnum.ColumnType.C_COL_SL Or m_HeadCol(I)("ColType") = PelbeNorEnum.ColumnType.C_COL_BHSJE Or m_HeadCol(I)("ColType") = PelbeNorEnum.ColumnType.C_COL_JE Then
                                If Val(GetGridCellValue(Frow, m_HeadCol(I)("MapName"))) = 0 Or m_HeadCol(I)("Visible") = 0 Or m_HeadCol(I)("FReadOnly") = 1 Then
                                    Me.Rows(Frow).Cells(I - 1).Value = Pelbenor.PingTai.BaseFunction.RoundDec(Val(Drow(m_HeadCol(I)("SelFieldName"))), m_HeadCol(I)("FDec"))
                                End If
                            Else
                                If GetGridCellValue(Frow, m_HeadCol(I)("MapName")) = "" Or m_HeadCol(I)("Visible") = 0 Or m_HeadCol(I)("FReadOnly") = 1 Then
                                    Me.Rows(Frow).Cells(I - 1).Value = Drow(m_HeadCol(I)("SelFieldName"))
                                End If
                            End If
                        End If

                    End If
                End If
            Next
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown. Cells already written before the
            ' failure keep their new values.
            MsgBox(ex.ToString)
        End Try

    End Sub

 
    Private Sub mytext_keypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim bDefault As Boolean
        Dim Fcolindex As Integer
        ' A subscriber can set bDefault to take over the keystroke completely.
        RaiseEvent AEvDGTextBoxkeypress(sender, e, bDefault)
        If bDefault Then
            Exit Sub
        End If
        If e.Handled = False Then
            '小数精度控制
            Fcolindex = GetCtlIndex(m_HeadCol, Columns(CurrentCell.ColumnIndex).Name)
            ' m_KeyCtrlDown comes from the KeyDown and KeyUp handlers. The decimal limit is
            ' skipped while Ctrl is held, so shortcuts such as paste still work.
            If m_HeadCol(Fcolindex)("ColType") = PelbeNorEnum.ColumnType.C_COL_JE And m_KeyCtrlDown = False Then
                Pelbenor.PingTai.BaseFunction.TextKeyPress(9, m_HeadCol(Fcolindex)("FDec"), CType(sender, TextBox), e)
            End If

            '2008-04-30修改了输入条件，因为参照汇总单自己编写了，无须在一次性设置基本信息

            '如果弹出窗体中，切不是汇总单，并且窗体有数据源时，激活TextBox拼音输入,实现查询功能（文本输入框查询）
            '注意：已实现数据源(下拉选择)的，不再激活Test的实时查询功能
            If m_HeadCol(Fcolindex)("SelItemCls") <> "querybill" And Trim(m_HeadCol(Fcolindex)("SelItemCls")) <> "" Then
                If m_HeadCol(Fcolindex)("FUsedPinYin") = 1 Then
                    '必须按两个键
                    If CType(sender, TextBox).text.ToString.Length >= 1 Then
                        ' The lookup only starts once the box already holds a character, so at
                        ' least two characters are searched. Only letters a–z trigger it.
                        Select Case e.KeyChar.ToString.ToLower
                            Case "a", "b", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"
                                Dim FUseRecCOunt As Integer
                                Dim FParamsHT As New Hashtable

                                FParamsHT.Add("TempID", Val(m_HeadCol(Fcolindex)("SelItemCls")))
                                ' Single quotes are doubled so the typed text stays inside the SQL
                                ' string literal.
                                FParamsHT.Add("PingYinFilter", " and a.FHNamePingYIn like '%" & (CType(sender, TextBox).text.trim & e.KeyChar).Replace("'", "''") & "%'")
                                FParamsHT.Add("PingYinChar", CType(sender, TextBox).text.trim & e.KeyChar)

                                ' FUseRecCOunt receives the number of matching records.
                                Dim FDr As DataRow = Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelectItemByPinYinEx(FParamsHT, FUseRecCOunt)
                                ' The key is consumed even when there is no unique match, so the
                                ' letter is not inserted.
                                e.Handled = True
                                ' The text box is filled only for exactly one match.
                                ' m_PreCellValue stores the new text, and the mapped columns are
                                ' set from the chosen row.
                                If FUseRecCOunt = 1 And Not FDr Is Nothing Then
                                    CType(sender, TextBox).text = FDr.Item(m_HeadCol(Fcolindex)("SelFieldName"))
                                    m_PreCellValue = CType(sender, TextBox).text

                                    Call SetSelectMapping(CurrentCell.ColumnIndex, FDr)
                                End If
                        End Select
                    End If
                End If
            End If

        End If

    End Sub

    Private Sub MyText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Records the Ctrl state for the decimal check in the key-press handler.
        m_KeyCtrlDown = e.Control
        Dim bDefault As Boolean
        RaiseEvent AEvDGTextBoxKeyDown(sender, e, bDefault)
        If bDefault Then
            Exit Sub
        End If


        If e.Handled = False Then
            ' The grid's own key handling runs only if no subscriber took the key.
            DGKeyDown(sender, e)
        End If
    End Sub

    Private Sub MyText_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        m_KeyCtrlDown = e.Control

     End Sub


     Private Sub DG_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Me.CellValueChanged
        Try

            ' Changes made while a bill loads, and changes in the row-header column (-1), are
            ' ignored.
            If m_BillLoading Then Exit Sub
            If e.ColumnIndex = -1 Then Exit Sub

            ' Stops re-entry, because DoAction and formula runs write cells and raise this event
            ' again.
            If m_CellValueChanged Then Exit Sub

            m_CellValueChanged = True '防止事件触发多剧


            Dim bDefault As Boolean
            Dim I As Integer
            RaiseEvent AEvDGCellValueChangedBegin(sender, e, bDefault)

            If bDefault = False Then
                '循环触发相邻列值改变
                If m_DoActioning = False Then
                    m_DoActioning = True
                    ' The lookup adds 1 because m_HeadCol is 1-based and ColumnIndex is 0-based.
                    If m_HeadCol(e.ColumnIndex + 1)("FAction").ToString <> "" Then
                        m_DoActionColIndexStr = "#" & m_HeadCol(e.ColumnIndex + 1)("MapName") & "#"
                        DoAction(e.ColumnIndex, e.RowIndex, 0, 0)
                    End If

                    '然后执行公式计算
                    If m_FormulaDt Is Nothing Then
                        Dim FSql As String
                        ' Formulas are loaded once per control and cached in m_FormulaDt, in
                        ' FHZXSX order.
                        FSql = "select a.*,b.FDec from BsFormu a left join bstemplate b on a.FHMapName=b.mapname and a.FHTempID=b.ftype where a.FHFormu<>'' and a.FHTempID=" & m_TempID & " order by a.FHZXSX"
                        m_FormulaDt = GetDataTable(FSql, "DefaultTable")
                    End If

                    '获取到第一级公式结果MapName存入m_FormulaMapName
                    If m_FormulaMapName = "" And m_FormulaDt.Rows.Count > 0 Then
                        ' Builds a comma-led list of bracketed names once. For example, rows SL
                        ' and DJ give ",[SL],[DJ]". The brackets stop SL from matching a column
                        ' such as SLX.
                        For I = 0 To m_FormulaDt.Rows.Count - 1
                            If m_FormulaMapName.IndexOf("[" & m_FormulaDt.Rows(I)("FHName") & "]") = -1 Then
                                m_FormulaMapName = m_FormulaMapName & ",[" & m_FormulaDt.Rows(I)("FHName") & "]"
                            End If
                        Next
                    End If

                    '2008-07-25增加,是否存在与第一级公式结果中
                    If m_FormulaMapName <> "" Then
                        ' A formula runs only when the changed column's name appears in that list.
                        If m_FormulaMapName.IndexOf("[" & m_HeadCol(e.ColumnIndex + 1)("MapName") & "]") <> -1 Then
                            Call DoActionExecFormula(m_HeadCol(e.ColumnIndex + 1)("MapName"))
                        End If
                    End If

                    m_DoActioning = False
                End If
            End If

            bDefault = False
            ' The end event is raised even when the begin subscriber skipped the default
            ' processing.
            RaiseEvent AEvDGCellValueChangedEnd(sender, e, bDefault)

            m_CellValueChanged = False
        Catch ex As Exception
            ' Both flags are reset on failure so later edits are not blocked. The exception itself
            ' is swallowed.
            m_CellValueChanged = False
            m_DoActioning = False
        End Try

    End Sub


End Class
