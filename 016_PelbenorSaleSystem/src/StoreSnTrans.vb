' Runs barcode-driven stock entry on a bill form, in one of three modes read from the form's
' TMEDITTYPE parameter: RuKu, ChuKu and DiaoBo. Init binds the form object, and its events drive
' the rest. Form load styles and enables head fields for the mode, reads the serial layout from
' system options and starts a polling timer. Each tick hands a full-length serial in FNo to
' SaveSn. SaveSn slices out the item number, checks TMRuKu for the serial's current state, then
' saves the bill row and adjusts ststoreqty quantity and amount. The handlers share the cached
' item, store key and price, the busy flag and the scan counter, and form load must set the slice
' bounds before any tick can save.
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.PubFunction
Public Class StoreSnTrans

    ''' <summary>
    ''' Declared WithEvents, so the assignment in Init is what connects every handler below; no
    ''' handler runs before Init.
    ''' </summary>
    Private WithEvents m_Trans As BaseTextEvent

    Private WithEvents m_Timer As Timer
    ''' <summary>
    ''' Zero-based start of the item number inside a serial; -1 means the layout is invalid or
    ''' missing and scanning stays off.
    ''' </summary>
    Private intStar As Integer
    ''' <summary>
    ''' Exclusive end of the item-number slice, so the slice length is intEnd - intStar.
    ''' </summary>
    Private intEnd As Integer
    ''' <summary>
    ''' Busy flag set for the whole of SaveSn so ticks arriving during it, for example while a
    ''' message box is open, do nothing.
    ''' </summary>
    Private m_TimerStop As Boolean
    ''' <summary>
    ''' Cache key for the item lookup, paired with m_FStKey; m_FItemID and m_FHPrice belong to this
    ''' pair.
    ''' </summary>
    Private m_FItemNo As String
    Private m_FStKey As String
    Private m_FItemID As Integer
    ''' <summary>
    ''' Scan counter for this session: it is shown in FHQty before a save and raised only after a
    ''' save succeeds, so the first scan shows 1.
    ''' </summary>
    Private m_FHQty As Integer = 1
    Private m_FHPrice As Double
    Private m_Sec As Integer
    ''' <summary>
    ''' Minimum FNo length that counts as a complete serial.
    ''' </summary>
    Private m_SnLenth As Integer

    ''' <summary>
    ''' Must be called with the bill transaction object before the form loads, or no events reach
    ''' this class.
    ''' </summary>
    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub

    ''' <summary>
    ''' Clears the bill's changed flag on every toolbar click; any error here is ignored.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try
            m_Trans.m_Bill.m_ValueChanged = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            ' Enlarges FNo and FHQty and colours them red so the scanned serial and running count
            ' stand out.
            m_Trans.m_Bill.GB.Controls("FNo").Font = New Font("宋体", 15, FontStyle.Regular, GraphicsUnit.Point, 134)
            m_Trans.m_Bill.GB.Controls("FNo").ForeColor = Color.Red
            m_Trans.m_Bill.GB.Controls("FHQty").Font = New Font("宋体", 15, FontStyle.Regular, GraphicsUnit.Point, 134)
            m_Trans.m_Bill.GB.Controls("FHQty").ForeColor = Color.Red
            m_Timer = New Timer
            ' The option is in seconds and Val yields 0 for non-numeric text; the timer wants
            ' milliseconds.
            m_Timer.Interval = Val(GetSysItem("TiaoMaQiangPinLv", 0)) * 1000
            ' Each mode disables the head fields it does not use: RuKu keeps only the in-store,
            ' ChuKu only the out-store, and DiaoBo keeps both stores.
            If m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "RuKu" Then
                m_Trans.m_Bill.Text = "条码入库"
                m_Trans.m_Bill.SetHeadCtlEnable("FHSaOrderNo", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHStNoChu", False)
            ElseIf m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "ChuKu" Then
                m_Trans.m_Bill.Text = "条码出库"
                m_Trans.m_Bill.SetHeadCtlEnable("FHPuOrder", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHWorkNo", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHStNo", False)
            ElseIf m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "DiaoBo" Then
                m_Trans.m_Bill.Text = "条码调拨"
                m_Trans.m_Bill.SetHeadCtlEnable("FHPuOrder", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHWorkNo", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHSaOrderNo", False)
            End If
            ' New bills get the current time; existing bills are locked with FNo disabled, and the
            ' tick handler never saves for them.
            If m_Trans.m_Bill.m_IsNewRecord Then
                m_Trans.m_Bill.SetHeadCtlText("FHTime", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
            Else
                m_Trans.m_Bill.lockbill(True)
                m_Trans.m_Bill.SetHeadCtlEnable("FNo", False)
            End If
            ' ItemNoInSn must be "start,end". For example "3,8" gives intStar 3 and intEnd 8, and
            ' the timer starts only when start is below end.
            Dim s As String = GetSysItem("ItemNoInSn", 0)
            m_SnLenth = Val(GetSysItem("SnLenth", 0))
            intStar = -1
            If s <> "" Then
                Dim s1() As String = s.Split(",")
                If s1.Length = 2 Then
                    intStar = Val(s1(0))
                    intEnd = Val(s1(1))
                    If intStar >= intEnd Then
                        ShowMsgBox("系统选项中录入物料编号的在序列号中的位置输入错误", MsgBoxStyle.OkOnly)
                    Else
                        m_Timer.Start()
                    End If
                Else
                    ShowMsgBox("系统选项中录入物料编号的在序列号中的位置输入错误", MsgBoxStyle.OkOnly)
                End If
            Else
                ShowMsgBox("必须在系统选项中录入物料编号的在序列号中的位置", MsgBoxStyle.OkOnly)
            End If
            ' The serial must reach the end of the slice. With SnLenth 12 and intEnd 8 scanning
            ' stays on, but SnLenth 6 sets intStar back to -1 and disables it even though the
            ' timer is running.
            If m_SnLenth < intEnd Then
                ShowMsgBox("条码长度必须大于物料编号的在序列号中的位置", MsgBoxStyle.OkOnly)
                intStar = -1
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps FHTime current on new bills, then saves only when scanning is enabled, no save is in
    ''' progress and FNo holds at least m_SnLenth characters after trimming.
    ''' </summary>
    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Timer.Tick
        Try
            If m_Trans.m_Bill.m_IsNewRecord Then
                m_Trans.m_Bill.SetHeadCtlText("FHTime", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
            End If
            If m_Trans.m_Bill.m_IsNewRecord And intStar <> -1 Then
                If Not m_TimerStop Then
                    If m_Trans.m_Bill.GetHeadText("FNo").Trim <> "" Then
                        If m_SnLenth <= m_Trans.m_Bill.GetHeadText("FNo").Trim.Length Then
                            SaveSn()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' On a rejected scan it clears FNo so the next tick does not retry the same serial. Exit Sub
    ''' still passes through Finally, so the busy flag is always released.
    ''' </summary>
    Private Sub SaveSn()
        Dim dt As DataTable
        Dim dt1 As DataTable
        Dim SqlBh As String
        Dim StrBh As String
        Try
            m_TimerStop = True
            ' The stores the mode needs must be chosen before a serial is accepted: RuKu needs the
            ' in-store, ChuKu the out-store and DiaoBo both.
            If m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "RuKu" Then
                If m_Trans.m_Bill.GetHeadText("FHStNo").Trim = "" Then
                    m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                    ShowMsgBox("必须录入仓库", MsgBoxStyle.OkOnly) : Exit Sub
                End If
            ElseIf m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "ChuKu" Then
                If m_Trans.m_Bill.GetHeadText("FHStNoChu").Trim = "" Then
                    m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                    ShowMsgBox("必须录入调出仓库", MsgBoxStyle.OkOnly) : Exit Sub
                End If
            ElseIf m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "DiaoBo" Then
                If m_Trans.m_Bill.GetHeadText("FHStNo").Trim = "" Then
                    m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                    ShowMsgBox("必须录入仓库", MsgBoxStyle.OkOnly) : Exit Sub
                End If
                If m_Trans.m_Bill.GetHeadText("FHStNoChu").Trim = "" Then
                    m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                    ShowMsgBox("必须录入调出仓库", MsgBoxStyle.OkOnly) : Exit Sub
                End If
            End If
            SqlBh = ""
            StrBh = m_Trans.m_Bill.GetHeadText("FNo").Trim
            ' Worked example with layout 3,8: serial "AB1X12345Z99" gives Substring(3, 5) =
            ' "X1234", which is looked up in bsitem.fno.
            StrBh = StrBh.Substring(intStar, intEnd - intStar)
            ' The item lookup, ststoreqty row creation and price are cached. They are redone only
            ' when the item number or a store changes, so repeated scans of one item reuse m_FItemID and
            ' m_FHPrice.
            If m_FItemNo <> StrBh Or m_FStKey <> StoreKey() Then
                SqlBh = "select * from bsitem where fno='" & StrBh.Trim.Replace("'", "''") & "'"
                dt = GetDataTable(SqlBh, "DefaultTable")
                ' An unknown item leaves the old cache in place, so the next serial still compares
                ' against the last good item.
                If dt.Rows.Count = 0 Then
                    m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                    ShowMsgBox("无法找到匹配的物料", MsgBoxStyle.OkOnly) : Exit Sub
                Else
                    m_FItemNo = StrBh
                    m_FItemID = dt.Rows(0).Item("FID")
                    m_Trans.m_Bill.SetHeadCtlText("FHItemNo", m_FItemNo)
                    m_Trans.m_Bill.SetHeadCtlText("FHItemNo_FHItemName", dt.Rows(0).Item("FHName"))
                    m_Trans.m_Bill.SetHeadCtlText("FHItemNo_FHItemNoID", m_FItemID.ToString)
                    ' RuKu creates an empty ststoreqty row for the item in the in-store if none
                    ' exists, so the later increment has a row to update. Its price comes from the
                    ' item's own FHPrice.
                    If m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "RuKu" Then
                        SqlBh = "if not exists(select * from ststoreqty where fid=" & m_FItemID & " and fstid=" & Val(m_Trans.m_Bill.GetHeadText("FHStNo_FHStNoID")) & ")"
                        SqlBh = SqlBh & vbCrLf & "insert into ststoreqty(FID,FQty,FAmount,FStID,FBatchNo) values(" & m_FItemID & ",0,0," & Val(m_Trans.m_Bill.GetHeadText("FHStNo_FHStNoID")) & ",'')"
                        ExecNoReturn(SqlBh)
                        m_Trans.m_Bill.SetHeadCtlText("FHPrice", dt.Rows(0).Item("FHPrice"))
                        m_FHPrice = dt.Rows(0).Item("FHPrice")
                    ElseIf m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "ChuKu" Then
                        ' ChuKu prices the item by its stock price in the out-store, rounded to
                        ' two decimals.
                        m_FHPrice = Val(RoundDec(GetItemStorePrice(m_FItemID, Val(m_Trans.m_Bill.GetHeadText("FHStNoChu_FHStNoChuID"))), 2).ToString)
                        m_Trans.m_Bill.SetHeadCtlText("FHPrice", m_FHPrice.ToString)
                    ElseIf m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "DiaoBo" Then
                        SqlBh = "if not exists(select * from ststoreqty where fid=" & m_FItemID & " and fstid=" & Val(m_Trans.m_Bill.GetHeadText("FHStNo_FHStNoID")) & ")"
                        SqlBh = SqlBh & vbCrLf & "insert into ststoreqty(FID,FQty,FAmount,FStID,FBatchNo) values(" & m_FItemID & ",0,0," & Val(m_Trans.m_Bill.GetHeadText("FHStNo_FHStNoID")) & ",'')"
                        ExecNoReturn(SqlBh)
                        m_FHPrice = Val(RoundDec(GetItemStorePrice(m_FItemID, Val(m_Trans.m_Bill.GetHeadText("FHStNoChu_FHStNoChuID"))), 2).ToString)
                        m_Trans.m_Bill.SetHeadCtlText("FHPrice", m_FHPrice.ToString)
                    End If
                    ' Updated only after a successful lookup, so a changed store in the head
                    ' forces the lookup and row creation again on the next scan.
                    m_FStKey = StoreKey()
                End If
            End If

            ' The counter is written to the head before the save SQL is built from it.
            m_Trans.m_Bill.SetHeadCtlText("FHQty", m_FHQty.ToString)
            If m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "RuKu" Then
                ' A serial may be received into a store only if it has no unshipped TMRuKu row
                ' there; rows already marked shipped do not block a new receipt.
                SqlBh = "select * from TMRuKu where FHYiChuKu=0 and fno='" & m_Trans.m_Bill.GetHeadText("FNo").Trim.Replace("'", "''") & "' and FHStNoID=" & Val(m_Trans.m_Bill.GetHeadText("FHStNo_FHStNoID"))
                If ExecReturnRowCount(SqlBh) > 0 Then
                    m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                    ShowMsgBox("仓库中已有此条码，不能重复入库", MsgBoxStyle.OkOnly) : Exit Sub
                End If
                SqlBh = m_Trans.m_Bill.GB.CreateSaveSQL
                SqlBh = SqlBh & vbCrLf & "update ststoreqty set fqty=fqty+1,FAmount=FAmount+" & m_FHPrice.ToString & " where fid=" & m_FItemID & " and fstid= " & Val(m_Trans.m_Bill.GetHeadText("FHStNo_FHStNoID"))
            ElseIf m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "ChuKu" Then
                ' Ordering by FHYiChuKu puts an unshipped row (0) first, so the serial is refused
                ' only when every matching row in the out-store is already shipped (1).
                SqlBh = "select * from TMRuKu where fno='" & m_Trans.m_Bill.GetHeadText("FNo").Trim.Replace("'", "''") & "' and FHStNoID=" & Val(m_Trans.m_Bill.GetHeadText("FHStNoChu_FHStNoChuID")) & " order by FHYiChuKu"
                dt1 = GetDataTable(SqlBh, "DefaultTable")
                If dt1.Rows.Count > 0 Then
                    If dt1.Rows(0)("FHYiChuKu") = 1 Then
                        m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                        ShowMsgBox("仓库中此条码已出库,不能重复出库", MsgBoxStyle.OkOnly) : Exit Sub
                    End If
                Else
                    m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                    ShowMsgBox("仓库中无此条码,不能出库", MsgBoxStyle.OkOnly) : Exit Sub
                End If
                ' Marks every TMRuKu row for this serial in the out-store as shipped and takes one
                ' unit and one price from that store's quantity and amount.
                SqlBh = "update TMRuKu set FHYiChuKu=1 where fno='" & m_Trans.m_Bill.GetHeadText("FNo").Trim.Replace("'", "''") & "' and FHStNoID=" & Val(m_Trans.m_Bill.GetHeadText("FHStNoChu_FHStNoChuID"))
                SqlBh = SqlBh & vbCrLf & "update ststoreqty set fqty=fqty-1,FAmount=FAmount-" & m_FHPrice.ToString & " where fid=" & m_FItemID & " and fstid= " & Val(m_Trans.m_Bill.GetHeadText("FHStNoChu_FHStNoChuID"))
            ElseIf m_Trans.m_Bill.m_ParCol("TMEDITTYPE") = "DiaoBo" Then
                ' DiaoBo runs both checks: the serial must be unshipped in the out-store and not
                ' already present in the in-store.
                SqlBh = "select * from TMRuKu where fno='" & m_Trans.m_Bill.GetHeadText("FNo").Trim.Replace("'", "''") & "' and FHStNoID=" & Val(m_Trans.m_Bill.GetHeadText("FHStNoChu_FHStNoChuID")) & " order by FHYiChuKu"
                dt1 = GetDataTable(SqlBh, "DefaultTable")
                If dt1.Rows.Count > 0 Then
                    If dt1.Rows(0)("FHYiChuKu") = 1 Then
                        m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                        ShowMsgBox("仓库中此条码已出库,不能重复出库", MsgBoxStyle.OkOnly) : Exit Sub
                    End If
                Else
                    m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                    ShowMsgBox("仓库中无此条码,不能出库", MsgBoxStyle.OkOnly) : Exit Sub
                End If
                SqlBh = "select * from TMRuKu where FHYiChuKu=0 and fno='" & m_Trans.m_Bill.GetHeadText("FNo").Trim.Replace("'", "''") & "' and FHStNoID=" & Val(m_Trans.m_Bill.GetHeadText("FHStNo_FHStNoID"))
                If ExecReturnRowCount(SqlBh) > 0 Then
                    m_Trans.m_Bill.SetHeadCtlText("FNo", "")
                    ShowMsgBox("仓库中已有此条码，不能重复入库", MsgBoxStyle.OkOnly) : Exit Sub
                End If
                ' The transfer is sent as one batch: mark shipped in the out-store, save the new
                ' bill row, then move one unit and its price from the out-store to the in-store.
                SqlBh = "update TMRuKu set FHYiChuKu=1 where fno='" & m_Trans.m_Bill.GetHeadText("FNo").Trim.Replace("'", "''") & "' and FHStNoID=" & Val(m_Trans.m_Bill.GetHeadText("FHStNoChu_FHStNoChuID"))
                SqlBh = SqlBh & vbCrLf & m_Trans.m_Bill.GB.CreateSaveSQL
                SqlBh = SqlBh & vbCrLf & "update ststoreqty set fqty=fqty-1,FAmount=FAmount-" & m_FHPrice.ToString & " where fid=" & m_FItemID & " and fstid= " & Val(m_Trans.m_Bill.GetHeadText("FHStNoChu_FHStNoChuID"))
                SqlBh = SqlBh & vbCrLf & "update ststoreqty set fqty=fqty+1,FAmount=FAmount+" & m_FHPrice.ToString & " where fid=" & m_FItemID & " and fstid= " & Val(m_Trans.m_Bill.GetHeadText("FHStNo_FHStNoID"))
            End If
            ExecNoReturn(SqlBh)
            ' The next scan is a record of its own: without this CreateSaveSQL would reuse the id
            ' and replace this scan's row.
            m_Trans.m_Bill.GB.m_FID = 0
            ' Clearing FNo after a successful save readies the field for the next scan and stops
            ' the tick from saving this serial twice.
            m_Trans.m_Bill.SetHeadCtlText("FNo", "")
            m_FHQty += 1
        Catch ex As Exception
            ' Any failure also clears FNo and shows the full exception text, so a bad serial is
            ' not retried on every tick.
            m_Trans.m_Bill.SetHeadCtlText("FNo", "")
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        Finally
            m_TimerStop = False
        End Try
    End Sub

    ''' <summary>
    ''' When focus leaves the sales-order or purchase-order box, the typed number is resolved to its
    ''' order and the source fields are filled with fixed type text and type ids. An unknown number
    ''' clears the box and the source fields, and a blank box clears only the source fields.
    ''' </summary>
    Private Sub m_Trans_AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextboxLeave
        Try
            Dim dt As DataTable
            Dim sq As String
            ' sender is late-bound, so the control's name is read at run time.
            If sender.name = "FHSaOrderNo" Then
                If m_Trans.m_Bill.GetHeadText("FHSaOrderNo").Trim <> "" Then
                    sq = "select * from SaOrder where fno='" & m_Trans.m_Bill.GetHeadText("FHSaOrderNo").Trim.Replace("'", "''") & "'"
                    dt = GetDataTable(sq, "DefaultTable")
                    If dt.Rows.Count > 0 Then
                        m_Trans.m_Bill.SetHeadCtlText("FHSourID", dt.Rows(0)("FID"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourNo", dt.Rows(0)("FNo"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName", "销售订单")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName_FHSourTypeID", "1017")
                    Else
                        m_Trans.m_Bill.SetHeadCtlText("FHSaOrderNo", "")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourID", "")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourNo", "")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName", "")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName_FHSourTypeID", "")
                    End If
                Else
                    m_Trans.m_Bill.SetHeadCtlText("FHSourID", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHSourNo", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName_FHSourTypeID", "")
                End If
            ElseIf sender.name = "FHPuOrder" Then
                If m_Trans.m_Bill.GetHeadText("FHPuOrder").Trim <> "" Then
                    sq = "select * from PuOrder where fno='" & m_Trans.m_Bill.GetHeadText("FHPuOrder").Trim.Replace("'", "''") & "'"
                    dt = GetDataTable(sq, "DefaultTable")
                    If dt.Rows.Count > 0 Then
                        m_Trans.m_Bill.SetHeadCtlText("FHSourID", dt.Rows(0)("FID"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourNo", dt.Rows(0)("FNo"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName", "采购订单")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName_FHSourTypeID", "1023")
                    Else
                        m_Trans.m_Bill.SetHeadCtlText("FHPuOrder", "")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourID", "")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourNo", "")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName", "")
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName_FHSourTypeID", "")
                    End If
                Else
                    m_Trans.m_Bill.SetHeadCtlText("FHSourID", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHSourNo", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName_FHSourTypeID", "")
                End If
            ElseIf sender.name = "FHWorkNo" Then

            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a key from both store ids, with Val turning a blank id into 0. For example in-store 5
    ''' and no out-store gives "5,0".
    ''' </summary>
    Private Function StoreKey() As String
        Return Val(m_Trans.m_Bill.GetHeadText("FHStNo_FHStNoID")).ToString & "," & Val(m_Trans.m_Bill.GetHeadText("FHStNoChu_FHStNoChuID")).ToString
    End Function

    ''' <summary>
    ''' Resets the changed flag after every head field leave, including those handled above.
    ''' </summary>
    Private Sub m_Trans_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextboxLeaveEnd
        m_Trans.m_Bill.m_ValueChanged = False
    End Sub

    Private Sub m_Trans_AEvHeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextChanged

    End Sub

End Class
