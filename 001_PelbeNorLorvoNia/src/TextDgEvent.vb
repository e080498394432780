' Reacts to the events of a BaseTextDGEvent source for a set of bill templates, and picks its
' behaviour from the bill's m_TempID. Grid edits flow into row quantities and amounts, then into
' the bill's sum row and header totals. Item, color and store changes refresh per-row prices,
' allowed size columns and stock summaries. Save, check and uncheck either hand SQL strings to the
' bill through m_SaveSqlBefore and m_SaveSqlAfter, or run SQL directly against fzstoreqty and the
' entry tables. Init must be called with the event source before any of this runs, because every
' handler is bound through the single WithEvents field and all bill state is read through it.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.BaseFunction
Imports PelbeNor.ZentaFen
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.ElsaNix
Imports System.Windows.Forms
Imports Pelbenor.PingTai.PubFunction


''' <summary>
''' Keeps no bill data of its own. Every handler reads and writes through m_trans.m_Bill, so the
''' grid (Dg), its sum row (DataGridViewSumRow), the header controls and the transaction dataset are
''' shared state. Handlers below change that state in place, and later handlers read it back.
''' </summary>
Public Class TextDgEvent
    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses attach to whatever object sits in this field.
    ''' Until Init assigns it, no handler here is called. Assigning a different object moves all
    ''' handlers to that object.
    ''' </summary>
    Private WithEvents m_trans As BaseTextDGEvent
    Private m_DTSizeGroup As DataTable

    ''' <summary>
    ''' Stores the event source. The parameter is typed Object, so the assignment converts it at run
    ''' time and throws if the object is not a BaseTextDGEvent.
    ''' </summary>
    Public Sub Init(ByVal o As Object)
        m_trans = o
    End Sub


    ''' <summary>
    ''' Toolbar handler. The clicked item's Name picks the action and m_TempID picks the template.
    ''' bCancel is passed by reference, so the value set here goes back to the raiser; that is how
    ''' delete, check, uncheck and save are taken over or blocked for the templates listed below.
    ''' </summary>
    Private Sub m_trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvButtonClick
        ' Any exception, including a failed SQL batch, ends in a message box showing the full
        ' exception text. Nothing is rethrown, and bCancel keeps whatever value it had reached.
        Try

            '删除;
            If m_trans.m_Bill.m_TempID = 10073 Or m_trans.m_Bill.m_TempID = 10077 Or m_trans.m_Bill.m_TempID = 10218 _
                 Or m_trans.m_Bill.m_TempID = 10100 Then
                ' The name is lowercased before the comparison, so "Delete" and "DELETE" both
                ' match. The Check test for template 10222 further down compares the name exactly.
                If e.ClickedItem.Name.ToLower = "delete" Then
                    ' Set before any work, so the raiser receives True even when a later step
                    ' throws.
                    bCancel = True
                    Dim AllQty As Double = 0
                    m_trans.m_Bill.Dg.DeleteRow(-1)
                    '重新计算合计行
                    m_trans.m_Bill.CalculateSumRowS()
                    ' CalculateSumRowS runs first so that the sum row already reflects the removed
                    ' row. m_HeadCol is indexed from 1 to Count. Each column whose MapName
                    ' contains FESize_ is a size column, and adding their sum-row cells gives the
                    ' bill's total quantity. For example, sum-row cells FESize_S = 3 and FESize_M
                    ' = 5 give AllQty = 8.
                    For j As Int32 = 1 To m_trans.m_Bill.DataGridViewSumRow.m_HeadCol.Count
                        If m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                            AllQty += m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName"))
                        End If
                    Next

                    ' FHHeJi receives the total, with 0 as RoundDec's decimals argument.
                    m_trans.m_Bill.SetHeadCtlText("FHHeJi", BaseFunction.RoundDec(AllQty, 0))
                   
                    ' Except on the transfer bill, which sums its FEXSJE column, the amount is the
                    ' quantity times the header price, to 2 decimals. For
                    ' example, 10 × 12.5 = 125.00. A price that Val cannot read counts as 0.
                    If m_trans.m_Bill.m_TempID = 10100 Then
                        m_trans.m_Bill.SetHeadCtlText("FHAmount", m_trans.m_Bill.Dg.SumOneColumnData("FEXSJE").ToString)
                    Else
                        m_trans.m_Bill.SetHeadCtlText("FHAmount", BaseFunction.RoundDec(AllQty * Val(m_trans.m_Bill.GetHeadText("FHItemNo_FHPrice")), 2))
                    End If

                End If
            End If
            ' Same delete flow as above, but the header amount is copied from the sum row's
            ' FEAmount cell, which totals the per-row amounts, instead of being derived from a
            ' header price.
            If m_trans.m_Bill.m_TempID = 10083  Then
                If e.ClickedItem.Name.ToLower = "delete" Then

                    bCancel = True
                    Dim AllQty As Double = 0
                    m_trans.m_Bill.Dg.DeleteRow(-1)
                    '重新计算合计行
                    m_trans.m_Bill.CalculateSumRowS()
                    For j As Int32 = 1 To m_trans.m_Bill.DataGridViewSumRow.m_HeadCol.Count
                        If m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                            AllQty += m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName"))
                        End If
                    Next
                    m_trans.m_Bill.SetHeadCtlText("FHHeJi", BaseFunction.RoundDec(AllQty, 0))

                    m_trans.m_Bill.SetHeadCtlText("FHAmount", m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEAmount"))
                End If
            End If
            ' Repeats the template 10083 delete flow unchanged. The template 10222 branch below
            ' repeats it once more and adds Check and save handling.
            If m_trans.m_Bill.m_TempID = 10090 Then
                If e.ClickedItem.Name.ToLower = "delete" Then

                    bCancel = True
                    Dim AllQty As Double = 0
                    m_trans.m_Bill.Dg.DeleteRow(-1)
                    '重新计算合计行
                    m_trans.m_Bill.CalculateSumRowS()
                    For j As Int32 = 1 To m_trans.m_Bill.DataGridViewSumRow.m_HeadCol.Count
                        If m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                            AllQty += m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName"))
                        End If
                    Next

                    m_trans.m_Bill.SetHeadCtlText("FHHeJi", BaseFunction.RoundDec(AllQty, 0))

                    m_trans.m_Bill.SetHeadCtlText("FHAmount", m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEAmount"))
                End If
            End If
            ' Template 10222 adds two actions to delete. Check runs the stock update only after
            ' CheckStroeQtyUpdate_10222 clears it, and save is blocked by the same test.
            If m_trans.m_Bill.m_TempID = 10222 Then
                If e.ClickedItem.Name.ToLower = "delete" Then

                    bCancel = True
                    Dim AllQty As Double = 0
                    m_trans.m_Bill.Dg.DeleteRow(-1)
                    '重新计算合计行
                    m_trans.m_Bill.CalculateSumRowS()
                    For j As Int32 = 1 To m_trans.m_Bill.DataGridViewSumRow.m_HeadCol.Count
                        If m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                            AllQty += m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName"))
                        End If
                    Next

                    m_trans.m_Bill.SetHeadCtlText("FHHeJi", BaseFunction.RoundDec(AllQty, 0))

                    m_trans.m_Bill.SetHeadCtlText("FHAmount", m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEAmount"))
                End If
                ' CheckStroeQtyUpdate_10222 returns True when the action must be blocked, so
                ' UpdateStroeQty_10222 runs only on a False result. bCancel stays True either way,
                ' so the raiser's own check does not run.
                If e.ClickedItem.Name = "Check" Then
                    bCancel = True
                    If CheckStroeQtyUpdate_10222() = False Then
                        UpdateStroeQty_10222()
                    End If
                End If
                ' bCancel takes the test's result directly. True (unchecked bills found, or the
                ' test failed) cancels the save; False lets it proceed.
                If e.ClickedItem.Name.ToLower = "save" Then
                    bCancel = CheckStroeQtyUpdate_10222()
                End If
            End If

            '审核
            If m_trans.m_Bill.m_TempID = 10100 Then
                ' Check and uncheck are handled here only when the first row of the transaction
                ' dataset has FUpdateStoreQty = 1. Otherwise bCancel is left as received and the
                ' stock moves on save instead (see m_trans_AEvSaveBefor). An empty table throws at
                ' Rows(0) and ends in the catch block.
                If m_trans.m_Bill.m_BsTransactionDs.Tables(0).Rows(0).Item("FUpdateStoreQty") = 1 Then
                    If e.ClickedItem.Name.ToLower = "check" Then
                        bCancel = True
                        ' CheckFunction.CheckBill receives the bill's datasets in HtCheck and
                        ' leaves its results in the same table. This handler reads back UpDateSQL,
                        ' FLevel and FieldName.
                        Dim HtCheck As New Hashtable
                        Dim Chk As New CheckFunction
                        HtCheck("FieldName") = ""
                        HtCheck("BsTransaction") = m_trans.m_Bill.m_BsTransactionDs
                        HtCheck("BsTemplate") = m_trans.m_Bill.m_BsTemplateDs
                        Chk.CheckBill(m_trans.m_Bill.m_TempID, m_trans.m_Bill.m_FID, HtCheck)
                        ' A missing key reads as Nothing, and VB compares Nothing as an empty
                        ' string. So no SQL runs and the bill is not touched when CheckBill
                        ' supplies no update statement.
                        If HtCheck("UpDateSQL") <> "" Then

                            Dim SQLCmd As String
                            ' FLevel 0 moves stock out of the store in FHStNoIDChu and may lock
                            ' the bill. Any other level moves stock into the store in FHStNoID and
                            ' only records the checker. Each level first calls CheckStoreForCheck
                            ' for the store it affects, and a False result leaves without running
                            ' any SQL.
                            If HtCheck("FLevel") = 0 Then
                                '检查库存是否足够
                                If CheckStoreForCheck(m_trans.m_Bill.GetHeadText("FHStNoChu_FHStNoIDChu")) = False Then
                                    Exit Sub
                                End If

                                ' Makes sure each (store, item, size, color) key used by the
                                ' bill's entries has a fzstoreqty row. The distinct keys are
                                ' copied to a temp table, keys that already have a row are deleted
                                ' from it, and the rest are inserted with zero quantity and
                                ' amount. Without this, the UPDATE ... FROM join below would skip
                                ' keys that had no row, and their movement would be lost.
                                SQLCmd = "select distinct FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                                SQLCmd &= "delete b from  #TempItem b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                                SQLCmd &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                                SQLCmd &= "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem" & vbCrLf
                                SQLCmd &= "drop table #TempItem" & vbCrLf

                                ' Repeats the row creation for the FHStNoIDChu store, aliasing it
                                ' to FHStNoID so that the same delete and insert statements apply.
                                ' A new temp table name keeps these rows apart from #TempItem.
                                SQLCmd &= "select distinct FHStNoIDChu FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem1 from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                                SQLCmd &= "delete b from  #TempItem1 b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                                SQLCmd &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                                SQLCmd &= "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem1" & vbCrLf
                                SQLCmd &= "drop table #TempItem1" & vbCrLf

                                ' Entries are grouped per key, so several entry lines for one key
                                ' move stock once. For example, two lines of 3 and 2 units at
                                ' FEStPrice 10 give FEQty 5 and FAmout 50, which takes a row from
                                ' FQty 20 and FAmount 200 to 15 and 150.
                                SQLCmd &= "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                                SQLCmd &= "(select FHStNoIDChu,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                                SQLCmd &= "group by FHStNoIDChu,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoIDChu and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                                ' CheckBill's statement is placed first and the stock statements
                                ' after it, and all of them are sent in one ExecNoReturn call.
                                ExecNoReturn(HtCheck("UpDateSQL") & vbCrLf & SQLCmd)
                                ShowMsgBox("审核成功", MsgBoxStyle.OkOnly)

                                ' Locking and the status fields are applied only when the bill is
                                ' not locked yet. The status controls get the number and name that
                                ' the lookup functions below find for status id 51.
                                If m_trans.m_Bill.m_LockBill = False Then
                                    m_trans.m_Bill.lockbill(True)
                                    m_trans.m_Bill.GB.SetHeadCtlText(HtCheck("FieldName"), GetUserName)
                                    m_trans.m_Bill.GB.SetHeadCtlText("FHStatus", Get_Check_Close_ZuoFei_FNo(51))
                                    m_trans.m_Bill.GB.SetHeadCtlText("FHStatus_FName", Get_Check_Close_ZuoFei_FName(51))
                                    m_trans.m_Bill.GB.SetHeadCtlText("FHStatus_FHStatusID", "51")
                                End If
                            Else
                                '检查库存是否足够
                                If CheckStoreForCheck(m_trans.m_Bill.GetHeadText("FHStNo_FHStNoID")) = False Then
                                    Exit Sub
                                End If



                                ' Having checked the FHStNo store, this branch creates the same
                                ' missing rows for both stores and then adds the grouped
                                ' quantities and amounts to the store in FHStNoID. It neither
                                ' locks the bill nor sets a status.
                                SQLCmd = "select distinct FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                                SQLCmd &= "delete b from  #TempItem b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                                SQLCmd &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                                SQLCmd &= "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem" & vbCrLf
                                SQLCmd &= "drop table #TempItem" & vbCrLf

                                SQLCmd &= "select distinct FHStNoIDChu FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem1 from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                                SQLCmd &= "delete b from  #TempItem1 b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                                SQLCmd &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                                SQLCmd &= "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem1" & vbCrLf
                                SQLCmd &= "drop table #TempItem1" & vbCrLf

                                ' Opposite sign to the level 0 update. A 4-unit entry at FEStPrice
                                ' 10 lowers the FHStNoIDChu row by 4 and 40 at level 0, and raises
                                ' the FHStNoID row by 4 and 40 here.
                                SQLCmd &= vbCrLf & "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                                SQLCmd &= "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                                SQLCmd &= "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                                ExecNoReturn(HtCheck("UpDateSQL") & vbCrLf & SQLCmd)
                                ShowMsgBox("审核成功", MsgBoxStyle.OkOnly)

                                ' Only the checker field named by FieldName is written at this
                                ' level.
                                m_trans.m_Bill.GB.SetHeadCtlText(HtCheck("FieldName"), GetUserName)
                            End If
                        End If
                    End If
                    '反审核
                    If e.ClickedItem.Name.ToLower = "uncheck" Then
                        bCancel = True
                        Dim HtCheck As New Hashtable
                        Dim Chk As New CheckFunction
                        HtCheck("FieldName") = ""
                        HtCheck("BsTransaction") = m_trans.m_Bill.m_BsTransactionDs
                        HtCheck("BsTemplate") = m_trans.m_Bill.m_BsTemplateDs
                        ' Uncheck is also handled only inside the FUpdateStoreQty = 1 block.
                        ' UnCheckBill fills the same keys that CheckBill does, and each level
                        ' below reverses the stock change made by its counterpart in the check
                        ' flow.
                        Chk.UnCheckBill(m_trans.m_Bill.m_TempID, m_trans.m_Bill.m_FID, HtCheck)

                        If HtCheck("UpDateSQL") <> "" Then

                            Dim SQLCmd As String
                            ' Reverses level 0 by adding the grouped amounts back to the
                            ' FHStNoIDChu rows. No rows are created first, so keys without a
                            ' fzstoreqty row are left out of the update.
                            If HtCheck("FLevel") = 0 Then
                                '检查库存是否够大
                                If CheckStoreForCheck(m_trans.m_Bill.GetHeadText("FHStNoChu_FHStNoIDChu")) = False Then
                                    Exit Sub
                                End If

                                SQLCmd = "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                                SQLCmd &= "(select FHStNoIDChu,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                                SQLCmd &= "group by FHStNoIDChu,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoIDChu and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                                ExecNoReturn(HtCheck("UpDateSQL") & vbCrLf & SQLCmd)
                                ShowMsgBox("反审核成功", MsgBoxStyle.OkOnly)

                                ' Only a locked bill is unlocked. The checker field, status number
                                ' and status name are cleared, and the status id is set to 50.
                                If m_trans.m_Bill.m_LockBill = True Then
                                    m_trans.m_Bill.lockbill(False)

                                    m_trans.m_Bill.GB.SetHeadCtlText(HtCheck("FieldName"), "")
                                    m_trans.m_Bill.GB.SetHeadCtlText("FHStatus", "")
                                    m_trans.m_Bill.GB.SetHeadCtlText("FHStatus_FName", "")
                                    m_trans.m_Bill.GB.SetHeadCtlText("FHStatus_FHStatusID", "50")
                                End If
                            Else
                                '检查库存是否够大
                                If CheckStoreForCheck(m_trans.m_Bill.GetHeadText("FHStNo_FHStNoID")) = False Then
                                    Exit Sub
                                End If

                                ' Reverses the other level by subtracting from the FHStNoID rows.
                                SQLCmd = "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                                SQLCmd &= "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                                SQLCmd &= "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                                ExecNoReturn(HtCheck("UpDateSQL") & vbCrLf & SQLCmd)
                                ShowMsgBox("反审核成功", MsgBoxStyle.OkOnly)

                                ' As in the matching check branch, only the checker field is
                                ' cleared at this level; lock and status are left alone.
                                m_trans.m_Bill.GB.SetHeadCtlText(HtCheck("FieldName"), "")
                            End If
                        End If

                    End If
                End If

            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Scans table 0 of g_Check_Close_ZuoFei_Ds linearly for the first row whose FID equals the
    ''' argument, and returns that row's FNo by assignment to the function name. No match, or any
    ''' error after its message box, yields "". The check flows call it with 51 to fill the FHStatus
    ''' control.
    ''' </summary>
    Public Function Get_Check_Close_ZuoFei_FNo(ByVal FID As Integer) As String
        Try
            Dim nRow As Integer
            For nRow = 0 To g_Check_Close_ZuoFei_Ds.Tables(0).Rows.Count - 1
                ' The row value is compared late-bound. A DBNull in FID throws and lands in the
                ' catch block, which returns "".
                If g_Check_Close_ZuoFei_Ds.Tables(0).Rows(nRow).Item("FID") = FID Then
                    Get_Check_Close_ZuoFei_FNo = g_Check_Close_ZuoFei_Ds.Tables(0).Rows(nRow).Item("FNo")
                    Exit Function
                End If
            Next
            Get_Check_Close_ZuoFei_FNo = ""
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Get_Check_Close_ZuoFei_FNo = ""
        End Try

    End Function
    ''' <summary>
    ''' Same search as Get_Check_Close_ZuoFei_FNo, but returns FName, with the same "" result for no
    ''' match or an error.
    ''' </summary>
    Public Function Get_Check_Close_ZuoFei_FName(ByVal FID As Integer) As String
        Try
            Dim nRow As Integer
            For nRow = 0 To g_Check_Close_ZuoFei_Ds.Tables(0).Rows.Count - 1
                If g_Check_Close_ZuoFei_Ds.Tables(0).Rows(nRow).Item("FID") = FID Then
                    Get_Check_Close_ZuoFei_FName = g_Check_Close_ZuoFei_Ds.Tables(0).Rows(nRow).Item("FName")
                    Exit Function
                End If
            Next
            Get_Check_Close_ZuoFei_FName = ""
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Get_Check_Close_ZuoFei_FName = ""
        End Try

    End Function
    ''' <summary>
    ''' Cell-edit handler. Its blocks run in order and are not exclusive, so one edit can trigger
    ''' several of them; for template 10083, a size-cell edit on the current row recomputes the row
    ''' and header totals and then rebuilds FEQtySize. Where a row amount was just written,
    ''' CalculateSumRowS is called before the header reads the sum row.
    ''' </summary>
    Private Sub m_trans_AEvDGCellValueChangedEnd(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvDGCellValueChangedEnd
        Try

            ' When the item id or color id cell changes, the store price of the current row is
            ' refreshed. The row comes from CurrentCell rather than e.RowIndex, which is why
            ' CurrentCell is tested for Nothing first.
            If m_trans.m_Bill.m_TempID = 10083 Then
                If m_trans.m_Bill.Dg.CurrentCell Is Nothing = False Then
                    If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEItemNo_FEItemNoID" Or m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEColorNo_FEColorNoID" Then
                        fillstoreprice10083(m_trans.m_Bill.Dg.CurrentCell.RowIndex)
                    End If
                End If
            End If
            ' Templates 10077 and 10100 reuse the same refresh. fillstoreprice10083 picks which
            ' header store control to read from the template.
            If m_trans.m_Bill.m_TempID = 10077 Then
                If m_trans.m_Bill.Dg.CurrentCell Is Nothing = False Then
                    If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEItemNo_FEItemNoID" Or m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEColorNo_FEColorNoID" Then
                        fillstoreprice10083(m_trans.m_Bill.Dg.CurrentCell.RowIndex)
                    End If
                End If
            End If
            If m_trans.m_Bill.m_TempID = 10100 Then
                If m_trans.m_Bill.Dg.CurrentCell Is Nothing = False Then
                    If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEItemNo_FEItemNoID" Or m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEColorNo_FEColorNoID" Then
                        fillstoreprice10083(m_trans.m_Bill.Dg.CurrentCell.RowIndex)
                    End If
                End If
            End If



            ' For these templates, header totals come from the sum row and the header price
            ' FHItemNo_FHPrice, because rows carry no amount of their own. Example: a total of 8
            ' units at price 12.5 gives FHAmount 100, and with FHYiShou 30, FHWeiShou becomes 70.
            If m_trans.m_Bill.m_TempID = 10073 Or m_trans.m_Bill.m_TempID = 10077 Or m_trans.m_Bill.m_TempID = 10218 Then
                If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name.ToString.IndexOf("FESize_") <> -1 Then
                    Dim AllQty, TotalQty As Double

                    AllQty = 0
                    For j As Int32 = 1 To m_trans.m_Bill.DataGridViewSumRow.m_HeadCol.Count
                        If m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                            AllQty += m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName"))
                        End If
                    Next

                    m_trans.m_Bill.SetHeadCtlText("FHHeJi", BaseFunction.RoundDec(AllQty, 0))
                    m_trans.m_Bill.SetHeadCtlText("FHAmount", BaseFunction.RoundDec(AllQty * Val(m_trans.m_Bill.GetHeadText("FHItemNo_FHPrice")), 2))
                    ' FHWeiShou reads FHAmount back from the header just written, so this line
                    ' must follow the FHAmount line. Val turns an empty or unreadable header value
                    ' into 0.
                    m_trans.m_Bill.SetHeadCtlText("FHWeiShou", BaseFunction.RoundDec(Val(m_trans.m_Bill.GetHeadText("FHAmount")) - Val(m_trans.m_Bill.GetHeadText("FHYiShou")), 2))




                End If
            End If
            If m_trans.m_Bill.m_TempID = 10100 Then
                ' Either a size cell or the row price FEXSDJ changes the row amount. The
                ' current-cell test only guards against there being no current cell, since the row
                ' used is e.RowIndex.
                If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name.ToString.IndexOf("FESize_") <> -1 Or m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEXSDJ" Then
                    If m_trans.m_Bill.Dg.CurrentCell Is Nothing = False Then

                        Dim AllQty, TotalQty As Double

                        '计算出明细总币
                        AllQty = 0
                        TotalQty = 0
                        For j As Int32 = 1 To m_trans.m_Bill.DataGridViewSumRow.m_HeadCol.Count
                            If m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                                AllQty += m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName"))
                                ' AllQty sums the sum row (the whole bill), while TotalQty sums
                                ' the same size columns on the edited row, reusing the sum row's
                                ' column list for the names. Example: an edited row with S = 2 and
                                ' M = 3 gives FEXXJ 5, and with FEXSDJ 20, FEXSJE becomes 100.
                                TotalQty += m_trans.m_Bill.Dg.GetGridCellValue(e.RowIndex, m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName"))
                            End If
                            
                        Next
                        m_trans.m_Bill.Dg.SetGridCellText(e.RowIndex, "FEXXJ", TotalQty.ToString)
                        m_trans.m_Bill.Dg.SetGridCellText(e.RowIndex, "FEXSJE", (TotalQty * Val(m_trans.m_Bill.Dg.GetGridCellValue(e.RowIndex, "FEXSDJ"))).ToString)

                        
                        m_trans.m_Bill.SetHeadCtlText("FHHeJi", BaseFunction.RoundDec(AllQty, 0))
                        ' FHAmount is the column sum of FEXSJE, taken after the row's FEXSJE was
                        ' written, so it includes the new value.
                        m_trans.m_Bill.SetHeadCtlText("FHAmount", m_trans.m_Bill.Dg.SumOneColumnData("FEXSJE").ToString)
                        m_trans.m_Bill.SetHeadCtlText("FHWeiShou", BaseFunction.RoundDec(Val(m_trans.m_Bill.GetHeadText("FHAmount")) - Val(m_trans.m_Bill.GetHeadText("FHYiShou")), 2))

                    End If
                End If
            End If
            ' Runs only when the edited row is the current row, because the results are written
            ' with the current-row setters.
            If m_trans.m_Bill.m_TempID = 10083 And m_trans.m_Bill.Dg.CurrentCell Is Nothing = False Then
                If e.RowIndex = m_trans.m_Bill.Dg.CurrentCell.RowIndex Then
                    If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name.ToString.IndexOf("FESize_") <> -1 Or m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEItemNo_FEPrice" Then
                        Dim AllQty, TotalQty As Double

                        '计算出明细总币
                        AllQty = 0
                        ' Sums the edited row's own size cells, using the grid's column list
                        ' rather than the sum row's.
                        For j As Int32 = 1 To m_trans.m_Bill.Dg.m_HeadCol.Count
                            If m_trans.m_Bill.Dg.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                                AllQty += m_trans.m_Bill.Dg.GetGridCellValue(e.RowIndex, m_trans.m_Bill.Dg.m_HeadCol(j)("MapName"))
                            End If
                        Next
                        m_trans.m_Bill.Dg.SetGridCurrentRowCellText("FEXJQty", RoundDec(AllQty, 0).ToString)
                        ' Both row amounts are rounded with 0 decimals. Example: 4 units at
                        ' FEItemNo_FEPrice 12.3 gives 49.2, written as 49; FEStAmount does the
                        ' same with FEStPrice.
                        m_trans.m_Bill.Dg.SetGridCurrentRowCellText("FEAmount", RoundDec(AllQty * Val(m_trans.m_Bill.Dg.GetGridCurrentRowCellValue("FEItemNo_FEPrice")), 0).ToString)
                        m_trans.m_Bill.Dg.SetGridCurrentRowCellText("FEStAmount", RoundDec(AllQty * Val(m_trans.m_Bill.Dg.GetGridCurrentRowCellValue("FEStPrice")), 0).ToString)
                        ' The sum row is rebuilt after the row amounts change, so FHAmount and
                        ' FHStAmount read the new totals. The header totals keep 2 decimals.
                        m_trans.m_Bill.CalculateSumRowS()

                        m_trans.m_Bill.SetHeadCtlText("FHAmount", RoundDec(Val(m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEAmount")), 2).ToString)
                        m_trans.m_Bill.SetHeadCtlText("FHStAmount", RoundDec(Val(m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEStAmount")), 2).ToString)

                        '计算出明细币

                        AllQty = 0
                        ' AllQty is reused for the whole-bill quantity, read from the rebuilt sum
                        ' row.
                        For j As Int32 = 1 To m_trans.m_Bill.DataGridViewSumRow.m_HeadCol.Count
                            If m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                                AllQty += m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName"))
                            End If
                        Next
                        m_trans.m_Bill.SetHeadCtlText("FHHeJi", BaseFunction.RoundDec(AllQty, 0))

                        m_trans.m_Bill.SetHeadCtlText("FHWeiShou", BaseFunction.RoundDec(Val(m_trans.m_Bill.GetHeadText("FHAmount")) - Val(m_trans.m_Bill.GetHeadText("FHYiShou")), 2))


                    End If
                End If
            End If
            ' The row quantity comes from the edited row and is written back to that row. The
            ' amount uses the row price FEItemNo_FEPrice rounded to whole units, and the header
            ' amount keeps 2 decimals.
            If m_trans.m_Bill.m_TempID = 10090 Or m_trans.m_Bill.m_TempID = 10222 Then
                ' Unlike template 10083, these templates write to e.RowIndex directly and do not
                ' require a current cell.
                If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name.ToString.IndexOf("FESize_") <> -1 Then
                    Dim AllQty, TotalQty As Double

                    '计算出明细总币
                    AllQty = 0
                    For j As Int32 = 1 To m_trans.m_Bill.Dg.m_HeadCol.Count
                        If m_trans.m_Bill.Dg.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                            AllQty += m_trans.m_Bill.Dg.GetGridCellValue(e.RowIndex, m_trans.m_Bill.Dg.m_HeadCol(j)("MapName"))
                        End If
                    Next
                    m_trans.m_Bill.Dg.SetGridCellText(e.RowIndex, "FEXJQty", RoundDec(AllQty, 0).ToString)
                    m_trans.m_Bill.Dg.SetGridCellText(e.RowIndex, "FEAmount", RoundDec(AllQty * Val(m_trans.m_Bill.Dg.GetGridCellValue(e.RowIndex, "FEItemNo_FEPrice")), 0).ToString)

                    '计算出明细币

                    m_trans.m_Bill.CalculateSumRowS()
                    ' FHAmount is read from the sum row after CalculateSumRowS, so it includes
                    ' this row's new FEAmount.
                    m_trans.m_Bill.SetHeadCtlText("FHAmount", RoundDec(Val(m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEAmount")), 2).ToString)


                    AllQty = 0
                    For j As Int32 = 1 To m_trans.m_Bill.DataGridViewSumRow.m_HeadCol.Count
                        If m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName").ToString.IndexOf("FESize_") <> -1 Then
                            AllQty += m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, m_trans.m_Bill.DataGridViewSumRow.m_HeadCol(j)("MapName"))
                        End If
                    Next
                    m_trans.m_Bill.SetHeadCtlText("FHHeJi", BaseFunction.RoundDec(AllQty, 0))

                    Dim TotalAmount As String = (RoundDec(Val(m_trans.m_Bill.DataGridViewSumRow.GetGridCellValue(0, "FEAmount")), 2)).ToString

                    ' Only template 10090 refreshes FHWeiShou; template 10222 stops after FHHeJi.
                    If m_trans.m_Bill.m_TempID = 10090 Then
                        m_trans.m_Bill.SetHeadCtlText("FHWeiShou", BaseFunction.RoundDec(Val(m_trans.m_Bill.GetHeadText("FHAmount")) - Val(m_trans.m_Bill.GetHeadText("FHYiShou")), 2))
                    End If
                End If
            End If

            ' An item code change re-applies which size columns the row's item allows. Templates
            ' 10091 to 10093 take part in this step, in the color check below and in the row-enter
            ' handler.
            If m_trans.m_Bill.Dg.CurrentCell Is Nothing = False Then

                If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEItemNo" Then
                    Select Case m_trans.m_Bill.m_TempID
                        Case 10083, 10073, 10077, 10090, 10091, 10092, 10093, 10100, 10218, 10222
                            SetColumnsVisible10083(e.RowIndex)
                    End Select
                End If
            End If

            ' Changing either the item code or the color code checks that the pair exists in the
            ' item's color list, and clears the color when it does not.
            If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEItemNo" Or m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEColorNo" Then
                Select Case m_trans.m_Bill.m_TempID
                    Case 10083, 10073, 10077, 10090, 10091, 10092, 10093, 10100, 10218, 10222
                        CheckFuzhuangColor(e.RowIndex)
                End Select
            End If
            ' After a size edit, these templates rebuild the row's FEQtySize text. This runs after
            ' the totals blocks above, which read the raw cell values.
            If m_trans.m_Bill.m_TempID = 10083 Or m_trans.m_Bill.m_TempID = 10090 Or m_trans.m_Bill.m_TempID = 10100 Then
                If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name.ToString.IndexOf("FESize_") <> -1 Then
                    SetFEQtySize(e.RowIndex)
                End If
            End If

            ' For template 10222, a new item id or color id reloads the row's stock summary
            ' (FEZMSL) and its difference text (FEPYPK).
            If m_trans.m_Bill.Dg.CurrentCell Is Nothing = False Then
                If m_trans.m_Bill.m_TempID = 10222 Then
                    If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEItemNo_FEItemNoID" Or m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name = "FEColorNo_FEColorNoID" Then
                        SetStoreQty_10222(m_trans.m_Bill.Dg.CurrentCell.RowIndex)
                    End If
                End If
            End If

            ' A size edit on template 10222 recomputes only FEPYPK, against the FEZMSL text
            ' already on the row, without querying stock again.
            If m_trans.m_Bill.Dg.CurrentCell Is Nothing = False Then
                If m_trans.m_Bill.m_TempID = 10222 Then
                    If m_trans.m_Bill.Dg.Columns(e.ColumnIndex).Name.ToString.IndexOf("FESize_") <> -1 Then
                        SetFEQtyPanYingPanKui_10222(e.RowIndex)
                    End If
                End If
            End If
          
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Row-enter handler. It re-applies the allowed size columns for the row being entered when
    ''' that row is not the row of the current cell. Any exception, including one from a CurrentCell
    ''' of Nothing, is swallowed without a message.
    ''' </summary>
    Private Sub m_trans_AEvDGRowEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvDGRowEnter
        Try
            Select Case m_trans.m_Bill.m_TempID
                Case 10083, 10073, 10077, 10090, 10091, 10092, 10093, 10100, 10218 , 10222
                    If e.RowIndex <> m_trans.m_Bill.Dg.CurrentCell.RowIndex Then
                        SetColumnsVisible10083(e.RowIndex)
                    End If
                Case Else
            End Select

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Replaces the standard lookup for the FEColorNo column with one limited to the colors linked
    ''' to the row's item in FZItemEntry. bCancel is set before the item test, so the default lookup
    ''' is suppressed even when the user is only told to enter an item first.
    ''' </summary>
    Private Sub m_trans_AEvDGSelectItemBefore(ByVal Sender As Object, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles m_trans.AEvDGSelectItemBefore
        Try
            If m_trans.m_Bill.m_TempID = 10083 Or m_trans.m_Bill.m_TempID = 10100 Or m_trans.m_Bill.m_TempID = 10073 Or m_trans.m_Bill.m_TempID = 10077 Or m_trans.m_Bill.m_TempID = 10218 Then
                If Ht("MapName") = "FEColorNo" Then
                    bCancel = True
                    ' Val of an empty or non-numeric id gives 0, which is treated as no item
                    ' selected.
                    If Val(m_trans.m_Bill.Dg.GetGridCurrentRowCellValue("FEItemNo_FEItemNoID")) = 0 Then
                        ShowMsgBox("请先录入商品", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    Dim Back As DataRow
                    Dim mColumnNum As Integer
                    Dim FCommand As String
                    Dim FHead As New Collection
                    ' The item id goes through Val, so only a number reaches the SQL text.
                    FCommand = "select a.* from FZColor a,FZItemEntry b where a.fid=b.fecolorid and b.feid=" & Val(m_trans.m_Bill.Dg.GetGridCurrentRowCellValue("FEItemNo_FEItemNoID"))
                    FHead.Add(PackageHeadText("FNo", "颜色编号", False, 1, True, Nothing, 4, 1, ""))
                    FHead.Add(PackageHeadText("FHName", "颜色", False, 1, True, Nothing, 4, 1, ""))
                    ' The picked row fills the grid only when mColumnNum comes back as 1 and a row
                    ' was returned; otherwise the cells are left as they were.
                    Back = ClsSelectItem.SelectItem(FHead, FCommand, "", mColumnNum)
                    If mColumnNum = 1 Then
                        If Back Is Nothing Then
                            Exit Sub
                        End If
                        ' Code, name and id are all written so that the three color cells stay
                        ' consistent. FID comes from FZColor through a.*.
                        m_trans.m_Bill.Dg.SetGridCurrentRowCellText("FEColorNo", Back("FNo"))
                        m_trans.m_Bill.Dg.SetGridCurrentRowCellText("FEColorNo_FEColorName", Back("FHName"))
                        m_trans.m_Bill.Dg.SetGridCurrentRowCellText("FEColorNo_FEColorNoID", Back("FID"))
                    End If
                End If
            End If


            ' Same lookup for templates 10090 and 10222. The two template lists do not overlap, so
            ' at most one of the two blocks runs per event.
            If m_trans.m_Bill.m_TempID = 10090 Or m_trans.m_Bill.m_TempID = 10222 Then
                If Ht("MapName") = "FEColorNo" Then
                    bCancel = True
                    If Val(m_trans.m_Bill.Dg.GetGridCurrentRowCellValue("FEItemNo_FEItemNoID")) = 0 Then
                        ShowMsgBox("请先录入商品", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    Dim Back As DataRow
                    Dim mColumnNum As Integer
                    Dim FCommand As String
                    Dim FHead As New Collection
                    FCommand = "select a.* from FZColor a,FZItemEntry b where a.fid=b.fecolorid and b.feid=" & Val(m_trans.m_Bill.Dg.GetGridCurrentRowCellValue("FEItemNo_FEItemNoID"))
                    FHead.Add(PackageHeadText("FNo", "颜色编号", False, 1, True, Nothing, 4, 1, ""))
                    FHead.Add(PackageHeadText("FHName", "颜色", False, 1, True, Nothing, 4, 1, ""))
                    Back = ClsSelectItem.SelectItem(FHead, FCommand, "", mColumnNum)
                    If mColumnNum = 1 Then
                        If Back Is Nothing Then
                            Exit Sub
                        End If
                        m_trans.m_Bill.Dg.SetGridCurrentRowCellText("FEColorNo", Back("FNo"))
                        m_trans.m_Bill.Dg.SetGridCurrentRowCellText("FEColorNo_FEColorName", Back("FHName"))
                        m_trans.m_Bill.Dg.SetGridCurrentRowCellText("FEColorNo_FEColorNoID", Back("FID"))
                    End If
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    Private Sub m_trans_AEvDGSumColumnData(ByVal MapName As String, ByVal Formula As String, ByVal Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles m_trans.AEvDGSumColumnData
        Try

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' On form load, only template 10222 changes anything: the grid's m_SaveZeroRowData flag is
    ''' turned on and the UnCheck button is hidden. This matches the toolbar handler, which has no
    ''' uncheck branch for this template.
    ''' </summary>
    Private Sub m_trans_AEvFormLoadEnd() Handles m_trans.AEvFormLoadEnd
        Select Case m_trans.m_Bill.m_TempID
            Case 10083, 10073, 10077, 10090, 10091, 10092, 10093, 10100, 10218
            Case 10222

        End Select
        If m_trans.m_Bill.m_TempID = 10222 Then
            m_trans.m_Bill.Dg.m_SaveZeroRowData = True
            m_trans.m_Bill.SetButtonVisible("UnCheck", False)

        End If

    End Sub

    ''' <summary>
    ''' Leaving a header store box refreshes every row that depends on it. The box name matches the
    ''' header value each refresh reads: FHStNo for templates 10083 and 10077, FHStNoChu for 10100,
    ''' and FHStNo for the 10222 stock summary. sender is read late-bound through its name property.
    ''' </summary>
    Private Sub m_trans_AEvHeadTextboxLeaveEnd(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadTextboxLeaveEnd
        Try

            If m_trans.m_Bill.m_TempID = 10083 And sender.name = "FHStNo" Then
                FillAllRowPrice10083()
            End If
            If m_trans.m_Bill.m_TempID = 10077 And sender.name = "FHStNo" Then
                FillAllRowPrice10083()
            End If
            If m_trans.m_Bill.m_TempID = 10100 And sender.name = "FHStNoChu" Then
                FillAllRowPrice10083()
            End If
            If m_trans.m_Bill.m_TempID = 10222 And sender.name = "FHStNo" Then
                FillStoreQty_10222()
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the stock SQL that the bill keeps in m_SaveSqlBefore and m_SaveSqlAfter. Each Before
    ''' string reverses the stock effect of the entries stored for m_FID, and each After string
    ''' creates any missing fzstoreqty rows and applies the stored entries again. Run before and
    ''' after a save, the pair moves stock by the change: for template 10073, an entry saved as 5
    ''' units and edited to 8 is first subtracted (stock 105 to 100), then added as 8 (stock 108).
    ''' </summary>
    Private Sub m_trans_AEvSaveBefor(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvSaveBefor
        Try
            ' Template 10073 adds stock in After and subtracts in Before. Item and price come from
            ' the header (FHItemNoID and FHPrice), so the SQL treats every entry as the header's
            ' item at the header price.
            If m_trans.m_Bill.m_TempID = 10073 Then
                m_trans.m_Bill.m_SaveSqlBefore = "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                m_trans.m_Bill.m_SaveSqlBefore &= "(select FHStNoID,FHItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FHPrice) FAmout  from FZInStore a,FZInStoreEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                m_trans.m_Bill.m_SaveSqlBefore &= "group by FHStNoID,FHItemNoID,FESize,FEColorNoID) b where a.fid=b.FHItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                Dim SqlCheck As String
                SqlCheck = "select distinct FHStNoID,FHItemNoID,FESize,FEColorNoID into #TempItem from FZInStore a,FZInStoreEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SqlCheck &= "delete b from  #TempItem b ,fzstoreqty a where a.fid=b.FHItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                SqlCheck &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                SqlCheck &= "select FHStNoID,FHItemNoID,FESize,FEColorNoID,0,0 from #TempItem" & vbCrLf
                SqlCheck &= "drop table #TempItem" & vbCrLf

                SqlCheck &= "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                SqlCheck &= "(select FHStNoID,FHItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FHPrice) FAmout  from FZInStore a,FZInStoreEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SqlCheck &= "group by FHStNoID,FHItemNoID,FESize,FEColorNoID) b where a.fid=b.FHItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                m_trans.m_Bill.m_SaveSqlAfter = SqlCheck
            End If

            ' Template 10077 moves stock the other way: Before adds and After subtracts. It values
            ' stock with FHStPrice, which is refreshed first from GetItemStorePriceFuZhuang for
            ' the header item and store and rounded to 4 decimals, so the amounts use that freshly
            ' fetched price.
            If m_trans.m_Bill.m_TempID = 10077 Then


                Dim FNewStorePrice As Double
                FNewStorePrice = GetItemStorePriceFuZhuang(Val(m_trans.m_Bill.GetHeadText("FHItemNo_FHItemNoID")), Val(m_trans.m_Bill.GetHeadText("FHStNo_FHStNoID")))
                m_trans.m_Bill.SetHeadCtlText("FHStPrice", BaseFunction.RoundDec(FNewStorePrice, 4))

                m_trans.m_Bill.m_SaveSqlBefore = "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                m_trans.m_Bill.m_SaveSqlBefore &= "(select FHStNoID,FHItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FHStPrice) FAmout  from FZOutStore a,FZOutStoreEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                m_trans.m_Bill.m_SaveSqlBefore &= "group by FHStNoID,FHItemNoID,FESize,FEColorNoID) b where a.fid=b.FHItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf


                Dim SqlCheck As String
                SqlCheck = "select distinct FHStNoID,FHItemNoID,FESize,FEColorNoID into #TempItem from FZOutStore a,FZOutStoreEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SqlCheck &= "delete b from  #TempItem b ,fzstoreqty a where a.fid=b.FHItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                SqlCheck &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                SqlCheck &= "select FHStNoID,FHItemNoID,FESize,FEColorNoID,0,0 from #TempItem" & vbCrLf
                SqlCheck &= "drop table #TempItem" & vbCrLf

                SqlCheck &= "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                SqlCheck &= "(select FHStNoID,FHItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FHStPrice) FAmout  from FZOutStore a,FZOutStoreEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SqlCheck &= "group by FHStNoID,FHItemNoID,FESize,FEColorNoID) b where a.fid=b.FHItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                m_trans.m_Bill.m_SaveSqlAfter = SqlCheck
            End If
            ' Template 10083 uses the per-entry item FEItemNoID and the price FEStPrice. Before
            ' adds back and After subtracts.
            If m_trans.m_Bill.m_TempID = 10083 Then

                m_trans.m_Bill.m_SaveSqlBefore = "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                m_trans.m_Bill.m_SaveSqlBefore &= "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout  from FZOutStoreEx a,FZOutStoreExEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                m_trans.m_Bill.m_SaveSqlBefore &= "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                Dim SqlCheck As String
                SqlCheck = "select distinct FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem from FZOutStoreEx a,FZOutStoreExEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SqlCheck &= "delete b from  #TempItem b ,fzstoreqty a where  a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                SqlCheck &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                SqlCheck &= "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem" & vbCrLf
                SqlCheck &= "drop table #TempItem" & vbCrLf

                SqlCheck &= "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                SqlCheck &= "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout  from FZOutStoreEx a,FZOutStoreExEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SqlCheck &= "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                m_trans.m_Bill.m_SaveSqlAfter = SqlCheck
            End If

            ' Template 10090 uses the per-entry item and FEPrice. Before subtracts and After adds.
            If m_trans.m_Bill.m_TempID = 10090 Then

                m_trans.m_Bill.m_SaveSqlBefore = "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                m_trans.m_Bill.m_SaveSqlBefore &= "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEPrice) FAmout  from FZInStoreEx a,FZInStoreExEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                m_trans.m_Bill.m_SaveSqlBefore &= "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                Dim SqlCheck As String
                SqlCheck = "select distinct FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem from FZInStoreEx a,FZInStoreExEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SqlCheck &= "delete b from  #TempItem b ,fzstoreqty a where  a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                SqlCheck &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                SqlCheck &= "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem" & vbCrLf
                SqlCheck &= "drop table #TempItem" & vbCrLf

                SqlCheck &= "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                SqlCheck &= "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEPrice) FAmout  from FZInStoreEx a,FZInStoreExEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SqlCheck &= "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                m_trans.m_Bill.m_SaveSqlAfter = SqlCheck
            End If
            '盘点单
            If m_trans.m_Bill.m_TempID = 10222 Then
                ' Both loops stop at RowCount − 2, so the grid's last row is not compared. Any
                ' pair i < j with the same item id and color id cancels the save, and the message
                ' shows the zero-based indexes, so rows 0 and 3 are reported as 0 and 3. Size is
                ' not part of the key, because one row holds all sizes in its size columns.
                For i As Integer = 0 To m_trans.m_Bill.Dg.RowCount - 2
                    For j As Integer = i + 1 To m_trans.m_Bill.Dg.RowCount - 2
                        If m_trans.m_Bill.Dg.GetGridCellValue(i, "FEItemNo_FEItemNoID") = m_trans.m_Bill.Dg.GetGridCellValue(j, "FEItemNo_FEItemNoID") _
                        And m_trans.m_Bill.Dg.GetGridCellValue(i, "FEColorNo_FEColorNoID") = m_trans.m_Bill.Dg.GetGridCellValue(j, "FEColorNo_FEColorNoID") Then
                            ShowMsgBox("第" & i & "行和第" & j & "行重复，不能保存", MsgBoxStyle.OkOnly)
                            bCancel = True
                            Exit Sub
                        End If
                    Next
                Next

            End If

            ' For template 10100 with FUpdateStoreQty other than 1, stock moves on save rather
            ' than on check. Before takes the stored entries out of FHStNoID and puts them back
            ' into FHStNoIDChu. After creates missing rows for both stores, then adds to FHStNoID
            ' and subtracts from FHStNoIDChu; for example, a 4-unit entry at FEStPrice 10 leaves
            ' the FHStNoID row up by 4 and 40 and the FHStNoIDChu row down by 4 and 40.
            If m_trans.m_Bill.m_TempID = 10100 Then
                If m_trans.m_Bill.m_BsTransactionDs.Tables(0).Rows(0).Item("FUpdateStoreQty") <> 1 Then
                    m_trans.m_Bill.m_SaveSqlBefore = "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a,"
                    m_trans.m_Bill.m_SaveSqlBefore &= vbCrLf & "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,"
                    m_trans.m_Bill.m_SaveSqlBefore &= "sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                    m_trans.m_Bill.m_SaveSqlBefore &= "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf
                    m_trans.m_Bill.m_SaveSqlBefore &= vbCrLf & "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a,"
                    m_trans.m_Bill.m_SaveSqlBefore &= vbCrLf & "(select FHStNoIDChu,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,"
                    m_trans.m_Bill.m_SaveSqlBefore &= "sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                    m_trans.m_Bill.m_SaveSqlBefore &= "group by FHStNoIDChu,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoIDChu and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                    Dim SqlCheck As String
                    SqlCheck = "select distinct FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                    SqlCheck &= "delete b from  #TempItem b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                    SqlCheck &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                    SqlCheck &= "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem" & vbCrLf
                    SqlCheck &= "drop table #TempItem" & vbCrLf

                    SqlCheck &= "select distinct FHStNoIDChu FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem1 from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                    SqlCheck &= "delete b from  #TempItem1 b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                    SqlCheck &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                    SqlCheck &= "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem1" & vbCrLf
                    SqlCheck &= "drop table #TempItem1" & vbCrLf

                    ' The row-creation batch is assigned first and the updates are appended after
                    ' it, so both stores' rows exist before either update joins them.
                    m_trans.m_Bill.m_SaveSqlAfter = SqlCheck

                    m_trans.m_Bill.m_SaveSqlAfter &= vbCrLf & "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a,"
                    m_trans.m_Bill.m_SaveSqlAfter &= vbCrLf & "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,"
                    m_trans.m_Bill.m_SaveSqlAfter &= "sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                    m_trans.m_Bill.m_SaveSqlAfter &= "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                    m_trans.m_Bill.m_SaveSqlAfter &= vbCrLf & "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a,"
                    m_trans.m_Bill.m_SaveSqlAfter &= vbCrLf & "(select FHStNoIDChu,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,"
                    m_trans.m_Bill.m_SaveSqlAfter &= "sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                    m_trans.m_Bill.m_SaveSqlAfter &= "group by FHStNoIDChu,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoIDChu and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf
                End If
            End If


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Marks which size columns of row FRow the row's item may use. A size column whose header text
    ''' has no match in FCM is shaded, made read-only and set to 0, and a match is restored to
    ''' editable. Nothing changes while the bill loads or is locked, or when the item has no size
    ''' set configured.
    ''' </summary>
    Private Sub SetColumnsVisible10083(ByVal FRow As Integer)
        Try
            Dim FCM As DataTable
            Dim i As Integer
            Dim AvailableColumns As String = ""
            Dim FSize As String
            If m_trans.m_Bill.m_BillLoading = True Then
                Exit Sub
            End If
            If m_trans.m_Bill.m_LockBill = True Then
                '屏蔽单据不能修改
                Exit Sub
            End If
            ' Follows the item's FHSizeID to its size group, the group's entries and each size,
            ' and takes FHCMText from SSCMSR. Column header texts are matched against FHCMText.
            FCM = GetDataTable("select d.*,e.fhname FHCMText from fzitem a,PelbeNorCMFZ b,PelbeNorCMFZEntry c ,fzsize d ,SSCMSR e where a.FHSizeID=b.FHCMFZID and b.Fid=c.feid and c.FEChiMaID=d.fid and d.FHDuiYingID=e.fid and a.fid=" & Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEItemNo_FEItemNoID")), "FHSizeID")
            If FCM.Rows.Count = 0 Then
                '没有设定对此商品设置尺码，则所有尺码都能使用
                Exit Sub
            End If
            For i = 0 To m_trans.m_Bill.Dg.ColumnCount - 1
                If m_trans.m_Bill.Dg.Columns(i).Name.ToString.IndexOf("FESize_") <> -1 Then
                    FSize = GetDsRowIndexValue(FCM, "FHCMText", m_trans.m_Bill.Dg.Columns(i).HeaderText, "FHName")
                    ' A result of "-1" from GetDsRowIndexValue is taken to mean that no FHCMText
                    ' equals the header, which marks that size as not allowed for this item.
                    If FSize = "-1" Then
                        m_trans.m_Bill.Dg.Rows(FRow).Cells(i).Style.BackColor = Color.Bisque
                        m_trans.m_Bill.Dg.Rows(FRow).Cells(i).ReadOnly = True
                        ' Zeroing the cell keeps quantities out of sizes the item cannot use, so
                        ' row and header totals built from size columns ignore them.
                        m_trans.m_Bill.Dg.SetGridCellText(FRow, i, "0")

                    Else
                        m_trans.m_Bill.Dg.Rows(FRow).Cells(i).Style.BackColor = Color.WhiteSmoke
                        m_trans.m_Bill.Dg.Rows(FRow).Cells(i).ReadOnly = False
                    End If
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Fills FEStPrice for one row. A row with no item id, or a bill with no store in the header
    ''' control this template uses, gets "0"; otherwise the store price for item, store and color is
    ''' written with 2 decimals. Templates 10083 and 10077 read FHStNo_FHStNoID, and every other
    ''' template, including 10100, reads FHStNoChu_FHStNoIDChu.
    ''' </summary>
    Private Sub fillstoreprice10083(ByVal FRow As Integer)
        Try
            If Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEItemNo_FEItemNoID")) = 0 Then
                m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEStPrice", "0")
                Exit Sub
            End If
            If m_trans.m_Bill.m_TempID = 10083 Or m_trans.m_Bill.m_TempID = 10077 Then
                If Val(m_trans.m_Bill.GetHeadText("FHStNo_FHStNoID")) = 0 Then
                    m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEStPrice", "0")
                    Exit Sub
                End If
                m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEStPrice", BaseFunction.RoundDec(GetItemStorePriceFuZhuang(Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEItemNo_FEItemNoID")), Val(m_trans.m_Bill.GetHeadText("FHStNo_FHStNoID")), Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEColorNo_FEColorNoID"))), 2).ToString)
            Else
                If Val(m_trans.m_Bill.GetHeadText("FHStNoChu_FHStNoIDChu")) = 0 Then
                    m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEStPrice", "0")
                    Exit Sub
                End If
                m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEStPrice", BaseFunction.RoundDec(GetItemStorePriceFuZhuang(Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEItemNo_FEItemNoID")), Val(m_trans.m_Bill.GetHeadText("FHStNoChu_FHStNoIDChu")), Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEColorNo_FEColorNoID"))), 2).ToString)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the price of every row except the grid's last one (indexes 0 to RowCount − 2). It
    ''' is used when the header store changes.
    ''' </summary>
    Private Sub FillAllRowPrice10083()
        Try
            Dim i As Integer
            For i = 0 To m_trans.m_Bill.Dg.RowCount - 2
                fillstoreprice10083(i)
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the stock summary for every row except the last. It is used when the 10222 store
    ''' header changes.
    ''' </summary>
    Private Sub FillStoreQty_10222()
        Try
            Dim i As Integer
            For i = 0 To m_trans.m_Bill.Dg.RowCount - 2
                SetStoreQty_10222(i)
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    Private Sub m_trans_AEvSaveEnd(ByVal Ht As System.Collections.Hashtable) Handles m_trans.AEvSaveEnd
        Try
            Select Case m_trans.m_Bill.m_TempID
                Case 10083, 10073, 10077, 10090, 10091, 10092, 10093, 10100, 10218
                Case 10222
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the row's FEQtySize text from the non-zero size cells, as "quantity/size name" pairs
    ''' joined by commas. A non-zero cell in a size the item does not allow is set to 0 and left
    ''' out. Example: allowed cells holding 2 and 3 whose sizes are named S and M give "2/S,3/M"; an
    ''' item with no size set gets an empty FEQtySize.
    ''' </summary>
    Private Sub SetFEQtySize(ByVal FRow As Integer)

        Try
            Dim FCM As DataTable
            Dim i As Integer

            Dim AvailableColumns As String = ""
            Dim FSize As String
            FCM = GetDataTable("select d.*,e.fhname FHCMText from fzitem a,PelbeNorCMFZ b,PelbeNorCMFZEntry c ,fzsize d ,SSCMSR e where a.FHSizeID=b.FHCMFZID and b.Fid=c.feid and c.FEChiMaID=d.fid and d.FHDuiYingID=e.fid and a.fid=" & Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEItemNo_FEItemNoID")), "FHSizeID")
            If FCM.Rows.Count = 0 Then
                '没有设定对此商品设置尺码，
                m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEQtySize", AvailableColumns)
                Exit Sub
            End If

            For i = 0 To m_trans.m_Bill.Dg.ColumnCount - 1
                If m_trans.m_Bill.Dg.Columns(i).Name.ToString.IndexOf("FESize_") <> -1 Then
                    ' Val decides whether the cell counts, but the pair uses the trimmed cell
                    ' text, so a cell showing "2.0" is written as "2.0".
                    If Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, i)) <> 0 Then
                        FSize = GetDsRowIndexValue(FCM, "FHCMText", m_trans.m_Bill.Dg.Columns(i).HeaderText, "FHName")
                        If FSize = "-1" Then
                            m_trans.m_Bill.Dg.SetGridCellText(FRow, i, "0")
                        Else
                            If AvailableColumns = "" Then
                                AvailableColumns = m_trans.m_Bill.Dg.GetGridCellValue(FRow, i).Trim & "/" & FSize
                            Else
                                AvailableColumns = AvailableColumns & "," & m_trans.m_Bill.Dg.GetGridCellValue(FRow, i).Trim & "/" & FSize
                            End If
                        End If
                    End If
                End If
            Next
            m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEQtySize", AvailableColumns)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Writes FEPYPK, the counted quantity minus stock for each size, as "difference/header text"
    ''' pairs. Stock per size comes from FEZMSL ("quantity/size" entries joined by commas), matched
    ''' on the size part against the column header; a later match overwrites an earlier one, and
    ''' sizes where both counted and stock are 0 are skipped. Example: FEZMSL "5/S,2/M" with counted
    ''' S = 7 and M = 0 gives "2/S,-2/M".
    ''' </summary>
    Private Sub SetFEQtyPanYingPanKui_10222(ByVal FRow As Integer)
        Try

            Dim i, ii As Integer
            Dim FSize As String
            Dim TotalQty As Double
            Dim AvailableColumns As String = ""
            For i = 0 To m_trans.m_Bill.Dg.ColumnCount - 1
                If m_trans.m_Bill.Dg.Columns(i).Name.ToString.IndexOf("FESize_") <> -1 Then
                    Dim SplitArr() As String
                    SplitArr = m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEZMSL").ToString.Split(",")
                    FSize = m_trans.m_Bill.Dg.Columns(i).HeaderText
                    TotalQty = 0
                    For ii = 0 To SplitArr.Length - 1
                        If SplitArr(ii) <> "" Then
                            ' An entry without a slash throws on index 1 and ends in the catch
                            ' block, which leaves FEPYPK unchanged.
                            If SplitArr(ii).Split("/")(1) = FSize Then
                                TotalQty = Val(SplitArr(ii).Split("/")(0))
                            End If
                        End If


                    Next

                    If Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, i)) = 0 And TotalQty = 0 Then Continue For

                    If AvailableColumns = "" Then
                        ' Subtraction binds tighter than &, so the difference is computed before
                        ' the text is joined.
                        AvailableColumns = Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, i).Trim) - TotalQty & "/" & m_trans.m_Bill.Dg.Columns(i).HeaderText

                    Else
                        AvailableColumns = AvailableColumns & "," & Val(m_trans.m_Bill.Dg.GetGridCellValue(FRow, i).Trim) - TotalQty & "/" & m_trans.m_Bill.Dg.Columns(i).HeaderText
                    End If
                End If
            Next
            m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEPYPK", AvailableColumns)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stock of the row's item and color in the header store and writes it to FEZMSL as
    ''' "quantity/size" pairs, with quantities rounded to 2 decimals and ordered by size number,
    ''' then recomputes FEPYPK. It does nothing once FHStatus_FName has a value, as it does after
    ''' UpdateStroeQty_10222 sets the status, and clears both texts when no non-zero stock exists.
    ''' Example: stock of 12 in S and 3 in M gives "12/S,3/M".
    ''' </summary>
    Private Sub SetStoreQty_10222(ByVal FRow As Integer)
        Try
            Dim DsStoreQty As DataTable
            Dim FStID As Integer
            Dim FItemNo As String
            Dim FColorNo As String
            Dim FCommand As String
            Dim AvailableColumns As String = ""
            Dim i As Integer

            If m_trans.m_Bill.GetHeadText("FHStatus_FName") <> "" Then
                Exit Sub
            End If
            FCommand = ""
            If m_trans.m_Bill.GetHeadText("FHStNo") = "" Then
                ShowMsgBox("请先选择仓库", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            ' The row comes from FRow, but a grid with no current cell ends the refresh; this also
            ' applies to each pass of the loop in FillStoreQty_10222.
            If m_trans.m_Bill.Dg.CurrentCell Is Nothing Then Exit Sub
            FStID = Val(m_trans.m_Bill.GetHeadText("FHStNo_FHStNoID"))
            FItemNo = m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEItemNo")
            FColorNo = m_trans.m_Bill.Dg.GetGridCellValue(FRow, "FEColorNo")

            FCommand = "select a.*,b.fhname FColorNo from fzstoreqty a,fzsize b,FZColor c,fzitem d "
            ' Item and color are matched by code, not by id, and each single quote is doubled so
            ' the code is read as one SQL literal. Rows with zero stock are excluded.
            FCommand = FCommand & vbCrLf & "where a.FSizeID=b.fid and a.fid=d.fid and a.FColorID=c.fid and a.FQty<>0 and FStID=" & FStID & " and d.fno='" & Replace(FItemNo, "'", "''") & "' and c.fno='" & Replace(FColorNo, "'", "''") & "' order by b.fno"

            DsStoreQty = GetDataTable(FCommand, "DefaultTable")

            If DsStoreQty.Rows.Count = 0 Then
                m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEZMSL", "")
                m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEPYPK", "")
                Exit Sub
            End If
            For i = 0 To DsStoreQty.Rows.Count - 1
                If i = 0 Then
                    AvailableColumns = RoundDec(DsStoreQty.Rows(i).Item("FQty"), 2) & "/" & DsStoreQty.Rows(i).Item("FColorNo")
                Else
                    AvailableColumns &= "," & RoundDec(DsStoreQty.Rows(i).Item("FQty"), 2) & "/" & DsStoreQty.Rows(i).Item("FColorNo")
                End If
            Next
            m_trans.m_Bill.Dg.SetGridCellText(FRow, "FEZMSL", AvailableColumns)
            SetFEQtyPanYingPanKui_10222(FRow)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Sub
    ''' <summary>
    ''' Applies a count to stock for template 10222, and the bill must be saved first (non-zero
    ''' m_FID and not a new record). After CheckBill supplies an update statement, missing
    ''' fzstoreqty rows are created, the entries record stock and difference, and stock is
    ''' overwritten with the counted totals. All of this runs in one ExecNoReturn call with
    ''' CheckBill's SQL last, after which the bill is locked and given status 51.
    ''' </summary>
    Private Sub UpdateStroeQty_10222()
        Try
            Dim HtCheck As Hashtable
            Dim Chk As New CheckFunction
            If m_trans.m_Bill.m_FID = 0 Or m_trans.m_Bill.m_IsNewRecord Then
                ShowMsgBox("请先保存再审核", MsgBoxStyle.Critical)
                Exit Sub
            End If
            HtCheck = New Hashtable
            HtCheck("FieldName") = ""
            HtCheck("BsTransaction") = m_trans.m_Bill.m_BsTransactionDs
            HtCheck("BsTemplate") = m_trans.m_Bill.m_BsTemplateDs
            Chk.CheckBill(m_trans.m_Bill.m_TempID, m_trans.m_Bill.m_FID, HtCheck)


            If HtCheck("UpDateSQL") <> "" Then
                Dim SQLCmd As String
                SQLCmd = "select distinct FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem2 from FZPanDian a,FZPanDianEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SQLCmd &= "delete b from  #TempItem2 b ,fzstoreqty a where  a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                SQLCmd &= "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                SQLCmd &= "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem2" & vbCrLf
                SQLCmd &= "drop table #TempItem2" & vbCrLf

                ' Must run before the overwrite below, so that FEStoreQty holds the stock from
                ' before the count. Example: stock 10 and counted 7 give FEStoreQty 10 and
                ' FEPanDianQty −3, and the stock row then becomes 7.
                SQLCmd &= "update b set b.FEStoreQty=c.FQty ,b.FEPanDianQty=b.FEQty-c.FQty from FZPanDian a,FZPanDianEntry b,fzstoreqty c " & vbCrLf
                SQLCmd &= "where a.fid=b.feid and b.FEColorNoID=c.FColorID and b.FEItemNoID=c.FID and b.FESize=c.FSizeID and a.FHStNoID=c.FStID and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                ' Sets FQty and FAmount outright rather than adding to them. FAmount is the
                ' counted quantity times FEPrice, summed per key.
                SQLCmd &= "update a set a.FQty=b.FEQty, a.FAmount=b.FAmout from fzstoreqty a," & vbCrLf
                SQLCmd &= "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEPrice) FAmout  from FZPanDian a,FZPanDianEntry b where a.fid=b.feid and a.fid=" & m_trans.m_Bill.m_FID & vbCrLf
                SQLCmd &= "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                ExecNoReturn(SQLCmd & vbCrLf & HtCheck("UpDateSQL"))

                ' Unlike the template 10100 check, locking and status are applied without testing
                ' m_LockBill first.
                m_trans.m_Bill.lockbill(True)
                m_trans.m_Bill.GB.SetHeadCtlText(HtCheck("FieldName"), GetUserName)
                m_trans.m_Bill.GB.SetHeadCtlText("FHStatus", Get_Check_Close_ZuoFei_FNo(51))
                m_trans.m_Bill.GB.SetHeadCtlText("FHStatus_FName", Get_Check_Close_ZuoFei_FName(51))
                m_trans.m_Bill.GB.SetHeadCtlText("FHStatus_FHStatusID", "51")
                ShowMsgBox("审核成功", MsgBoxStyle.OkOnly)

            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the row's color code, name and id when the item code and color code do not appear
    ''' together through fzitementry; a valid pair is left untouched. Codes are trimmed and single
    ''' quotes doubled before being placed in the SQL.
    ''' </summary>
    Private Sub CheckFuzhuangColor(ByVal frow As Integer)
        Try

            Dim SqlCmd As String
            SqlCmd = "select * from fzitem a inner join fzitementry b on a.fid=b.feid "
            SqlCmd &= vbCrLf & "inner join fzcolor c on b.FEColorID =c.fid where a.fno='" & Replace(m_trans.m_Bill.Dg.GetGridCellValue(frow, "FEItemNo").ToString.Trim, "'", "''") & "' and c.fno='" & Replace(m_trans.m_Bill.Dg.GetGridCellValue(frow, "FEColorNo").Trim, "'", "''") & "'"
            If ExecReturnRowCount(SqlCmd) = 0 Then
                m_trans.m_Bill.Dg.SetGridCellText(frow, "FEColorNo_FEColorNoID", "")
                m_trans.m_Bill.Dg.SetGridCellText(frow, "FEColorNo", "")
                m_trans.m_Bill.Dg.SetGridCellText(frow, "FEColorNo_FEColorName", "")
                Exit Sub
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a 10222 action must be blocked. When the bstransaction row with fid 10100
    ''' has FUpdateStoreQty = 1, any FZDiaoBoDan row with an empty FHChecker1 or FHChecker2 blocks
    ''' the action with a message; otherwise the result is False. Any error also returns True, so a
    ''' failed lookup blocks the action rather than allowing it.
    ''' </summary>
    Private Function CheckStroeQtyUpdate_10222() As Boolean
        Try
            Dim DsTemp As DataTable
            Dim SqlCmd As String
            SqlCmd = "select * from bstransaction where fid=10100"
            DsTemp = GetDataTable(SqlCmd, "DefaultTable")
            ' Rows(0) assumes the fid 10100 row exists. Without it, the access throws and the
            ' function returns True through the catch block.
            If DsTemp.Rows(0).Item("FUpdateStoreQty") = 1 Then
                SqlCmd = "select * from FZDiaoBoDan where FHChecker1='' or FHChecker2=''"
                If ExecReturnRowCount(SqlCmd) = 0 Then
                    Return False
                Else
                    ShowMsgBox("有调拨单未审核，不能操作", MsgBoxStyle.OkOnly)
                    Return True
                End If


            End If


            Return False

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Return True
        End Try
    End Function
End Class
