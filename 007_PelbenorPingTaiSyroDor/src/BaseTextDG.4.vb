' Drives one bill-entry form: it fills a tool window's filter from the current bill, forwards DG
' events to m_Trans, and checks or unchecks bills. It also adds configured buttons, loads and
' locks bill data, builds stock-quantity SQL and turns a loaded bill into a copy. Check and
' uncheck both assemble a single script from four parts: the configured before-SQL,
' CheckFunction's UpDateSQL, the stock SQL from CheckUpdateStoreQty and the configured after-SQL.
' That script runs in one ExecNoReturn call. The shared state is m_LockBill, m_FID and
' m_IsNewRecord. lockbill, FillData, checkbill, UnCheckBill and CopyBill all read or set it, so
' lock state must go through lockbill to stay in step with GB and DG.
Imports System.Text.RegularExpressions
Imports CalsaVan.PingTai.SoftTools

Partial Public Class BaseTextDG
    Inherits BaseForm
#Region "变量"


#End Region
#Region "过滤窗口数据填充"
    '程序:BaseDGView.vb
    '描述:过滤窗口的数据填充
    '创建时间:2012-05-31
    '修改时间2013-1-17
    Public Overloads Sub FillToolWindowData(ByVal FRowIndex As Integer, Optional ByVal FieldName As String = "")
        ' The refresh is skipped when there is no tool window, when it is hidden, or when the
        ' transaction has no tool-window template (FHToolWindowTempID = 0). The filter and
        ' trigger-field lists are parsed from FSQL only once, on the first call, and then cached
        ' in m_ToolWindowFilter and m_ToolWindowFieldName.
        Try
            If m_ToolWindow Is Nothing Then Exit Sub
            If m_ToolWindow.Visible = False Then Exit Sub
            If m_BsTransactionDs.Tables(0).Rows(0).Item("FHToolWindowTempID") = 0 Then Exit Sub
            If m_ToolWindowFilter Is Nothing Then
                ' FSQL is split on "|". A segment holding "Filter=" gives the filter fields and
                ' one holding "FieldName=" gives the trigger fields. For example,
                ' "Filter=FA,FB|FieldName=FC" yields filters {"FA","FB"} and triggers {"FC"}.
                Dim sTmp() As String = m_BsTransactionDs.Tables(0).Rows(0).Item("FSQL").ToString.Split("|")
                If Not sTmp.Length = 0 Then
                    For i As Integer = 0 To sTmp.Length - 1 Step 1

                        If sTmp(i).IndexOf("Filter=") >= 0 Then
                            sTmp(i) = sTmp(i).Replace("Filter=", "").Trim
                            m_ToolWindowFilter = sTmp(i).Split(",")
                        End If
                        If sTmp(i).IndexOf("FieldName=") >= 0 Then
                            sTmp(i) = sTmp(i).Replace("FieldName=", "").Trim
                            m_ToolWindowFieldName = sTmp(i).Split(",")
                        End If

                    Next
                End If
            End If
            ' An empty FieldName always refreshes. A named field refreshes only if it matches a
            ' trigger entry after trimming, so edits to unrelated columns leave the tool window as
            ' it is.
            If FieldName <> "" Then
                Dim bFind As Boolean
                Dim i As Integer
                For i = 0 To m_ToolWindowFieldName.Length - 1
                    If m_ToolWindowFieldName(i).Trim = FieldName Then
                        bFind = True
                        Exit For
                    End If
                Next
                If Not bFind Then Exit Sub
            End If
            Dim HtPara As New Hashtable
            Dim filterTmp As New Microsoft.VisualBasic.Collection
            Dim index As Integer
            ' Each filter field becomes one "=" condition joined with " And ". A field that is not
            ' in the template shows a message and is skipped, while the remaining conditions are
            ' still built.
            For i As Integer = 0 To m_ToolWindowFilter.Length - 1
                Dim FilterValue As String = ""
                index = BaseFunction.GetCtlIndex(m_BsTemplateDs, m_ToolWindowFilter(i))
                If index = -1 Then
                    BaseFunction.ShowMsgBox("单据不存在此字段:" & m_ToolWindowFilter(i) & ",请检查ToolWindws过滤的值", MsgBoxStyle.OkOnly)
                    Continue For
                End If
                ' An FPage of 0 takes the value from the head text and an FPage of 1 takes it from
                ' row FRowIndex via DG.GetGridCellValue. Any other FPage leaves the value empty.
                If m_BsTemplateDs.Tables(0).Rows(index).Item("FPage") = 0 Then  '单头
                    FilterValue = GetHeadText(m_ToolWindowFilter(i)).Trim
                ElseIf m_BsTemplateDs.Tables(0).Rows(index).Item("FPage") = 1 Then  '分录
                    FilterValue = DG.GetGridCellValue(FRowIndex, m_ToolWindowFilter(i)).Trim
                End If
                ' ColType 4, 7 and 2 are passed through Val, so "12abc" becomes "12" and an empty
                ' string becomes "0" before it is packaged.
                If m_BsTemplateDs.Tables(0).Rows(index).Item("ColType") = 4 OrElse m_BsTemplateDs.Tables(0).Rows(index).Item("ColType") = 7 OrElse m_BsTemplateDs.Tables(0).Rows(index).Item("ColType") = 2 Then
                    FilterValue = Val(FilterValue)
                End If

                filterTmp.Add(BaseFunction.PackageFilter("", "=", FilterValue, m_ToolWindowFilter(i), m_BsTemplateDs.Tables(0).Rows(index).Item("ColType"), m_BsTemplateDs.Tables(0).Rows(index).Item("SelItemCls"), m_BsTemplateDs.Tables(0).Rows(index).Item("SelParentID"), m_BsTemplateDs.Tables(0).Rows(index).Item("SelFieldName"), " And ", "", ""))

            Next
            ' The collected conditions are handed to the tool window's DgView.FillData under the
            ' "Filter" key.
            HtPara("Filter") = filterTmp

            m_ToolWindow.DgView.FillData(HtPara)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
