' Runs an MRP pass for selected sales orders and logs each stage to MrpMsg. Sales order lines
' become demand sources, and each source with an active BOM is expanded into gross requirements.
' Those requirements then become purchase orders (FPTypeID 0) and work tasks (FPTypeID above 0).
' The shared Hashtable carries the run number, run date and order IDs. The work tables
' MrpXuQiuLaiYuan and MrpMaoXuQiu pass data from one stage to the next.
Imports Pelbenor.PingTai
Public Class MrpRun
    ''' <summary>
    ''' SaveMrpMsg catches its own errors, so this returns True unless an exception reaches the
    ''' catch, where the Function falls through to the default False.
    ''' </summary>
    Public Function InitMrpRun(ByVal Ht As Hashtable) As Boolean
        Try
            SaveMrpMsg(Ht("FNo"), Ht("FDate"), "开始MRP计算")
            Return True
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
    '计算需求来源
    Public Function JiSuanXuQiuLiaYuan(ByVal Ht As Hashtable) As Hashtable
        ' Rebuilds the demand sources for the orders in FSaOrderID: one row per order line, with
        ' source type 1017 and BOM 0. The update then sets FHBomID from bsbom rows with
        ' FHZhuangTaiID 7 for the same item. On an exception the Function returns Nothing, which
        ' MrpRunForSaOrder treats as failure.
        Try
            SaveMrpMsg(Ht("FNo"), Ht("FDate"), "计算需求来源:" & Ht("FSaOrderNo"))
            Dim Sql As String
            Sql = "delete from MrpXuQiuLaiYuan" & vbCrLf & _
                  "insert into MrpXuQiuLaiYuan(FHItemID,FHQty,FHNeedDate,FHTempID,FHBillID,FHEntryID,FHBomID,FHBillNo)" & vbCrLf & _
                  "select b.FEitemNoID,b.FEqty,b.FEjiaohuotime,1017,a.fid,b.FEIndex,0,a.fno" & _
                  " from SaOrder a,SaOrderEntry b where a.fid=b.feid and a.fid in " & IdList(Ht("FSaOrderID")) & vbCrLf
            Sql = Sql & "update a set a.FHBomID=b.fid" & _
                        " from MrpXuQiuLaiYuan a ,bsbom b" & _
                        " where a.FHItemID =b.fhitemnoid and fhzhuangtaiid=7"
            BaseFunction.ExecNoReturn(Sql)
            SaveMrpMsg(Ht("FNo"), Ht("FDate"), "计算需求来源完成")
            Return Ht
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
    Private Function IdList(ByVal Value As Object) As String
        ' Accepts the list with or without outer brackets, e.g. "( 3, 15 )" becomes "(3,15)". A
        ' part that is not a Long throws FormatException, which the calling method catches.
        Dim Text As String = ("" & Value).Trim()
        If Text.StartsWith("(") AndAlso Text.EndsWith(")") Then
            Text = Text.Substring(1, Text.Length - 2)
        End If
        Dim Ids As New List(Of String)
        For Each Part As String In Text.Split(","c)
            Ids.Add(Long.Parse(Part.Trim()).ToString())
        Next
        Return "(" & String.Join(",", Ids) & ")"
    End Function
    Private Function SqlText(ByVal Value As Object) As String
        ' Doubles single quotes so the value fits in a quoted SQL literal, e.g. O'Brien becomes
        ' O''Brien.
        Return ("" & Value).Replace("'", "''")
    End Function
    '保存MRP日志
    Public Function SaveMrpMsg(ByVal FNo As String, ByVal FDate As String, ByVal MrpMsg As String) As Boolean
        Dim Sql As String
        Try
            ' Only the message has its quotes doubled; the run number and date go in as given.
            Sql = "Insert Into MrpMsg(FNo,FBiller,FHDate,FHDateTime,FHMsg)"
            Sql = Sql & vbCrLf & _
            "values('" & FNo & "','" & BaseFunction.GetUserName & "','" & _
                    FDate & "','" & Now.ToString & "','" & Replace(MrpMsg, "'", "''") & "')"
            BaseFunction.ExecNoReturn(Sql)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
    '计算毛需求
    Public Function JiSuanMaoXuQiu(ByVal Ht As Hashtable) As Hashtable
        Try
            SaveMrpMsg(Ht("FNo"), Ht("FDate"), "开始计算毛需求")
            Dim Dt As DataTable
            Dim i As Integer
            Dim Sql As String
            ' One batch clears MrpMaoXuQiu and returns the sources, so Tables(0) is the select's
            ' result.
            Sql = "   delete from MrpMaoXuQiu  select * from MrpXuQiuLaiYuan"
            Dt = BaseFunction.GetDataSet(Sql, "DefaultTable").Tables(0)
            For i = 0 To Dt.Rows.Count - 1
                ' Sources left at BOM 0 produce no gross requirement.
                If Dt.Rows(i)("FHBomID") > 0 Then
                    ' The procedure's rows must supply FEItemNoID, FEQty, FHTiQianQi, FPType and
                    ' FHBomID, which InsertInToMrpMaoXuQiu reads.
                    Sql = "MutiBomExpand 50," & Dt.Rows(i)("FHBomID") & ",0"
                    ' InsertInToMrpMaoXuQiu reads the source's fields from Ht, so they are copied
                    ' there first. After the loop, Ht keeps the last expanded source's values.
                    Ht("FHTempID") = Dt.Rows(i)("FHTempID")
                    Ht("FHBillID") = Dt.Rows(i)("FHBillID")
                    Ht("FHBillNo") = Dt.Rows(i)("FHBillNo")
                    Ht("FHEntryID") = Dt.Rows(i)("FHEntryID")
                    Ht("FHNeedDate") = Dt.Rows(i)("FHNeedDate")
                    Ht("FHQty") = Dt.Rows(i)("FHQty")
                    Ht("FHBomID") = Dt.Rows(i)("FHBomID")
                    ' The first failing source ends the run, but rows already inserted for earlier
                    ' sources stay in the table.
                    If Not InsertInToMrpMaoXuQiu(BaseFunction.GetDataSet(Sql, "DefaultTable").Tables(0), Ht) Then
                        SaveMrpMsg(Ht("FNo"), Ht("FDate"), "计算毛需求保存出错")
                        Ht("Result") = "False"
                        Return Ht
                    End If
                End If
            Next
            SaveMrpMsg(Ht("FNo"), Ht("FDate"), "计算毛需求完成")
            Ht("Result") = "True"
            Return Ht
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
    '把计算后的毛需求插入到MrpMaoXuQiu表里面
    Private Function InsertInToMrpMaoXuQiu(ByVal Dt As DataTable, ByVal Ht As Hashtable) As Boolean
        ' Quantity is FEQty times the source quantity, so 2 per unit for 10 units gives 20. The
        ' need date is moved back FHTiQianQi days. An empty table sends nothing and still returns
        ' True.
        Try
            Dim i As Integer
            Dim Sql As String
            Sql = ""
            For i = 0 To Dt.Rows.Count - 1
                Sql = Sql & vbCrLf & "Insert Into MrpMaoXuQiu(FHItemID,FHQty,FHNeedDate,FHTempID,FHBillID,FHEntryID,FHBillNo,FPTypeID,FHBomID) Values(" & Dt.Rows(i)("FEItemNoID") & "," & Dt.Rows(i)("FEQty") * Ht("FHQty") & ",'" & CDate(Ht("FHNeedDate")).AddDays(-CInt(Dt.Rows(i)("FHTiQianQi"))) & "'," & Ht("FHTempID") & "," & Ht("FHBillID") & "," & Ht("FHEntryID") & ",'" & SqlText(Ht("FHBillNo")) & "'," & Dt.Rows(i)("FPType") & "," & Dt.Rows(i)("FHBomID") & ")"

            Next
            If Sql <> "" Then
                ' Sets FHSuppID on every MrpMaoXuQiu row, not just the new ones; CreatePuOrder
                ' only uses rows whose FHSuppID is above 0.
                Sql = Sql & vbCrLf & "update a set  a.FHSuppID=b.FHSuppNoid " & _
                          " from MrpMaoXuQiu a,bsitem b where a.FHItemID=b.fid"
                BaseFunction.ExecNoReturn(Sql)
            End If
            Return True
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
    '-------------生成采购订单-------------------------------------------------
    Public Function CreatePuOrder(ByVal Ht As Hashtable) As Boolean
        ' Makes one purchase order for each distinct source type, source bill and supplier.
        Dim Dt, XuQiudt As DataTable
        Dim FID As Integer
        Dim CreateID As String
        Dim i, j As Integer
        Dim XuQiuSql, EntrySql, SaveSql As String
        Dim CreateSql As String = "insert into PuOrder(FNo,FHcaigoutt,FID,FBiller,FHBsSuppnoID)"
        EntrySql = "insert into PuOrderEntry(FEqty,FEprice,FEamount,FEJHDate,FESourIndex,FESourNo,FEID,FEIndex,FEitemNoID,FESourTypeID,FESourID) "
        SaveSql = ""
        XuQiuSql = "select distinct FHTempID,fhbillid,fhsuppid from MrpMaoXuQiu where fhsuppid>0 and FPTypeID=0"
        Dt = BaseFunction.GetDataSet(XuQiuSql, "DefaultTable").Tables(0)
        For i = 0 To Dt.Rows.Count - 1
            ' Deletes one earlier order from the same source and supplier, header and entries, so
            ' a rerun replaces it rather than adding another.
            XuQiuSql = "declare @FID int select top 1 @FID=fid from PuOrder a ,PuOrderEntry b where a.fid=b.feid and a.FHBsSuppnoID=" & Dt.Rows(i)("fhsuppid") & " and b.FESourID=" & Dt.Rows(i)("fhbillid") & " and FESourTypeID=" & Dt.Rows(i)("FHTempID")
            XuQiuSql = XuQiuSql & vbCrLf & "delete from PuOrder where fid=@FID delete from PuOrderEntry where feid=@FID"
            BaseFunction.ExecNoReturn(XuQiuSql)
            XuQiuSql = "" '根据行的行的需求料源获得需求
            ' Keeps rows whose item's bsitem supplier is this group's supplier, taking the unit
            ' price from FHDanJia.
            XuQiuSql = "select a.*,b.FHDanJia from MrpMaoXuQiu a,bsitem b where a.fhitemid=b.fid and a.fhbillid=" & Dt.Rows(i)("fhbillid") & " and b.fhsuppnoid=" & Dt.Rows(i)("fhsuppid") & " and a.FPTypeID=0 and a.FHTempID=" & Dt.Rows(i)("FHTempID")
            XuQiudt = BaseFunction.GetDataSet(XuQiuSql, "DefaultTable").Tables(0)
            FID = BaseFunction.GetMaxID("PuOrder", 1) '获得主表的FID
            For j = 0 To XuQiudt.Rows.Count - 1
                ' Entries are numbered from 0, and amount is quantity times price, e.g. 20 at 1.5
                ' gives 30.
                SaveSql = SaveSql & vbCrLf & _
                          EntrySql & vbCrLf & _
                          "values(" & XuQiudt.Rows(j)("FHQty") & "," & XuQiudt.Rows(j)("FHDanJia") & "," & XuQiudt.Rows(j)("FHQty") * XuQiudt.Rows(j)("FHDanJia") & ",'" & XuQiudt.Rows(j)("FHNeedDate") & "'," & XuQiudt.Rows(j)("FHEntryID") & _
                          ",'" & SqlText(XuQiudt.Rows(j)("FHBillNo")) & "'," & FID & "," & j & "," & XuQiudt.Rows(j)("FHItemID") & "," & XuQiudt.Rows(j)("FHTempID") & _
                          "," & XuQiudt.Rows(j)("FHBillID") & ")"
            Next
            CreateID = BaseFunction.GetID("PuOrder")
            ' The header insert is placed ahead of its entries in one batch, and all of them share
            ' the FID from GetMaxID.
            SaveSql = CreateSql & " values('" & BaseFunction.GetID("PuOrder") & "','" & Format(Now, "yyyy-MM-dd") & "'," & CStr(FID) & ",'" & BaseFunction.GetUserName & "'," & Dt.Rows(i)("fhsuppid") & ")" & vbCrLf & SaveSql
            BaseFunction.ExecNoReturn(SaveSql)
            SaveSql = ""
            SaveMrpMsg(Ht("FNo"), Ht("FDate"), "生成采购订单成功，单号:" & CreateID)
        Next
    End Function

    Public Function CreateWorkOrder(ByVal Ht As Hashtable) As Boolean
        ' Makes a work task for each produced row whose item has an active BOM, taking the
        ' department from that BOM and the lead time from bsitem.
        Dim Dt As DataTable
        Dim i, FID As Integer
        Dim CreateID, CreateSql, SaveSql As String
        CreateSql = "insert into WorkRenWu(FNo,FBiller,FHSaOrderNo,FHSaOrderID,FHSaEntryID,FHJHQty,FHEDate,FHBDate,FHDate,FID,FParentID,FHItemNoID,FHDeptNoID)"
        SaveSql = "select a.*,b.fhdeptid,c.FHTiQianQi  from MrpMaoXuQiu a,bsbom b,bsitem c where a.fhitemid=b.fhitemnoid and b.fhzhuangtaiid=7 and FPTypeID>0 and a.fhitemid=c.fid"
        Dt = BaseFunction.GetDataSet(SaveSql, "DefaultTable").Tables(0)
        For i = 0 To Dt.Rows.Count - 1
            ' Earlier tasks for the same sales order line and item are removed before the new one is
            ' written.
            SaveSql = "delete from WorkRenWu where FHSaOrderID=" & Dt.Rows(i)("fhbillid") & " and FHSaEntryID=" & Dt.Rows(i)("FHEntryID") & " and FHItemNoID=" & Dt.Rows(i)("FHItemID")
            BaseFunction.ExecNoReturn(SaveSql)
            SaveSql = "" '根据行的行的需求料源获得需求  
            FID = BaseFunction.GetMaxID("WorkRenWu", 1)
            CreateID = BaseFunction.GetID("WorkRenWu")
            SaveSql = CreateSql & vbCrLf & _
                            "values('" & CreateID & "','" & BaseFunction.GetUserName & "','" & SqlText(Dt.Rows(i)("FHBillNo")) & "'," & Dt.Rows(i)("FHBillID") & "," & Dt.Rows(i)("FHEntryID") & "," & Dt.Rows(i)("FHQty") & ",'" & Dt.Rows(i)("FHNeedDate") & "','" & CDate(Dt.Rows(i)("FHNeedDate")).AddDays(-CInt(Dt.Rows(i)("FHTiQianQi"))) & "','" & Format(Now, "yyyy-MM-dd") & "'," & FID.ToString & ",0," & _
                            Dt.Rows(i)("FHItemID") & "," & Dt.Rows(i)("fhdeptid") & ")"
            BaseFunction.ExecNoReturn(SaveSql)
            SaveSql = ""
            SaveMrpMsg(Ht("FNo"), Ht("FDate"), "生成生产任务单成功，单号:" & CreateID)
        Next
    End Function

    Public Sub MrpRunForSaOrder(ByVal Ht As Hashtable)
        ' This run number and date are reused for every log entry of the run.
        Ht("FNo") = BaseFunction.GetID("MrpMsg")
        Ht("FDate") = Format(Now, "yyyy-MM-dd")
        If Not InitMrpRun(Ht) Then
            Return
        End If
        ' The order matters. Sources feed gross requirements, and both purchase orders and work
        ' orders read the gross requirements. The run stops if either of the first two steps
        ' fails; the later steps' results are not checked, because each step shows its own error.
        If JiSuanXuQiuLiaYuan(Ht) Is Nothing Then
            Return
        End If
        Dim MaoHt As Hashtable = JiSuanMaoXuQiu(Ht)
        If MaoHt Is Nothing OrElse "" & MaoHt("Result") <> "True" Then
            Return
        End If
        CreatePuOrder(Ht)
        CreateWorkOrder(Ht)
        BaseFunction.ShowMsgBox("计算完成", MsgBoxStyle.OkOnly)
    End Sub
End Class
