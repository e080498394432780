' Responds to events from a bill form wrapper (m_Trans). Based on the form's template ID, it fills
' prices, stores and batch data into the grid and the head fields. Init supplies the event source.
' The form-load handler must run before the cell handlers, because it reads the store-management
' setting and finds the item columns and price decimals they compare against. Cell and head-field
' handlers send each affected row to FillSuppPrice, fillstoreprice or fillstoreprice1043; each
' looks up a price and recomputes amount as price times quantity. The save handler adds the store
' prefix to new bill numbers and, for template 1085, attaches stock-update SQL built by
' UpdateStoreQty.
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Imports System.Windows.Forms
Imports Pelbenor.PingTai.PubFunction
''' <summary>
''' Holds no grid data of its own: every read and write goes through m_Trans.m_Bill, so every member
''' assumes Init has already supplied a wrapper.
''' </summary>
Public Class BillTran
    ''' <summary>
    ''' Grid column index of the item number. It is set at form load to the position of "FEitemNo"
    ''' in m_HeadCol minus one: if GetCtlIndex returns 3, grid column 2 counts as the item column.
    ''' It stays 0 for templates the load handler does not list.
    ''' </summary>
    Private m_FEItemRowIndex As Integer
    ''' <summary>
    ''' Same derivation as m_FEItemRowIndex, applied to "FEItemNo_FEItemNoID". Only the
    ''' value-changed handler compares against it.
    ''' </summary>
    Private m_FEItemIDRowIndex As Integer
    ''' <summary>
    ''' Decimal places from the FDec entry of the "FEPrice" head column. fillstoreprice and
    ''' fillstoreprice1043 pass it to RoundDec. It stays 0 for templates 1006, 1047 and 1048, whose
    ''' load branch does not set it.
    ''' </summary>
    Private m_FDec As Integer
    ''' <summary>
    ''' Last item seen in the head "FHItem" field for template 10087. FillItem10087 reruns only when
    ''' the field differs from this value.
    ''' </summary>
    Private m_FHItemNo As String
    ''' <summary>
    ''' Last head quantity for template 10087, kept as the Val of the text. Retyping the same
    ''' number, for example "10" after 10, does not reload the grid.
    ''' </summary>
    Private m_FHQty As Double
    ''' <summary>
    ''' Stores of the current branch (g_BranchID), loaded from bsstore on first use. Row 0 serves as
    ''' the default store everywhere, and the set is not reloaded afterwards.
    ''' </summary>
    Private m_StoreDs As DataSet
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whatever object Init assigns.
    ''' </summary>
    Private WithEvents m_Trans As BaseTextDGEvent
    ''' <summary>
    ''' Set from the "UserStoreManage" system item at form load for the listed templates. The value
    ''' 1 turns on defaulting of head and row stores.
    ''' </summary>
    Private m_UserStoreManage As Integer
    ''' <summary>
    ''' Assigning the WithEvents field hooks every handler below to obj and unhooks them from any
    ''' earlier wrapper.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        m_Trans = obj
    End Sub
    ''' <summary>
    ''' Only the toolbar item named "DaoRu" on template 1006 acts here. Other clicks fall through
    ''' with bCancel left as it was.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick1(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvButtonClick
        Dim tname As String = e.ClickedItem.Name
        Select Case tname
            Case "DaoRu"
                If m_Trans.m_Bill.m_TempID = 1006 Then
                    ImportsExcel()
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Runs several independent template checks in sequence after a cell is validated, so one edit
    ''' can reprice the same row more than once. Edits in read-only columns are ignored entirely.
    ''' </summary>
    Private Sub m_Trans_AEvDGCellValidatedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvDGCellValidatedEnd
        If m_Trans.m_Bill.DG.Columns(e.ColumnIndex).ReadOnly Then Exit Sub
        ' For template 1043 under that account type, entering an item number looks up the branch
        ' price by the item's fno, with quotes doubled. It also puts the first branch store on the
        ' row.
        If m_Trans.m_Bill.m_TempID = 1043 And g_AccountType = "DorriTorMenZhen" Then
            If m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name = "FEItemNo" Then
                Dim tValue As String
                Dim tsql As String
                tsql = "select b.* from bsitem a,PelbeNorFDYPPrice b where a.fid=b.FHItemNoID and b.fhmenzenID=" & g_BranchID & " and a.fno='" & m_Trans.m_Bill.DG.GetGridCellValueAsString(e.RowIndex, e.ColumnIndex).Trim.Replace("'", "''") & "'"
                ' ExecReturnName returns the FHPrice field of the query result, which is copied as
                ' text into the price display column.
                tValue = ExecReturnName(tsql, "FHPrice")
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEItemNo_FEItemprice", tValue)
                ' Loads the branch stores only once; SetHeadStNo may already have loaded them.
                If m_StoreDs Is Nothing Then
                    m_StoreDs = GetDataSet("select * from bsstore where FHBuMenID=" & g_BranchID)
                End If
                If m_StoreDs.Tables(0).Rows.Count > 0 Then
                    m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo", m_StoreDs.Tables(0).Rows(0).Item("FNo"))
                    m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo_FEStName", m_StoreDs.Tables(0).Rows(0).Item("FHName"))
                    m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo_FEStNoID", m_StoreDs.Tables(0).Rows(0).Item("FID"))
                Else
                    ShowMsgBox("请先设置仓库")
                End If
            End If
        End If
        ' With store management on, editing the item column overwrites the row store with the
        ' first branch store. This happens only if the store list is already loaded and the head
        ' store ID is non-zero.
        If m_UserStoreManage = 1 Then

            If (m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1006 Or m_Trans.m_Bill.m_TempID = 1049 Or m_Trans.m_Bill.m_TempID = 1045 Or m_Trans.m_Bill.m_TempID = 1048 Or m_Trans.m_Bill.m_TempID = 1047 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183) And e.ColumnIndex = m_FEItemRowIndex And m_StoreDs IsNot Nothing Then
                If m_StoreDs.Tables(0).Rows.Count > 0 Then
                    If Val(m_Trans.m_Bill.GetHeadText("FHSelStNo_FHSelStNoID")) <> 0 Then
                        m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo", m_StoreDs.Tables(0).Rows(0).Item("FNo"))
                        m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo_FEStName", m_StoreDs.Tables(0).Rows(0).Item("FHName"))
                        m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo_FEStNoID", m_StoreDs.Tables(0).Rows(0).Item("FID"))
                    End If
                Else
                    ShowMsgBox("请先设置仓库")
                End If
            End If
        End If
        Dim tColumnName As String
        tColumnName = m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name
        ' Template 1023 prices rows from supplier price lists. FillSuppPrice leaves any row whose
        ' price is already non-zero.
        If m_Trans.m_Bill.m_TempID = 1023 And e.ColumnIndex = m_FEItemRowIndex Then
            FillSuppPrice(e.RowIndex)
        End If
        ' Template 1085 prices from the head out-store, not from a row store.
        If m_Trans.m_Bill.m_TempID = 1085 And e.ColumnIndex = m_FEItemRowIndex Then
            fillstoreprice(e.RowIndex)
        End If
        ' Both the item column and the store column (next block) reprice the row for this template
        ' group, because the price depends on the item and the store together.
        If (m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183) And e.ColumnIndex = m_FEItemRowIndex Then
            fillstoreprice1043(e.RowIndex)
        End If
        If (m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183) And m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name = "FEStNo" Then
            fillstoreprice1043(e.RowIndex)
        End If
        If m_Trans.m_Bill.m_TempID = 1049 And e.ColumnIndex = m_FEItemRowIndex Then
            fillstoreprice1043(e.RowIndex)
        End If
        If m_Trans.m_Bill.m_TempID = 1049 And m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name = "FEStNo" Then
            fillstoreprice1043(e.RowIndex)
        End If
        If m_Trans.m_Bill.m_TempID = 1045 And e.ColumnIndex = m_FEItemRowIndex Then
            fillstoreprice1043(e.RowIndex)
        End If
        ' Fallback when the row still has no store after the steps above: the head store is copied
        ' in. Because the check reads FEStNo_FEStNoID after the earlier block may have written it,
        ' this mostly applies when that block was skipped.
        If (m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1006 Or m_Trans.m_Bill.m_TempID = 1049 Or m_Trans.m_Bill.m_TempID = 1045 Or m_Trans.m_Bill.m_TempID = 1048 Or m_Trans.m_Bill.m_TempID = 1047 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183) And e.ColumnIndex = m_FEItemRowIndex AndAlso Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEStNo_FEStNoID")) = 0 Then
            If Val(m_Trans.m_Bill.GetHeadText("FHSelStNo_FHSelStNoID")) <> 0 Then
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo_FEStNoID", m_Trans.m_Bill.GetHeadText("FHSelStNo_FHSelStNoID"))
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo_FEStName", m_Trans.m_Bill.GetHeadText("FHSelStNo_FHName"))
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo", m_Trans.m_Bill.GetHeadText("FHSelStNo"))
            End If
        End If

        ' Runs as well as the earlier store-column blocks, so for 1043 and 1049 a store edit calls
        ' fillstoreprice1043 a second time.
        If (m_Trans.m_Bill.m_TempID = 1045 Or m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1049) And m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name = "FEStNo" Then
            fillstoreprice1043(e.RowIndex)
        End If

    End Sub

    ''' <summary>
    ''' Reprices only when the trimmed new value differs from m_PreCellValue. This keeps
    ''' re-committing an unchanged cell from overwriting a price the user typed. Exceptions are
    ''' shown to the user rather than rethrown.
    ''' </summary>
    Private Sub m_Trans_AEvDGCellValueChangedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvDGCellValueChangedEnd
        Try
            Dim tColumnName As String
            tColumnName = m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name
            ' Unlike the validated handler, this one compares against the item ID column index.
            If m_Trans.m_Bill.m_TempID = 1023 And e.ColumnIndex = m_FEItemIDRowIndex Then
                If m_Trans.m_Bill.DG.m_PreCellValue <> m_Trans.m_Bill.DG.GetGridCurrentRowCellValue(tColumnName).Trim Then
                    FillSuppPrice(e.RowIndex)
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 1085 And e.ColumnIndex = m_FEItemIDRowIndex Then
                If m_Trans.m_Bill.DG.m_PreCellValue <> m_Trans.m_Bill.DG.GetGridCurrentRowCellValue(tColumnName).Trim Then
                    fillstoreprice(e.RowIndex)
                End If
            End If
            If (m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183) And e.ColumnIndex = m_FEItemIDRowIndex Then
                If m_Trans.m_Bill.DG.m_PreCellValue <> m_Trans.m_Bill.DG.GetGridCurrentRowCellValue(tColumnName).Trim Then
                    fillstoreprice1043(e.RowIndex)
                End If
            End If
            If (m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183) And m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name = "FEStNo" Then
                If m_Trans.m_Bill.DG.m_PreCellValue <> m_Trans.m_Bill.DG.GetGridCurrentRowCellValue(tColumnName).Trim Then
                    fillstoreprice1043(e.RowIndex)
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 1049 And e.ColumnIndex = m_FEItemIDRowIndex Then
                If m_Trans.m_Bill.DG.m_PreCellValue <> m_Trans.m_Bill.DG.GetGridCurrentRowCellValue(tColumnName).Trim Then
                    fillstoreprice1043(e.RowIndex)
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 1049 And m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name = "FEStNo" Then
                If m_Trans.m_Bill.DG.m_PreCellValue <> m_Trans.m_Bill.DG.GetGridCurrentRowCellValue(tColumnName).Trim Then
                    fillstoreprice1043(e.RowIndex)
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 1045 And e.ColumnIndex = m_FEItemIDRowIndex Then
                If m_Trans.m_Bill.DG.m_PreCellValue <> m_Trans.m_Bill.DG.GetGridCurrentRowCellValue(tColumnName).Trim Then
                    fillstoreprice1043(e.RowIndex)
                End If
            End If
            ' Has no changed-value check, so every value change in the store column reprices the
            ' row.
            If (m_Trans.m_Bill.m_TempID = 1045 Or m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1049) And m_Trans.m_Bill.DG.Columns(e.ColumnIndex).Name = "FEStNo" Then
                fillstoreprice1043(e.RowIndex)
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub


    Private Sub m_Trans_AEvDGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvDGRowEnter

    End Sub

    Private Sub m_Trans_AEvDGRowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvDGRowLeave

    End Sub

    ''' <summary>
    ''' Pinyin lookup while typing in the item column. It applies only when the item column's head
    ''' entry has FUsedPinYin set and no earlier handler has consumed the key.
    ''' </summary>
    Private Sub m_Trans_AEvDGTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvDGTextBoxkeypress
        Dim Num As Integer
        Dim mrow As DataRow
        Dim ht As Hashtable
        Try
            If (m_Trans.m_Bill.m_TempID = 1085 Or m_Trans.m_Bill.m_TempID = 1006 Or m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1047 Or m_Trans.m_Bill.m_TempID = 1049 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183) And m_Trans.m_Bill.DG.CurrentCell.ColumnIndex = m_FEItemRowIndex Then
                ' m_FEItemRowIndex + 1 undoes the minus one applied at load, so this reads the
                ' head entry of "FEitemNo" itself. Setting bCancel suppresses default processing
                ' for every key in this state, not only for matches.
                If m_Trans.m_Bill.DG.m_HeadCol(m_FEItemRowIndex + 1).Item("FUsedPinYin") = 1 And Not e.Handled Then
                    bCancel = True
                    ' The first character typed into an empty box triggers no lookup. A search
                    ' starts from the second letter, for example "z" typed and then "h" filters on
                    ' 'zh%'.
                    If sender.text.ToString.Length >= 1 Then
                        Select Case e.KeyChar.ToString.ToLower
                            Case "a", "b", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"
                                ht = New Hashtable
                                ' The lookup settings are passed as the hashtable keys
                                ' ClsSelectItem reads. Typed text is quote-doubled before going
                                ' into the LIKE filter.
                                ht.Item("TempID") = 1042
                                ht.Item("PingYinFilter") = " and b.FHNamePingYIn like '" & Replace(sender.text.trim, "'", "''") & e.KeyChar & "%'"
                                ht.Item("PingYinChar") = sender.text.trim & e.KeyChar
                                ht.Item("FilterMapName") = "b.FHNamePingYIn"
                                ht.Item("FType") = -5
                                mrow = ClsSelectItem.SelectItemByPinYinEx(ht, Num)
                                ' Num receives the match count through ByRef. The key is consumed
                                ' and the row filled only when exactly one item matches; otherwise
                                ' the letter is typed normally.
                                If Num = 1 Then
                                    e.Handled = True
                                    If Not mrow Is Nothing Then
                                        sender.text = mrow("FHItemNo")
                                        ' Syncing m_PreCellValue stops the value-changed handler
                                        ' from seeing a change and repricing over the price just
                                        ' taken from the lookup row.
                                        m_Trans.m_Bill.DG.m_PreCellValue = sender.text
                                        SetItemStoreBatchNO(mrow)
                                    End If
                                End If
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Copies a looked-up item/stock row into the current grid row. A null row does nothing.
    ''' </summary>
    Private Sub SetItemStoreBatchNO(ByVal Drow As DataRow)
        Try
            If Drow Is Nothing Then Exit Sub
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEItemNO", Drow("FHItemNo").ToString)
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEItemNO_FEItemName", Drow("FHItemName").ToString)
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEItemNO_FEItemNOID", Drow("FHItemID").ToString)
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEItemNO_FEMoudle", Drow("FHMoudle").ToString)
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEItemNO_FEUnit", Drow("FHUnit").ToString)
            ' Template 1085 keeps its out-store on the head, so the store goes there; other
            ' templates store it per row.
            If m_Trans.m_Bill.m_TempID = 1085 Then
                m_Trans.m_Bill.SetHeadCtlText("FHStDiaoChu", Drow("FHStNo").ToString)
                m_Trans.m_Bill.SetHeadCtlText("FHStDiaoChu_FHDiaoChuName", Drow("FHStName").ToString)
                m_Trans.m_Bill.SetHeadCtlText("FHStDiaoChu_FHStDiaoChuID", Drow("FHStockID").ToString)
            Else
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo", Drow("FHStNo").ToString)
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo_FEStName", Drow("FHStName").ToString)
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEStNo_FEStNoID", Drow("FHStockID").ToString)
            End If
            ' Batch, quantity, price and amount are copied only for this template group; 1006 and
            ' 1047 receive item and store only. Amount is FHPrice times FHQty, so 2.5 and 4 give
            ' "10".
            If m_Trans.m_Bill.m_TempID = 1085 Or m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1049 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183 Then
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEBatchNo", Drow("FHBatchNo").ToString)
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEQty", Drow("FHQty").ToString)
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEPrice", Drow("FHPrice").ToString)
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEAmount", (Drow("FHPrice") * Drow("FHQty")).ToString)
                ' GetCtlIndex returns -1 when the grid has no such column. AndAlso stops the cell
                ' from being read in that case. Sale price is filled only when empty, so a price
                ' the user entered is kept.
                If GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FESalePrice") <> -1 AndAlso Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FESalePrice")) = 0 And m_Trans.m_Bill.m_TempID = 1085 Then
                    m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FESalePrice", Drow("FHPrice").ToString)
                    m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FESaleAmount", (Drow("FHPrice") * Drow("FHQty")).ToString)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Order matters: the store-management flag must be read before SetHeadStNo, which tests it,
    ''' and the column indices must be set before any cell handler compares e.ColumnIndex against
    ''' them.
    ''' </summary>
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        If m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1006 Or m_Trans.m_Bill.m_TempID = 1049 Or m_Trans.m_Bill.m_TempID = 1045 Or m_Trans.m_Bill.m_TempID = 1048 Or m_Trans.m_Bill.m_TempID = 1047 Or m_Trans.m_Bill.m_TempID = 10190 Then
            m_UserStoreManage = Val(GetSysItem("UserStoreManage", m_Trans.m_Bill.m_TempID))
        ElseIf m_Trans.m_Bill.m_TempID = 10183 Then
            m_UserStoreManage = Val(GetSysItem("UserStoreManage", m_Trans.m_Bill.m_TempID))
        End If
        SetHeadStNo()
        If m_Trans.m_Bill.m_TempID = 1023 Or m_Trans.m_Bill.m_TempID = 1085 Or m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183 Then
            ' GetCtlIndex gives a position in m_HeadCol; minus one turns it into the grid column
            ' index the handlers compare against.
            m_FEItemRowIndex = GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FEitemNo") - 1
            m_FEItemIDRowIndex = GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FEItemNo_FEItemNoID") - 1
            ' Fails with an exception if the grid has no "FEPrice" column, because the -1 index is
            ' used directly.
            m_FDec = m_Trans.m_Bill.DG.m_HeadCol(GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FEPrice"))("FDec")
        End If
        If m_Trans.m_Bill.m_TempID = 1006 Or m_Trans.m_Bill.m_TempID = 1047 Or m_Trans.m_Bill.m_TempID = 1048 Then
            m_FEItemRowIndex = GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FEitemNo") - 1
            m_FEItemIDRowIndex = GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FEItemNo_FEItemNoID") - 1
        End If
        If m_Trans.m_Bill.m_TempID = 1049 Or m_Trans.m_Bill.m_TempID = 1045 Then
            m_FEItemRowIndex = GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FEitemNo") - 1
            m_FEItemIDRowIndex = GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FEItemNo_FEItemNoID") - 1
            m_FDec = m_Trans.m_Bill.DG.m_HeadCol(GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FEPrice"))("FDec")
        End If
    End Sub
    ''' <summary>
    ''' Sets the head store to the first branch store, but only on new records and only when the
    ''' head has a "FHSelStNo_FHSelStNoID" field. Existing bills keep their saved store. It is
    ''' called at form load and on each new bill.
    ''' </summary>
    Private Sub SetHeadStNo()
        Try
            If m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1006 Or m_Trans.m_Bill.m_TempID = 1049 Or m_Trans.m_Bill.m_TempID = 1045 Or m_Trans.m_Bill.m_TempID = 1048 Or m_Trans.m_Bill.m_TempID = 1047 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183 Then
                If m_UserStoreManage = 1 Then
                    If m_StoreDs Is Nothing Then
                        m_StoreDs = GetDataSet("select * from bsstore where FHBuMenID=" & g_BranchID)
                    End If
                    If m_StoreDs.Tables(0).Rows.Count > 0 Then
                        ' The head control list (GB) is checked here, not the grid columns.
                        If GetCtlIndex(m_Trans.m_Bill.GB.m_Headcol, "FHSelStNo_FHSelStNoID") <> -1 Then
                            If m_Trans.m_Bill.m_IsNewRecord Then
                                m_Trans.m_Bill.SetHeadCtlText("FHSelStNo_FHSelStNoID", m_StoreDs.Tables(0).Rows(0).Item("FID"))
                                m_Trans.m_Bill.SetHeadCtlText("FHSelStNo_FHName", m_StoreDs.Tables(0).Rows(0).Item("FHName"))
                                m_Trans.m_Bill.SetHeadCtlText("FHSelStNo", m_StoreDs.Tables(0).Rows(0).Item("FNo"))
                            End If
                        End If
                    End If
                End If
            End If
            ' Fills the head "FHStNo" fields from the same first store. Any exception, such as no
            ' stores loaded, is caught and shown.
            If m_Trans.m_Bill.m_TempID = 10167 Or m_Trans.m_Bill.m_TempID = 10168 Then
                If m_UserStoreManage = 1 Then
                    If m_Trans.m_Bill.m_IsNewRecord Then
                        m_Trans.m_Bill.SetHeadCtlText("FHStNo_FHStNoID", m_StoreDs.Tables(0).Rows(0).Item("FID"))
                        m_Trans.m_Bill.SetHeadCtlText("FHStNo_FHName", m_StoreDs.Tables(0).Rows(0).Item("FHName"))
                        m_Trans.m_Bill.SetHeadCtlText("FHStNo", m_StoreDs.Tables(0).Rows(0).Item("FNo"))
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Imports grid rows from Excel for template 1006. Rows are enriched from bsitem by item
    ''' number, and rows with an empty "FHNO" are dropped before the result replaces the grid's
    ''' table.
    ''' </summary>
    Private Sub ImportsExcel()
        Try
            Dim ImportDc As New ImportFromExcel
            Dim ds As DataSet
            Dim dr As DataRow
            Dim curds As DataSet
            Dim i As Integer
            Dim Strsql As String
            Dim tComment As String
            ' The empty dataset takes its column layout from the grid's head columns, so imported
            ' data fits the grid.
            ds = GetEmptyDataset(m_Trans.m_Bill.DG.m_HeadCol)
            ds.Tables(0).TableName = "RuKuDan"
            ds = ImportDc.ImportFromExcel(PackageHeadTextEx(-1006, 0, 0), ds)
            If Not ds Is Nothing Then
                ' Sets the table name again on the dataset the import returned.
                ds.Tables(0).TableName = "RuKuDan"
                For i = 0 To ds.Tables(0).Rows.Count - 1
                    If Trim(GetDsValue(ds, i, "FEItemNo")) <> "" Then
                        Strsql = "select * from bsitem where fno = '" & Trim(GetDsValue(ds, i, "FEItemNo")).Replace("'", "''") & "'"
                        curds = GetDataSet(Strsql)
                        ' Resets the ID to 0 first, so an unknown item number is left with ID 0
                        ' instead of a stale or imported value.
                        ds.Tables(0).Rows(i).Item("FEItemNo_FEItemNoID") = 0
                        If Not curds Is Nothing AndAlso curds.Tables(0).Rows.Count > 0 Then
                            ds.Tables(0).Rows(i).Item("FEItemNo_FEitemName") = curds.Tables(0).Rows(0).Item("FHName")
                            ds.Tables(0).Rows(i).Item("FEItemNo_FEItemNoID") = curds.Tables(0).Rows(0).Item("FID")
                            ds.Tables(0).Rows(i).Item("FEItemNo_FEmoudle") = curds.Tables(0).Rows(0).Item("FHMoudle")
                            ' Quantity is forced to 1 for every matched item, replacing any
                            ' quantity read from the sheet.
                            ds.Tables(0).Rows(i).Item("FEQty") = 1
                        End If
                    End If
                Next
            End If
            tComment = ""
            If Not ds Is Nothing Then
                ' Walks backwards so removing a row does not shift the indexes of rows not yet
                ' visited.
                For i = ds.Tables(0).Rows.Count - 1 To 0 Step -1
                    If GetDsValue(ds, i, "FHNO").trim = "" Then
                        ds.Tables(0).Rows.Remove(ds.Tables(0).Rows(i))
                    End If
                Next
            End If

            ' The grid is read-only while its table is swapped, then made editable again. A failed
            ' or cancelled import (Nothing) empties the grid.
            m_Trans.m_Bill.DG.ReadOnly = True
            If ds Is Nothing Then
                m_Trans.m_Bill.DG.m_DataTable = Nothing
            Else
                m_Trans.m_Bill.DG.m_DataTable = ds.Tables(0)
            End If
            m_Trans.m_Bill.DG.ReadOnly = False
            ImportDc = Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reprices every grid row from the supplier list. Rows without an item ID, or that already
    ''' have a price, are skipped inside FillSuppPrice.
    ''' </summary>
    Private Sub FillAllRowPrice()
        Dim i As Integer
        Try
            For i = 0 To m_Trans.m_Bill.DG.RowCount - 1
                FillSuppPrice(i)
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Has no handler of its own; fillstoreprice catches and shows errors for each row.
    ''' </summary>
    Private Sub FillAllRowStorePrice1085()
        Dim i As Integer
        For i = 0 To m_Trans.m_Bill.DG.RowCount - 1
            fillstoreprice(i)
        Next
    End Sub
    ''' <summary>
    ''' Sets the row price to the item's price in the head out-store, rounded to m_FDec, and
    ''' recomputes the amount. It does nothing until both the row item ID and the head out-store ID
    ''' are non-zero.
    ''' </summary>
    Private Sub fillstoreprice(ByVal Row As Integer)
        Try
            If Val(m_Trans.m_Bill.DG.GetGridCellValue(Row, "FEitemNo_FEitemNoID")) = 0 Then
                Exit Sub
            End If
            If Val(m_Trans.m_Bill.GetHeadText("FHStDiaoChu_FHStDiaoChuID")) = 0 Then
                Exit Sub
            End If
            m_Trans.m_Bill.DG.SetGridCellText(Row, "FEprice", RoundDec(GetItemStorePrice(Val(m_Trans.m_Bill.DG.GetGridCellValue(Row, "FEitemNo_FEitemNoID")), Val(m_Trans.m_Bill.GetHeadText("FHStDiaoChu_FHStDiaoChuID"))), m_FDec).ToString)
            ' The amount reads back the price cell just written, so it uses the rounded price. A
            ' price of 3.5 and quantity 4 give 14.
            m_Trans.m_Bill.DG.SetGridCellText(Row, "FEAmount", (Val(m_Trans.m_Bill.DG.GetGridCellValue(Row, "FEprice")) * Val(m_Trans.m_Bill.DG.GetGridCellValue(Row, "FEQty"))).ToString)
            ' Sale price and sale amount copy the cost values only when no sale price exists yet.
            If Val(m_Trans.m_Bill.DG.GetGridCellValue(Row, "FESalePrice")) = 0 And m_Trans.m_Bill.m_TempID = 1085 Then
                m_Trans.m_Bill.DG.SetGridCellText(Row, "FESalePrice", m_Trans.m_Bill.DG.GetGridCellValue(Row, "FEprice"))
                m_Trans.m_Bill.DG.SetGridCellText(Row, "FESaleAmount", m_Trans.m_Bill.DG.GetGridCellValue(Row, "FEAmount"))
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Like fillstoreprice, but the store comes from the row itself. When the row has no store, it
    ''' falls back to the head store.
    ''' </summary>
    Private Sub fillstoreprice1043(ByVal FRow As Integer)
        Try
            If Val(m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FEitemNo_FEitemNoID")) = 0 Then
                Exit Sub
            End If

            ' The head store is copied only into a row that has none, so a store the user chose
            ' per row is never overwritten here.
            If Val(m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FEStNo_FEStNoID")) = 0 AndAlso Val(m_Trans.m_Bill.GetHeadText("FHSelStNo_FHSelStNoID")) <> 0 Then
                m_Trans.m_Bill.DG.SetGridCellText(FRow, "FEStNo_FEStNoID", m_Trans.m_Bill.GetHeadText("FHSelStNo_FHSelStNoID"))
                m_Trans.m_Bill.DG.SetGridCellText(FRow, "FEStNo_FEStName", m_Trans.m_Bill.GetHeadText("FHSelStNo_FHName"))
                m_Trans.m_Bill.DG.SetGridCellText(FRow, "FEStNo", m_Trans.m_Bill.GetHeadText("FHSelStNo"))
            End If

            ' Still no store after the fallback means no price lookup; price and amount stay as
            ' they were.
            If Val(m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FEStNo_FEStNoID")) = 0 Then
                Exit Sub
            End If
            m_Trans.m_Bill.DG.SetGridCellText(FRow, "FEprice", RoundDec(GetItemStorePrice(Val(m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FEitemNo_FEitemNoID")), Val(m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FEStNo_FEStNoID"))), m_FDec).ToString)
            m_Trans.m_Bill.DG.SetGridCellText(FRow, "FEAmount", (Val(m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FEprice")) * Val(m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FEQty"))).ToString)
            If Val(m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FESalePrice")) = 0 And m_Trans.m_Bill.m_TempID = 1085 Then
                m_Trans.m_Bill.DG.SetGridCellText(FRow, "FESalePrice", m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FEprice"))
                m_Trans.m_Bill.DG.SetGridCellText(FRow, "FESaleAmount", m_Trans.m_Bill.DG.GetGridCellValue(FRow, "FEAmount"))
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the MRP calculation with a fixed hashtable, then replaces the grid with the
    ''' gross-requirement rows. The inner joins drop any requirement without a matching bill, BOM or
    ''' department.
    ''' </summary>
    Private Sub FillHongPeiLingLiaoData()
        Dim ht As Hashtable
        Try
            ht = New Hashtable
            ht("FID") = "(12)"
            ht("FSaOrderNo") = "200901030014"
            MrpRunForShengChanDan(ht)
            Dim Sql As String
            Sql = "select b.fno FHChanPinNo,b.fhname FHChanPinName,e.fname FHDeptName, e.fid FDeptID,a.*,c.* "
            Sql = Sql & vbCrLf & "from MrpMaoXuQiu a inner join bsitem b  on a.FHItemID=b.fid and b.fparentid=315"
            Sql = Sql & vbCrLf & "inner join PelbeNorHPSCD c on a.fhbillid=c.fid"
            Sql = Sql & vbCrLf & "inner join bsbom d on a.fhbomid=d.fid"
            Sql = Sql & vbCrLf & "inner join Tgroup e on d.fhdeptid=e.fid"
            m_Trans.m_Bill.DG.m_DataTable = GetDataSet(Sql).Tables(0)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Adds FNo and the current date (yyyy-MM-dd) to the caller's hashtable, so the caller sees
    ''' them afterwards. The two calculation steps run only if InitMrpRun succeeds, and in this
    ''' order.
    ''' </summary>
    Public Sub MrpRunForShengChanDan(ByVal Ht As Hashtable)
        Try
            Dim MaoQiuRun As New ObreRix.MrpRun
            Ht("FNo") = GetID("MrpMsg")
            Ht("FDate") = Format(Now, "yyyy-MM-dd")
            If Not MaoQiuRun.InitMrpRun(Ht) Then
                Exit Sub
            End If
            MaoQiuRun.JiSuanXuQiuLiaYuan(Ht)
            MaoQiuRun.JiSuanMaoXuQiu(Ht)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Fills a row price from the head supplier's price list valid on the bill date. The price cell
    ''' is locked when a list price is found and unlocked when none is. A row with a non-zero price
    ''' exits before either step, so its lock state stays as it was.
    ''' </summary>
    Private Sub FillSuppPrice(ByVal i As Integer)
        Dim tds As DataSet
        Dim tstr As String
        Try
            If Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEprice")) <> 0 Then
                Exit Sub
            End If
            If Val(m_Trans.m_Bill.GetHeadText("FHBsSuppno_FHBsSuppnoID")) = 0 Then
                Exit Sub
            End If
            If Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEitemNo_FEitemNoID")) = 0 Then
                Exit Sub
            End If
            ' IDs pass through Val, so non-numeric text becomes 0 in the SQL.
            tstr = "select a.* from SupPriceEntry a,SupPrice b where a.feid=b.fid and b.FHSupNoID=" & Val(m_Trans.m_Bill.GetHeadText("FHBsSuppno_FHBsSuppnoID")) & vbCrLf
            tstr = tstr & "  and a.FEItemNoID=" & Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEitemNo_FEitemNoID"))
            ' The bill date goes through CDate; an empty or invalid head date throws and is
            ' reported by the Catch.
            tstr = tstr & " and FESXDate>='" & Format(CDate(m_Trans.m_Bill.GetHeadText("FHcaigoutt")), "yyyy-MM-dd")
            tstr = tstr & "' and FEYDate<='" & Format(CDate(m_Trans.m_Bill.GetHeadText("FHcaigoutt")), "yyyy-MM-dd") & "'"
            tds = GetDataSet(tstr)
            ' Only the first matching entry is used when several price lists cover the date.
            If tds.Tables(0).Rows.Count > 0 Then
                m_Trans.m_Bill.DG.SetGridCellText(i, "FEprice", RoundDec(tds.Tables(0).Rows(0).Item("FEPrice")).ToString)
                m_Trans.m_Bill.DG.Rows(i).Cells("FEPrice").ReadOnly = True
                ' Amount uses the rounded list price, so 12.5 at quantity 8 gives 100.
                m_Trans.m_Bill.DG.SetGridCellText(i, "FEAmount", (RoundDec(tds.Tables(0).Rows(0).Item("FEPrice")) * Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEQty"))).ToString)
            Else
                m_Trans.m_Bill.DG.Rows(i).Cells("FEPrice").ReadOnly = False
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the purchase date on template 1023 reprices all rows. Rows that already hold a
    ''' price stay unchanged.
    ''' </summary>
    Private Sub m_Trans_AEvHeadDateTimePickLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvHeadDateTimePickLeave
        If m_Trans.m_Bill.m_TempID = 1023 And sender.name = "FHcaigoutt" Then
            FillAllRowPrice()
        End If
    End Sub

    ''' <summary>
    ''' Leaving the supplier field on template 1023 reprices all rows in the same way.
    ''' </summary>
    Private Sub m_Trans_AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvHeadTextboxLeave
        If m_Trans.m_Bill.m_TempID = 1023 And sender.name = "FHBsSuppno" Then
            FillAllRowPrice()
        End If
    End Sub
    ''' <summary>
    ''' For template 10087, the BOM grid reloads only when the head item or quantity really changed.
    ''' The cached fields are updated first so a repeat leave is ignored.
    ''' </summary>
    Private Sub m_Trans_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvHeadTextboxLeaveEnd
        If m_Trans.m_Bill.m_TempID = 10087 And sender.name = "FHItem" And Not m_FHItemNo = m_Trans.m_Bill.GetHeadText("FHItem") Then
            m_FHItemNo = m_Trans.m_Bill.GetHeadText("FHItem")
            FillItem10087(m_Trans.m_Bill.GetHeadText("FHItem"))
        End If
        If m_Trans.m_Bill.m_TempID = 10087 And sender.name = "FHQty" And Not m_FHQty = Val(m_Trans.m_Bill.GetHeadText("FHQty")) Then
            m_FHQty = Val(m_Trans.m_Bill.GetHeadText("FHQty"))
            FillItem10087(m_Trans.m_Bill.GetHeadText("FHItem"))
        End If
        ' A new out-store on template 1085 reprices every row, because fillstoreprice reads the
        ' head out-store.
        If m_Trans.m_Bill.m_TempID = 1085 And sender.name = "FHStDiaoChu" Then
            FillAllRowStorePrice1085()
        End If
        If m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1006 Or m_Trans.m_Bill.m_TempID = 1049 Or m_Trans.m_Bill.m_TempID = 1045 Or m_Trans.m_Bill.m_TempID = 1048 Or m_Trans.m_Bill.m_TempID = 1047 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183 Then
            ' A new head store is pushed down to the rows by SetFStNo.
            If sender.name = "FHSelStNo" Then
                SetFStNo()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Defaults the head store on each new bill. Any exception here is discarded without a message.
    ''' </summary>
    Private Sub m_Trans_AEvNewBillEnd() Handles m_Trans.AEvNewBillEnd
        Try
            SetHeadStNo()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs before a bill is saved and can cancel it through bCancel.
    ''' </summary>
    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef [bCancel] As Boolean) Handles m_Trans.AEvSaveBefor
        If m_Trans.m_Bill.m_TempID = 1085 Then
            ' Out-store and in-store are compared by trimmed code text; equal codes cancel the
            ' save with a message.
            If m_Trans.m_Bill.GetHeadText("FHStDiaoChu").Trim = m_Trans.m_Bill.GetHeadText("FHStDiaoRu").Trim Then
                ShowMsgBox("调出仓库和调入仓库不能相同")
                bCancel = True
                Exit Sub
            End If
            ' Both scripts read the bill's lines from the database by m_FID when they run. The "-"
            ' script reverses the effect of the lines stored at that moment, and the "+" script
            ' applies them.
            m_Trans.m_Bill.m_SaveSqlAfter = UpdateStoreQty("+")
            m_Trans.m_Bill.m_SaveSqlBefore = UpdateStoreQty("-")
        End If
        ' New bills get the store's number prefix unless FNo already starts with it, compared
        ' case-sensitively. With prefix "A", "0012" becomes "A0012" and "A0012" stays as is. An
        ' empty number or empty prefix leaves FNo unchanged.
        If (m_Trans.m_Bill.m_TempID = 1043 Or m_Trans.m_Bill.m_TempID = 1006 Or m_Trans.m_Bill.m_TempID = 1049 Or m_Trans.m_Bill.m_TempID = 1045 Or m_Trans.m_Bill.m_TempID = 1048 Or m_Trans.m_Bill.m_TempID = 1047 Or m_Trans.m_Bill.m_TempID = 10190 Or m_Trans.m_Bill.m_TempID = 10183) And m_Trans.m_Bill.m_IsNewRecord Then
            Dim BillNoHead As String
            Dim strNo As String
            strNo = m_Trans.m_Bill.GetHeadText("FNo").Trim
            BillNoHead = m_Trans.m_Bill.GetHeadText("FHSelStNo_FHDJBHQZ").Trim
            If Not strNo = "" And Not BillNoHead = "" Then
                If Not strNo.StartsWith(BillNoHead, StringComparison.Ordinal) Then
                    m_Trans.m_Bill.SetHeadCtlText("FNo", BillNoHead & strNo)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds T-SQL that moves transfer quantities between stores in ststoreqty. op "+" adds to the
    ''' in-store and subtracts from the out-store; "-" does the reverse. A line of 5 units therefore
    ''' moves 5 in the direction op sets.
    ''' </summary>
    Private Function UpdateStoreQty(ByVal op As String) As String
        Dim strSql As String = ""
        If op = "+" Then

            ' Only in "+" mode, each item/batch/in-store key missing from ststoreqty is first
            ' inserted with zero quantity and amount, so the following update has a row to add to.
            ' Keys already present are deleted from #Temp so they are not inserted twice.
            strSql = "select distinct b.feitemnoid,isnull(b.FEBatchNo,'') FEBatchNo,a.FHStDiaoRuID into #Temp from STDiaoBo a inner join STDiaoBoEntry b on a.fid=b.feid" & vbCrLf
            strSql = strSql & "where(a.fid = " & m_Trans.m_Bill.m_FID & ")" & vbCrLf

            strSql = strSql & "delete a from  #Temp a ,ststoreqty b where a.feitemnoid = b.fid and b.FStID=a.FHStDiaoRuID and b.FBatchNo=a.FEBatchNo" & vbCrLf
            strSql = strSql & "insert into ststoreqty(FID,FQty ,FAmount , FStID, FBatchNo )" & vbCrLf
            strSql = strSql & "select feitemnoid,0 ,0 , FHStDiaoRuID, FEBatchNo from #Temp" & vbCrLf
        End If

        ' Null batches become '' on both sides so they match FBatchNo. The in-store side sums
        ' FESaleAmount while the out-store side below sums FEAmount.
        strSql = strSql & "update a set a.fqty=a.fqty" & op & "b.feqty,a.famount=a.famount" & op & "b.feamount from ststoreqty a," & vbCrLf
        strSql = strSql & "(select feitemnoid,isnull(FEBatchNo,'') FEBatchNo,FHStDiaoRuID,sum(feqty) FEQty,sum(FESaleAmount) FEAmount " & vbCrLf
        strSql = strSql & "from STDiaoBo a inner join STDiaoBoEntry b on a.fid=b.feid where a.fid=" & m_Trans.m_Bill.m_FID & " group by feitemnoid,FHStDiaoRuID,isnull(FEBatchNo,'')) b" & vbCrLf
        strSql = strSql & "where(a.fid = b.feitemnoid And a.FStID = b.FHStDiaoRuID And a.FBatchNo = b.FEBatchNo)" & vbCrLf
        ' The out-store update always uses the sign opposite to op.
        If op = "+" Then
            strSql = strSql & "update a set a.fqty=a.fqty-b.feqty,a.famount=a.famount-b.feamount from ststoreqty a," & vbCrLf
            strSql = strSql & "(select feitemnoid,isnull(FEBatchNo,'') FEBatchNo,FHStDiaoChuID,sum(feqty) FEQty,sum(FEAmount) FEAmount " & vbCrLf
            strSql = strSql & "from STDiaoBo a inner join STDiaoBoEntry b on a.fid=b.feid where a.fid=" & m_Trans.m_Bill.m_FID & " group by feitemnoid,FHStDiaoChuID,isnull(FEBatchNo,'')) b" & vbCrLf
            strSql = strSql & "where(a.fid = b.feitemnoid And a.FStID = b.FHStDiaoChuID And a.FBatchNo = b.FEBatchNo)"
        Else
            strSql = strSql & "update a set a.fqty=a.fqty+b.feqty,a.famount=a.famount+b.feamount from ststoreqty a," & vbCrLf
            strSql = strSql & "(select feitemnoid,isnull(FEBatchNo,'') FEBatchNo,FHStDiaoChuID,sum(feqty) FEQty,sum(FEAmount) FEAmount " & vbCrLf
            strSql = strSql & "from STDiaoBo a inner join STDiaoBoEntry b on a.fid=b.feid where a.fid=" & m_Trans.m_Bill.m_FID & " group by feitemnoid,FHStDiaoChuID,isnull(FEBatchNo,'')) b" & vbCrLf
            strSql = strSql & "where(a.fid = b.feitemnoid And a.FStID = b.FHStDiaoChuID And a.FBatchNo = b.FEBatchNo)"
        End If
        Return strSql
    End Function
    ''' <summary>
    ''' Replaces the grid with the BOM components of the head item and their quantities for the head
    ''' quantity. The FitemId argument is overwritten with the head item ID, so callers' values are
    ''' not used.
    ''' </summary>
    Private Sub FillItem10087(ByVal FitemId As String)
        Dim tds As DataSet
        Dim tPro, tYl As String
        Try
            ' Passing through Val keeps the SQL numeric: text such as "abc" becomes "0".
            tPro = Val(m_Trans.m_Bill.GetHeadText("FHQty")).ToString
            FitemId = Val(m_Trans.m_Bill.GetHeadText("FHItem_FHItemID")).ToString
            ' Component price is total stock amount divided by total stock quantity across all
            ' stores, or 0 when the quantity is 0.
            tYl = "select c.fno FEItemNo,c.fhname FEItemNo_FEItemName,c.fid FEItemNo_FEItemNoID ,case when f.FQty=0 then 0 else f.FAmount/f.FQty end FEPrice,c.FHUnit FEItemNo_FEUnit"
            ' Quantities scale with the head FHQty. A BOM made for 10 with a line of 4 gives 10
            ' when FHQty is 25. FESTQty takes the summed FQty, and FESTQtyDiff is that value
            ' minus the scaled quantity.
            tYl = tYl & vbCrLf & "," & tPro & "*(b.FEQty/a.FHQty) FEQty," & tPro & "*(case when f.FQty=0 then 0 else f.FAmount/f.FQty end)*(b.FEQty/a.FHQty) FEAmount,f.FQty FESTQty,f.FQty-" & tPro & "*(b.FEQty/a.FHQty) FESTQtyDiff"
            tYl = tYl & vbCrLf & " from BsBom a inner join BsBomEntry b on a.fid=b.feid"
            tYl = tYl & vbCrLf & " inner join bsitem c  on b.FEItemNoID=c.fid"
            tYl = tYl & vbCrLf & " inner join bsitem d on a.FHItemNoID=d.fid "
            ' The left join keeps components with no stock rows; their stock figures come back as
            ' NULL.
            tYl = tYl & vbCrLf & " left join (select fid,sum(fqty) fqty,sum(famount) famount from ststoreqty  group by fid) f on b.FEItemNoID=f.fid where d.fid=" & FitemId
            tds = GetDataSet(tYl)
            m_Trans.m_Bill.DG.m_DataTable = tds.Tables(0)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the head store to the grid rows and reprices them. The loops stop one row short of
    ''' RowCount, so the last grid row is never touched.
    ''' </summary>
    Private Sub SetFStNo()
        Dim I As Integer
        Dim TColumnIndex As Integer
        Try
            TColumnIndex = GetCtlIndex(m_Trans.m_Bill.DG.m_HeadCol, "FEStNo")
            ' When the row store column is editable, only rows without a store get the head store,
            ' and only if the head store is set. Stores the user chose per row survive.
            If m_Trans.m_Bill.DG.m_HeadCol(TColumnIndex)("FVisibleEdit") = 1 Then
                If Val(m_Trans.m_Bill.GetHeadText("FHSelStNo_FHSelStNoID")) <> 0 Then
                    For I = 0 To m_Trans.m_Bill.DG.RowCount - 2
                        If Val(m_Trans.m_Bill.DG.GetGridCellValue(I, "FEStNo_FEStNoID")) = 0 Then
                            m_Trans.m_Bill.DG.SetGridCellText(I, "FEStNo_FEStNoID", m_Trans.m_Bill.GetHeadText("FHSelStNo_FHSelStNoID"))
                            m_Trans.m_Bill.DG.SetGridCellText(I, "FEStNo_FEStName", m_Trans.m_Bill.GetHeadText("FHSelStNo_FHName"))
                            m_Trans.m_Bill.DG.SetGridCellText(I, "FEStNo", m_Trans.m_Bill.GetHeadText("FHSelStNo"))
                            fillstoreprice1043(I)
                        End If
                    Next
                End If
            Else
                ' When the column is not editable, every row follows the head: it gets the head
                ' store, or is cleared when the head store is empty. Each row is then repriced.
                For I = 0 To m_Trans.m_Bill.DG.RowCount - 2
                    If Val(m_Trans.m_Bill.GetHeadText("FHSelStNo_FHSelStNoID")) <> 0 Then
                        m_Trans.m_Bill.DG.SetGridCellText(I, "FEStNo_FEStNoID", m_Trans.m_Bill.GetHeadText("FHSelStNo_FHSelStNoID"))
                        m_Trans.m_Bill.DG.SetGridCellText(I, "FEStNo_FEStName", m_Trans.m_Bill.GetHeadText("FHSelStNo_FHName"))
                        m_Trans.m_Bill.DG.SetGridCellText(I, "FEStNo", m_Trans.m_Bill.GetHeadText("FHSelStNo"))
                    Else
                        m_Trans.m_Bill.DG.SetGridCellText(I, "FEStNo_FEStNoID", "")
                        m_Trans.m_Bill.DG.SetGridCellText(I, "FEStNo_FEStName", "")
                        m_Trans.m_Bill.DG.SetGridCellText(I, "FEStNo", "")
                    End If
                    fillstoreprice1043(I)
                Next
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub


End Class
