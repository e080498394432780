' Runs bulk actions on the documents selected in the grid DG: closing and reopening them, deleting
' a document with its entry rows, attachments and stock effects, auditing and unauditing one
' document, reducing joined header/entry rows to header data, and running button-configured SQL.
' Most actions build one T-SQL batch by joining the configured before/after fragments around the
' core statements, with #FID# replaced by the document id, and pass it to
' BaseFunction.ExecNoReturn. Errors are shown in a message box rather than rethrown, and the
' Boolean functions return False when they exit early. The shared fields below hold the table
' names, SQL fragments and the cached negative-stock setting that these methods read.
Imports System.IO
Imports Microsoft.VisualBasic.DateAndTime
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.FormConfig
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.BaseFunction.CheckFunction
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.GalriFen

Partial Public Class DgViewCtl
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Header table whose rows are deleted by fid in DeleteOneRow; when empty, neither the header
    ''' rows nor the attachment rows are deleted.
    ''' </summary>
    Public m_TableName As String
    ''' <summary>
    ''' Entry table whose rows are matched by feid; it is also joined in the negative-stock guard
    ''' that DeleteOneRow adds.
    ''' </summary>
    Public m_TableNameEntry As String
    ''' <summary>
    ''' Passed as the description to SaveMsg after a document is audited or unaudited.
    ''' </summary>
    Public m_FDescription As String
    ''' <summary>
    ''' SQL fragment with a #FID# placeholder; DeleteOneRow puts it ahead of the rest of its batch,
    ''' and m_SaveSqlAfter goes after everything else.
    ''' </summary>
    Public m_SaveSqlBefore As String
    Public m_SaveSqlAfter As String
    ''' <summary>
    ''' Holds -100 until DeleteOneRow loads the system item "YunXuFuKunCun"; a value of 0 makes
    ''' deletions add the negative-stock guard.
    ''' </summary>
    Public m_YunXuFuKunCun As Integer
    ''' <summary>
    ''' Template rows whose MapName values name the header columns that ClearHeadDate blanks on
    ''' repeated rows.
    ''' </summary>
    Public m_DsTemplateDsView As DataView

    '处理结算单的问题

    Private Sub FClosed(ByVal FType As Integer)
        Try
            Dim FID As Integer = 0
            Dim CancelF As Boolean
            If DG.SelectedRows Is Nothing = True Then
                Exit Sub
            End If
            ' -1 means the grid has no FNo column, so an empty number is passed and any failure is
            ' reported by the row header instead of the document number.
            Dim SelIndex As Integer = BaseFunction.GetCtlIndex(DG.m_HeadCol, "FNo")
            Dim index As Integer
            For index = 0 To DG.SelectedRows.Count - 1
                ' Only adjacent duplicates are skipped: FIDs 5,5,7,5 give calls for 5, 7 and 5
                ' again.
                If FID <> Val(DG.SelectedRows.Item(index).Cells("FID").Value) Then
                    If SelIndex = -1 Then
                        If FClosedOneRow(FType, Val(DG.SelectedRows.Item(index).Cells("FID").Value), "") = False Then
                            CancelF = True
                            Exit For
                        End If
                    Else
                        If FClosedOneRow(FType, Val(DG.SelectedRows.Item(index).Cells("FID").Value), DG.SelectedRows.Item(index).Cells("FNo").Value) = False Then
                            CancelF = True
                            Exit For
                        End If
                    End If
                    FID = Val(DG.SelectedRows.Item(index).Cells("FID").Value)
                End If

            Next
            ' After Exit For, index still points at the failing row, so the message below names
            ' that row; when CancelF is False this branch is not taken.
            If CancelF = True Then
                If FType = 0 Then
                    If SelIndex = -1 Then
                        BaseFunction.ShowMsgBox("关闭完成,但是第:" & DG.SelectedRows.Item(index).HeaderCell.Value & "行关闭失败", MsgBoxStyle.OkOnly)
                    Else
                        BaseFunction.ShowMsgBox("关闭完成，但是单号:" & DG.SelectedRows.Item(index).Cells("FNo").Value & "关闭失败", MsgBoxStyle.OkOnly)
                    End If

                Else
                    If SelIndex = -1 Then
                        BaseFunction.ShowMsgBox("反关闭完成,但是第:" & DG.SelectedRows.Item(index).HeaderCell.Value & "行反关闭失败", MsgBoxStyle.OkOnly)
                    Else
                        BaseFunction.ShowMsgBox("反关闭完成，但是单号:" & DG.SelectedRows.Item(index).Cells("FNo").Value & "反关闭失败", MsgBoxStyle.OkOnly)
                    End If

                End If
            Else
                If FType = 0 Then
                    BaseFunction.ShowMsgBox("关闭成功", MsgBoxStyle.OkOnly)
                Else
                    BaseFunction.ShowMsgBox("反关闭成功", MsgBoxStyle.OkOnly)
                End If

            End If
            ' The grid reloads after full or partial success, but not when an exception reaches
            ' the Catch.
            Reflash()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, vbCritical)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when a non-empty batch ran without error. It returns False for FID 0,
    ''' blocked statuses, a "-1" stock result, the relation-data path and a failed batch.
    ''' </summary>
    Private Function DeleteOneRow(ByVal FID As Integer) As Boolean
        Try
            Dim sql As String = ""
            Dim UpDateSQL As String = ""
            Dim FKeySQL As String = ""
            If FID = 0 Then
                Exit Function
            End If
            ' When the parent transaction's FType is -10, DeleteRelationData alone handles the
            ' delete and none of the checks or SQL below run.
            If m_ParCol Is Nothing = False Then
                If m_ParCol.Contains("BsTransactionDsParent") = True Then
                    Dim DsParent As DataSet = m_ParCol("BsTransactionDsParent")
                    If DsParent.Tables(0).Rows(0).Item("FType") = -10 Then
                        DeleteRelationData(FID)
                        Exit Function
                    End If
                End If
            End If


            ' The status check reads the header table named by FHeadTable. For these types all
            ' three status columns are read directly; 51, 57 and 55 block deletion with the
            ' audited, voided and closed messages.
            If m_FType = -3 Or m_FType = -4 Then


                Dim DS1 As DataSet = BaseFunction.GetDataSet("select * from " & m_BsTransactionDs.Tables(0).Rows(0).Item("FHeadTable") & " where  fid=" & FID, "DefaultTable")

                If BaseFunction.GetDsValue(DS1, 0, "FHStatusID").ToString = "51" Then
                    BaseFunction.ShowMsgBox("已审核的单据不能删除", MsgBoxStyle.Critical)
                    Exit Function
                ElseIf BaseFunction.GetDsValue(DS1, 0, "FHZuoFeiID").ToString = "57" Then
                    BaseFunction.ShowMsgBox("已作废的单据不能删除", MsgBoxStyle.Critical)
                    Exit Function
                ElseIf BaseFunction.GetDsValue(DS1, 0, "FHClosedID").ToString = "55" Then
                    BaseFunction.ShowMsgBox("已关闭的单据不能删除", MsgBoxStyle.Critical)
                    Exit Function
                End If
            ElseIf m_FType = -2 Or m_FType = -6 Then
                Dim DS1 As DataSet = BaseFunction.GetDataSet("select * from " & m_BsTransactionDs.Tables(0).Rows(0).Item("FHeadTable") & " where  fid=" & FID, "DefaultTable")

                If DS1.Tables(0).Columns.Contains("FHStatusID") = True Then
                    If BaseFunction.GetDsValue(DS1, 0, "FHStatusID").ToString = "51" Then
                        BaseFunction.ShowMsgBox("已审核的单据不能删除", MsgBoxStyle.Critical)
                        Exit Function
                    End If
                End If
                If DS1.Tables(0).Columns.Contains("FHZuoFeiID") = True Then
                    If BaseFunction.GetDsValue(DS1, 0, "FHZuoFeiID").ToString = "57" Then
                        BaseFunction.ShowMsgBox("已作废的单据不能删除", MsgBoxStyle.Critical)
                        Exit Function
                    End If
                End If
                If DS1.Tables(0).Columns.Contains("FHClosedID") = True Then
                    If BaseFunction.GetDsValue(DS1, 0, "FHClosedID").ToString = "55" Then
                        BaseFunction.ShowMsgBox("已关闭的单据不能删除", MsgBoxStyle.Critical)
                        Exit Function
                    End If

                End If

            End If
            If m_TableName <> "" Then
                sql = "DELETE from " & m_TableName & " where fid=" & FID

                ' Attachment rows are removed for the same template and bill id.
                sql = sql & vbCrLf & "delete from BsFuJianGuanLi where FHTempID=" & m_TempID & " and FHBillID=" & FID
            End If
            If m_TableNameEntry <> "" Then
                sql = sql & vbCrLf & "DELETE from " & m_TableNameEntry & " where feid=" & FID
                ' "-" reverses the document's stock effect; "-1" aborts the whole delete and an
                ' empty result means no stock change.
                UpDateSQL = CheckUpdateStoreQty("-", "", True, FID)
                If UpDateSQL = "-1" Then
                    Exit Function
                ElseIf UpDateSQL <> "" Then


                    ' The setting is read from the system once and then kept in the field for
                    ' later deletions.
                    If m_YunXuFuKunCun = -100 Then
                        m_YunXuFuKunCun = Val(BaseFunction.GetSysItem("YunXuFuKunCun", 0))
                    End If
                    If m_YunXuFuKunCun = 0 Then
                        ' The guard joins stock rows to this bill's entry rows and raises a
                        ' severity-16 error when any of them has negative qty, which reaches the
                        ' client as an exception.
                        UpDateSQL = UpDateSQL & vbCrLf & "if exists(select * from ststoreqty a," & m_TableNameEntry & " b  where a.fid=b.feitemnoid and a.fstid=b.festnoid and a.fqty<0 and b.feid=" & FID & ")"
                        UpDateSQL = UpDateSQL & vbCrLf & "RAISERROR ('系统不允许负库存,删除失败', 16, 1)"
                    End If
                    ' The stock update and guard go ahead of the deletes because the guard finds
                    ' its rows through b.feid, and those entry rows must still exist.
                    sql = UpDateSQL & vbCrLf & sql
                End If
            End If
            If m_SaveSqlBefore1 <> "" Then
                UpDateSQL = Replace(m_SaveSqlBefore1, "#FID#", FID)
                sql = UpDateSQL & vbCrLf & sql
            End If
            If m_SaveSqlAfter1 <> "" Then
                UpDateSQL = Replace(m_SaveSqlAfter1, "#FID#", FID)
                sql = sql & vbCrLf & UpDateSQL
            End If


            ' The final batch order is FKeySQL, m_SaveSqlBefore, m_SaveSqlBefore1, stock update
            ' and guard, the deletes, m_SaveSqlAfter1, then m_SaveSqlAfter.
            If m_SaveSqlBefore <> "" Then
                UpDateSQL = Replace(m_SaveSqlBefore, "#FID#", FID)
                sql = UpDateSQL & vbCrLf & sql
            End If
            If m_SaveSqlAfter <> "" Then
                UpDateSQL = Replace(m_SaveSqlAfter, "#FID#", FID)
                sql = sql & vbCrLf & UpDateSQL
            End If
            ' The source type is read from the grid's current row, not looked up by FID. The
            ' header column is used when the grid has it, and the entry column only when it does
            ' not.
            If BaseFunction.GetCtlIndex(DG.m_HeadCol, "FHSourTypeName_FHSourTypeID") <> -1 Then
                If Val(DG.GetGridCurrentRowCellValue("FHSourTypeName_FHSourTypeID")) <> 0 Then
                    ' FHDeleteSQL is the delete script configured in bsselbills for the selected
                    ' link from this source type to the current template.
                    FKeySQL = "select * from bsselbills where FHSelected=1 and fhsourtype=" & Val(DG.GetGridCurrentRowCellValue("FHSourTypeName_FHSourTypeID")) & " and FHDestType=" & m_TempID
                    FKeySQL = BaseFunction.ExecReturnName(FKeySQL, "FHDeleteSQL")
                End If

            ElseIf BaseFunction.GetCtlIndex(DG.m_HeadCol, "FESourTypeName_FESourTypeID") <> -1 Then
                If Val(DG.GetGridCurrentRowCellValue("FESourTypeName_FESourTypeID")) <> 0 Then
                    FKeySQL = "select * from bsselbills where FHSelected=1 and fhsourtype=" & Val(DG.GetGridCurrentRowCellValue("FESourTypeName_FESourTypeID")) & " and FHDestType=" & m_TempID
                    FKeySQL = BaseFunction.ExecReturnName(FKeySQL, "FHDeleteSQL")
                End If
            End If
            If FKeySQL <> "" Then
                FKeySQL = Replace(FKeySQL, "#FID#", FID)

                sql = FKeySQL & vbCrLf & sql
            End If

            If sql <> "" Then
                Try
                    BaseFunction.ExecNoReturn(sql)
                Catch ex1 As Exception

                    ' The failed batch is appended with a timestamp to DeleteErrorLog.txt in the
                    ' application folder, then a row is written to bslog before the error is
                    ' shown.
                    File.AppendAllText(BaseFunction.GetAppPath() & "\DeleteErrorLog.txt", vbCrLf & "-----------" & Now.ToString & vbCrLf & sql)
                    BaseFunction.ExecNoReturn("insert into bslog(FRithtID,FUserName,FText) values('','Admin','系统计算库存错误')")
                    BaseFunction.ShowMsgBox(ex1.ToString, MsgBoxStyle.OkOnly)
                    Return False
                End Try


                Return True
            Else
                ' An empty batch, for example when both table names are empty and no fragments are
                ' configured, counts as not deleted.
                Return False
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, vbCritical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' 清除单头数据
    ''' </summary>
    Private Function ClearHeadDate(ByVal Ds As DataSet) As DataSet
        Try
            Dim DC As DataColumn
            If Ds Is Nothing Then
                Return Nothing
            Else
                Dim a, A1, FID As Integer

                DC = New DataColumn
                If Ds.Tables(0).Columns.Contains("FID") = False Then
                    Return Ds
                End If
                ' Columns are made nullable first, because storing DBNull in a non-null column
                ' would throw.
                For a = 0 To Ds.Tables(0).Columns.Count - 1
                    Ds.Tables(0).Columns(a).AllowDBNull = True
                Next
                ' The marker column (default 0) is set to 1 on a row once its group has been
                ' handled, so later rows of a group already seen are not treated as new groups.
                DC.ColumnName = "FIsClearData20101"
                DC.DataType = System.Type.GetType("System.Int32")
                DC.DefaultValue = 0
                Ds.Tables(0).Columns.Add(DC)
                For a = 0 To Ds.Tables(0).Rows.Count - 1
                    If Ds.Tables(0).Rows(a).Item("FIsClearData20101") = 0 Then
                        Ds.Tables(0).Rows(a).Item("FIsClearData20101") = 1
                        FID = Ds.Tables(0).Rows(a).Item("FID")
                        For A1 = a + 1 To Ds.Tables(0).Rows.Count - 1
                            If FID = Ds.Tables(0).Rows(A1).Item("FID") Then
                                Ds.Tables(0).Rows(A1).Item("FIsClearData20101") = 1
                                For Ay As Integer = 0 To m_DsTemplateDsView.Count - 1
                                    If Ds.Tables(0).Columns.Contains(m_DsTemplateDsView(Ay).Item("MapName")) = True Then
                                        Ds.Tables(0).Rows(A1).Item(m_DsTemplateDsView(Ay).Item("MapName")) = System.DBNull.Value
                                    End If
                                Next
                            End If
                        Next

                    End If
                Next
                Return Ds
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Removes each later row whose FID equals an earlier row's, keeping the first row per FID;
    ''' FIDs 1,1,2,1 leave 1,2.
    ''' </summary>
    Private Function GetHeadDataOnly(ByVal Ds As DataSet) As DataSet
        Try
            Dim DC As DataColumn
            If Ds Is Nothing Then
                Return Nothing
            Else
                Dim a, A1, FID As Integer

                DC = New DataColumn
                If Ds.Tables(0).Columns.Contains("FID") = False Then
                    Return Ds
                End If
                For a = 0 To Ds.Tables(0).Rows.Count - 1
                    ' A VB For loop fixes its upper bound on entry, so these guards stop the loops
                    ' once deletions have shortened the table.
                    If a > Ds.Tables(0).Rows.Count - 1 Then
                        Exit For
                    End If
                    FID = Ds.Tables(0).Rows(a).Item("FID")
                    For A1 = a + 1 To Ds.Tables(0).Rows.Count - 1
                        If A1 > Ds.Tables(0).Rows.Count - 1 Then
                            Exit For
                        End If
                        If FID = Ds.Tables(0).Rows(A1).Item("FID") Then
                            ' AcceptChanges removes the deleted row at once and the rows after it
                            ' move up, so A1 is stepped back to check the row that took its place.
                            Ds.Tables(0).Rows(A1).Delete()
                            Ds.AcceptChanges()
                            A1 -= 1
                        End If
                    Next


                Next
                Return Ds
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' 检查单据
    ''' </summary>
    Private Function checkbillOneRow(ByVal FID As Integer, ByVal FNo As String) As Boolean
        Try
            Dim ChkF As New CheckFunction
            Dim hs As Hashtable
            Dim Ftype As Integer
            If FID = 0 Then Exit Function
            hs = New Hashtable
            hs.Item("FieldName") = ""
            hs.Item("BsTransaction") = m_BsTransactionDs
            hs.Item("BsTemplate") = m_BsTemplateDs
            ChkF.CheckBill(m_TempID, FID, hs)

            If hs("UpDateSQL") <> "" Then
                Dim UpsqlA As String = CheckUpdateStoreQty("+", hs("FieldName"), False, FID)
                If UpsqlA = "-1" Then
                    Exit Function
                End If
                Dim sql1 As String = m_SaveSqlBefore1.Replace("#FID#", FID.ToString)
                Dim sql2 As String = m_SaveSqlAfter1.Replace("#FID#", FID.ToString)
                BaseFunction.ExecNoReturn(sql1 & vbCrLf & hs.Item("UpDateSQL") & vbCrLf & UpsqlA & vbCrLf & sql2)
                Dim msgF As New Pelbenor.PingTai.DormeZo.Msg
                ' FLevel 0, 1 or 2 maps to message type -27, -28 or -29; any other level leaves
                ' Ftype at 0.
                If hs("FLevel") = 0 Then
                    Ftype = -27
                ElseIf hs("FLevel") = 1 Then
                    Ftype = -28
                ElseIf hs("FLevel") = 2 Then
                    Ftype = -29
                End If
                msgF.SaveMsg(FID, m_TempID, Ftype, FNo, m_FDescription, hs)
            End If

            Return True
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors checkbillOneRow, using UnCheckBill, a "-" stock update and message types -31 to -33.
    ''' </summary>
    Private Function UnCheckBillOneRow(ByVal FID As Integer, ByVal FNo As String) As Boolean
        Try
            Dim ChkF As New CheckFunction
            Dim hs As Hashtable
            Dim FType As Integer
            If FID = 0 Then Exit Function
            hs = New Hashtable
            hs.Item("FieldName") = ""
            hs.Item("BsTransaction") = m_BsTransactionDs
            hs.Item("BsTemplate") = m_BsTemplateDs
            ChkF.UnCheckBill(m_TempID, FID, hs)


            If hs("UpDateSQL") <> "" Then
                Dim UpsqlA As String = CheckUpdateStoreQty("-", hs("FieldName"), False, FID)
                If UpsqlA = "-1" Then
                    Exit Function
                End If
                Dim sql1 As String = m_SaveSqlBefore1.Replace("#FID#", FID.ToString)
                Dim sql2 As String = m_SaveSqlAfter1.Replace("#FID#", FID.ToString)
                BaseFunction.ExecNoReturn(sql1 & vbCrLf & hs.Item("UpDateSQL") & vbCrLf & UpsqlA & vbCrLf & sql2)
                Dim msgF As New Pelbenor.PingTai.DormeZo.Msg
                If hs("FLevel") = 0 Then
                    FType = -31
                ElseIf hs("FLevel") = 1 Then
                    FType = -32
                ElseIf hs("FLevel") = 2 Then
                    FType = -33
                End If
                msgF.SaveMsg(FID, m_TempID, FType, FNo, m_FDescription, hs)
            End If

            Return True
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function
    ''' <summary>
    ''' Joins m_SaveSqlBefore1 and m_SaveSqlAfter1, treating "-1" as empty, and fills in FID and
    ''' FEIndex from the grid's current row. When the button row whose FHKey equals FKey has
    ''' FHFillData set to 1, the result replaces the grid's data table; otherwise the SQL is only
    ''' executed.
    ''' </summary>
    Private Sub ExecDataBaseSQL(ByVal FType As Integer, ByVal FKey As String)
        Try
            Dim sql2 As String
            Dim a As String = ""
            a = m_SaveSqlBefore1
            sql2 = m_SaveSqlAfter1
            If a = "-1" Then a = ""
            If sql2 = "-1" Then sql2 = ""
            If a = "" And sql2 = "" Then
                Exit Sub
            End If
            a = a & vbCrLf & sql2
            If a <> "" Then
                a = Replace(a, "#FID#", Val(DG.GetGridCurrentRowCellValue("FID")))
                ' #FEINDEX# is replaced only when IndexOf returns a position greater than 0.
                If a.IndexOf("#FEINDEX#") > 0 Then
                    a = Replace(a, "#FEINDEX#", Val(DG.GetGridCurrentRowCellValue("FEIndex")))
                End If
                If CInt(Val(PelbeNorPublicEnum.BaseFunction.GetDsRowIndexValue(m_BsButtonDt, "FHKey", FKey, "FHFillData"))) = 1 Then
                    DG.m_DataTable = PelbeNorPublicEnum.BaseFunction.GetDataSet(a, "DefaultTable").Tables(0)
                Else
                    PelbeNorPublicEnum.BaseFunction.ExecNoReturn(a)
                End If
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