#End Region
#Region "事件处理"
    Private Sub DG_AEvDGRowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DG.RowLeave
        ' bCancel is local, so any cancel that m_Trans sets here is not acted on.
        Dim bCancel As Boolean
        m_Trans.DGRowLeave(sender, e, bCancel)
    End Sub
    Private Sub DG_AEvDGSelectItemBefore(ByVal Sender As Object, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles DG.AEvDGSelectItemBefore
        ' A Nothing table is replaced with a new one so that the packaged head data can always be
        ' added under "HeadData" before m_Trans sees it.
        If Ht Is Nothing Then Ht = New Hashtable
        Ht.Item("HeadData") = GB.PackageAllHeadData()
        m_Trans.DGSelectItemBefore(Sender, Ht, bCancel)

    End Sub
    Private Sub DG_AEvDGSumColumnData(ByVal MapName As String, ByVal Formula As String, ByVal Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles DG.AEvDGSumColumnData
        m_Trans.DGSumColumnData(MapName, Formula, Ht, bCancel)
        ' m_Trans can veto the sum; only when it does not veto does DoAction1 run, with a final
        ' argument of 0.
        If bCancel Then Exit Sub
        DoAction1(MapName, Formula, Ht, bCancel, 0)
    End Sub
    Private Sub DG_AEvDGTextBoxKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextBoxKeyDown
        m_Trans.DGTextBoxKeyDown(sender, e, bCancel)
    End Sub
    Private Sub DG_AEvDGTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextBoxkeypress
        m_Trans.DGTextBoxkeypress(sender, e, bCancel)
    End Sub
    Private Sub DG_AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextDoubleClick
        m_Trans.DGTextDoubleClick(sender, e, bCancel)
    End Sub
    Private Sub DG_AEvDGTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextEnter
        m_DgGridTextObject = sender
        ' m_ActiveCtl steps 0 or 1 to 2, then anything else to 3. Once m_bEnter is set and the
        ' value is 3, further enters change nothing. Starting from 0, three enters give 2, then 3,
        ' then 3.
        If Not (m_bEnter And m_ActiveCtl = 3) Then
            m_bEnter = True
            If m_ActiveCtl = 0 Or m_ActiveCtl = 1 Then
                m_ActiveCtl = 2
            Else
                m_ActiveCtl = 3
            End If
        End If
    End Sub
#End Region
#Region "审核|反审核"
    ''' <summary>
    ''' Only a saved record (m_FID not 0 and not new) can be checked. CheckFunction.CheckBill fills
    ''' HtPara with UpDateSQL, FieldName and FLevel. An empty UpDateSQL ends the method with no
    ''' message.
    ''' </summary>
    Private Sub checkbill()
        '程序:BaseDGText.vb
        '描述:审核单据
        '作者:20100608
        '修改:2012-08-09-修改内容,单头判断行政改变，由明细判断Check_Close_ZuoFei 状态是否审核改为内建值及写入单头的内建字段
        Try
            Dim cls As New CheckFunction
            If m_FID = 0 Or m_IsNewRecord Then
                BaseFunction.ShowMsgBox("请先保存再审核", MsgBoxStyle.Critical)
                Exit Sub
            End If
            Dim HtPara As New Hashtable
            HtPara.Item("FieldName") = ""
            HtPara.Item("BsTransaction") = m_BsTransactionDs
            HtPara.Item("BsTemplate") = m_BsTemplateDs
            cls.CheckBill(m_TempID, m_FID, HtPara)
            Dim msg As DormeZo.Msg
            If HtPara.Item("UpDateSQL") <> "" Then
                If HtPara.Item("UpDateSQL") <> "" Then
                    ' Checking passes "+", so any stock update is applied in the forward
                    ' direction. A result of "-1" aborts before any SQL runs.
                    Dim sss As String = CheckUpdateStoreQty("+", HtPara.Item("FieldName"), False)
                    If sss = "-1" Then Exit Sub
                    Dim s4 As String = ReplaceParaWithValue(m_SaveSqlBefore1)
                    Dim s5 As String = ReplaceParaWithValue(m_SaveSqlAfter1)
                    ' The before-script, check update, stock update and after-script are sent as
                    ' one batch, so they run in this order.
                    BaseFunction.ExecNoReturn(s4 & vbCrLf & HtPara.Item("UpDateSQL") & vbCrLf & sss & vbCrLf & s5)
                    msg = New DormeZo.Msg
                    Dim LogCode As Integer
                    ' Levels 0, 1 and 2 map to log codes -27, -28 and -29. Any other level leaves
                    ' LogCode at 0.
                    If HtPara.Item("FLevel") = 0 Then
                        LogCode = -27
                    ElseIf HtPara.Item("FLevel") = 1 Then
                        LogCode = -28
                    ElseIf HtPara.Item("FLevel") = 2 Then
                        LogCode = -29
                    End If
                    msg.SaveMsg(m_FID, m_TempID, LogCode, m_FNo, m_FDescription, HtPara)
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
            BaseFunction.ShowMsgBox("审核成功", MsgBoxStyle.OkOnly)
            ' The checker name and status fields are written only when the bill was not already
            ' locked. They are written after lockbill(True).
            If m_LockBill = False Then
                lockbill(True)
                GB.SetHeadCtlText(HtPara.Item("FieldName"), BaseFunction.GetUserName)
                GB.SetHeadCtlText("FHStatus", ModPub.Get_Check_Close_ZuoFei_FNo(51))
                GB.SetHeadCtlText("FHStatus_FName", ModPub.Get_Check_Close_ZuoFei_FName(51))
                GB.SetHeadCtlText("FHStatus_FHStatusID", "51")
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' This mirrors checkbill. It passes "-" to the stock builder, uses log codes -31, -32 and -33,
    ''' and clears the checker field named by HtPara FieldName.
    ''' </summary>
    Private Sub UnCheckBill()
        '程序:BaseDGText.vb
        '描述:反审核单据
        '创建时间:2011-08-09
        '修改时间:2011-08-09
        Try
            Dim cls As New CheckFunction
            If m_FID = 0 Or m_IsNewRecord Then
                BaseFunction.ShowMsgBox("请先保存再反审核", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim HtPara As New Hashtable
            HtPara.Item("FieldName") = ""
            HtPara.Item("BsTransaction") = m_BsTransactionDs
            HtPara.Item("BsTemplate") = m_BsTemplateDs
            cls.UnCheckBill(m_TempID, m_FID, HtPara)
            Dim msg As DormeZo.Msg
            If HtPara.Item("UpDateSQL") <> "" Then
                Dim sss As String = CheckUpdateStoreQty("-", HtPara.Item("FieldName"), False)
                If sss = "-1" Then Exit Sub
                Dim s4 As String = ReplaceParaWithValue(m_SaveSqlBefore1)
                Dim s5 As String = ReplaceParaWithValue(m_SaveSqlAfter1)
                BaseFunction.ExecNoReturn(s4 & vbCrLf & HtPara.Item("UpDateSQL") & vbCrLf & sss & vbCrLf & s5)
                msg = New DormeZo.Msg
                Dim LogCode As Integer
                If HtPara.Item("FLevel") = 0 Then
                    LogCode = -31
                ElseIf HtPara.Item("FLevel") = 1 Then
                    LogCode = -32
                ElseIf HtPara.Item("FLevel") = 2 Then
                    LogCode = -33
                End If
                msg.SaveMsg(m_FID, m_TempID, LogCode, m_FNo, m_FDescription, HtPara)
            Else
                Exit Sub
            End If
            GB.SetHeadCtlText(HtPara.Item("FieldName"), "")
            BaseFunction.ShowMsgBox("反审核成功", MsgBoxStyle.OkOnly)
            ' The status is re-read from the table after the uncheck. The bill is unlocked and its
            ' status reset to "50" only if the stored FHStatusID is no longer "51".
            Dim sql As String = "select * from " & m_TableName & " where fid=" & m_FID
            If BaseFunction.ExecReturnName(sql, "FHStatusID") <> "51" Then
                lockbill(False)
                GB.SetHeadCtlText("FHStatus", "")
                GB.SetHeadCtlText("FHStatus_FName", "")
                GB.SetHeadCtlText("FHStatus_FHStatusID", "50")
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#Region "DataBaseButton"
    ''' <summary>
    ''' Reads the bsbutton rows for this template, ordered by fid. When there are at least 8 rows,
    ''' rows 0 to 3 set the visibility of existing buttons by FHName according to FHInEdit. Rows
    ''' from index 8 onward with FHInEdit = 1 are added as new buttons with their FHKey. Rows 4 to 7
    ''' are not touched here. For example, 10 rows set visibility on rows 0 to 3 and may add rows 8
    ''' and 9.
    ''' </summary>
    Private Sub AddDataBaseButton()
        '程序:BaseDGText.vb
        '描述:增加数据库设置的按钮
        '创建时间:2012
        Dim Ds As DataSet
        Dim i As Integer
        Dim sql As String
        Dim MaxButtonNum As Integer
        Try
            MaxButtonNum = 8
            sql = "select * from bsbutton where fhtype=" & m_TempID & " order by fid"
            Ds = BaseFunction.GetDataSet(sql, "DefaultTable")
            If Not Ds Is Nothing Then
                If Ds.Tables(0).Rows.Count > MaxButtonNum - 1 Then
                    For i = 0 To 3
                        If BaseFunction.GetDsValue(Ds, i, "FHInEdit") = 0 Then '不在录入状态显示的按钮
                            SetButtonVisible(BaseFunction.GetDsValue(Ds, i, "FHName"), False)
                        Else
                            SetButtonVisible(BaseFunction.GetDsValue(Ds, i, "FHName"), True)
                        End If
                    Next
                End If
                If Ds.Tables(0).Rows.Count > MaxButtonNum Then
                    For i = MaxButtonNum To Ds.Tables(0).Rows.Count - 1
                        If BaseFunction.GetDsValue(Ds, i, "FHInEdit") = 1 Then
                            AddButton(BaseFunction.GetDsValue(Ds, i, "FHName"), BaseFunction.GetDsValue(Ds, i, "FHKey"))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Joins the configured before-script and after-script, substitutes #FID# and #FEINDEX# (the
    ''' current grid row's FEIndex as a number), and runs the result as one batch.
    ''' </summary>
    Private Sub ExecDataBaseSQL(ByVal FType As Integer, ByVal FKey As String)
        '程序:PelbeNorBaseTextDG.vb
        '描述:执行数据库设置的脚本
        '创建时间:2010-11-22
        '修改时间：2011-12-09执行第二段脚本
        Try
            Dim s1 As String = ""
            Dim s2 As String = ""
            s1 = m_SaveSqlBefore1
            s2 = m_SaveSqlAfter1
            ' When both scripts are empty, nothing is executed.
            If m_SaveSqlBefore1 = "" And m_SaveSqlAfter1 = "" Then Exit Sub
            s1 = s1 & vbCrLf & s2
            If s1 <> "" Then
                s1 = Replace(s1, "#FID#", m_FID)
                If s1.IndexOf("#FEINDEX#") > 0 Then
                    s1 = Replace(s1, "#FEINDEX#", Val(DG.GetGridCurrentRowCellValue("FEIndex")))
                End If
                Dim i As Integer = Val(BaseFunction.GetDsRowIndexValue(m_BsButtonDs.Tables(0), "FHKey", FKey, "FHFillData"))
                If i = 1 Then
                    BaseFunction.ExecNoReturn(s1)
                Else
                    BaseFunction.ExecNoReturn(s1)
                End If
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' This uses the same placeholder substitution as ExecDataBaseSQL. If it fails partway, it
    ''' returns the SQL with whatever replacements had already been made, so #FID# may be
    ''' substituted while #FEINDEX# is not.
    ''' </summary>
    Private Function ReplaceParaWithValue(ByVal SQL As String) As String
        Try
            Dim rv As String
            SQL = Replace(SQL, "#FID#", m_FID)
            If SQL.IndexOf("#FEINDEX#") > 0 Then
                SQL = Replace(SQL, "#FEINDEX#", Val(DG.GetGridCurrentRowCellValue("FEIndex")))
            End If
            rv = SQL
            Return rv
        Catch ex As Exception
            Return SQL
        End Try

    End Function
#End Region

#Region "lockbill"
    '***************************************************
    '程序:PelbeNorBaseTextDG.vb
    '描述:锁定单据
    '创建时间:2010-08-19
    '**************************************************
    Public Sub lockbill(Optional ByVal bLock As Boolean = True)
        '程序:lockbill
        Try
            ' m_LockBill is set first so that FillData, checkbill and CopyBill see the new state
            ' even if GB or DG throws.
            m_LockBill = bLock
            GB.lockbill(bLock)
            DG.lockbill(bLock)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)

        End Try
    End Sub
#End Region
#Region "重新填充数据"
    Public Sub ReFillData()
        Try
            ' m_SQL must end in a WHERE clause that uses alias a, because the fid condition is
            ' appended with " and ".
            m_Ds = BaseFunction.GetDataSet(m_SQL & " and a.fid='" & m_FID & "'", m_TableName)
            FillData(m_Ds)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
#End Region
#Region "数据查询后填充"
    ''' <summary>
    ''' m_BillLoading stays True for the whole load and is reset on both the success and the failure
    ''' path. Other exceptions are swallowed without a message.
    ''' </summary>
    Public Sub FillData(ByVal Ds As DataSet)
        Try
            m_BillLoading = True
            GB.FillData(Ds, 0)
            m_Ds = Ds
            ' When a base-item head mapping is configured, the existing m_DsB is passed through
            ' ModPub.FillDataSQLFHHeadTextFromBaseItem. Otherwise DG uses the queried set
            ' directly.
            If m_FHHeadTextFromBaseItemTempID > 0 Then
                m_DsB = ModPub.FillDataSQLFHHeadTextFromBaseItem(m_DsB, m_FHHeadTextFromBaseItemMapName)
            Else
                m_DsB = Ds
            End If
            If Not m_DsB Is Nothing Then
                DG.m_DataTable = m_DsB.Tables(0)
            End If
            ' The lock checks run in order: status, then void, then closed. The later checks run
            ' only while the bill is still unlocked, so the first match wins.
            If GetCurrentRowCellValue("FHStatus_FHStatusID").ToString = PelbeNorEnum.StatusEnumID.Check_Close_ZuoFei Then
                lockbill(True) '行政
            End If
            If m_LockBill = False Then
                If GetCurrentRowCellValue("FHZuoFei_FHZuoFeiID") = PelbeNorEnum.ZuoFei.zuofei Then
                    lockbill(True) '作废
                End If
            End If
            If m_LockBill = False Then
                If GetCurrentRowCellValue("FHClosed_FHClosedID") = PelbeNorEnum.Closed.Close Then
                    lockbill(True) '关闭
                End If
            End If
            m_FNo = GetHeadText("FNO")
            ' Rights are checked only for existing records. Lacking either the modify right or the
            ' row-level edit right locks the bill.
            If m_IsNewRecord = False Then
                If BaseFunction.CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then
                    lockbill(True)
                End If
                If BaseFunction.CheckRightRowEdit(m_Ds.Tables(0).Rows(0), m_TempID, m_BsTemplateDs, m_RightDataRow) = False Then
                    lockbill(True)
                End If
            End If

            CalculateSumRowS()
            m_BillLoading = False
        Catch ex As Exception
            m_BillLoading = False
        End Try
    End Sub
#End Region
#Region "自动更新库存数量"
    Private Function CheckUpdateStoreQty(ByVal op As String, ByVal FieldName As String, ByVal FIsSave As Boolean) As String
        '程序:BaseDGText.vb
        '描述:更新库存数量
        '创建时间:2010-11-05
        If m_TempID = 1043 Or m_TempID = 1045 Or m_TempID = 1049 Then
            If op = "+" Then
                op = "-"
            Else
                op = "+"
            End If
        End If
        ' While any stpandian row has a null FHTDate, stock-changing bills are refused. Callers
        ' treat "-1" as abort.
        If m_FNeedUpdateQty = 1 Then '需要判断盘点是否已录入数据 
            If BaseFunction.ExecReturnRowCount("select * from stpandian where FHTDate is null") > 0 Then
                BaseFunction.ShowMsgBox("正在录入盘点数据，不能更改库存单据。", MsgBoxStyle.OkOnly)
                Return "-1"
            End If
        End If
        If m_FNeedUpdateQty = 1 Then
            ' With m_FUpdateStoreQty = 1, stock changes only at check time (FIsSave False).
            ' Otherwise it changes only at save time. Every other combination returns "", which
            ' adds nothing to the batch.
            If m_FUpdateStoreQty = 1 Then '审核时更新库存
                If FIsSave = False Then
                    ' With multi-level checking, stock moves only when FieldName belongs to a
                    ' BsMutiCheck row at this template's highest level.
                    If m_FMutiCheck = 1 Then  '多级审核
                        Dim sql1 As String = "select * from BsMutiCheck where fmapname='" & FieldName & "' and flevel=(select max(flevel) from BsMutiCheck where ftype=" & m_TempID & ")"
                        If BaseFunction.ExecReturnRowCount(sql1) > 0 Then
                            Return UpdateStoreQty(op, m_TableNameEntry, m_FID)
                        Else
                            Return ""
                        End If

                    Else
                        Return UpdateStoreQty(op, m_TableNameEntry, m_FID)  '审核时更新库存
                    End If
                End If
            Else
                If FIsSave = True Then      '保存时更新库存
                    Return UpdateStoreQty(op, m_TableNameEntry, m_FID)
                End If
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Builds the SQL text without executing it. Entry rows of bill FID are summed per item, store
    ''' and batch, with a null batch treated as "". Each matching ststoreqty row's fqty and famount
    ''' are then shifted by op. For example, op "+" with two rows of item 5, store 2, no batch and
    ''' qty 3 and 4 adds 7 to that stock row. Combinations with no ststoreqty row are not updated.
    ''' </summary>
    Private Function UpdateStoreQty(ByVal op As String, ByVal FTable As String, ByVal FID As Integer) As String
        '程序:BaseDGText.vb
        '描述:更新库存数量
        '创建时间:2010-11-05
        Dim s1 As String = ""
        Dim sql1 As String = ""
        sql1 = sql1 & "update a set a.fqty=a.fqty" & op & "b.feqty,a.famount=a.famount" & op & "b.feamount from ststoreqty a," & vbCrLf
        sql1 = sql1 & "(select feitemnoid,isnull(FEBatchNo,'') FEBatchNo,FEStNoID,sum(feqty) FEQty,sum(FEAmount) FEAmount from " & FTable & " where feid=" & FID & " group by feitemnoid,FEStNoID,isnull(FEBatchNo,'')) b" & vbCrLf
        sql1 = sql1 & "where a.fid = b.feitemnoid and a.FStID=b.FEStNoID and a.FBatchNo=b.FEBatchNo" & vbCrLf
        Return sql1

    End Function
#End Region
    Public Sub SetTextControlLeave()
        Try
            ' Errors from GB here are ignored silently.
            GB.SetTextControlLeave()
        Catch ex As Exception

        End Try
    End Sub
    Public Sub CopyBill()
        '修改内容:2013-11-03 复制时将一些重要的字符写空
        Try
            ' Turns the loaded bill into an unsaved new one. It clears the number and id on both
            ' the form and GB, marks the bill as new, sets the biller to the current user and
            ' unlocks it, so that saving inserts a new record.
            m_FNo = ""
            m_FID = 0
            GB.m_FID = 0
            GB.m_IsNewRecord = True
            GB.SetHeadCtlText("FNo", "")
            m_IsNewRecord = True
            m_SelbillType = "0"
            GB.SetHeadCtlText("FBiller", BaseFunction.GetUserName)
            If m_LockBill = True Then
                m_LockBill = False
                lockbill(False)      '行政
            End If

            ' Each optional head field is reset only if GB.m_Headcol contains it (GetCtlIndex not
            ' -1). Status IDs are reset to "54", "50" and "56".
            If BaseFunction.GetCtlIndex(GB.m_Headcol, "FHSelBills") <> -1 Then
                GB.SetHeadCtlText("FHSelBills", "")
            End If
            If BaseFunction.GetCtlIndex(GB.m_Headcol, "FHSelBillsFNo") <> -1 Then
                GB.SetHeadCtlText("FHSelBillsFNo", "")
            End If
            If BaseFunction.GetCtlIndex(GB.m_Headcol, "FHClosed") <> -1 Then    '是否有关闭字段
                GB.SetHeadCtlText("FHClosed", "")
                GB.SetHeadCtlText("FHClosed_FHClosedID", "54")
                GB.SetHeadCtlText("FHClosed_FName", "")
            End If
            If BaseFunction.GetCtlIndex(GB.m_Headcol, "FHChecker1") <> -1 Then
                GB.SetHeadCtlText("FHChecker1", "")
                GB.SetHeadCtlText("FHStatus", "")
                GB.SetHeadCtlText("FHStatus_FName", "")
                GB.SetHeadCtlText("FHStatus_FHStatusID", "50")
            End If
            If BaseFunction.GetCtlIndex(GB.m_Headcol, "FHChecker2") <> -1 Then
                GB.SetHeadCtlText("FHChecker2", "")
            End If
            If BaseFunction.GetCtlIndex(GB.m_Headcol, "FHChecker3") <> -1 Then
                GB.SetHeadCtlText("FHChecker3", "")
            End If
            If BaseFunction.GetCtlIndex(GB.m_Headcol, "FHZuoFei") <> -1 Then
                GB.SetHeadCtlText("FHZuoFei", "")
                GB.SetHeadCtlText("FHZuoFei_FName", "")
                GB.SetHeadCtlText("FHZuoFei_FHZuoFeiID", "56")
            End If
            ' The source-bill link columns are cleared with DG.SetGridCellTextOneColumn, so the
            ' copy carries no source references.
            If BaseFunction.GetCtlIndex(DG.m_HeadCol, "FESourID") <> -1 Then
                DG.SetGridCellTextOneColumn("FESourID", "")
                DG.SetGridCellTextOneColumn("FESourIndex", "")
                DG.SetGridCellTextOneColumn("FESourNo", "")
                DG.SetGridCellTextOneColumn("FESourTypeName", "")
                DG.SetGridCellTextOneColumn("FESourTypeName_FESourTypeID", "")
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
