' Customizes a bill form for one template ID by handling events raised by the BaseTextEvent object
' that init assigns. On form load it adds two toolbar buttons. The carry-over button copies a
' saved bill, moves its four head dates one month ahead and gives the copy a numbered FNo suffix.
' The source number is kept in m_FNoPre so that the next save attaches an update to that source
' row's status fields, and starting a new bill clears it. A head button opens a picker of earlier
' bills for the same customer and copies their party fields into the head.
Imports Pelbenor.PingTai.SyroDor
Imports System.Windows.Forms
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.ElsaNix

Public Class TextTransHeTong
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whatever object init assigns; no
    ''' handler runs until init has been called.
    ''' </summary>
    WithEvents m_Trans As BaseTextEvent
    ''' <summary>
    ''' Holds the FNo of the bill that was carried over, which the save handler reads. It starts as
    ''' Nothing, and VB's string = treats Nothing as equal to "", so no after-save SQL is set before
    ''' a carry-over.
    ''' </summary>
    Dim m_FNoPre As String

    Public Sub init(ByVal o As Object)
        ' Assigning a new object moves every handler to it and detaches them from the previous
        ' one.
        m_Trans = o
    End Sub

    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try
            If m_Trans.m_Bill.m_TempID = 10193 Then
                If e.ClickedItem.Name = "JieZhuan" Then
                    If Not m_Trans.m_Bill.m_IsNewRecord Then
                        Dim ts As String = m_Trans.m_Bill.GetHeadText("FNo")
                        ' Read before CopyBill so the source number is kept past the copy and the
                        ' save handler can target the source row.
                        m_FNoPre = ts
                        m_Trans.m_Bill.CopyBill()

                        ' AddMonths clamps to the month's last day, so Jan 31 becomes Feb 28 or
                        ' 29. An empty or invalid date is left as it is while the remaining
                        ' dates are moved.
                        If IsDate(m_Trans.m_Bill.GetHeadText("FHBDate")) Then m_Trans.m_Bill.SetHeadCtlText("FHBDate", CDate(m_Trans.m_Bill.GetHeadText("FHBDate")).AddMonths(1).ToString)
                        If IsDate(m_Trans.m_Bill.GetHeadText("FHEDate")) Then m_Trans.m_Bill.SetHeadCtlText("FHEDate", CDate(m_Trans.m_Bill.GetHeadText("FHEDate")).AddMonths(1).ToString)
                        If IsDate(m_Trans.m_Bill.GetHeadText("FHGuiDangDate")) Then m_Trans.m_Bill.SetHeadCtlText("FHGuiDangDate", CDate(m_Trans.m_Bill.GetHeadText("FHGuiDangDate")).AddMonths(1).ToString)
                        If IsDate(m_Trans.m_Bill.GetHeadText("FHHTDate")) Then m_Trans.m_Bill.SetHeadCtlText("FHHTDate", CDate(m_Trans.m_Bill.GetHeadText("FHHTDate")).AddMonths(1).ToString)

                        ' Suffix rule: "H01" becomes "H01_1", and "H01_1" becomes "H01_2".
                        If ts.IndexOf("_") = -1 Then
                            m_Trans.m_Bill.SetHeadCtlText("FNo", ts & "_1")
                        Else
                            ' Only the text after the first underscore is taken as the counter. It
                            ' must parse as an integer for CInt, or the exception goes to the
                            ' catch below.
                            Dim strIndex As Short = CShort(ts.IndexOf("_"))
                            Dim str As String = ts.Substring(strIndex + 1)
                            ts = ts.Replace("_" & str, "_" & (CInt(str) + 1))
                            m_Trans.m_Bill.SetHeadCtlText("FNo", ts)
                        End If
                    Else
                        ShowMsgBox("必须先保存合同才能结转新合同", MsgBoxStyle.OkOnly)
                    End If
                End If
                If e.ClickedItem.Name = "DaoChuHto" Then
                    If Not m_Trans.m_Bill.m_IsNewRecord Then
                    Else
                        ShowMsgBox("必须先保存合同才能导出合同", MsgBoxStyle.OkOnly)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception here, including a non-numeric suffix, is shown as full text in a
            ' message box and is not propagated.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If m_Trans.m_Bill.m_TempID = 10193 Then
                ' The buttons are added on each form load for this template; their Name values are
                ' the keys that the click handler compares against.
                CType(m_Trans.m_Bill, BaseForm).AddButton("结转新合同", "JieZhuan", "", "", True)
                CType(m_Trans.m_Bill, BaseForm).AddButton("导出合同", "DaoChuHto", "", "", True)
                If m_Trans.m_Bill.m_IsNewRecord Then
                End If

            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvNewBillEnd() Handles m_Trans.AEvNewBillEnd
        ' A new bill drops a carried-over copy, so no later save closes its source.
        m_FNoPre = ""
    End Sub

    Private Sub m_Trans_AEvHeadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadButtonClick
        Try

            Dim itemIndex As Integer
            If m_Trans.m_Bill.m_TempID = 10193 Then
                If CStr(sender.name) = "FHC" Then
                    Dim col As New Collection()
                    Dim sSql As String

                    ' Template rows for these ten mapped fields, ordered by findex then fid, give
                    ' the picker its column set.
                    sSql = "select * from bstemplate where ftype=10193 and mapname in ('FNo','FHHTZT_FName','FHKeHu','FHKHSFZ','FHKHDH','FHKHDZ','FHZhongBaoRen','FHZBRSFZ','FHZBRDZ','FHZBRDH') order by findex,fid"
                    Dim rs As DataSet = GetDataSet(sSql, "DefaultTable")
                    col = PackageHeadTextEx(rs, 0, 0)

                    sSql = GetSelectSQLByTemplateIDEx(m_Trans.m_Bill.m_TempID, 0, Nothing)
                    ' Lists only bills whose FHKeHu equals the current head customer text,
                    ' trimmed, with single quotes doubled for the SQL literal.
                    sSql &= vbCrLf & " and FHKeHu='" & m_Trans.m_Bill.GetHeadText("FHKeHu").Trim().Replace("'", "''") & "' order by fno"
                    Dim tRow As DataRow = ClsSelectItem.SelectItem(col, GetDataSet(sSql, "DefaultTable"), "KeHu10193", itemIndex)
                    ' Fields are filled only when the picker sets itemIndex to 1 and returns a
                    ' row. A null column is filled as empty text.
                    If itemIndex = 1 AndAlso tRow IsNot Nothing Then

                        m_Trans.m_Bill.SetHeadCtlText("FHKeHu", tRow("FHKeHu").ToString)
                        m_Trans.m_Bill.SetHeadCtlText("FHKHSFZ", tRow("FHKHSFZ").ToString)
                        m_Trans.m_Bill.SetHeadCtlText("FHKHDH", tRow("FHKHDH").ToString)
                        m_Trans.m_Bill.SetHeadCtlText("FHKHDZ", tRow("FHKHDZ").ToString)
                        m_Trans.m_Bill.SetHeadCtlText("FHZhongBaoRen", tRow("FHZhongBaoRen").ToString)
                        m_Trans.m_Bill.SetHeadCtlText("FHZBRSFZ", tRow("FHZBRSFZ").ToString)

                        m_Trans.m_Bill.SetHeadCtlText("FHZBRDZ", tRow("FHZBRDZ").ToString)
                        m_Trans.m_Bill.SetHeadCtlText("FHZBRDH", tRow("FHZBRDH").ToString)
                    End If


                End If

            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        Try
            If m_Trans.m_Bill.m_TempID = 10193 Then
                If m_FNoPre = "" Then
                    ' Clearing the statement when no carry-over is pending keeps a statement from
                    ' an earlier save from running again.
                    m_Trans.m_Bill.m_SaveSqlAfter = ""
                Else
                    ' The source FNo has its quotes escaped before it is embedded in the SQL.
                    m_Trans.m_Bill.m_SaveSqlAfter = "update SSHeTongGuanLi set FHHTZTID=10073,FHClosedID=55 where fno='" & m_FNoPre.Replace("'", "''") & "'"
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
