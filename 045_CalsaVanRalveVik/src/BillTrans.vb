' Adds template-specific behaviour to a bill form by handling the events of the BaseTextDGEvent
' object passed to Init, branching every handler on m_Trans.m_Bill.m_TempID. Grid edits recompute
' row quantities, strip counts and amounts, then copy the grid's sum row into head fields. Form
' load locks a bill whose receipt lines are already flagged out or locked, and defaults the head
' store. Before saving, CheckUnique rejects rows that point at the same source line; SQL batches
' are then left in m_SaveSqlBefore and m_SaveSqlAfter that clear and re-set the FEIsOutStore or
' FESuoKu flags on the BPInStoreEntry lines the bill references. For m_TempID 10166 the
' after-batch also rebuilds a BPInStore receipt from the transfer.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.PelbeNorDataGridView
Imports Pelbenor.PingTai.ElsaNix
Imports System.Windows.Forms
''' <summary>
''' Keeps no state beyond the cached store list and one system setting. Init must run before the
''' host raises any event, since every handler reads m_Trans.m_Bill.
''' </summary>
Public Class BillTrans
    ''' <summary>
    ''' Host event source; assigning it in Init attaches every Handles m_Trans.* method below.
    ''' </summary>
    WithEvents m_Trans As BaseTextDGEvent
    Dim WithEvents obj As New frmSelectItem
    ''' <summary>
    ''' Stores of branch g_BranchID, loaded on the first SetHeadStNo call and reused for the life of
    ''' this instance, so stores added later are not seen by it.
    ''' </summary>
    Dim m_StoreDs As DataSet
    ''' <summary>
    ''' System item UserStoreManage, read at form load; 1 makes new bills default to the first
    ''' branch store. It stays 0 for templates outside the five listed there.
    ''' </summary>
    Dim m_UserStoreManage As Integer
    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub
    ''' <summary>
    ''' Runs on every toolbar click, and setting bCancel stops the host's action. An exception ends
    ''' the handler without a message and leaves bCancel as it was.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try
            If m_Trans.m_Bill.m_TempID = 10164 And e.ClickedItem.Name.ToLower = "save" Then
                Dim iTongDaoZhuangJiao As Integer = 0
                ' Stops at RowCount - 2, so the last grid row is left out of the check; the row
                ' number in the message is the zero-based index i.
                For i = 0 To m_Trans.m_Bill.DG.RowCount - 2
                    ' Each row's allocated quantity FERowQty must equal FEKCXZ_FEQty; for example,
                    ' 12 against 12.5 cancels the save at the first such row.
                    If Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FERowQty")) <> Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEKCXZ_FEQty")) Then
                        ShowMsgBox("第" & i & "行数量分配有错误，出库数量不等于入库数量", MsgBoxStyle.OkOnly)
                        bCancel = True
                        Exit Sub
                    End If
                Next
            End If
            If m_Trans.m_Bill.m_TempID = 10166 And e.ClickedItem.Name.ToLower = "save" Then
                If m_Trans.m_Bill.GetHeadText("FHFInStorBillID") = "" Then
                    ' Reserves the ID of the receipt that the transfer's save batch creates; the
                    ' save-before handler parses it with Long.TryParse and cancels if it is not a
                    ' number.
                    m_Trans.m_Bill.SetHeadCtlText("FHFInStorBillID", GetMaxID("BPInStore", 1).ToString)
                End If
                ' Compares the out and in store codes as text. This check does not exit, so the ID
                ' assigned above stays in the head even when the save is cancelled.
                If m_Trans.m_Bill.GetHeadText("FHStNo") = m_Trans.m_Bill.GetHeadText("FHStNoIn") Then
                    ShowMsgBox("调出仓库和调入仓库不能相同", MsgBoxStyle.OkOnly)
                    bCancel = True
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 10159 Or m_Trans.m_Bill.m_TempID = 10167 Then
                If e.ClickedItem.Name.ToLower = "delete" AndAlso m_Trans.m_Bill.DG.CurrentCell IsNot Nothing Then
                    ' Runs while the row to be deleted is still in the grid, so the sum row still
                    ' includes it: a sum of 12 strips minus a current row of 3 leaves FHQty at 9.
                    m_Trans.m_Bill.SetHeadCtlText("FHQty", Val(m_Trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FERowTiaoShu")) - Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FERowTiaoShu")))

                    ' Same subtraction for the amount; for example, a total of 500 less a 120 row
                    ' gives 380.
                    m_Trans.m_Bill.SetHeadCtlText("FHAmount", m_Trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEAmount") - Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEAmount")))
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reacts to a finished cell edit for the three grid templates: quantity columns go through
    ''' SumOneRow, while price columns recompute only the amount.
    ''' </summary>
    Private Sub m_Trans_AEvDGCellValueChangedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGCellValueChangedEnd
        Try
            If m_Trans.m_Bill.m_TempID = 10159 Or m_Trans.m_Bill.m_TempID = 10164 Or m_Trans.m_Bill.m_TempID = 10167 Then
                ' Any column whose name contains FEQtyEx_ holds one strip quantity of the row.
                If m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name.IndexOf("FEQtyEx_") <> -1 Then
                    SumOneRow(e.RowIndex)
                End If
                ' Template 10164 takes its price from FEKCXZ_FEPrice, the others from FEPrice;
                ' FERowQty 2.5 at price 40 gives an FEAmount of 100.
                If m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name = If(m_Trans.m_Bill.m_TempID = 10164, "FEKCXZ_FEPrice", "FEPrice") Then
                    m_Trans.m_Bill.DG.SetGridCellText(e.RowIndex, "FEAmount", (Val(m_Trans.m_Bill.DG.GetGridCellValue(e.RowIndex, "FERowQty")) * Val(m_Trans.m_Bill.DG.GetGridCellValue(e.RowIndex, If(m_Trans.m_Bill.m_TempID = 10164, "FEKCXZ_FEPrice", "FEPrice")))).ToString)
                    ' Read from the sum row after the cell is set, so the head follows the new
                    ' total.
                    m_Trans.m_Bill.SetHeadCtlText("FHAmount", m_Trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEAmount"))
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Recomputes one row from its FEQtyEx_ columns and refreshes the head totals. For example,
    ''' cells 10.5, 4.25 and 0 give FERowQty 14.75 and FERowTiaoShu 2, and at price 8 an FEAmount of
    ''' 118.
    ''' </summary>
    Private Sub SumOneRow(ByVal RowIndex As Integer)
        Try
            Dim iRowQty As Double = 0
            Dim iCount As Integer = 0
            For i = 0 To m_Trans.m_Bill.DG.ColumnCount - 1
                If m_Trans.m_Bill.DG.Columns(i).Name.IndexOf("FEQtyEx_") <> -1 Then
                    iRowQty += Val(m_Trans.m_Bill.DG.GetGridCellValue(RowIndex, i))
                    ' Only positive cells count as strips; zero, blank and negative cells still
                    ' add to the quantity sum but not to iCount.
                    If Val(m_Trans.m_Bill.DG.GetGridCellValue(RowIndex, i)) > 0 Then
                        iCount += 1
                    End If
                End If
            Next
            ' The amount below uses this same rounded quantity, so FEAmount is the shown FERowQty
            ' times the price.
            m_Trans.m_Bill.DG.SetGridCellText(RowIndex, "FERowQty", RoundDec(iRowQty, 2).ToString)
            If m_Trans.m_Bill.m_TempID = 10159 Or m_Trans.m_Bill.m_TempID = 10167 Then
                m_Trans.m_Bill.DG.SetGridCellText(RowIndex, "FEAmount", (RoundDec(iRowQty, 2) * Val(m_Trans.m_Bill.DG.GetGridCellValue(RowIndex, "FEPrice"))).ToString)
            ElseIf m_Trans.m_Bill.m_TempID = 10164 Then
                m_Trans.m_Bill.DG.SetGridCellText(RowIndex, "FEAmount", (RoundDec(iRowQty, 2) * Val(m_Trans.m_Bill.DG.GetGridCellValue(RowIndex, "FEKCXZ_FEPrice"))).ToString)
            End If
            m_Trans.m_Bill.DG.SetGridCellText(RowIndex, "FERowTiaoShu", iCount.ToString)
            ' FHQty takes the total strip count from the sum row, not the summed quantity.
            m_Trans.m_Bill.SetHeadCtlText("FHQty", m_Trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FERowTiaoShu"))
            m_Trans.m_Bill.SetHeadCtlText("FHAmount", m_Trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEAmount"))
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' The setting read must come before SetHeadStNo, which decides on m_UserStoreManage.
    ''' </summary>
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If m_Trans.m_Bill.m_TempID = 10159 Or m_Trans.m_Bill.m_TempID = 10167 Then
                ' Calls lockbill(True) when any BPInStoreEntry line with feid equal to this bill's
                ' m_FID is already flagged out or locked.
                If ExecReturnRowCount("select * from BPInStoreEntry where (FEIsOutStore=1 or FESuoKu=1) and feid= " & m_Trans.m_Bill.m_FID) > 0 Then
                    m_Trans.m_Bill.lockbill(True)
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 10164 Then
                ' Same query and lock for template 10164.
                If ExecReturnRowCount("select * from BPInStoreEntry where (FEIsOutStore=1 or FESuoKu=1) and feid= " & m_Trans.m_Bill.m_FID) > 0 Then
                    m_Trans.m_Bill.lockbill(True)
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 10159 Or m_Trans.m_Bill.m_TempID = 10163 Or m_Trans.m_Bill.m_TempID = 10167 _
             Or m_Trans.m_Bill.m_TempID = 10168 Or m_Trans.m_Bill.m_TempID = 10183 Then
                ' Val turns a blank or non-numeric setting into 0, which turns store defaulting
                ' off.
                m_UserStoreManage = Val(GetSysItem("UserStoreManage", m_Trans.m_Bill.m_TempID))
            End If
            SetHeadStNo()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' When UserStoreManage is 1, fills the head store of a new bill from the first row of the
    ''' branch's store list; existing bills and an empty list leave the head unchanged.
    ''' </summary>
    Private Sub SetHeadStNo()
        Try
            If m_Trans.m_Bill.m_TempID = 10159 Or m_Trans.m_Bill.m_TempID = 10163 Or m_Trans.m_Bill.m_TempID = 10167 _
             Or m_Trans.m_Bill.m_TempID = 10168 Or m_Trans.m_Bill.m_TempID = 10183 Then
                If m_StoreDs Is Nothing Then
                    ' The query has no order by, so the first store is simply the first row
                    ' returned.
                    m_StoreDs = GetDataSet("select * from bsstore where FHBuMenID=" & g_BranchID, "DefaultTable")
                End If
                If m_UserStoreManage = 1 AndAlso m_Trans.m_Bill.m_IsNewRecord Then
                    If m_StoreDs.Tables(0).Rows.Count > 0 Then
                        m_Trans.m_Bill.SetHeadCtlText("FHStNo_FHStNoID", m_StoreDs.Tables(0).Rows(0)("FID"))
                        m_Trans.m_Bill.SetHeadCtlText("FHStNo_FHName", m_StoreDs.Tables(0).Rows(0)("FHName"))
                        m_Trans.m_Bill.SetHeadCtlText("FHStNo", m_StoreDs.Tables(0).Rows(0)("FNo"))
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the store default again for each new bill, using the m_UserStoreManage read at form
    ''' load.
    ''' </summary>
    Private Sub m_Trans_AEvNewBillEnd() Handles m_Trans.AEvNewBillEnd
        SetHeadStNo()
    End Sub
    ''' <summary>
    ''' Validates the grid and stores two SQL batches on the bill. m_SaveSqlBefore clears the flags
    ''' on the BPInStoreEntry source lines this bill points to, and m_SaveSqlAfter checks those
    ''' flags and sets them again. Setting bCancel stops the save.
    ''' </summary>
    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        Try
            If m_Trans.m_Bill.m_TempID = 10163 Then
                ' CheckUnique shows its own message, so only the cancel is needed here.
                If CheckUnique() Then
                    bCancel = True
                    Exit Sub
                End If
                ' RAISERROR with severity 16 returns the message as an error when any referenced
                ' source line already has FEIsOutStore = 1.
                Dim Sql As String = "if exists(select * from BPOutStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FEIsOutStore=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('有重复出库的物料，保存失败', 16, 1)"
                Sql &= vbCrLf & "if exists(select * from BPOutStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FESuoKu=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('有锁库的物料,不能出库，保存失败', 16, 1)"
                ' The counts compare this bill's lines with those that join to a receipt line; for
                ' example, 5 lines with 4 matches raises the not-in-stock error.
                Sql &= vbCrLf & "declare @RowCount int"
                Sql &= vbCrLf & "declare @RowCount1 int"
                Sql &= vbCrLf & "select @RowCount=count(*)  from BPOutStoreEntry where feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "select @RowCount1=count(*) from BPOutStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex  where a.feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "if @RowCount<>@RowCount1 "
                Sql &= vbCrLf & "RAISERROR ('物料在库存中不存在，保存失败', 16, 1)"
                ' Marks every referenced receipt line as out; the checks above and the form-load
                ' lock both read this flag.
                Sql &= vbCrLf & "update b set b.FEIsOutStore=1  from BPOutStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                m_Trans.m_Bill.m_SaveSqlAfter = Sql
                ' Clears FEIsOutStore on exactly the lines the after-batch flags, so the flags set
                ' by this bill's earlier save can be released.
                Sql = "update b set b.FEIsOutStore=0  from BPOutStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                m_Trans.m_Bill.m_SaveSqlBefore = Sql
            End If
            If m_Trans.m_Bill.m_TempID = 10168 Then
                If CheckUnique() Then
                    bCancel = True
                    Exit Sub
                End If
                ' Same scheme as template 10163, with BPOutStorePanDianEntry as the line table.
                Dim Sql As String = "if exists(select * from BPOutStorePanDianEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FEIsOutStore=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('有重复出库的物料，保存失败', 16, 1)"
                Sql &= vbCrLf & "if exists(select * from BPOutStorePanDianEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FESuoKu=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('有锁库的物料,不能出库，保存失败', 16, 1)"
                Sql &= vbCrLf & "declare @RowCount int"
                Sql &= vbCrLf & "declare @RowCount1 int"
                Sql &= vbCrLf & "select @RowCount=count(*)  from BPOutStorePanDianEntry where feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "select @RowCount1=count(*) from BPOutStorePanDianEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex  where a.feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "if @RowCount<>@RowCount1 "
                Sql &= vbCrLf & "RAISERROR ('物料在库存中不存在，保存失败', 16, 1)"
                Sql &= vbCrLf & "update b set b.FEIsOutStore=1  from BPOutStorePanDianEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                m_Trans.m_Bill.m_SaveSqlAfter = Sql
                Sql = "update b set b.FEIsOutStore=0  from BPOutStorePanDianEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                m_Trans.m_Bill.m_SaveSqlBefore = Sql
            End If
            If m_Trans.m_Bill.m_TempID = 10166 Then
                If CheckUnique() Then
                    bCancel = True
                    Exit Sub
                End If
                ' Same checks on BPDiaoBoStoreEntry lines. After flagging the source lines out,
                ' the batch rebuilds receipt InFID for the in-store.
                Dim Sql As String = "if exists(select * from BPDiaoBoStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FEIsOutStore=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('有重复出库的物料，保存失败', 16, 1)"
                Sql &= vbCrLf & "if exists(select * from BPDiaoBoStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FESuoKu=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('锁库的物料不能出库，保存失败', 16, 1)"
                Sql &= vbCrLf & "declare @RowCount int"
                Sql &= vbCrLf & "declare @RowCount1 int"
                Sql &= vbCrLf & "select @RowCount=count(*)  from BPDiaoBoStoreEntry where feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "select @RowCount1=count(*) from BPDiaoBoStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex  where a.feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "if @RowCount<>@RowCount1 "
                Sql &= vbCrLf & "RAISERROR ('物料在库存中不存在，保存失败', 16, 1)"
                Sql &= vbCrLf & "update b set b.FEIsOutStore=1  from BPDiaoBoStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                Dim InFID As String
                InFID = m_Trans.m_Bill.GetHeadText("FHFInStorBillID")
                Dim InFIDValue As Long
                ' Only a numeric ID reaches the SQL, since InFID is rebuilt from the parsed Long.
                If Not Long.TryParse(InFID, InFIDValue) Then
                    ShowMsgBox("入库单号无效，保存失败", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
                InFID = InFIDValue.ToString
                ' Deleting the receipt and its lines first lets a re-save replace the receipt
                ' built by the previous save.
                Sql &= vbCrLf & "delete from BPInStoreEntry where feid=" & InFID
                Sql &= vbCrLf & "delete from BPInStore where fid=" & InFID
                ' One BPInStore row gives #Temp its columns; the columns not set by the next
                ' update keep that row's values. If BPInStore is empty, #Temp is empty and no head
                ' row is inserted.
                Sql &= vbCrLf & "select top 1 * into #Temp from BPInStore "
                ' FNo becomes DB_ plus the transfer number, the store becomes the transfer's
                ' in-store FHStNoInID, and FHInType is set to 3.
                Sql &= vbCrLf & "update a set a.fid=" & InFID & ", FNo='DB_'+b.fno,a.FBiller=b.FBiller,a.fhcdate=b.fhcdate,a.FHStNoID=b.FHStNoInID,a.FHInType=3 from #Temp a ,BPDiaoBoStore b where b.fid=" & m_Trans.m_Bill.m_FID
                ' Copies the referenced source receipt lines with all their columns.
                Sql &= vbCrLf & "select b.* into #TempEntry from BPDiaoBoStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                ' Must run before the feindex and feid updates, because it joins on the copies'
                ' original feid and feindex. The price comes from the transfer line, and the
                ' amount is that price times the copied feqty.
                Sql &= vbCrLf & "update b set b.feprice=a.feprice,b.feamount=a.feprice*b.feqty  from BPDiaoBoStoreEntry a inner join #TempEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                ' Each copied line takes the index of its transfer line, so lines of two receipts
                ' with the same index stay apart.
                Sql &= vbCrLf & "update b set b.feindex=a.feindex from BPDiaoBoStoreEntry a inner join #TempEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                ' Moves the copies to the new receipt and clears their out flag, so they can be
                ' issued again.
                Sql &= vbCrLf & "update #TempEntry set feid=" & InFID & " ,FEIsOutStore=0"
                Sql &= vbCrLf & "insert into BPInStore select * from #Temp"
                Sql &= vbCrLf & "insert into BPInStoreEntry select * from #TempEntry"
                Sql &= vbCrLf & "drop table #Temp"
                Sql &= vbCrLf & "drop table #TempEntry"
                m_Trans.m_Bill.m_SaveSqlAfter = Sql
                Sql = "update b set b.FEIsOutStore=0  from BPDiaoBoStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                m_Trans.m_Bill.m_SaveSqlBefore = Sql
            End If
            If m_Trans.m_Bill.m_TempID = 10164 Then
                If CheckUnique() Then
                    bCancel = True
                    Exit Sub
                End If
                ' For 10164 the line table is BPInStoreEntry itself; the distinct subquery counts
                ' a source line once, even when several lines of this bill draw on it.
                Dim Sql As String = "if exists(select * from (select distinct feid,FESourBillID,FESourBillIndex from BPInStoreEntry) a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FEIsOutStore=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('有重复出库的物料，保存失败', 16, 1)"
                Sql &= vbCrLf & "if exists(select * from (select distinct feid,FESourBillID,FESourBillIndex from BPInStoreEntry) a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FESuoKu=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('有锁库的物料,不能出库，保存失败', 16, 1)"
                Sql &= vbCrLf & "declare @RowCount int"
                Sql &= vbCrLf & "declare @RowCount1 int"
                Sql &= vbCrLf & "select @RowCount=count(*)  from (select distinct feid,FESourBillID,FESourBillIndex from BPInStoreEntry) a where feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "select @RowCount1=count(*) from (select distinct feid,FESourBillID,FESourBillIndex from BPInStoreEntry) a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex  where a.feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "if @RowCount<>@RowCount1 "
                Sql &= vbCrLf & "RAISERROR ('物料在库存中不存在，保存失败', 16, 1)"
                Sql &= vbCrLf & "update b set b.FEIsOutStore=1  from (select distinct feid,FESourBillID,FESourBillIndex from BPInStoreEntry) a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                ' Copies item, color, HuaHaoNo, FuKuan and GangHao from each source line onto the
                ' bill's own lines.
                Sql &= vbCrLf & "update a set a.FEItemNoID=b.FEItemNoID,a.FEColorID=b.FEColorID,a.FEHuaHaoNoID=b.FEHuaHaoNoID,a.FEFuKuan=b.FEFuKuan,a.FEGangHao=b.FEGangHao from BPInStoreEntry a ,BPInStoreEntry b where a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex  and a.feid=" & m_Trans.m_Bill.m_FID
                m_Trans.m_Bill.m_SaveSqlAfter = Sql
                Sql = "update b set b.FEIsOutStore=0  from (select distinct feid, FESourBillID,FESourBillIndex from BPInStoreEntry) a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                m_Trans.m_Bill.m_SaveSqlBefore = Sql
            End If
            If m_Trans.m_Bill.m_TempID = 10183 Then
                If CheckUnique() Then
                    bCancel = True
                    Exit Sub
                End If
                ' Locking swaps the roles of the flags: a line already at FESuoKu = 1 is a
                ' duplicate lock, and a line already out cannot be locked.
                Dim Sql As String = "if exists(select * from BPSuoKuStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FESuoKu=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('有重复锁库的物料，保存失败', 16, 1)"
                Sql &= vbCrLf & "if exists(select * from BPSuoKuStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where b.FEIsOutStore=1 and a.feid=" & m_Trans.m_Bill.m_FID & ")"
                Sql &= vbCrLf & "RAISERROR ('不能锁定已出库的物料，保存失败', 16, 1)"
                Sql &= vbCrLf & "declare @RowCount int"
                Sql &= vbCrLf & "declare @RowCount1 int"
                Sql &= vbCrLf & "select @RowCount=count(*)  from BPSuoKuStoreEntry where feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "select @RowCount1=count(*) from BPSuoKuStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex  where a.feid=" & m_Trans.m_Bill.m_FID
                Sql &= vbCrLf & "if @RowCount<>@RowCount1 "
                Sql &= vbCrLf & "RAISERROR ('物料在库存中不存在，保存失败', 16, 1)"
                ' Sets FESuoKu on the source lines; the before-batch clears only FESuoKu and
                ' leaves FEIsOutStore as it is.
                Sql &= vbCrLf & "update b set b.FESuoKu=1  from BPSuoKuStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                m_Trans.m_Bill.m_SaveSqlAfter = Sql
                Sql = "update b set b.FESuoKu=0  from BPSuoKuStoreEntry a inner join BPInStoreEntry b on a.FESourBillID=b.feid and a.FESourBillIndex=b.feindex where a.feid=" & m_Trans.m_Bill.m_FID
                m_Trans.m_Bill.m_SaveSqlBefore = Sql
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Compares every pair of grid rows. At the first pair sharing both FEKCXZ_FESourBillID and
    ''' FEKCXZ_FESourBillIndex, it shows their zero-based indices and returns True. With no
    ''' duplicate, or after an exception, it returns False.
    ''' </summary>
    Private Function CheckUnique() As Boolean
        Try
            Dim SourBillID1 As Integer
            Dim SourBillID2 As Integer
            Dim SourBillEx As Integer
            Dim SourBillExEx As Integer
            For i = 0 To m_Trans.m_Bill.DG.RowCount - 2
                ' Val gives 0 for a blank cell, so two rows with empty source fields compare equal
                ' and count as duplicates.
                SourBillID1 = Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEKCXZ_FESourBillID"))
                SourBillEx = Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEKCXZ_FESourBillIndex"))
                For j = i + 1 To m_Trans.m_Bill.DG.RowCount - 2
                    SourBillID2 = Val(m_Trans.m_Bill.DG.GetGridCellValue(j, "FEKCXZ_FESourBillID"))
                    SourBillExEx = Val(m_Trans.m_Bill.DG.GetGridCellValue(j, "FEKCXZ_FESourBillIndex"))
                    If SourBillID1 = SourBillID2 And SourBillEx = SourBillExEx Then
                        ShowMsgBox("第" & i & "行和第" & j & "行物料重复", MsgBoxStyle.OkOnly)
                        Return True
                    End If
                Next
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Function
End Class
