Imports Pelbenor.PingTai.DormeZo

' The members of the bill editor that the other pieces and the modules call and no piece had:
' save of head and lines, new bill, bill number, header access, line delete, field actions.
Partial Public Class BaseTextDG

#Region "保存"
    ''' <summary>
    ''' Saves the head (GB) and all lines (DG) in one batch: stock taken back for the old lines,
    ''' lines deleted and written again, stock booked for the new lines, the Save button's SQL and
    ''' m_SaveSqlBefore/After around it. SaveBeforeExecSQL may change Ht("SQL") or cancel.
    ''' </summary>
    Public Sub Save()
        SaveBill(False)
    End Sub

    ''' <summary>Save for a bill whose lines are spread over base-item columns.</summary>
    Public Sub SaveForFHHeadTextFromBaseItem()
        SaveBill(True)
    End Sub

    Private Sub SaveBill(ByVal FromBaseItem As Boolean)
        Try
            Dim bCancel As Boolean
            Dim WasNew As Boolean = m_IsNewRecord
            Dim HeadSQL As String = GB.CreateSaveSQL()
            If HeadSQL = "" Then Exit Sub
            m_FID = GB.m_FID
            m_FNo = GB.m_FNo
            DG.m_TableName = m_TableNameEntry
            Dim EntrySQL As String
            If FromBaseItem Then
                EntrySQL = DG.GetEntrySqlForHeadTextFromBaseItem(m_FID, m_FHHeadTextFromBaseItemMapName)
            Else
                EntrySQL = DG.GetInsertSQL(m_FID)
            End If
            If EntrySQL = "-1" Then Exit Sub
            Dim SQL As String = HeadSQL
            If Not WasNew Then
                Dim Back As String = CheckUpdateStoreQty("-", "", True)
                If Back = "-1" Then Exit Sub
                SQL = Back & vbCrLf & SQL
            End If
            SQL = SQL & vbCrLf & "delete from " & m_TableNameEntry & " where FEID=" & m_FID & vbCrLf & EntrySQL
            Dim Book As String = CheckUpdateStoreQty("+", "", True)
            If Book = "-1" Then Exit Sub
            SQL = SQL & vbCrLf & Book
            If m_SaveSqlBefore1 <> "" And m_SaveSqlBefore1 <> "-1" Then SQL = ReplaceParaWithValue(m_SaveSqlBefore1) & vbCrLf & SQL
            If m_SaveSqlAfter1 <> "" And m_SaveSqlAfter1 <> "-1" Then SQL = SQL & vbCrLf & ReplaceParaWithValue(m_SaveSqlAfter1)
            If m_SaveSqlBefore <> "" Then SQL = Replace(m_SaveSqlBefore, "#FID#", m_FID) & vbCrLf & SQL
            If m_SaveSqlAfter <> "" Then SQL = SQL & vbCrLf & Replace(m_SaveSqlAfter, "#FID#", m_FID)
            Dim Ht As New Hashtable
            Ht("SQL") = SQL
            m_Trans.SaveBeforeExecSQL(Ht, bCancel)
            If bCancel Then Exit Sub
            ExecNoReturn(Ht("SQL"))
            Dim Msg As New Msg
            Msg.SaveMsg(m_FID, m_TempID, IIf(WasNew, ActionType.New1, ActionType.Modify), m_FNo, m_FDescription, New Hashtable)
            m_IsNewRecord = False
            GB.m_IsNewRecord = False
            m_HadUpdateData = True
            GB.SavePicToDb()
            m_DsB = GetDataSet(m_SQLB & " and a.fid='" & m_FID & "' order by feindex", m_TableNameEntry)
            ReFillData()
            If m_ShowSuccessMsg Then ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
            Ht("OK") = True
            m_Trans.SaveEnd(Ht)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "新单、单号、表头"
    ''' <summary>Clears head and lines for a new bill with the head's default values.</summary>
    Public Sub AddNew()
        Try
            m_BillLoading = True
            GB.AddNew()
            m_FID = 0
            GB.m_FID = 0
            m_FNo = ""
            m_Ds = Nothing
            m_DsB = Nothing
            DG.m_DataTable = Nothing
            m_IsNewRecord = True
            GB.SetDefaultValueHead()
            m_BillLoading = False
            CalculateSumRowS()
            m_Trans.NewBillEnd()
        Catch ex As Exception
            m_BillLoading = False
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SetFNo()
        GB.SetFNo()
        m_FID = GB.m_FID
        m_FNo = GB.m_FNo
    End Sub

    Public Sub SetHeadCtlText(ByVal Fkey As String, ByVal FText As String)
        GB.SetHeadCtlText(Fkey, FText)
    End Sub

    Public Sub SetHeadCtlEnable(ByVal Fkey As String, ByVal FEnable As Boolean)
        GB.SetHeadCtlEnable(Fkey, FEnable)
    End Sub

    ''' <summary>A field of the loaded record (m_Ds), or the head control's text when not loaded.</summary>
    Public Function GetCurrentRowCellValue(ByVal MapName As String) As String
        If m_Ds IsNot Nothing AndAlso m_Ds.Tables.Count > 0 AndAlso m_Ds.Tables(0).Rows.Count > 0 AndAlso m_Ds.Tables(0).Columns.Contains(MapName) Then
            Return m_Ds.Tables(0).Rows(0)(MapName).ToString
        End If
        Return GB.GetHeadText(MapName)
    End Function

    ''' <summary>The tool window (a list of template FHToolWindowTempID) shown beside the bill.</summary>
    Public Function ShowToolWindow(ByVal TempID As Integer) As BaseDGView
        Dim Pub As New ClsPub
        Return TryCast(Pub.ShowFrom(Me.MdiParent, False, "ToolWindow" & TempID.ToString, TempID), BaseDGView)
    End Function
#End Region

#Region "明细行"
    ''' <summary>Deletes the current line.</summary>
    Public Sub delete()
        Try
            If DG.CurrentCell Is Nothing Then Exit Sub
            DG.DeleteRow(-1)
        Catch ex As Exception
            ShowMsgBox("删除数据出错", MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>Runs the field actions of every line again (after lines were removed or changed).</summary>
    Public Sub ReDoAcction()
        Dim Row, Col As Integer
        For Row = 0 To DG.Rows.Count - 2
            For Col = 1 To DG.m_HeadCol.Count
                If DG.m_HeadCol(Col)("FAction").ToString <> "" Then DoActionEx(DG.m_HeadCol(Col)("MapName"), DG.m_HeadCol(Col)("FAction"), Nothing, Row, 0)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs a field's action "Target,A,op,B|..." (op one of * + - /). Names starting with FH
    ''' are head fields, others are cells of line RowIndex (-1 = current line). Each target's own
    ''' action follows, up to 15 steps.
    ''' </summary>
    Public Sub DoActionEx(ByVal MapName As String, ByVal FAction As String, Optional ByVal Ht As Hashtable = Nothing, Optional ByVal RowIndex As Integer = -1, Optional ByVal n As Integer = 0)
        If FAction Is Nothing OrElse FAction.Trim = "" Then Exit Sub
        If RowIndex = -1 AndAlso DG.CurrentCell IsNot Nothing Then RowIndex = DG.CurrentCell.RowIndex
        Dim Item As String
        For Each Item In FAction.Split("|"c)
            Dim P() As String = Item.Split(","c)
            If P.Length < 4 Then Continue For
            Dim A As Double = Val(ActionValue(P(1).Trim, Ht, RowIndex))
            Dim B As Double = Val(ActionValue(P(3).Trim, Ht, RowIndex))
            Dim R As Double
            Select Case P(2).Trim
                Case "*" : R = A * B
                Case "+" : R = A + B
                Case "-" : R = A - B
                Case "/" : R = IIf(B = 0, 0, A / IIf(B = 0, 1, B))
                Case Else : Continue For
            End Select
            Dim Target As String = P(0).Trim
            SetActionValue(Target, R, RowIndex)
            If n >= 15 Then
                ShowMsgBox("计算出现循环，请检查本单据的计算公式" & Item, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim Col As Collection = IIf(IsHeadField(Target), GB.m_Headcol, DG.m_HeadCol)
            Dim Index As Integer = GetCtlIndex(Col, Target)
            If Index <> -1 Then DoActionEx(Target, Col(Index)("FAction").ToString, Ht, RowIndex, n + 1)
        Next
    End Sub

    ''' <summary>
    ''' A sum column's formula: every [Name] is taken from Ht, the head (FH...) or the current
    ''' line, and the result goes to MapName (head or current line).
    ''' </summary>
    Public Sub DoAction1(ByVal MapName As String, ByVal Formula As String, ByVal Ht As Hashtable, ByRef bCancel As Boolean, Optional ByVal n As Integer = 0)
        If Formula Is Nothing OrElse Formula.Trim = "" Then Exit Sub
        Dim Values As New Hashtable
        Dim M As System.Text.RegularExpressions.Match
        Dim Row As Integer = -1
        If DG.CurrentCell IsNot Nothing Then Row = DG.CurrentCell.RowIndex
        For Each M In System.Text.RegularExpressions.Regex.Matches(Formula, "\[([^\]]+)\]")
            Values(M.Groups(1).Value) = ActionValue(M.Groups(1).Value, Ht, Row)
        Next
        Dim R As Double = CreateAndExecFormula(Formula, MapName, Values, New Hashtable)
        SetActionValue(MapName, R, Row)
    End Sub

    Private Function IsHeadField(ByVal Name As String) As Boolean
        Return Name.StartsWith("FH", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function ActionValue(ByVal Name As String, ByVal Ht As Hashtable, ByVal RowIndex As Integer) As String
        If Ht IsNot Nothing AndAlso Ht.Contains(Name) Then Return Ht(Name).ToString
        If IsNumeric(Name) Then Return Name
        If IsHeadField(Name) Then Return GB.GetHeadText(Name)
        If RowIndex < 0 Then Return "0"
        Return DG.GetGridCellValue(RowIndex, Name).ToString
    End Function

    Private Sub SetActionValue(ByVal Target As String, ByVal Value As Double, ByVal RowIndex As Integer)
        Dim Col As Collection = IIf(IsHeadField(Target), GB.m_Headcol, DG.m_HeadCol)
        Dim Index As Integer = GetCtlIndex(Col, Target)
        Dim Dec As Integer = 2
        If Index <> -1 Then Dec = Val(Col(Index)("FDec").ToString)
        If IsHeadField(Target) Then
            GB.SetHeadCtlText(Target, RoundDec(Value, Dec).ToString)
        ElseIf RowIndex >= 0 Then
            DG.SetGridCellText(RowIndex, Target, RoundDec(Value, Dec).ToString)
        End If
    End Sub
#End Region

#Region "合计行"
    ''' <summary>
    ''' The sum row follows every change of a summed column, also the changes a handler makes while
    ''' another change is handled (GalriFen raises its own events only for the outer one), so that
    ''' handlers reading the totals see them.
    ''' </summary>
    Private Sub DG_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DG.CellValueChanged
        If m_BillLoading OrElse DG.m_BillLoading OrElse e.ColumnIndex < 0 Then Exit Sub
        If DG.m_HeadCol(e.ColumnIndex + 1)("FVisibleEdit") = 1 And DG.m_HeadCol(e.ColumnIndex + 1)("FIsSum") = 2 Then
            CalculateSumRowOneColumn(DG.m_HeadCol(e.ColumnIndex + 1)("MapName"))
        End If
    End Sub
#End Region

End Class
