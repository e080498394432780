' Recalculates each qualifying BOM's cost and stores it as FHPrice on its item row in bsitem. A
' BOM qualifies only when its status record in BsSubmessage has FID 7. Load reads the number of
' decimal places from the bstemplate entry for FHPrice. Button1 handles either every qualifying
' BOM (RadioButton1) or only the BOM ids the caller placed in m_FID. For each one,
' FillCostBomEntryData sums the first-level amounts from MutiCostBomExpand, adds item-based
' charges scaled by the BOM quantity, rounds the total and writes it.
Imports Pelbenor.PingTai.BaseFunction
Public Class frmCBPrice
    ''' <summary>
    ''' Filled by the caller before Button1 is pressed. If it is Nothing or empty, a message is
    ''' shown and nothing is updated.
    ''' </summary>
    Public m_FID() As Integer
    ''' <summary>
    ''' Keeps its default of 0 if the load lookup fails or returns non-numeric text.
    ''' </summary>
    Private m_Dec As Integer
    Private Sub FillCostBomEntryData(ByVal FID As Integer, _
                                     ByVal FQty As Double, ByVal FBomID As Integer)
        Try
            ' With a zero quantity the item's existing FHPrice is left untouched.
            If FQty = 0 Then Exit Sub
            Dim dtbom As DataTable, dt As DataTable
            Dim strsql As String
            Dim tototal As Double
            Dim i As Integer
            strsql = "MutiCostBomExpand 50," + FBomID.ToString() + ",0"
            dtbom = GetDataTable(strsql, "DefaultTable")
            ' Only rows with FLevel 1 are added to the total.
            For i = 0 To dtbom.Rows.Count - 1
                '累加一阶成本金额
                If dtbom.Rows(i).Item("FLevel") = 1 Then
                    tototal = tototal + GetDsValue(dtbom, i, "FEAmount")
                End If
            Next
            dt = GetDataTable("select * from bsitem where fid=" & FID, "DefaultTable")
            ' Example: FQty 2, FHStGz 10, FHStTime 3, FHBianDong 1 and FHGongDing 5 add 60 here, 6
            ' on the next line and 10 after that, 76 in all.
            tototal = tototal + FQty * Val(GetDsValue(dt, 0, "FHStGz")) * Val(GetDsValue(dt, 0, "FHStTime"))
            tototal = tototal + FQty * Val(GetDsValue(dt, 0, "FHBianDong")) * Val(GetDsValue(dt, 0, "FHStTime"))
            tototal = tototal + FQty * Val(GetDsValue(dt, 0, "FHGongDing"))
            ' The total is rounded to the template's decimal places before it is written.
            strsql = "update bsitem set FHPrice=" & RoundDec(tototal, m_Dec) & " where fid=" & FID
            ExecNoReturn(strsql)
        Catch ex As Exception
            ' Errors are caught per BOM, so the caller's loop goes on with the next one.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub frmCBPrice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim strSQL As String
            strSQL = "select * from bstemplate where ftype=11 and mapname='FHPrice'"
            m_Dec = CInt(Val(ExecReturnName(strSQL, "FDec")))
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Cursor = Cursors.WaitCursor
            Dim i As Integer
            Dim dt As DataTable
            Dim strSQL As String
            If RadioButton1.Checked = True Then
                strSQL = "select A.FID,t1.fid FItemID ,a.FHQty from BsBom a "
                strSQL = strSQL & vbCrLf & "left join BsItem t1 on a.FHItemNoID=t1.FID"
                ' Filtering on t2.FID=7 drops BOMs that have no matching status row, even though
                ' the join is a left join.
                strSQL = strSQL & vbCrLf & "left join BsSubmessage t2 on a.FHZhuangTaiID=t2.FID WHERE 1=1 and t2.FID=7"
                dt = GetDataTable(strSQL, "DefaultTable")
                For i = 0 To dt.Rows.Count - 1
                    ' A missing item gives DBNull here; the conversion error is caught below and
                    ' ends the loop.
                    FillCostBomEntryData(CInt(dt.Rows(i).Item("FItemID")), _
                                     CDbl(dt.Rows(i).Item("FHQty")), CInt(dt.Rows(i).Item("FID")))
                Next
                ShowMsgBox("更新成功", MsgBoxStyle.OkOnly)
                Close()
            Else
                If m_FID Is Nothing Then
                    ShowMsgBox("没有需要更新", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                If m_FID.Length = 0 Then
                    ShowMsgBox("没有需要更新", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                For i = 0 To m_FID.Length - 1
                    strSQL = "select A.FID,t1.fid FItemID ,a.FHQty from BsBom a "
                    strSQL = strSQL & vbCrLf & "left join BsItem t1 on a.FHItemNoID=t1.FID"
                    strSQL = strSQL & vbCrLf & "left join BsSubmessage t2 on a.FHZhuangTaiID=t2.FID" _
                        & " WHERE 1=1 and t2.FID=7 and a.fid=" & m_FID(i)
                    dt = GetDataTable(strSQL, "DefaultTable")
                    If dt.Rows.Count > 0 Then
                        FillCostBomEntryData(CInt(dt.Rows(0).Item("FItemID")), _
                                             CDbl(dt.Rows(0).Item("FHQty")), CInt(dt.Rows(0).Item("FID")))
                    End If
                Next
                ShowMsgBox("更新成功", MsgBoxStyle.OkOnly)
                Close()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        Finally
            ' The cursor is reset even after an error or the early Exit Sub.
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
