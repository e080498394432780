' This part of the grid user control turns configuration rows and the current bill into database
' actions. It shows, hides or adds toolbar buttons from bsbutton, closes, reopens, voids or
' unvoids one bill, and binds query results to the grid. Close and void each build a single SQL
' batch: the status update sits in the middle, wrapped by the configurable m_SaveSqlBefore/After
' hooks, and voiding also appends stock SQL from CheckUpdateStoreQty, which calls UpdateStoreQty.
' CheckUpdateStoreQty returns "-1" to make the caller stop before any SQL runs. Each executed
' change is logged through Msg.SaveMsg with the template ID and description.
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.ListGrid
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.FormConfig
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Partial Public Class DgViewCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' CheckUpdateStoreQty reads this flag. Any value other than 1 makes it return an empty string,
    ''' with no stock SQL and no stocktake check.
    ''' </summary>
    Public m_FNeedUpdateQty As Integer      '保存时是否更新库存数量，1为更新，0为不更新
    Public m_FMutiCheck As Integer          '先审后写 1为 0否
    ''' <summary>
    ''' Works with the FIsSave argument to decide when stock SQL is produced. With 1, it is produced
    ''' only when not saving, or only for the last approval level when m_FMutiCheck is 1. With any
    ''' other value, it is produced only while saving.
    ''' </summary>
    Public m_FUpdateStoreQty As Integer     '1:审核时更新库存 0:保存时更新库存


    ''' <summary>
    ''' 增加数据库中的button
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddDataBaseButton()
        Try
            Dim FMaxButtonNum As Integer
            FMaxButtonNum = 8
            Dim sql As String
            Dim sqlDs As DataSet
            Dim i As Integer
            ' The FHIndex,fid order decides which rows count as the first eight handled below.
            sql = "select * from bsbutton where fhtype=" & m_TempID & " order by FHIndex,fid"
            sqlDs = GetDataSet(sql, )
            If Not sqlDs Is Nothing Then
                ' The visibility pass runs only when there are at least eight rows (Count > 7).
                ' With fewer rows, no existing button's visibility is changed.
                If sqlDs.Tables(0).Rows.Count > FMaxButtonNum - 1 Then
                    For i = 0 To FMaxButtonNum - 1 '显出前八个button

                        ' Among the first eight, FHInQuery 0 hides the button and any other value
                        ' shows it.
                        If GetDsValue(sqlDs, i, "FHInQuery") = 0 Then
                            SetButtonVisible(GetDsValue(sqlDs, i, "FHName"), False)
                        Else
                            SetButtonVisible(GetDsValue(sqlDs, i, "FHName"), True)
                        End If

                    Next

                End If
                ' Rows from index 8 on become new buttons, but only when FHInQuery is exactly 1.
                ' For example, with 10 rows, rows 0–7 are toggled and rows 8–9 may be added.
                If sqlDs.Tables(0).Rows.Count > FMaxButtonNum Then  '添加前八个以外的button 
                    For i = FMaxButtonNum To sqlDs.Tables(0).Rows.Count - 1
                        If GetDsValue(sqlDs, i, "FHInQuery") = 1 Then
                            AddButton(GetDsValue(sqlDs, i, "FHName"), GetDsValue(sqlDs, i, "FHKey"))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are only shown to the user, so a failed query leaves the buttons as they
            ' were.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)


        End Try

    End Sub

    ''' <summary>
    ''' 关闭
    ''' </summary>
    ''' <remarks></remarks>
    Private Function FClosedOneRow(ByVal FType As Integer, ByVal FID As Integer, ByVal FNo As String) As Boolean
        Try
            Dim FClosed As String
            Dim sql, sql1 As String
            Dim FsubSql, FsubSql1 As String
            sql = ""
            FsubSql = ""
            ' A zero FID leaves the function with its default False and nothing written.
            If FID = 0 Then
                Exit Function
            End If
            Dim sqlDs As DataSet
            ' The header row is loaded from the head table named in the first transaction-config
            ' row. It is used here only for the voided check.
            sqlDs = GetDataSet("select * from " & m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable") & " where  fid=" & FID)
            ' The voided check runs only when the template has the FHZuoFei_FHZuoFeiID control. An
            ' FHZuoFeiID of 57 blocks both closing and reopening.
            If GetCtlIndex(m_BsTemplateDs, "FHZuoFei_FHZuoFeiID") <> -1 Then
                If GetDsValue(sqlDs, 0, "FHZuoFeiID").ToString = "57" Then
                    ShowMsgBox("已作废不允许关闭或反关闭", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
                    Exit Function
                End If
            End If


            If m_TableName <> "" Then
                ' FType 0 writes FHClosedID 55, and any other FType writes 54.
                If FType = 0 Then
                    sql = "update " & m_TableName & " set FHClosedID=55 where fid=" & FID
                    FClosed = "Closed"

                Else
                    sql = "update " & m_TableName & " set FHClosedID=54 where fid=" & FID
                    FClosed = "unclosed"

                End If
            Else

                ' Without a target table, nothing is executed and the function returns False.
                Exit Function
            End If
            ' The hooks are nested: Before1 and After1 wrap the update, then Before and After wrap
            ' that. The final order is Before, Before1, update, After1, After. Each "#FID" becomes
            ' the bill ID, so with FID 12, "#FID" becomes "12".
            If m_SaveSqlBefore1 <> "" Then
                FsubSql = Replace(m_SaveSqlBefore1, "#FID", FID)
                sql = FsubSql & vbCrLf & sql
            End If

            If m_SaveSqlAfter1 <> "" Then
                FsubSql = Replace(m_SaveSqlAfter1, "#FID", FID)
                sql = sql & vbCrLf & FsubSql
            End If

            If m_SaveSqlBefore <> "" Then
                FsubSql = Replace(m_SaveSqlBefore, "#FID", FID)
                sql = FsubSql & vbCrLf & sql
            End If

            If m_SaveSqlAfter <> "" Then
                FsubSql = Replace(m_SaveSqlAfter, "#FID", FID)
                sql = sql & vbCrLf & FsubSql
            End If


            If sql <> "" Then
                ' All the statements run as one batch in a single call.
                ExecNoReturn(sql)

                Dim Msg As New DormeZo.Msg()
                Dim ReplaceChar As Hashtable
                ReplaceChar = New Hashtable()
                If FType = 0 Then
                    ' The log uses the caller's FNo when the grid head has an FNo column.
                    ' Otherwise it uses "内码：" followed by the FID.
                    If GetCtlIndex(DG.m_HeadCol, "FNo") <> -1 Then
                        Msg.SaveMsg(FID, m_TempID, TempMsg.BillClosed, FNo, m_FDescription, ReplaceChar)
                    Else
                        Msg.SaveMsg(FID, m_TempID, TempMsg.BillClosed, "内码：" & FID.ToString, m_FDescription, ReplaceChar)
                    End If
                Else
                    If GetCtlIndex(DG.m_HeadCol, "FNo") <> -1 Then
                        Msg.SaveMsg(FID, m_TempID, TempMsg.unBillClosed, FNo, m_FDescription, ReplaceChar)
                    Else
                        Msg.SaveMsg(FID, m_TempID, TempMsg.unBillClosed, "内码：" & FID.ToString, m_FDescription, ReplaceChar)
                    End If
                End If
                ' True is returned only after the batch ran and the log entry was saved.
                Return True
            Else
                If FType = 0 Then
                    ShowMsgBox("没有需要关闭的数据")

                Else
                    ShowMsgBox("没有需要反关闭的数据")
                End If
            End If

        Catch ex As Exception
            ' On an exception the message is shown and the function returns False.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End Try
    End Function


    ''' <summary>
    ''' 作废
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FZuoFei(ByVal FType As Integer)
        Try

            Dim FClosed As String
            Dim sql, sql1 As String
            Dim FsubSql, FsubSql1 As String
            Dim FID As Integer
            sql = ""
            FsubSql = ""
            ' The bill comes from the grid's current row. With no usable FID, Val yields 0 and the
            ' sub exits.
            FID = Val(DG.GetGridCurrentRowCellValue("FID"))
            If FID = 0 Then
                Exit Sub
            End If
            Dim sqlDs As DataSet
            sqlDs = GetDataSet("select * from " & m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable") & " where  fid=" & FID)
            ' Each guard runs only when the template contains the matching control. A closed value
            ' of 55 or a status value of 51 refuses both voiding and unvoiding.
            If GetCtlIndex(m_BsTemplateDs, "FHClosed_FHClosedID") <> -1 Then
                If GetDsValue(sqlDs, 0, "FHClosedID").ToString = "55" Then
                    ShowMsgBox("已关闭不允许作废或反作废", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
                    Exit Sub
                End If
            End If
            If GetCtlIndex(m_BsTemplateDs, "FHStatus_FHStatusID") <> -1 Then
                If GetDsValue(sqlDs, 0, "FHStatusID").ToString = "51" Then
                    ShowMsgBox("已审核不允许作废或反作废", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
                    Exit Sub
                End If
            End If
            ' This compares "already 57" with "voiding requested". For example, with FType 1 and a
            ' stored 56, both sides are False, so there is nothing to unvoid. With FType 0 and a
            ' stored 57, both are True, so it is already voided.
            If (GetDsValue(sqlDs, 0, "FHZuoFeiID").ToString = "57") = (FType = 0) Then
                If FType = 0 Then
                    ShowMsgBox("没有需要作废的数据")
                Else
                    ShowMsgBox("没有需要反作废的数据")
                End If
                Exit Sub
            End If


            If m_TableName <> "" Then
                If FType = 0 Then
                    sql = "update " & m_TableName & " set FHZuoFeiID=57 where fid=" & FID
                    ' Voiding subtracts stock and unvoiding adds it back. FieldName is empty and
                    ' FIsSave is True. A "-1" from the check aborts before anything is executed.
                    sql1 = CheckUpdateStoreQty("-", "", True, FID)
                    If sql1 = "-1" Then Exit Sub
                    sql = sql & vbCrLf & sql1
                    FClosed = "Closed"

                Else
                    sql = "update " & m_TableName & " set FHZuoFeiID=56 where fid=" & FID
                    sql1 = CheckUpdateStoreQty("+", "", True, FID)
                    If sql1 = "-1" Then Exit Sub
                    sql = sql & vbCrLf & sql1
                    FClosed = "unclosed"

                End If
            Else

                Exit Sub
            End If
            ' Unlike FClosedOneRow, a "-1" value in the level-1 hooks is skipped here. The nesting
            ' order otherwise matches the close routine.
            If m_SaveSqlBefore1 <> "-1" And m_SaveSqlBefore1 <> "" Then
                FsubSql = Replace(m_SaveSqlBefore1, "#FID", FID)
                sql = FsubSql & vbCrLf & sql
            End If

            If m_SaveSqlAfter1 <> "-1" And m_SaveSqlAfter1 <> "" Then
                FsubSql = Replace(m_SaveSqlAfter1, "#FID", FID)
                sql = sql & vbCrLf & FsubSql
            End If

            If m_SaveSqlBefore <> "" Then
                FsubSql = Replace(m_SaveSqlBefore, "#FID", FID)
                sql = FsubSql & vbCrLf & sql
            End If

            If m_SaveSqlAfter <> "" Then
                FsubSql = Replace(m_SaveSqlAfter, "#FID", FID)
                sql = sql & vbCrLf & FsubSql
            End If


            If sql <> "" Then
                ExecNoReturn(sql)
                Dim Msg As New DormeZo.Msg()
                Dim ReplaceChar As Hashtable
                ReplaceChar = New Hashtable()
                If FType = 0 Then
                    ShowMsgBox("作废成功")
                    If GetCtlIndex(DG.m_HeadCol, "FNo") <> -1 Then
                        Msg.SaveMsg(Val(DG.GetGridCurrentRowCellValue("FID")), m_TempID, TempMsg.BillDelete, DG.GetGridCurrentRowCellValue("FNo"), m_FDescription, ReplaceChar)
                    Else
                        Msg.SaveMsg(Val(DG.GetGridCurrentRowCellValue("FID")), m_TempID, TempMsg.BillDelete, "内码" & FID, m_FDescription, ReplaceChar)
                    End If
                Else
                    ShowMsgBox("反作废成功")
                    If GetCtlIndex(DG.m_HeadCol, "FNo") <> -1 Then
                        Msg.SaveMsg(Val(DG.GetGridCurrentRowCellValue("FID")), m_TempID, TempMsg.BillUndelete, DG.GetGridCurrentRowCellValue("FNo"), m_FDescription, ReplaceChar)
                    Else
                        Msg.SaveMsg(Val(DG.GetGridCurrentRowCellValue("FID")), m_TempID, TempMsg.BillUndelete, "内码" & FID, m_FDescription, ReplaceChar)
                    End If
                End If

                ' The grid is reloaded only after a successful execution, so the new void state is
                ' displayed.
                Reflash()
            Else
                If FType = 0 Then
                    ShowMsgBox("没有需要作废的数据")
                Else
                    ShowMsgBox("没有需要反作废的数据")
                End If

            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' 检查是否更新库存数量
    ''' </summary>
    ''' <param name="op">"+"表示增加"-"表示减少</param>
    ''' <param name="FieldName">判断是否数据可更新的字段名称</param>
    ''' <param name="FIsSave">是不是正保存数据</param>
    ''' <param name="FBillID">单据ＩＤ</param>
    ''' <remarks></remarks>
    Private Function CheckUpdateStoreQty(ByVal op As String, ByVal FieldName As String, ByVal FIsSave As Boolean, ByVal FBillID As Integer) As String
        '调出，调入时，数量修改
        If m_TempID = 1043 Or m_TempID = 1045 Or m_TempID = 1049 Then

            ' The sign is inverted for templates 1043, 1045 and 1049. For example, voiding one of
            ' them passes "-" in but produces "+" stock SQL.
            If op = "+" Then
                op = "-"

            Else
                op = "+"
            End If
        End If

        If m_FNeedUpdateQty = 1 Then        '需要更新库存数量

            ' Any stocktake row with a null FHTDate blocks the change. The "-1" tells the caller
            ' to abort.
            If ExecReturnRowCount("select * from stpandian where FHTDate is null") > 0 Then
                ShowMsgBox("正在录入盘点数据，不能更改库存单据。")
                Return "-1"
            End If


        End If
        If m_FNeedUpdateQty = 1 Then        '需要更新库存数量

            Dim FTempID As Integer
            FTempID = FBillID
            ' A zero bill ID produces no stock SQL.
            If FTempID = 0 Then Return ""

            If m_FUpdateStoreQty = 1 Then '审核时更新库存
                ' With multi-level approval the stock SQL is built only for the last level's
                ' field, whether or not FIsSave is set.
                If m_FMutiCheck = 1 Then '多级审批
                    Dim sql As String
                    ' FieldName is quoted by doubling single quotes. The max level is taken over
                    ' this template's approval rows.
                    sql = "select * from BsMutiCheck where fmapname='" & Replace(FieldName, "'", "''") & "' and flevel=(select max(flevel) from BsMutiCheck where ftype=" & Me.m_TempID & ")"
                    If ExecReturnRowCount(sql) > 0 Then
                        Return (UpdateStoreQty(op, m_TableNameEntry, FTempID))

                    Else
                        Return ""

                    End If
                Else
                    ' Here stock SQL is produced only when not saving. A call with FIsSave True
                    ' returns "" through the final line.
                    If FIsSave = False Then
                        Return (UpdateStoreQty(op, m_TableNameEntry, FTempID))
                    End If
                End If
            Else
                ' When m_FUpdateStoreQty is not 1, stock moves only during saving. FZuoFei passes
                ' True, so it gets SQL here.
                If FIsSave = True Then
                    Return (UpdateStoreQty(op, m_TableNameEntry, FTempID))
                End If
            End If
        End If
        Return ""
    End Function

    Private Function UpdateStoreQty(ByVal op As String, ByVal FTable As String, ByVal FID As Integer) As String
        Dim sql, msql, sql1 As String
        sql = ""
        msql = ""
        If op = "+" Then
            ' For "+", the distinct item/store/batch keys of the entry lines go into #Temp. Keys
            ' already in ststoreqty are removed, and zero-quantity rows are inserted for the rest,
            ' so the update below always finds a row to add to.
            sql = sql & "select distinct feitemnoid,isnull(FEBatchNo,'') FEBatchNo,FEStNoID into #Temp from " & FTable & " where feid=" & FID & vbCrLf
            sql = sql & "delete a from  #Temp a ,ststoreqty b where a.feitemnoid = b.fid and b.FStID=a.FEStNoID and b.FBatchNo=a.FEBatchNo" & vbCrLf
            sql = sql & "insert into ststoreqty(FID,FQty ,FAmount , FStID, FBatchNo )" & vbCrLf '更新ststoreqty表的fqty，famount（加）
            sql = sql & "select feitemnoid,0 ,0 , FEStNoID, FEBatchNo from #Temp" & vbCrLf
        End If
        ' For "-", no rows are inserted, so keys missing from ststoreqty are left unchanged. The
        ' op sign is spliced directly into the arithmetic.
        sql = sql & "update a set a.fqty=a.fqty" & op & "b.feqty,a.famount=a.famount" & op & "b.feamount from ststoreqty a," & vbCrLf                                             '更新ststoreqty表的fqty，famount（减）
        ' Entry lines are summed per item, store and normalised batch, with a null batch treated
        ' as ''. For example, lines of 3 and 2 on the same key give 5, so "-" turns an fqty of 10
        ' into 5.
        sql = sql & "(select feitemnoid,isnull(FEBatchNo,'') FEBatchNo,FEStNoID,sum(feqty) FEQty,sum(FEAmount) FEAmount from " & FTable & " where feid=" & FID & " group by feitemnoid,FEStNoID,isnull(FEBatchNo,'')) b" & vbCrLf
        sql = sql & "where a.fid = b.feitemnoid and a.FStID=b.FEStNoID and a.FBatchNo=b.FEBatchNo"

        ' Only the SQL text is returned; the caller runs it as part of its own batch.
        Return sql

    End Function


    ''' <summary>
    ''' 从子控件得到表格的数据
    ''' </summary>
    ''' <param name="Ds">数据DataSet</param>
    ''' <remarks></remarks>
    Public Sub FillDataToGrid(ByVal Ds As DataSet)
        ' The dataset is stored before the null check, so a Nothing dataset also clears m_Ds.
        m_Ds = Ds
        If m_Ds Is Nothing Then
            ' With no data, the title reverts to the plain form name and the grid is unbound.
            SetFormHeadText(m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName"))

            DG.m_DataTable = Nothing
            Exit Sub
        End If


        '得到数据, 并设定标题

        SetFormHeadText(m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName") & "      共查到" & m_Ds.Tables(0).Rows.Count & "条记录")
        ' Totals are computed before binding, from the same dataset the grid then shows.
        SumQty(m_Ds, DG.m_HeadCol)
        DG.m_DataTable = m_Ds.Tables(0)

        ' Row colouring is applied only when m_FType is -5, and only after the table is bound.
        If Me.m_FType = -5 Then
            Me.SetRowColor()
        End If


    End Sub
End Class
