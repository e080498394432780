' Adds per-template behaviour to a bill-editing object by handling its events and branching each
' handler on m_Trans.m_Bill.m_TempID. Init must run first with the event source; until then
' m_Trans is Nothing and no handler is hooked. Handlers talk back to the raiser through the ByRef
' bCancel flag, the grid m_Bill.DG, the parameter collection m_ParCol and fields such as
' m_SaveSqlBefore and m_ModifyRight. SaveRightList and FillUserNo are reached only from the
' button-click handler.
Imports Pelbenor.PingTai.SyroDor


Public Class BaseEditTrans

#Region "初始化"
    ''' <summary>
    ''' Declared WithEvents, so assigning it in Init hooks every Handles m_Trans.* sub below, and
    ''' assigning a new object unhooks the previous one.
    ''' </summary>
    Private WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseDGEvent
    Public Sub Init(ByVal obj As Object)
        ' obj is typed Object and converted on assignment, so an argument that is not a
        ' BaseDGEvent throws InvalidCastException here.
        m_Trans = obj
    End Sub
#End Region

#Region "点击按钮"
    ''' <summary>
    ''' The template checks are separate Ifs, not ElseIf, so each is tested on its own. bCancel is
    ''' handed back ByRef to the raiser.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        ' For -103 a Save click only sets bCancel; no save work runs here.
        If m_Trans.m_Bill.m_TempID = -103 Then
            Dim strKey As String = e.ClickedItem.Name
            If strKey = "Save" Then
                bCancel = True

            End If
        End If
        If m_Trans.m_Bill.m_TempID = 1111 Then
            ' The name is lowered first, so "Delete" or "DELETE" also match, while the -103 and
            ' -123 branches compare "Save" case-sensitively.
            If e.ClickedItem.Name.ToLower = "delete" Then
                Dim Li As Integer
                Dim strSql As String
                Li = ShowMsgBox("确定要删除?", MsgBoxStyle.YesNo)
                If Li = MsgBoxResult.Yes Then
                    ' Val gives 0 for an empty or non-numeric cell, so a row without a numeric FID
                    ' leaves before any SQL is built.
                    If Val(CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCurrentRowCellValue("FID")) = 0 Then
                        Exit Sub
                    End If
                    ' Val keeps only the leading number, e.g. "12abc" becomes 12, so only that
                    ' number is embedded in the statement.
                    strSql = "delete from PelbeNorDbTitle where fid=" & Val(CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCurrentRowCellValue("FID"))
                    ' Only the database row is deleted; this handler neither touches the grid row
                    ' nor sets bCancel.
                    ExecNoReturn(strSql)
                End If

            End If
        End If
        If m_Trans.m_Bill.m_TempID = -123 Then
            If e.ClickedItem.Name = "Save" Then
                bCancel = True
                ' bCancel is set first, then the rights list is written by SaveRightList.
                SaveRightList()
            End If
        End If
        If m_Trans.m_Bill.m_TempID = 9 Then
            ' Runs on every button click for template 9, not only on Save.
            Call FillUserNo()
        End If
    End Sub
#End Region

#Region "单元格显示前"
    Private Sub m_Trans_AEvDGCellValidatedBefore(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGCellValidatedBefore
        ' For 1111 every cell validation gets bCancel set.
        If m_Trans.m_Bill.m_TempID = 1111 Then
            bCancel = True
        End If
    End Sub
#End Region

#Region "项目选择后"
    Private Sub m_Trans_AEvDGSelectItemEnd(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles m_Trans.AEvDGSelectItemEnd
        ' For 1111 bCancel is always set here; the grid is updated only when FSelected is 1, and
        ' Data is then read as a 1-based Collection of records.
        If m_Trans.m_Bill.m_TempID = 1111 Then
            bCancel = True
            If Not Ht Is Nothing Then
                If Ht.Contains("FSelected") = True Then
                    If Ht("FSelected") = 1 Then
                        Dim ClSelect As Collection
                        Dim i As Integer
                        Dim strValue As String
                        strValue = ""
                        ClSelect = Ht("Data")
                        ' The FHMapName values are comma-joined in order, e.g. records "A" and "B"
                        ' give "A,B".
                        For i = 1 To ClSelect.Count
                            If strValue = "" Then
                                strValue = ClSelect(i)("FHMapName")
                            Else
                                strValue = strValue & "," & ClSelect(i)("FHMapName")
                            End If
                        Next
                        ' The joined text goes to the cell, the open editing control and
                        ' m_PreCellValue, so all three hold the same value once the edit ends.
                        CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCurrentRowCellText("FHGuanLian", strValue)
                        CType(m_Trans.m_Bill.DG, DataGridView).EditingControl.Text = strValue
                        m_Trans.m_Bill.DG.m_PreCellValue = strValue
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "文本框双击"
    Private Sub m_Trans_AEvDGTextDoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGTextDoubleClick
    End Sub
#End Region

#Region "装载后"
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        If m_Trans.m_Bill.m_TempID = -103 Then
            ' Or evaluates every comparison. FType -1, -2 and -6 lock FEntryTable; -5 and -7 lock
            ' FEntryTable and FHeadTable; other values lock neither.
            If m_Trans.m_Bill.m_ParCol("FType") = -1 Or m_Trans.m_Bill.m_ParCol("FType") = -2 Or m_Trans.m_Bill.m_ParCol("FType") = -6 Then
                CType(m_Trans.m_Bill.DG, DataGridView).Columns("FEntryTable").ReadOnly = True
            ElseIf m_Trans.m_Bill.m_ParCol("FType") = -5 Or m_Trans.m_Bill.m_ParCol("FType") = -7 Then
                CType(m_Trans.m_Bill.DG, DataGridView).Columns("FEntryTable").ReadOnly = True
                CType(m_Trans.m_Bill.DG, DataGridView).Columns("FHeadTable").ReadOnly = True
            End If

        End If
        If m_Trans.m_Bill.m_TempID = -109 Then
            Dim I As Integer
            ' Sets the modify right code, then fills default values (DValue) of head columns from
            ' the parameters.
            m_Trans.m_Bill.m_ModifyRight = "-108_003"
            For I = 1 To CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol.Count
                If CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(I)("MapName") = "FMapName" Then
                    CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(I)("DValue") = m_Trans.m_Bill.m_ParCol("MapName")
                ElseIf CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(I)("MapName") = "FType" Then
                    CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(I)("DValue") = m_Trans.m_Bill.m_ParCol("FType")
                ElseIf CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(I)("MapName") = "FLevel" Then
                    ' FLevel default follows the MapName parameter: FHChecker1 gives "0" up to
                    ' FHChecker4 giving "3"; any other name leaves DValue unchanged.
                    If m_Trans.m_Bill.m_ParCol("MapName") = "FHChecker1" Then
                        CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(I)("DValue") = "0"
                    ElseIf m_Trans.m_Bill.m_ParCol("MapName") = "FHChecker2" Then
                        CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(I)("DValue") = "1"
                    ElseIf m_Trans.m_Bill.m_ParCol("MapName") = "FHChecker3" Then
                        CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(I)("DValue") = "2"
                    ElseIf m_Trans.m_Bill.m_ParCol("MapName") = "FHChecker4" Then
                        CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(I)("DValue") = "3"
                    End If
                End If
            Next
        End If

        If m_Trans.m_Bill.m_TempID = 1111 Then
            Dim IndexCtl As Integer
            ' The head column's default is always set; row 0's cell is also written below, but
            ' only when there is no dataset or it has no rows.
            IndexCtl = GetCtlIndex(CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol, "FHTempID")
            CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(IndexCtl)("DValue") = m_Trans.m_Bill.m_ParCol("TempID")
            If m_Trans.m_Bill.m_Ds Is Nothing Then
                '新增
                If m_Trans.m_Bill.m_ParCol Is Nothing = False Then
                    If m_Trans.m_Bill.m_ParCol.Contains("TempID") = True Then
                        CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCellText(0, "FHTempID", m_Trans.m_Bill.m_ParCol("TempID"))
                    End If
                End If
            Else
                If m_Trans.m_Bill.m_Ds.Tables(0).Rows.Count = 0 Then
                    If m_Trans.m_Bill.m_ParCol Is Nothing = False Then
                        If m_Trans.m_Bill.m_ParCol.Contains("TempID") = True Then
                            CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCellText(0, "FHTempID", m_Trans.m_Bill.m_ParCol("TempID"))
                        End If
                    End If
                End If
            End If

        End If
        If m_Trans.m_Bill.m_TempID = -117 AndAlso m_Trans.m_Bill.m_ParCol IsNot Nothing Then
            ' A new attachment belongs to the bill that opened the list.
            For Each Key As String In {"FHTempID", "FHBillID"}
                ' Val(...).ToString turns a blank or non-numeric parameter into "0".
                CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol(GetCtlIndex(CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol, Key))("DValue") = Val(m_Trans.m_Bill.m_ParCol(Key)).ToString
            Next
        End If
        If m_Trans.m_Bill.m_TempID = -123 Then
            ' Only when FHParentID is above 0 is the grid's table replaced by the BSRIGHTLIST rows
            ' whose FParentID equals TempID, with FID and FName trimmed and a constant FInDb of 1.
            If m_Trans.m_Bill.m_ParCol("FHParentID") > 0 Then
                Dim StrSql As String
                Dim CtlForm As PelbeNorDataGridView
                CtlForm = CType(m_Trans.m_Bill.DG, PelbeNorDataGridView)
                StrSql = "SELECT FGroupID,ltrim(rtrim(FID)) FID,1 FInDb, ltrim(rtrim(FName)) FName,FParentID,FVisible FROM BSRIGHTLIST WHERE FParentID = " & m_Trans.m_Bill.m_ParCol("TempID")
                CtlForm.m_DataTable = GetDataTable(StrSql, "DefaultTable")
            End If

        End If


    End Sub
#End Region

#Region "保存前"
    Private Sub m_Trans_AEvSaveBefor1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        If m_Trans.m_Bill.m_TempID = 1111 Then
            Dim cl As Collection
            Dim i As Integer, j As Integer
            Dim strValue As String
            Dim strArry() As String
            strValue = ""
            ' With no data or no rows the handler leaves without setting bCancel, so the save goes
            ' on.
            cl = CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetAllGridDataAsString()
            If cl Is Nothing Then
                Exit Sub
            End If
            If cl.Count = 0 Then
                Exit Sub
            End If
            For i = 1 To cl.Count
                If i = 1 Then
                    ' A cell filled by the selection handler is already comma-joined, so after the
                    ' split its parts are compared one by one.
                    strValue = cl(i)("FHGuanLian")
                Else
                    strValue = strValue & "," & cl(i)("FHGuanLian")
                End If
            Next
            ' The check compares every value against every later one across all rows and all
            ' cells, with no trimming. For example, "A,B" and "B" repeat B and cancel the save.
            ' Blank values are skipped, so empty cells never count as repeats.
            strArry = strValue.Split(",")
            If strArry.Length = 0 Then
                Exit Sub
            End If
            For i = 0 To strArry.Length - 1
                For j = i + 1 To strArry.Length - 1
                    If strArry(i) <> "" AndAlso strArry(i) = strArry(j) Then
                        bCancel = True
                        ShowMsgBox(strArry(i) + "重复定义，请检查", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                Next
            Next
        End If
        If m_Trans.m_Bill.m_TempID = 9 Then
            Dim strSql As String
            Dim i As Integer
            strSql = ""
            ' RowCount - 2 leaves out the last grid row, which in a DataGridView that allows
            ' adding rows is the empty new row.
            For i = 0 To CType(m_Trans.m_Bill.DG, DataGridView).RowCount - 2
                '用包头显示的标题更新自建字段
                CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCellText(i, "FName", CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FHEmpNo_FHname"))
                ' And evaluates both sides. An existing row (FID not "0") whose FID differs from
                ' the chosen employee's ID cancels the save, e.g. FID "5" with employee ID "7";
                ' FID "0" always passes.
                If (CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FID") <> CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FHEmpNo_FHEmpNoID")) And (CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FID") <> "0") Then
                    ShowMsgBox("不允许修改职员", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
                ' One update per row moves grants from the user's stored fno to the grid's FNo,
                ' with quotes doubled; the subquery reads bsuser's current fno, so it renames only
                ' if run before that row gets the new FNo.
                strSql = strSql & vbCrLf & "update bsrightgrant set fuserid='" & CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FNo").Trim.Replace("'", "''") & "' where fuserid=(select fno from bsuser where fid=" & Val(CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FID")) & ")"
            Next
            ' The batch is only handed to the host here, not executed.
            m_Trans.m_Bill.m_SaveSqlBefore = strSql
        End If

    End Sub
#End Region

#Region "保存后"
    Private Sub m_Trans_AEvSaveEnd(ByVal Ht As System.Collections.Hashtable) Handles m_Trans.AEvSaveEnd
    End Sub
#End Region

#Region "权限设置保存"
    ''' <summary>
    ''' Rebuilds the child rights list for TempID: one batch deletes its rows, then inserts a row
    ''' for each grid row whose FID is not blank, and runs as a single ExecNoReturn call.
    ''' </summary>
    Private Sub SaveRightList()
        Try
            Dim strSql As String
            Dim cl As Collection
            Dim i As Integer
            ' Ends the cell being edited so GetAllGridData includes the value still being typed.
            CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).EndDGEdit()
            strSql = ""
            ' Val of 0 or non-numeric text is False, so the delete is omitted and only inserts are
            ' sent.
            If Val(m_Trans.m_Bill.m_ParCol("TempID")) Then
                strSql = "delete from bsrightlist where FParentID=" & m_Trans.m_Bill.m_ParCol("TempID") & vbCrLf
            End If
            cl = CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetAllGridData()
            For i = 1 To cl.Count
                If cl(i)("FID").ToString.Trim = "" Then
                    'not save
                Else
                    ' FGroupID receives FHParentID and FParentID receives TempID; FVisible goes
                    ' through Val, so a blank cell stores 0.
                    strSql = strSql & "insert into bsrightlist(FID,FName,FGroupID,FParentID,FVisible)" & vbCrLf _
                & "values('" & cl(i)("FID").ToString.Replace("'", "''") & "','" & Convert.ToString(cl(i)("FName")).Replace("'", "''") & "'," & m_Trans.m_Bill.m_ParCol("FHParentID") & "," & m_Trans.m_Bill.m_ParCol("TempID") & "," & Val(cl(i)("FVisible")) & ")" & vbCrLf
                End If

            Next
            ExecNoReturn(strSql)
            ShowMsgSaveSuccess()
        Catch Ex As Exception
            ' On any error the full exception text is shown and the success message is skipped.
            ShowMsgBox(Ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
#End Region

#Region "保存时填职员帐号"
    ''' <summary>
    ''' Fills blank FName and FNo, and a zero FID, from the employee lookup columns of the same row,
    ''' leaving non-blank values as they are.
    ''' </summary>
    Private Sub FillUserNo()
        Try
            Dim i As Integer
            ' The cell still being typed in is ended first, as in SaveRightList.
            CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).EndDGEdit()
            ' Uses the same row range as the save check, leaving out the last grid row.
            For i = 0 To CType(m_Trans.m_Bill.DG, DataGridView).RowCount - 2
                If CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FName") = "" Then
                    CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCellText(i, "FName", CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FHEmpNo_FHname"))
                End If
                If CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FNo") = "" Then
                    CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCellText(i, "FNo", CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FHEmpNo"))

                End If
                ' FID is an integer column: an empty cell reads "0".
                If Val(CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FID")) = 0 Then
                    CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCellText(i, "FID", CType(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValue(i, "FHEmpNo_FHEmpNoID"))

                End If

            Next

        Catch Ex As Exception
            ' Any exception is shown with its full text; rows already filled keep their new
            ' values.
            ShowMsgBox(Ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
#End Region

End Class
