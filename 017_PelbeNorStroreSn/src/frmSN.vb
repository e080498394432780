' The form polls a scanned serial field on a timer, finds the work order in GongDan whose FHSN to
' FHEndSN range holds that serial, and records each scan as a SnJianCe row: FHType 0 when
' accepted, FHType 1 with a remark when rejected. Timer1 drives CheckSN, which writes accepted
' serials into DG at row m_Row and rejects into DG1 at row m_Row1. Both counters also feed the
' count fields and the values Save stores. Choosing an order by double-click or by leaving
' FHGongDan goes through SelectItem, which reloads both grids from SnJianCe, or clears the form
' through AddNew when nothing is chosen. Each reject also starts a sound on its own thread.
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.PubFunction
Imports System.Threading

Public Class frmSN
    ''' <summary>
    ''' Next DG row to write and the count of accepted scans for the current order; reset from the
    ''' database by CheckSN, SelectItem and Delete.
    ''' </summary>
    Dim m_Row As Integer
    ''' <summary>
    ''' Next DG1 row to write and the count of rejected scans for the current order.
    ''' </summary>
    Dim m_Row1 As Integer
    ''' <summary>
    ''' Checked by Timer1_Tick before each CheckSN; the shown code only assigns it False.
    ''' </summary>
    Dim m_TimerStop As Boolean
    ''' <summary>
    ''' FID of the current order, written into every SnJianCe insert; AddNew sets it to 0.
    ''' </summary>
    Dim m_GongDanID As Integer
    ''' <summary>
    ''' Required serial length from the SnChangDu system item; 0 disables both length checks in
    ''' CheckSN.
    ''' </summary>
    Dim M_SnChangDu As Integer
    ''' <summary>
    ''' Set when a short serial was seen, so the next tick rejects it instead of waiting again.
    ''' </summary>
    Dim m_ChangDub As Boolean  '是否满足序列号长度
    ''' <summary>
    ''' False until the first Timer1 tick has run its one-time setup.
    ''' </summary>
    Dim m_Loading As Boolean

    Private Sub frmSN_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            GB.m_TempID = 10056
            GB.Run()

            DG.m_HeadCol = BaseFunction.PackageHeadTextEx(10058)
            DG.ReadOnly = True
            DG.m_TempID = 10058
            DG.InitRun()
            DG.RowCount = 5000
            DG.SetRowHeader()

            DG1.m_TempID = 10059
            DG1.m_HeadCol = BaseFunction.PackageHeadTextEx(10059)
            DG1.ReadOnly = True
            DG1.m_DataGridRowCount = 1000
            DG1.InitRun()
            DG1.RowCount = 1000
            DG1.SetRowHeader()

            GB.Controls("FHFHSMSN").Font = New System.Drawing.Font("宋体", 15, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
            GB.Controls("FHFHSMSN").ForeColor = System.Drawing.Color.Red

            ' Val turns a missing or non-numeric setting into 0, which switches the length checks
            ' off.
            M_SnChangDu = Val(GetSysItem("SnChangDu", 0))

            ' The short first interval makes the first tick come quickly; that tick replaces the
            ' interval with the ScanTimes value.
            Timer1.Interval = 100
            Timer1.Start()
            ' Only the interval is set here; Timer2_Tick stops the timer on its first tick.
            Timer2.Interval = 1000

            DG.AddContextMenu("删除", "Delete")

            GB.Controls("FHDateTime").Text = Now.ToString

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Dim mInt As Integer

        GB.Controls("FHDateTime").Text = Now.ToString
        ' Runs once. ScanTimes is in seconds, so a value of 2 gives a 2000 ms poll, and 0 or
        ' missing gives 3000 ms.
        If m_Loading = False Then
            GB.Controls("FHFHSMSN").Focus()
            m_Loading = True
            mInt = Val(GetSysItem("ScanTimes", 0)) * 1000
            Timer1.Interval = IIf(mInt = 0, 3000, mInt)
        End If

        If m_TimerStop = False Then
            CheckSN()
        End If

    End Sub

    Private Sub CheckSN()
        Dim mStrSn As String
        Dim DS As DataSet
        Dim mStrSQL As String

        Try
            ' A serial still shorter than the required length gets one more tick to finish. With
            ' SnChangDu 12 and 8 characters typed, the first tick only sets m_ChangDub, and the
            ' next tick clears it and rejects the text if it is still 8 characters.
            If GB.Controls("FHFHSMSN").Text.Trim <> "" And M_SnChangDu > 0 And m_ChangDub = False Then
                If GB.Controls("FHFHSMSN").Text.Trim.Length < M_SnChangDu Then
                    m_ChangDub = True
                    Return
                End If
            End If
            m_ChangDub = False
            If GB.Controls("FHFHSMSN").Text.Trim <> "" Then
                mStrSn = GB.Controls("FHFHSMSN").Text.Trim

                ' Longer text, or text that stayed short for a second tick, is rejected here.
                If M_SnChangDu > 0 And mStrSn.Length <> M_SnChangDu Then
                    DG1.SetGridCellText(m_Row1, "FHCuoWuSn", GB.Controls("FHFHSMSN").Text.Trim)
                    ' Save reads the serial from FHFHSMSN, so it must run before the field is
                    ' cleared.
                    Save(1, "序列号长度不符合要求")
                    GB.Controls("FHFHSMSN").Text = ""
                    '报警
                    CreateProcess()
                    DG1.SetGridCellText(m_Row1, "FHShengChanRen", GetUserName)
                    DG1.SetGridCellText(m_Row1, "FHDateTime", Now.ToString)
                    DG1.SetGridCellText(m_Row1, "FHReMark", "序列号长度不符合要求")
                    ' The reject row is filled at the old m_Row1, and then the counter moves on,
                    ' so the stored FHChongFu is the count before this reject.
                    m_Row1 = m_Row1 + 1
                    GB.Controls("FHChongFu").Text = m_Row1.ToString
                    Return
                End If

                ' The range test compares strings, so it matches numeric order only when all
                ' serials have equal length, which the length check above enforces when SnChangDu is set. If several
                ' orders match, the first row returned is used.
                mStrSQL = "select * from GongDan where FHSN<='" + mStrSn.Replace("'", "''") + "' and  FHEndSN>='" + mStrSn.Replace("'", "''") + "'"
                DS = GetDataSet(mStrSQL, "DefaultTable")

                ' m_GongDanID still holds the previous order, so Save files this reject under that
                ' order, or under 0 after AddNew.
                If DS.Tables(0).Rows.Count = 0 Then   '无此生产序列号
                    DG1.SetGridCellText(m_Row1, "FHCuoWuSn", GB.Controls("FHFHSMSN").Text.Trim)
                    Save(1, "无此生产序列号")
                    GB.Controls("FHFHSMSN").Text = ""
                    '报警
                    CreateProcess()
                    DG1.SetGridCellText(m_Row1, "FHShengChanRen", GetUserName)
                    DG1.SetGridCellText(m_Row1, "FHDateTime", Now.ToString)
                    DG1.SetGridCellText(m_Row1, "FHReMark", "无此生产序列号")
                    m_Row1 = m_Row1 + 1
                    GB.Controls("FHChongFu").Text = m_Row1.ToString
                    Return
                End If

                ' The header is refilled from the matched order on every scan, so scanning a
                ' serial from another order switches the displayed order.
                GB.Controls("FHGongDan").Text = DS.Tables(0).Rows(0).Item("FHGTWO")
                m_GongDanID = DS.Tables(0).Rows(0).Item("FID")
                GB.Controls("FHJiZhong").Text = DS.Tables(0).Rows(0).Item("FHJizhong")
                GB.Controls("FHQiSn").Text = DS.Tables(0).Rows(0).Item("FHSN")
                GB.Controls("FHZhiSn").Text = DS.Tables(0).Rows(0).Item("FHEndSN")
                GB.Controls("FHQty").Text = RoundDec(DS.Tables(0).Rows(0).Item("FHQty"), 0)

                '当前订单此数据对应的序列号是否已经扫描过
                GB.Controls("FHYIShengChan").Text = ExecReturnName("select count(*) a from SnJianCe where FHType=0 and fhgongdanid=" & m_GongDanID, "a")
                ' m_Row is reset to the database count of accepted rows for this order, so the
                ' next DG write lands after them.
                m_Row = Val(GB.Controls("FHYIShengChan").Text)
                GB.Controls("FHSCQty").Text = m_Row.ToString
                ' Remaining equals quantity minus accepted: an order of 100 with 37 saved shows
                ' 63.
                GB.Controls("FHWeiSheng").Text = Val(GB.Controls("FHQty").Text) - m_Row

                m_Row1 = ExecReturnName("select  count(*) a from SnJianCe where FHType=1 and  FHGongDanID =" & m_GongDanID, "a")
                GB.Controls("FHChongFu").Text = m_Row1.ToString

                ' The duplicate test has no order filter, so a serial accepted under any order is
                ' rejected.
                If ExecReturnRowCount("select * from SnJianCe where FHType=0 and FHSN='" + GB.Controls("FHFHSMSN").Text.Trim.Replace("'", "''") + "'") > 0 Then
                    DG1.SetGridCellText(m_Row1, "FHCuoWuSn", GB.Controls("FHFHSMSN").Text.Trim)
                    Save(1, "序列号输入重复")
                    GB.Controls("FHFHSMSN").Text = ""
                    '报警
                    CreateProcess()
                    DG1.SetGridCellText(m_Row1, "FHShengChanRen", GetUserName)
                    DG1.SetGridCellText(m_Row1, "FHDateTime", Now.ToString)
                    DG1.SetGridCellText(m_Row1, "FHReMark", "序列号输入重复")
                    m_Row1 = m_Row1 + 1
                    GB.Controls("FHChongFu").Text = m_Row1.ToString
                    Return
                End If

                m_TimerStop = False

                ' Save runs before m_Row increments, so with 37 already accepted this row stores
                ' FHSCQty 37 and the display then shows 38.
                Save(0, "")
                DG.SetGridCellText(m_Row, "FHSn", GB.Controls("FHFHSMSN").Text.Trim)
                DG.SetGridCellText(m_Row, "FHShengChanRen", GetUserName)
                DG.SetGridCellText(m_Row, "FHDateTime", Now.ToString)
                m_Row = m_Row + 1
                GB.Controls("FHSCQty").Text = m_Row.ToString
                GB.Controls("FHWeiSheng").Text = Val(GB.Controls("FHQty").Text) - m_Row
                GB.Controls("FHFHSMSN").Text = ""

                ' Val rewrites the quantity text in its plain numeric form.
                GB.Controls("FHQty").Text = Val(GB.Controls("FHQty").Text)

            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub GB_AEvheadTextboxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvheadTextboxDoubleClick
        Try

            If sender.name = "FHGongDan" Then
                SelectItem(0)
                Return
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' FType 0 opens the picker over all GongDan rows, 1 looks up the order number typed in
    ''' FHGongDan, and 2 stops after filling the header fields.
    ''' </summary>
    Private Sub SelectItem(ByVal FType As Integer)

        Dim mCollection As Collection
        Dim mRow As DataRow = Nothing
        Dim mDs As DataSet
        Dim mRowReturn As Integer

        Try

            If FType = 0 Then
                mCollection = PackageHeadTextEx(10055)
                mDs = GetDataSet("select * from GongDan", "DefaultTable")
                mRow = ClsSelectItem.SelItemTreeViewList(mCollection, mDs, mRowReturn, "")
            Else
                ' With nothing typed the form is left as it is, not cleared.
                If GB.Controls("FHGongDan").Text.Trim = "" Then
                    Return
                End If
                mDs = GetDataSet("select * from GongDan where FHGTWO='" + GB.Controls("FHGongDan").Text.Trim.Replace("'", "''") + "' order by FHGTWO", "DefaultTable")
                If mDs.Tables(0).Rows.Count > 0 Then
                    mRow = mDs.Tables(0).Rows(0)
                    mRowReturn = 1
                End If
            End If

            ' Only mRowReturn = 1 counts as a choice; any other result, such as no match, clears
            ' the form through AddNew.
            If mRowReturn = 1 Then
                m_GongDanID = mRow.Item("FID")
                GB.Controls("FHGongDan").Text = mRow.Item("FHGTWO")
                GB.Controls("FHJiZhong").Text = mRow.Item("FHJizhong")
                GB.Controls("FHQiSn").Text = mRow.Item("FHSN")
                GB.Controls("FHZhiSn").Text = mRow.Item("FHEndSN")
                GB.Controls("FHQty").Text = RoundDec(mRow.Item("FHQty"), 0)
                If FType = 2 Then
                    Return
                End If
                ' The DG row count follows the order quantity.
                DG.m_DataGridRowCount = RoundDec(mRow.Item("FHQty"), 0)
                mDs = GetDataSet("select  FHSN FHSn,FHDateTime FHDateTime,FBiller FHShengChanRen from SnJianCe where FHType=0 and  FHGongDanID =" & m_GongDanID & " order by FHSN ", "DefaultTable")
                DG.m_DataTable = mDs.Tables(0)
                ' Continuing from the loaded row count makes the next scan append below the
                ' existing rows.
                m_Row = DG.m_DataTable.Rows.Count
                GB.Controls("FHYIShengChan").Text = ExecReturnName("select count(*) a from SnJianCe where FHType=0 and fhgongdanid=" & m_GongDanID, "a")

                GB.Controls("FHWeiSheng").Text = Val(GB.Controls("FHQty").Text) - m_Row
                mDs = GetDataSet("select  FHSN FHCuoWuSn,FHDateTime FHDateTime,FBiller FHShengChanRen,FHRemark   from SnJianCe where FHType=1 and  FHGongDanID =" & m_GongDanID & " order by FHSN", "DefaultTable")
                DG1.m_DataTable = mDs.Tables(0)
                m_Row1 = DG1.m_DataTable.Rows.Count
                GB.Controls("FHChongFu").Text = m_Row1.ToString
            Else
                AddNew()
                Return
            End If


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one INSERT from the current field texts and counters, doubling single quotes in text
    ''' values; an exception is only shown, so callers go on updating the grids either way.
    ''' </summary>
    Private Function Save(ByVal FHType As Integer, ByVal FHReMark As String) As Boolean
        Dim mstr As String

        Try
            mstr = "insert into SnJianCe(FBiller,FHGongDanID,FHSN,FHDateTime,FHReMark,FHChongFu,FHSCQty,FHType)"
            ' Now.ToString uses the current culture's date format.
            mstr = mstr & vbCrLf & "values('" & GetUserName.Replace("'", "''") & "'," & m_GongDanID & ",'" & GB.Controls("FHFHSMSN").Text.Trim.Replace("'", "''") & "','" & _
                                        Now.ToString & "','" & FHReMark.Replace("'", "''") & "'," & _
                                         Val(GB.Controls("FHChongFu").Text) & "," & _
                                            Val(GB.Controls("FHSCQty").Text) & "," & _
                                               FHType & _
                                            ")"
            ExecNoReturn(mstr)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Function

    Private Sub DG_AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles DG.AEvCMenuItemClicked

        Try

            Select Case e.ClickedItem.Tag
                Case "Delete"
                    Delete()
            End Select

        Catch sExcept As Exception

        End Try

    End Sub
    Private Sub Delete()
        Try

            ' With no accepted rows loaded there is nothing to delete.
            If m_Row <= 0 Then
                Return
            End If

            If ShowDelMsg() = MsgBoxResult.No Then
                Return
            End If

            Dim mStr As String
            ' The delete matches the serial of the selected DG row across all orders, not only
            ' m_GongDanID.
            mStr = "delete from SnJianCe where FHType=0 and FHSN='" + DG.GetGridCurrentRowCellValue("FHSn").Trim.Replace("'", "''") + "'"
            ExecNoReturn(mStr)

            ' Unlike SelectItem, this reload has no ORDER BY, so rows come back in database order.
            DG.m_DataTable = GetDataSet("select FHSN FHSn,FHDateTime FHDateTime,FBiller FHShengChanRen from SnJianCe where FHType=0 and  FHGongDanID =" & m_GongDanID, "DefaultTable").Tables(0)

            ' The counts are recomputed from the reloaded rows, so the next scan is written after
            ' them.
            m_Row = DG.m_DataTable.Rows.Count
            GB.Controls("FHSCQty").Text = m_Row.ToString
            GB.Controls("FHWeiSheng").Text = Val(GB.Controls("FHQty").Text) - m_Row

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Leaving the order field looks up the typed order number, which reloads the grids or clears
    ''' the form.
    ''' </summary>
    Private Sub GB_AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxLeave
        If sender.name = "FHGongDan" Then
            SelectItem(1)
            Return
        End If
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Stop()
    End Sub

    ''' <summary>
    ''' Playing on a new thread lets CheckSN go on without waiting for PlaySound.
    ''' </summary>
    Private Sub CreateProcess()
        Dim trdSound As Thread
        trdSound = New Thread(AddressOf PlaySoundbyFile)
        trdSound.Start()
    End Sub

    Private Sub PlaySoundbyFile()
        Dim mFFilename As String

        ' The sound file is expected in the application folder.
        mFFilename = GetAppPath() + "\Trumpet1.wav"
        PubFunction.PlaySound(mFFilename)
    End Sub

    ''' <summary>
    ''' Clears the current order and both counters so the next scans write from row 0, and sets both
    ''' grid row counts back to 1000.
    ''' </summary>
    Private Sub AddNew()
        m_GongDanID = 0
        GB.Controls("FHGongDan").Text = ""
        GB.Controls("FHJiZhong").Text = ""
        GB.Controls("FHQiSn").Text = ""
        GB.Controls("FHZhiSn").Text = ""
        GB.Controls("FHQty").Text = 0

        DG.m_DataGridRowCount = 1000
        DG.m_DataTable = Nothing
        m_Row = 0
        GB.Controls("FHSCQty").Text = m_Row.ToString

        DG1.m_DataGridRowCount = 1000
        DG1.m_DataTable = Nothing
        m_Row1 = 0
        GB.Controls("FHChongFu").Text = m_Row1.ToString

    End Sub

End Class
