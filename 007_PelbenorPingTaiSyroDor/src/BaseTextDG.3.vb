' Runs a bill form configured from template rows. Run reads buttons, template and transaction
' settings from the database, passes them to GB and DG, and sets up the totals grid. It then
' either starts a new bill (m_FID = 0) or loads an existing bill's header and entry rows, locking
' the bill on certain status values or failed rights. The DG event handlers pass each event to
' m_Trans. m_BillLoading stays True for the whole of Run, so the value-changed and row-enter
' handlers return early while data is being filled. On a cell change, a column's FAction or
' matching BsFormu formulas run, with m_DoActioning blocking re-entry while they write values
' back.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.ElsaNix


Partial Public Class BaseTextDG
    Inherits Pelbenor.PingTai.SyroDor.BaseForm

    '---------是否已初始化控件
    '---------单号
    '是否初始录单
    '保存成功后是否修改库存
    '是否复核

    '--------单据是否更新库存

    '-------打印行数

    '----------------初始运行--------------------------------------
    Sub Run()
        ' Any exception in Run is shown to the user and also clears m_BillLoading, so a failed
        ' load does not leave the value-changed and row-enter handlers silenced.
        Try
            '----------------控件属性设置---------------------------
            InitRun()

            '-------------初始数据设置---------------------------
            m_BillLoading = True
            ' The cached datasets m_BsButtonDs, m_BsTemplateDs and m_BsTransactionDs are only
            ' queried when they are Nothing, so a caller can supply them before calling Run.
            If Not m_InitCtl Then
                '-------------初始按钮组-----------------------------
                If m_BsButtonDs Is Nothing Then
                    m_BsButtonDs = GetDataSet("select * from bsbutton where FHInQuery=2 and fhtype=" & m_TempID, "DefaultTable")
                End If
                ' When the bsbutton query returns no rows for this template, the shared
                ' g_ButtonDs_111 set is used instead.
                If m_BsButtonDs.Tables(0).Rows.Count = 0 Then
                    AddButton(g_ButtonDs_111)
                Else
                    AddButton(m_BsButtonDs)
                End If
                m_Trans.m_Bill = Me
                m_Trans.m_EventDt = GetEventDatable(m_TempID)

                If m_BsTemplateDs Is Nothing Then
                    m_BsTemplateDs = GetBsTemplate(m_TempID)
                End If
                ' A nonzero result switches the code to m_FHHeadTextFromBaseItemTemplateDs, and
                ' the entry rows later go through FillDataSQLFHHeadTextFromBaseItem. Note that GB
                ' and DG receive m_FHHeadTextFromBaseItemTemplateDs even when this result is 0.
                m_FHHeadTextFromBaseItemTempID = FHHeadTextFromBaseItem(m_BsTemplateDs.Tables(0), m_FHHeadTextFromBaseItemMapName)
                If m_FHHeadTextFromBaseItemTempID <> 0 And m_FHHeadTextFromBaseItemTemplateDs Is Nothing Then
                    m_FHHeadTextFromBaseItemTemplateDs = SetDataRight(GetFHHeadTextFromBaseItem(m_TempID, m_FHHeadTextFromBaseItemTempID, m_FHHeadTextFromBaseItemMapName, 0))
                End If

                ' GB.m_Headcol is built only when it is Nothing, and it must be set before the
                ' loop further down that shows the check buttons.
                If GB.m_Headcol Is Nothing Then
                    If m_BsTemplateDs Is Nothing Then
                        GB.m_Headcol = PackageHeadTextEx(m_TempID, 0)
                    Else
                        GB.m_Headcol = PackageHeadTextEx(m_BsTemplateDs, 0)
                    End If
                End If
                Dim BTDs As DataSet
                If m_BsTransactionDs Is Nothing Then
                    ' Precondition: bstransaction holds a row for m_TempID. Everything below reads
                    ' row 0 without checking the row count.
                    BTDs = GetDataSet("select * from bstransaction where fid=" & m_TempID, "BT")
                    m_BsTransactionDs = BTDs
                Else
                    BTDs = m_BsTransactionDs
                End If

                Dim Str1$
                ' The title is the form name, a bar, the attachment count for this template and
                ' bill, then the attachment word. For example, name X with 3 attachments gives
                ' "X|3附件". m_FDescription keeps that full title.
                Str1 = ExecReturnName("select count(*) A from BsFuJianGuanLi where FHTempID=" & m_TempID & " and FHBillID=" & m_FID, "A")
                Text = BTDs.Tables(0).Rows(0).Item("FFormName") & "|" & Str1 & "附件"
                m_FDescription = Me.Text
                m_FNeedUpdateQty = BTDs.Tables(0).Rows(0)("FNeedUpdateQty")
                m_FMutiCheck = BTDs.Tables(0).Rows(0)("FMutiCheck")
                m_FUpdateStoreQty = BTDs.Tables(0).Rows(0)("FUpdateStoreQty")
                m_FTaoDaFileName = BTDs.Tables(0).Rows(0)("FTaoDa")

                ' Table names the caller has already set take priority over those in the
                ' transaction row.
                If m_TableName.Length = 0 Then
                    m_TableName = BTDs.Tables(0).Rows(0)("FHeadTable")
                End If
                If m_TableNameEntry.Length = 0 Then
                    m_TableNameEntry = BTDs.Tables(0).Rows(0)("FEntryTable")
                End If

                ' A stored form height above zero sets m_bFormat and applies the saved size. The
                ' splitter distance is applied whenever m_bFormat is True, whether this block or
                ' an earlier setting turned it on.
                If BTDs.Tables(0).Rows(0)("FFormHeight") > 0 Then
                    m_bFormat = True
                    Me.Height = BTDs.Tables(0).Rows(0)("FFormHeight")
                    Me.Width = BTDs.Tables(0).Rows(0)("FFormWidth")
                    FFormHeight = BTDs.Tables(0).Rows(0)("FFormHeight")
                End If
                If m_bFormat Then
                    SplitContainer1.SplitterDistance = BTDs.Tables(0).Rows(0)("FGBHeight")
                    FGBHeight = BTDs.Tables(0).Rows(0)("FGBHeight")
                End If
                ' The template id is appended to m_Section. For example, "Bill" with template 12
                ' becomes "Bill12".
                m_Section = m_Section & CStr(m_TempID)

                ' GB gets all of its settings first, and GB.Run is the last step of this block.
                GB.m_RightDataRow = m_RightDataRow
                GB.m_TempID = m_TempID
                GB.m_FID = m_FID
                GB.m_SQL = m_SQL
                GB.m_BsTransactionDs = m_BsTransactionDs
                GB.m_BsTemplateDs = m_FHHeadTextFromBaseItemTemplateDs
                GB.m_ParCol = m_ParCol
                GB.Run()
            End If


            ' DG is configured on every Run, not just the first. Column order, visibility and
            ' widths are keyed by form name plus template id, the same key the Closed handler uses
            ' when it saves widths.
            DG.m_TempID = m_TempID
            DG.m_FPage = 1
            DG.m_ColorRow = 0
            DG.m_BsTemplateDs = m_FHHeadTextFromBaseItemTemplateDs
            DG.m_BsTransactionDs = m_BsTransactionDs
            DG.InitRun()
            DG.SetGDColIndex(Me.Name & DG.m_TempID)
            DG.SetDGColVisible(Me.Name & DG.m_TempID)
            DG.SetColWidth(Me.Name & DG.m_TempID, "ColWidth")


            ' The select statement is built only when the caller supplied none. If a template
            ' dataset is available, both cached datasets are passed in a Hashtable under fixed
            ' keys.
            If m_SQL = "" Then
                If m_BsTemplateDs Is Nothing Then
                    m_SQL = GetSelectSQLByTemplateIDEx(m_TempID)
                Else
                    Dim paramCol As Hashtable
                    paramCol = New Hashtable
                    paramCol("BsTransactionDs") = m_BsTransactionDs
                    paramCol("BsTemplateDs") = m_BsTemplateDs
                    m_SQL = GetSelectSQLByTemplateIDEx(m_TempID, , paramCol)
                End If
            End If
            ' The entry query defaults to the header query. Both later get " and a.fid=..."
            ' appended, so each must end where one more condition can follow.
            If m_SQLB = "" Then
                m_SQLB = m_SQL
            End If

            Dim i As Integer
            ' An m_FID of 0 means a new bill: header defaults, prefill, and optional lines
            ' from the "PelbeNorPreFillDataset" parameter.
            If m_FID = 0 Then
                GB.SetDefaultValueHead()

                GB.FillDataPre()
                If Not m_ParCol Is Nothing Then
                    If m_ParCol.Contains("PelbeNorPreFillDataset") Then
                        ' The first table of the prefill dataset becomes DG's data as it is, with
                        ' no query.
                        DG.m_DataTable = m_ParCol("PelbeNorPreFillDataset").Tables(0)
                    End If
                End If

                m_IsNewRecord = True
            Else
                Dim ds As DataSet
                ' The bill id is appended as a quoted literal. m_IsNewRecord becomes False only
                ' when the header query returns a row; otherwise it keeps its previous value.
                ds = GetDataSet(m_SQL & " and a.fid='" & CStr(m_FID) & "'", m_TableName)
                m_Ds = ds
                If Not ds Is Nothing Then
                    If ds.Tables(0).Rows.Count > 0 Then
                        m_IsNewRecord = False
                    End If
                End If

                ' Entry rows come back ordered by feindex. FillTextBoxRemarkData sees the raw
                ' entry table, before any remapping through FillDataSQLFHHeadTextFromBaseItem.
                m_DsB = GetDataSet(m_SQLB & " and a.fid='" & m_FID & "' order by feindex", m_TableNameEntry)
                DG.FillTextBoxRemarkData(m_DsB.Tables(0))
                If m_FHHeadTextFromBaseItemTempID > 0 Then
                    m_DsB = FillDataSQLFHHeadTextFromBaseItem(m_DsB, m_FHHeadTextFromBaseItemMapName)
                End If

                GB.FillData(ds)
                If Not m_DsB Is Nothing Then
                    DG.m_DataTable = m_DsB.Tables(0)
                    DG.FillTextBoxRemarkCellColor()
                End If
                '--------------关闭单号时，锁定单据
                If GetDsValue(ds, 0, "FHStatus_FHStatusID").ToString = "51" Then
                    lockbill()
                End If
                ' Each later status check is skipped once m_LockBill is True, so they run in the
                ' order status, then FHZuoFei, then FHClosed.
                If m_LockBill = False Then
                    If GetDsValue(ds, 0, "FHZuoFei_FHZuoFeiID") = "57" Then
                        lockbill()
                    End If
                End If
                If m_LockBill = False Then
                    If GetDsValue(ds, 0, "FHClosed_FHClosedID") = "55" Then
                        lockbill()
                    End If
                End If
                ' The bill number is read from the header after GB has been filled.
                m_FNo = GetHeadText("FNO")
            End If
            ' The Import button is shown when the transaction row names a nonzero FHDaoRuTempID.
            If m_BsTransactionDs.Tables(0).Rows(0)("FHDaoRuTempID") <> 0 Then
                SetButtonVisible("Import", True)
            End If

            ' m_Headcol is indexed from 1. The check and uncheck buttons appear only when the
            ' FHChecker1 column has Visible = 1.
            For i = 1 To GB.m_Headcol.Count
                '----------------显示隐藏审核按钮-----
                If GB.m_Headcol(i)("MapName") = "FHChecker1" And GB.m_Headcol(i)("Visible") = 1 Then
                    SetButtonVisible("check", True)
                    SetButtonVisible("uncheck", True)
                End If
            Next
            ' For an existing bill, both the modify right and the row-level edit right are
            ' checked, and failing either locks the bill. The row check needs m_Ds to hold a
            ' header row.
            If m_IsNewRecord = False Then
                '------------------判断是否有当前记录的修改权限---------------------
                If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs, IIf(IsNothing(m_BsTemplateDs), False, True)) = False Then
                    lockbill()
                End If
                If CheckRightRowEdit(m_Ds.Tables(0).Rows(0), m_TempID, m_BsTemplateDs, m_RightDataRow) = False Then
                    lockbill()
                End If
            End If
            ' The add right is checked for new and existing bills alike; without it the Add button
            ' is hidden.
            If CheckRightEx(m_AddNewRightNo, m_RightListDs, m_RightGrandDs) = False Then
                SetButtonVisible("Add", False)
            End If
            '----------------------------------试制作一个显示行-------------
            DataGridViewSumRow.ColumnHeadersVisible = False
            DataGridViewSumRow.RowTemplate.Height = 17
            ' The totals grid uses the alternate template dataset only when its id is nonzero;
            ' otherwise it uses m_BsTemplateDs.
            If m_FHHeadTextFromBaseItemTempID <> 0 Then
                DataGridViewSumRow.m_HeadCol = PackageHeadTextEx(m_FHHeadTextFromBaseItemTemplateDs, 1, 0)
            Else
                DataGridViewSumRow.m_HeadCol = PackageHeadTextEx(m_BsTemplateDs, 1, 0)
            End If
            DataGridViewSumRow.InitRun()
            ' One real row for the totals: Mono keeps no value set on a grid's new-row placeholder.
            DataGridViewSumRow.AllowUserToAddRows = False
            If DataGridViewSumRow.Rows.Count = 0 Then DataGridViewSumRow.Rows.Add()
            ' The totals grid takes DG's row-header width and the same column settings key, so its
            ' columns follow DG's order, visibility and widths.
            DataGridViewSumRow.RowHeadersWidth = DG.RowHeadersWidth
            DataGridViewSumRow.ReadOnly = True
            ' One real row for the totals (Mono keeps the new-row placeholder of a read-only grid).
            DataGridViewSumRow.AllowUserToAddRows = False : DataGridViewSumRow.RowCount = 1
            DataGridViewSumRow.SetGDColIndex(Me.Name & DG.m_TempID)
            DataGridViewSumRow.SetDGColVisible(Me.Name & DG.m_TempID)
            DataGridViewSumRow.SetColWidth(Me.Name & DG.m_TempID, "ColWidth")
            DataGridViewSumRow.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            ' The single totals row is labelled 合 in its header cell before CalculateSumRowS fills
            ' the values.
            DataGridViewSumRow.Rows(0).HeaderCell.Value = "合"
            DataGridViewSumRow.Left = DG.Left + 2
            CalculateSumRowS()
            '--------------------控制生成按钮----------------------------
            Dim str As String
            ' The Create button appears when any BsSelBills row lists this template as its source
            ' with FHSelected = 1.
            str = "select * from BsSelBills where FHSourType=" & m_TempID & " and FHSelected=1"
            If ExecReturnRowCount(str) > 0 Then
                SetButtonVisible("Create", True)
            End If
            '------------设置打印行数-----------------------
            m_PrintRows = Val(GetSysItem("PrintRowCount", m_TempID))
            If m_PrintRows = 0 Then
                m_PrintRows = 10
            End If
            m_BillLoading = False
        Catch ex As Exception
            m_BillLoading = False
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' On close, m_Trans is notified first, then DG's column widths are saved under the key Run
    ''' loaded them with.
    ''' </summary>
    Private Sub frmBaseBill_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        m_Trans.BillClosed(sender, e)
        DG.SaveColWidth(Me.Name & DG.m_TempID, "ColWidth")
    End Sub
    ''' <summary>
    ''' The bCancel value set by m_Trans is passed back to DG through the ByRef parameter.
    ''' </summary>
    Private Sub DG_AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles DG.AEvCMenuItemClicked
        m_Trans.CMenuItemClicked(sender, e, bCancel)
    End Sub
    Private Sub DG_AEvDGCellValidatedBefore(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGCellValidatedBefore
        m_Trans.DGCellValidatedBefore(sender, e, bCancel)

    End Sub
    Private Sub DG_AEvDGCellValidatedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGCellValidatedEnd
        m_Trans.DGCellValidatedEnd(sender, e, bCancel)
    End Sub
    ''' <summary>
    ''' Steps in order: return while either loading flag is set, pass the event to m_Trans, ignore
    ''' row-header changes (column -1), then run the column action or formulas. If another action is
    ''' already running, bCancel is set instead.
    ''' </summary>
    Private Sub DG_AEvDGCellValueChangedBegin(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGCellValueChangedBegin

        Try
            If m_BillLoading Then
                Exit Sub
            End If
            If DG.m_BillLoading Then
                Exit Sub
            End If
            m_Trans.DGCellValueChangedBegin(sender, e, bCancel)
            If e.ColumnIndex = -1 Then
                Exit Sub
            End If
            If Not m_DoActioning Then
                ' DG.m_HeadCol is indexed from 1, so column index 0 maps to entry 1. Errors from
                ' DoActionEx are ignored, and Finally resets m_DoActioning so later edits still
                ' act.
                If DG.m_HeadCol(e.ColumnIndex + 1)("FAction").ToString() <> "" Then
                    m_DoActioning = True

                    Try
                        DoActionEx(DG.m_HeadCol(e.ColumnIndex + 1)("MapName"), DG.m_HeadCol(e.ColumnIndex + 1)("FAction"), Nothing, e.RowIndex, 0)
                        bCancel = True
                    Catch ex As Exception
                    Finally
                        m_DoActioning = False
                    End Try
                End If
                '-------------------需求--需求-----------------
                If m_FormulaDt Is Nothing Then
                    ' Formula rows are loaded once per form, ordered by FHZXSX, and joined to
                    ' bstemplate for FDec.
                    m_FormulaDt = GetDataTable("select a.*,b.FDec from BsFormu a left join bstemplate b on a.FHMapName=b.mapname and a.FHTempID=b.ftype where a.FHFormu<>'' and a.FHTempID=" & m_TempID & " order by a.FHZXSX", "DefaultTable")
                End If
                ' Builds the name list once, skipping duplicates. For example, rows Qty, Price,
                ' Qty give ",[Qty],[Price]". The brackets stop Qty from matching inside a name
                ' like QtyB.
                If m_FormulaMapName = "" And m_FormulaDt.Rows.Count > 0 Then
                    Dim i As Integer
                    For i = 0 To m_FormulaDt.Rows.Count - 1
                        If m_FormulaMapName.IndexOf("[" & m_FormulaDt.Rows(i)("FHName") & "]") = -1 Then
                            m_FormulaMapName = m_FormulaMapName & ",[" & m_FormulaDt.Rows(i)("FHName") & "]"
                        End If
                    Next
                End If

                If m_FormulaMapName <> "" Then
                    ' If the changed column's map name is in the list, every formula keyed to that
                    ' name runs, and bCancel is set.
                    If m_FormulaMapName.IndexOf("[" & DG.m_HeadCol(e.ColumnIndex + 1)("MapName") & "]") <> -1 Then
                        bCancel = True
                        m_DoActioning = True
                        Try
                            DoActionExecFormula(DG.m_HeadCol(e.ColumnIndex + 1)("MapName"))
                        Catch ex As Exception
                        Finally
                            m_DoActioning = False
                        End Try
                    End If
                End If
                Exit Sub
            Else
                bCancel = True
            End If


        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Runs, in FHZXSX order, each formula row whose FHName equals MapName. Inputs named in
    ''' FHValueField are read, the formula is evaluated and rounded to FDec places, and the result
    ''' is written to the header or to the current grid row.
    ''' </summary>
    Private Sub DoActionExecFormula(ByVal MapName As String)
        Try
            Dim j As Integer
            For j = 0 To m_FormulaDt.Rows.Count - 1
                If m_FormulaDt.Rows(j).Item("FHName") = MapName Then
                    Dim sp() As String, ht As Hashtable, i As Integer, param1 As Hashtable, dbl As Double
                    '----------------获取参数值列表----------------------
                    sp = m_FormulaDt.Rows(j).Item("FHValueField").ToString().Split(",")
                    ht = New Hashtable
                    For i = 0 To sp.Length - 1
                        If sp(i) <> "" Then
                            ' Names starting with "FH" are read from GB and all others from DG's
                            ' current row. For example, "FHRate,Qty" fills ht("FHRate") and
                            ' ht("Qty"). Each name needs at least two characters for Substring.
                            If sp(i).Substring(0, 2) = "FH" Then
                                ht(sp(i)) = GB.GetHeadText(sp(i))
                            Else
                                ' With no current cell the whole method returns, so any remaining
                                ' formulas for this name are skipped too.
                                If DG.CurrentCell Is Nothing Then Exit Sub
                                ht(sp(i)) = DG.GetGridCurrentRowCellValue(sp(i))
                            End If
                        End If
                    Next
                    param1 = New Hashtable
                    param1("FHShowFormula") = m_FormulaDt.Rows(j).Item("FHXSZXGC")

                    ' FHXSZXGC is passed to CreateAndExecFormula under the key FHShowFormula.
                    dbl = CreateAndExecFormula(m_FormulaDt.Rows(j).Item("FHFormu"), m_FormulaDt.Rows(j).Item("FHMapName"), ht, param1)
                    ' Target names starting with "FH" go to the header through GB.SetHeadCtlText;
                    ' all others go to the current grid row.
                    If m_FormulaDt.Rows(j).Item("FHMapName").ToString.Substring(0, 2) = "FH" Then
                        GB.SetHeadCtlText(m_FormulaDt.Rows(j).Item("FHMapName"), RoundDec(dbl, m_FormulaDt.Rows(j).Item("FDec")).ToString())
                    Else
                        If DG.CurrentCell Is Nothing Then Exit Sub
                        DG.SetGridCurrentRowCellText(m_FormulaDt.Rows(j).Item("FHMapName"), RoundDec(dbl, m_FormulaDt.Rows(j).Item("FDec")).ToString())
                    End If

                End If

            Next
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' When the column has FVisibleEdit = 1 and FIsSum = 2, only that column's total is
    ''' recalculated, before m_Trans runs. The tool-window refresh happens only if m_Trans leaves
    ''' bCancel False.
    ''' </summary>
    Private Sub DG_AEvDGCellValueChangedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGCellValueChangedEnd
        If m_BillLoading Then
            Exit Sub
        End If
        If DG.m_BillLoading Then
            Exit Sub
        End If
        If DG.m_HeadCol(e.ColumnIndex + 1)("FVisibleEdit") = 1 And DG.m_HeadCol(e.ColumnIndex + 1)("FIsSum") = 2 Then
            CalculateSumRowOneColumn(DG.m_HeadCol(e.ColumnIndex + 1)("MapName"))
        End If

        m_Trans.DGCellValueChangedEnd(sender, e, bCancel)
        If bCancel Then
            Exit Sub
        End If
        FillToolWindowData(e.RowIndex)
    End Sub
    Private Sub DG_AEvDGClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.Click
        ' bCancel is a local here, so a cancel set by m_Trans is not passed back to DG.
        Dim bCancel As Boolean
        m_Trans.DGClick(sender, e, bCancel)
    End Sub
    Private Sub DG_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.DoubleClick
        Dim bCancel As Boolean
        m_Trans.DGDoubleClick(sender, e, bCancel)
    End Sub
    Private Sub DG_AEvDGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGRowEnter
        ' Only the form's loading flag is checked here, not DG.m_BillLoading. Exceptions are
        ' ignored.
        Try
            If m_BillLoading Then
                Exit Sub
            End If
            m_Trans.DGRowEnter(sender, e, bCancel)
            If bCancel Then
                Exit Sub
            End If
            FillToolWindowData(e.RowIndex)
        Catch ex As Exception
        End Try
    End Sub

End Class
