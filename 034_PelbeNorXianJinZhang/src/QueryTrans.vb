' Extends a data-grid form host given to Init, branching on the host's m_Bill.m_TempID. For two
' template IDs, it rewrites the current row's FID before edit or double-click, and on Delete it
' stores SQL that recomputes running balances. For two other template IDs, it adds AutoCreate and
' AutoHeXiao buttons at form load and routes their clicks to a month-driven generation script or
' to per-row write-off loops. Init must run first, because the WithEvents field attaches the
' handlers only when it is assigned.
Imports Pelbenor.PingTai.SyroDor
Imports System.Data
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.CalsaVanPublicFormItem
Imports System.Windows.Forms
Public Class QueryTrans

    ''' <summary>
    ''' The argument is implicitly converted to BaseDGViewEvent, so an object of another type throws
    ''' InvalidCastException here.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        m_trans = obj
    End Sub

    Private WithEvents m_trans As BaseDGViewEvent
    ''' <summary>
    ''' Runs for every toolbar click and acts only on the item Name within the matching template ID.
    ''' The Delete case only stores SQL text on the bill, it executes nothing.
    ''' </summary>
    Private Sub m_trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvButtonClick
        If m_trans.m_Bill.m_TempID = 1067 Or m_trans.m_Bill.m_TempID = 10117 Then
            Dim strSql As String
            Select Case e.ClickedItem.Name

                Case "Edit"
                    ' For a row with type 10049, source type 1067 and "_2" inside FNo (a match at
                    ' position 0 is not counted), the FID cell is overwritten with FHSourID, so
                    ' later readers of FID get the source id.
                    If Val(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHShouZhiType_FHShouZhiTypeID")) = 10049 Then
                        If Val(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHSourTypeName_FHSourTypeID")) = 1067 Then
                            If m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FNo").IndexOf("_2") > 0 Then
                                m_trans.m_Bill.DG.SetGridCurrentRowCellText("FID", m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHSourID"))
                            End If
                        End If
                    End If
                Case "Delete"
                    ' This text keeps the #FID# token rather than a value, and records the station
                    ' group (FHZhanDianNoID) of that row before it is removed.
                    strSql = "declare @FID int"
                    strSql = strSql & vbCrLf & "declare @FYue decimal(18,2)"
                    strSql = strSql & vbCrLf & "declare @FAmount decimal(18,2)"
                    strSql = strSql & vbCrLf & "declare @FHZhanDianNoID int"
                    strSql = strSql & vbCrLf & "set @FID=#FID#"
                    strSql = strSql & vbCrLf & "select @FHZhanDianNoID=FHZhanDianNoID from BsShouKuanDan where fid=@FID"
                    m_trans.m_Bill.m_SaveSqlBefore = strSql

                    ' This relies on @FID, @FYue, @FAmount and @FHZhanDianNoID, which only the
                    ' before-script declares. If no earlier row exists in the group, nothing is
                    ' assigned: @FID stays the deleted id and @FYue starts at 0. Each later row in
                    ' fid order then gets fhyue1 set to the prior balance and fhyue set to that
                    ' balance plus fhshouru minus fhzhichu. For example, a prior balance of 100
                    ' and a row with 50 in and 20 out gives fhyue1 100 and fhyue 130.
                    strSql = "select top 1 @FID=fid,@FYue=FHYue from BsShouKuanDan where fid< @FID and FHZhanDianNoID=@FHZhanDianNoID order by fid desc"
                    strSql = strSql & vbCrLf & "if @FYue is null  set @FYue=0"
                    strSql = strSql & vbCrLf & "while exists(select * from BsShouKuanDan where fid>@FID and FHZhanDianNoID=@FHZhanDianNoID)"
                    strSql = strSql & vbCrLf & "begin"
                    strSql = strSql & vbCrLf & "select top 1 @FID=fid,@FAmount=fhshouru-fhzhichu from BsShouKuanDan where fid>@FID and FHZhanDianNoID=@FHZhanDianNoID order by fid"
                    strSql = strSql & vbCrLf & "update BsShouKuanDan set fhyue=@FYue+@FAmount,fhyue1=@FYue where fid=@FID"
                    strSql = strSql & vbCrLf & "set @FYue=@FYue+@FAmount"
                    strSql = strSql & vbCrLf & "End"
                    m_trans.m_Bill.m_SaveSqlAfter = strSql


            End Select

        End If
        If m_trans.m_Bill.m_TempID = 10225 Then
            If e.ClickedItem.Name = "AutoCreate" Then
                ' The number passed in is the bssql fid whose FSQL text is run, 10229 for this
                ' template and 10230 for 10226.
                AutoCreate_10225_10226(10229)
            End If
            If e.ClickedItem.Name = "AutoHeXiao" Then
                AutoCheckYingShouKuan()
            End If
        End If
        If m_trans.m_Bill.m_TempID = 10226 Then
            If e.ClickedItem.Name = "AutoCreate" Then
                AutoCreate_10225_10226(10230)
            End If
            If e.ClickedItem.Name = "AutoHeXiao" Then
                AutoCheckYingFuKuan()
            End If
        End If
    End Sub

    Private Sub m_trans_AEvDGDoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvDGDoubleClick
        Try

            If m_trans.m_Bill.m_TempID = 1067 Or m_trans.m_Bill.m_TempID = 10117 Then
                If Val(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHShouZhiType_FHShouZhiTypeID")) = 10049 Then
                    If Val(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHSourTypeName_FHSourTypeID")) = 1067 Then
                        If m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FNo").IndexOf("_2") > 0 Then
                            m_trans.m_Bill.DG.SetGridCurrentRowCellText("FID", m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHSourID"))
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' The button names AutoCreate and AutoHeXiao must match the names tested in the click handler.
    ''' </summary>
    Private Sub m_trans_AEvFormLoadEnd() Handles m_trans.AEvFormLoadEnd
        Try
            If m_trans.m_Bill.m_TempID = 10225 Then
                m_trans.m_Bill.AddButton("自动生成", "AutoCreate", "", "", True)
                m_trans.m_Bill.AddButton("自动核销应收款", "AutoHeXiao", "", "", True)
            End If
            If m_trans.m_Bill.m_TempID = 10226 Then
                m_trans.m_Bill.AddButton("自动生成", "AutoCreate", "", "", True)
                m_trans.m_Bill.AddButton("自动核销预支款", "AutoHeXiao", "", "", True)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only if the modal month dialog reports m_OK. Every #FHDate# in the stored SQL becomes
    ''' the picked date as yyyy-MM-dd before the text is executed. An empty or blank FSQL shows a
    ''' message and runs nothing.
    ''' </summary>
    Private Sub AutoCreate_10225_10226(ByVal FTempId As Integer)
        Try
            Dim frmMonthSelect As New frmMonthSelect()
            frmMonthSelect.ShowDialog()
            If frmMonthSelect.m_OK = True Then
                Dim strSql As String = "select * from bssql where fid=" & FTempId
                strSql = ExecReturnName(strSql, "FSQL")
                If strSql.Trim <> "" Then
                    strSql = strSql.Replace("#FHDate#", Format(frmMonthSelect.DateTimePicker1.Value, "yyyy-MM-dd"))
                    ExecNoReturn(strSql)
                    ShowMsgBox("生成成功", MsgBoxStyle.OkOnly)
                Else
                    ShowMsgBox("未设置相应的生成条件", MsgBoxStyle.OkOnly)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' For each selected row, open SSYuFuKuan credits (FHWYK &gt; 0) for the row's customer are
    ''' applied oldest first by FHFKRQ against that receivable's outstanding FHWSK.
    ''' </summary>
    Private Sub AutoCheckYingShouKuan()
        Try
            Dim strSql As String
            Dim strSql1 As String
            Dim dt As DataTable
            Dim FID As Integer
            Dim FHRefID As Integer
            For i2 = 0 To m_trans.m_Bill.DG.SelectedRows.Count - 1
                FID = Val(m_trans.m_Bill.DG.SelectedRows(i2).Cells("FID").Value)
                FHRefID = Val(m_trans.m_Bill.DG.SelectedRows(i2).Cells("FHKHBH_FHKHBHID").Value)
                strSql = "select  * from SSYuFuKuan where FHWYK>0 and FHKHBHID=" & FHRefID & " order by FHFKRQ"
                dt = GetDataTable(strSql, "DefaultTable")
                For i = 0 To dt.Rows.Count - 1
                    ' Both balances are re-read inside the script, not taken from dt, so each step
                    ' uses current values. For example, with 300 outstanding and credits of 200
                    ' then 150: the first step leaves 100 outstanding and zeroes the first credit,
                    ' and the second clears the receivable and leaves 50 on the second credit.
                    strSql1 = "DECLARE @FHWYK decimal(18,10)"
                    strSql1 = strSql1 & vbCrLf & "  DECLARE @FHWSK decimal(18,10)"
                    strSql1 = strSql1 & vbCrLf & "select  @FHWYK=FHWYK from SSYuFuKuan where FID=" & dt.Rows(i).Item("FID")
                    strSql1 = strSql1 & vbCrLf & "select  @FHWSK=FHWSK from SSYingShouKuan where FID=" & FID
                    strSql1 = strSql1 & vbCrLf & "IF @FHWYK>=@FHWSK"
                    strSql1 = strSql1 & vbCrLf & "BEGIN"
                    strSql1 = strSql1 & vbCrLf & "UPDATE SSYingShouKuan  set FHWSK=0 ,FHYSKuan=FHYSK where FID=" & FID
                    strSql1 = strSql1 & vbCrLf & "UPDATE SSYuFuKuan  set FHWYK=FHWYK-@FHWSK,FHYYK=FHYYK+@FHWSK where FID=" & dt.Rows(i).Item("FID")
                    strSql1 = strSql1 & vbCrLf & "End"
                    strSql1 = strSql1 & vbCrLf & "Else"
                    strSql1 = strSql1 & vbCrLf & "BEGIN"
                    strSql1 = strSql1 & vbCrLf & "UPDATE SSYingShouKuan  set FHWSK=FHWSK-@FHWYK ,FHYSKuan=FHYSKuan+@FHWYK where FID=" & FID
                    strSql1 = strSql1 & vbCrLf & "UPDATE SSYuFuKuan  set FHWYK=0,FHYYK=FHYFK where FID=" & dt.Rows(i).Item("FID")
                    strSql1 = strSql1 & vbCrLf & "  End"
                    ' Before each credit, the receivable is checked for a remaining FHWSK. Once it
                    ' is fully covered, the inner loop stops and the next selected row begins.
                    If ExecReturnRowCount("select * from SSYingShouKuan where FHWSK>0 and FID= " & FID) > 0 Then
                        ExecNoReturn(strSql1)
                    Else
                        Exit For
                    End If
                Next
            Next
            ShowMsgBox("核销完成", MsgBoxStyle.OkOnly)
            ' Reflash runs after all selected rows, and only when no exception occurred.
            m_trans.m_Bill.Reflash()
        Catch ex As Exception


            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as AutoCheckYingShouKuan, but for SSYingFuKuan against SSYuZhiKuan credits of the
    ''' row's supplier (FHGYSBHID), applied oldest first by FHZFRQ.
    ''' </summary>
    Private Sub AutoCheckYingFuKuan()
        Try
            Dim strSql As String
            Dim strSql1 As String
            Dim dt As DataTable
            Dim FID As Integer
            Dim FHRefID As Integer
            For i2 = 0 To m_trans.m_Bill.DG.SelectedRows.Count - 1
                FID = Val(m_trans.m_Bill.DG.SelectedRows(i2).Cells("FID").Value)
                FHRefID = Val(m_trans.m_Bill.DG.SelectedRows(i2).Cells("FHGYSBH_FHGYSBHID").Value)
                strSql = "select  * from SSYuZhiKuan where FHWYK>0 and FHGYSBHID=" & FHRefID & " order by FHZFRQ"
                dt = GetDataTable(strSql, "DefaultTable")
                For i = 0 To dt.Rows.Count - 1
                    strSql1 = "DECLARE @FHWYK decimal(18,10)"
                    strSql1 = strSql1 & vbCrLf & "  DECLARE @FHWSK decimal(18,10)"
                    strSql1 = strSql1 & vbCrLf & "select  @FHWYK=FHWYK from SSYuZhiKuan where FID=" & dt.Rows(i).Item("FID")
                    ' On SSYingFuKuan the outstanding amount is the FHWYK column, and it is read
                    ' into @FHWSK so the branch logic matches the receivable version.
                    strSql1 = strSql1 & vbCrLf & "select  @FHWSK=FHWYK from SSYingFuKuan where FID=" & FID
                    strSql1 = strSql1 & vbCrLf & "IF @FHWYK>=@FHWSK"
                    strSql1 = strSql1 & vbCrLf & "BEGIN"
                    strSql1 = strSql1 & vbCrLf & "UPDATE SSYingFuKuan  set FHWYK=0 ,FHYYK=FHYZK where FID=" & FID
                    strSql1 = strSql1 & vbCrLf & "UPDATE SSYuZhiKuan  set FHWYK=FHWYK-@FHWSK,FHYYK=FHYYK+@FHWSK where FID=" & dt.Rows(i).Item("FID")
                    strSql1 = strSql1 & vbCrLf & "End"
                    strSql1 = strSql1 & vbCrLf & "Else"
                    strSql1 = strSql1 & vbCrLf & "BEGIN"
                    strSql1 = strSql1 & vbCrLf & "UPDATE SSYingFuKuan  set FHWYK=FHWYK-@FHWYK ,FHYYK=FHYYK+@FHWYK where FID=" & FID
                    strSql1 = strSql1 & vbCrLf & "UPDATE SSYuZhiKuan  set FHWYK=0,FHYYK=FHYZK where FID=" & dt.Rows(i).Item("FID")
                    strSql1 = strSql1 & vbCrLf & "  End"
                    If ExecReturnRowCount("select * from SSYingFuKuan where FHWYK>0 and FID= " & FID) > 0 Then
                        ExecNoReturn(strSql1)
                    Else
                        Exit For
                    End If
                Next
            Next
            ShowMsgBox("核销完成", MsgBoxStyle.OkOnly)
            m_trans.m_Bill.Reflash()
        Catch ex As Exception


            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
