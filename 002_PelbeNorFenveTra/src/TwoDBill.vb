' Drives a bill form through the events of a BaseTextDGEvent and adds behaviour chosen by the
' bill's template ID (1101, 1104, 1043) and, for 1043, by g_AccountType. For 1101 and 1104 the
' grid has one row per item and one FECust_<customer FID> column per customer. Form load reads the
' customer list, FillData or FillDataEx build the grid through a #Temp table, and SumQty keeps
' FEHeJi as the row total. The save button is taken over so that SaveData, UpdateData or
' UpdateData1104 write one PelbeNorHPSCDEntry row per item and customer, and UpdateData1104 also
' moves quantities in ststoreqty. For 1043 it fills price and store cells from the item number,
' loads requirement lines for a department, and appends SQL that the platform runs before and
' after its own save to keep PelbeNorDeptStore balances; Init must run first because every handler
' reads m_Trans.
Imports System.Windows.Forms
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum

Public Class TwoDBill
    ''' <summary>
    ''' Source of every event handled below; the Handles clauses attach only once a value is
    ''' assigned here.
    ''' </summary>
    WithEvents m_Trans As SyroDor.BaseTextDGEvent
    Private m_CustCount As Integer
    ''' <summary>
    ''' Customer list ordered by fno, loaded on form load for templates 1101 and 1104. Its row count
    ''' and FID values set the FECust_ columns and the entry rows written by SaveData and
    ''' UpdateData, so it must be loaded before either runs.
    ''' </summary>
    Private m_CustDt As DataSet
    ''' <summary>
    ''' Read from the system profile for 1104; only the value 2 turns on the surplus allocation in
    ''' the cell-changed handler.
    ''' </summary>
    Private m_FenPei As Integer
    ''' <summary>
    ''' Customer FID from the system profile whose FECust_ column receives the surplus when FERuKu
    ''' exceeds FEOrderQty; 0 means none is set.
    ''' </summary>
    Private m_FenPeiCustID As Integer
    ''' <summary>
    ''' Stores of the current branch, fetched on first need and then reused for every later item
    ''' cell change.
    ''' </summary>
    Private m_StoreDs As DataSet

    ''' <summary>
    ''' Assigning the WithEvents field wires all handlers in this class. The parameter is untyped,
    ''' so the object is converted late-bound on assignment.
    ''' </summary>
    Sub Init(ByVal o)
        m_Trans = o
    End Sub
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        ' For 1101 and 1104 the save is handled here, and bCancel stops the platform's own save.
        ' The button name is compared in lower case.
        If (m_Trans.m_Bill.m_TempID = 1101 Or m_Trans.m_Bill.m_TempID = 1104) AndAlso e.ClickedItem.Name.ToString.ToLower = "save" Then
            bCancel = True
            '自动生成单号
            If m_Trans.m_Bill.GetHeadText("FNO").Trim = "" Then
                m_Trans.m_Bill.SetFNo()
            End If
            ' New bills are inserted; existing ones are only updated in place, and which update
            ' runs depends on the template.
            If m_Trans.m_Bill.m_IsNewRecord = True Then '新增保存
                SaveData()
            Else
                If m_Trans.m_Bill.m_TempID = 1101 Then '修改数量
                    UpdateData()
                Else
                    UpdateData1104() '修改已装车状态
                End If
            End If
        End If
        ' The FenPei button exists only for 1104, where form load adds it. Unlike the save test,
        ' this name is matched with exact case.
        If m_Trans.m_Bill.m_TempID = 1104 AndAlso e.ClickedItem.Name = "FenPei" Then
            Dim f As New frmFenPeiFangAn
            f.ShowDialog()
        End If
    End Sub


    Private Sub m_Trans_AEvDGCellValidatedEnd(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGCellValidatedEnd
        Try
            ' Each validated cell recomputes FEHeJi for the current row, so the total follows
            ' every customer quantity edit.
            If m_Trans.m_Bill.m_TempID = 1101 Or m_Trans.m_Bill.m_TempID = 1104 Then
                SumQty()
            End If
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvDGCellValueChangedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGCellValueChangedEnd
        If m_Trans.m_Bill.m_TempID = 1104 Then
            ' GetCtlIndex counts one higher than the grid's zero-based ColumnIndex, hence the +1
            ' before comparing.
            If e.ColumnIndex + 1 = GetCtlIndex(DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_HeadCol, "FERuKu") Then
                If Val(DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCurrentRowCellValue("FERuKu")) > Val(DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCurrentRowCellValue("FEOrderQty")) Then
                    Dim FCustCol As String = "FECust_" & m_FenPeiCustID.ToString
                    ' The surplus goes to one customer only when the profile value is 2. Otherwise
                    ' an over-order is left as entered.
                    If m_FenPei = 2 Then '会批
                        ' Without a configured customer there is no column to add to, so the edit
                        ' is cancelled after the message.
                        If m_FenPeiCustID = 0 Then
                            ShowMsgBox("必须输入重点客户", MsgBoxStyle.OkOnly)
                            bCancel = True
                        Else
                            ' Worked example: FERuKu 120 and FEOrderQty 100 give a surplus of 20.
                            ' If the chosen customer's cell holds 30, it becomes 50, rounded to
                            ' two decimals.
                            Dim ov As Double = Val(DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCurrentRowCellValue("FERuKu")) - Val(DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCurrentRowCellValue("FEOrderQty"))
                            Dim nv As Double = ov + DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_DataTable.Rows(e.RowIndex)(FCustCol)
                            DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCurrentRowCellText(FCustCol, RoundDec(nv, 2).ToString)
                        End If
                    End If
                End If
            End If
        End If
        ' 1043 with the LianShuoMenZhen account type: entering an item number fills its price and
        ' a default store.
        If m_Trans.m_Bill.m_TempID = 1043 And g_AccountType = "LianShuoMenZhen" Then
            If DirectCast(m_Trans.m_Bill.DG, DataGridView).Columns(e.ColumnIndex).Name = "FEItemNo" Then
                ' The price comes from PelbeNorFDYPPrice for this branch, with the item matched by
                ' fno. Single quotes in the typed number are doubled so that the SQL literal stays
                ' intact.
                Dim FSql As String = "select b.* from bsitem a,PelbeNorFDYPPrice b where a.fid=b.FHItemNoID and b.fhmenzenID=" & g_BranchID & " and a.fno='" & Replace(DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCellValueAsString(e.RowIndex, e.ColumnIndex).Trim, "'", "''") & "'"
                Dim Fprice As String = ExecReturnName(FSql, "FHPrice")
                DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCurrentRowCellText("FEPrice", Fprice)

                ' The branch store list is queried once and cached, so later rows reuse the same
                ' first store.
                If m_StoreDs Is Nothing Then
                    FSql = "select * from bsstore where FHBuMenID=" & g_BranchID
                    m_StoreDs = GetDataSet(FSql, "DefaultTable")
                End If
                ' The first store row fills the store number, name and ID cells. With no store for
                ' the branch, only a message is shown and the cells stay as they were.
                If m_StoreDs.Tables(0).Rows.Count > 0 Then
                    DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCurrentRowCellText("FEStNo", m_StoreDs.Tables(0).Rows(0)("FNo"))
                    DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCurrentRowCellText("FEStNo_FEStName", m_StoreDs.Tables(0).Rows(0)("FHName"))
                    DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCurrentRowCellText("FEStNo_FEStNoID", m_StoreDs.Tables(0).Rows(0)("FID"))
                Else
                    ShowMsgBox("请先设置仓库", MsgBoxStyle.OkOnly)
                End If
            End If
        End If
    End Sub
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If m_Trans.m_Bill.m_TempID = 1101 Or m_Trans.m_Bill.m_TempID = 1104 Then
                ' The customer list has to be loaded before FillDataEx, FillData, SaveData or the
                ' update methods run, because all of them read it.
                m_CustDt = GetDataSet("select * from bscust order by fno", "DefaultTable")
                If m_Trans.m_Bill.m_ParCol IsNot Nothing Then
                    If m_Trans.m_Bill.m_ParCol.Contains("BillID") Then
                        ' A BillID of 0 means a new bill, and its grid stays empty until a product
                        ' type or shift is chosen. A nonzero BillID loads that bill.
                        If m_Trans.m_Bill.m_ParCol("BillID") = 0 Then

                        Else
                            FillDataEx(m_Trans.m_Bill.m_ParCol("BillID"))
                        End If
                    End If
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 1104 Then
                m_Trans.m_Bill.AddButton("分配", "FenPei", "", "", True)
            End If
            If m_Trans.m_Bill.m_TempID = 1101 Then
                ' For an existing 1101 bill, product type and shift are locked. Changing either
                ' would make the combobox handler call FillData and replace the loaded grid with
                ' blank rows, and UpdateData never writes the product type.
                If Not m_Trans.m_Bill.m_IsNewRecord Then
                    m_Trans.m_Bill.SetHeadCtlEnable("FHProType_FName", False)
                    m_Trans.m_Bill.SetHeadCtlEnable("FHBanCi_FName", False)
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 1104 Then
                ' Val turns a missing or non-numeric profile value into 0.
                m_FenPeiCustID = Val(GetSystemProfile("FenveTraPengFenPeiCustID"))
                m_FenPei = Val(GetSystemProfile("FenveTraPengJunFenPei"))
            End If
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a blank 1101 grid for the chosen product type: one row per item in that category
    ''' whose FHShengChanTime contains the selected shift text, with every customer quantity set to
    ''' 0.
    ''' </summary>
    Private Sub FillData(ByVal FID As Integer, ByVal FFProType As Integer)
        Try
            Dim dt As DataSet
            Dim FCustSel As String = ""
            Dim Fhejifield As String = ""
            Dim i As Integer
            ' With no product type chosen, the grid is left unchanged.
            If FFProType = 0 Then
                Exit Sub
            End If
            ' Example: customers with FID 3 and 7 add columns FECust_3 and FECust_7, and FCustSel
            ' becomes ",0,0", so the insert supplies one zero per customer column.
            Dim FSql As String = "Create Table #Temp(FEID int ,FEIndex int ,FEItemNoID int,FEHeJi decimal(28,10) "
            For i = 0 To m_CustDt.Tables(0).Rows.Count - 1
                FSql = FSql & ",FECust_" & m_CustDt.Tables(0).Rows(i)("FID") & " decimal(28,14)"
                FCustSel = FCustSel & ",0"
            Next
            FSql = FSql & ") "
            ' FEID gets the passed bill ID and FEIndex and FEHeJi start at 0. Items with fdeleted
            ' equal to -151 are excluded.
            FSql = FSql & vbCrLf & "insert into #Temp select " & FID & ",0,FID,0 " & FCustSel & " from bsitem where fdeleted<>-151 and FHFenLeiid=" & FFProType & " and CHARINDEX('" & Replace(m_Trans.m_Bill.GetHeadText("FHBanCi_FName"), "'", "''") & "',FHShengChanTime)>0"
            FSql = FSql & vbCrLf & Fhejifield
            ' The create, insert and select run in one batch, so #Temp still exists for this
            ' select. The aliases match the grid's item columns.
            FSql = FSql & vbCrLf & " select b.fno FEItemNo,b.fhname FEItemNo_FEItemName,b.fid FEItemNo_FEItemNoID, * from #Temp a,bsitem b where a.FEItemNoID=b.fid "
            dt = GetDataSet(FSql, "DefaultTable")
            DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_DataTable = dt.Tables(0)
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Writes a whole 1101 or 1104 bill as one SQL batch: a header row plus one entry row for each
    ''' grid row with an item and each customer.
    ''' </summary>
    Private Sub SaveData()
        Try
            Dim FID As Integer
            If m_Trans.m_Bill.m_IsNewRecord Then
                ' A new bill takes its ID from GetMaxID on PelbeNorHPSCD, while an existing one
                ' keeps m_FID.
                FID = GetMaxID("PelbeNorHPSCD", 1)
            Else
                FID = m_Trans.m_Bill.m_FID
            End If
            Dim AllCol As Collection = DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetAllGridData
            ' Returns without saving when any row breaks the multiple-of-35 rule. The check has
            ' already shown its message.
            If CheckDangGaoShuLiang(AllCol) = False Then
                Exit Sub
            End If

            ' The date is reformatted to yyyy-MM-dd, and numeric IDs go through Val, so an empty
            ' ID is written as 0.
            Dim FSql As String = "insert into PelbeNorHPSCD(FID,FNo,FBiller,FParentID,FHDate,FHBanCiID,FHRemark,FHProTypeid) values(" & FID & ",'" & Replace(m_Trans.m_Bill.GetHeadText("FNo"), "'", "''") & "','" & GetUserName() & "',0,'" & Format(CDate(m_Trans.m_Bill.GetHeadText("FHDate")), "yyyy-MM-dd") & "'," & Val(m_Trans.m_Bill.GetHeadText("FHBanCi_FHBanCiID")) & ",'" & Replace(m_Trans.m_Bill.GetHeadText("FHRemark"), "'", "''") & "'," & Val(m_Trans.m_Bill.GetHeadText("FHProType_FHProTypeID")) & ")"
            Dim i, j As Integer
            For i = 1 To AllCol.Count
                ' Grid rows without an item ID write nothing.
                If Val(AllCol(i)("FEItemNo_FEItemNoID")) > 0 Then
                    For j = 0 To m_CustDt.Tables(0).Rows.Count - 1
                        ' FEIndex = customer count * (row - 1) + customer position + 1. With 4
                        ' customers, row 2 and the third customer give 4*1+2+1 = 7. Every entry
                        ' row repeats the row's FEHeJi.
                        FSql = FSql & vbCrLf & "insert into PelbeNorHPSCDEntry(FEID,FEIndex,FEItemNoID,FECustID,FEQty,FEHeJi) values(" & FID & "," & m_CustDt.Tables(0).Rows.Count * (i - 1) + j + 1 & "," & Val(AllCol(i)("FEItemNo_FEItemNoID")) & "," & m_CustDt.Tables(0).Rows(j)("FID") & "," & Val(AllCol(i)("FECust_" & m_CustDt.Tables(0).Rows(j)("FID"))) & "," & Val(AllCol(i)("FEHeJi")) & ")"
                    Next
                End If
            Next
            ' Rows with this ID are deleted ahead of the inserts in the same batch, so writing the
            ' bill again replaces it instead of duplicating it.
            Dim FSql1 As String = "delete from PelbeNorHPSCDEntry where feid=" & FID & " delete from PelbeNorHPSCD where fid=" & FID
            ExecNoReturn(FSql1 & vbCrLf & FSql)
            ' After this the bill counts as saved, and the next save goes to an update method.
            m_Trans.m_Bill.m_FID = FID
            m_Trans.m_Bill.m_IsNewRecord = False
            ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Updates an existing 1101 bill in place. Entry rows are matched by bill, item and customer,
    ''' so a pair that has no entry row is not added.
    ''' </summary>
    Private Sub UpdateData()
        Try
            Dim AllCol As Collection = DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetAllGridData
            If CheckDangGaoShuLiang(AllCol) = False Then
                Exit Sub
            End If
            ' The shift ID must be nonzero before anything is written.
            If Val(m_Trans.m_Bill.GetHeadText("FHBanCi_FHBanCiID")) = 0 Then
                ShowMsgBox("必须选择班次,保存失败", MsgBoxStyle.Critical)
                Exit Sub
            End If
            Dim FSql As String
            ' The product type is not written here, which matches its control being locked for
            ' existing bills.
            FSql = "update PelbeNorHPSCD set FBiller='" & GetUserName() & "',FHDate='" & Format(CDate(m_Trans.m_Bill.GetHeadText("FHDate")), "yyyy-MM-dd") & "',FHRemark='" & Replace(m_Trans.m_Bill.GetHeadText("FHRemark"), "'", "''") & "',FHBanCiID=" & Val(m_Trans.m_Bill.GetHeadText("FHBanCi_FHBanCiID")) & " where fid=" & m_Trans.m_Bill.m_FID
            Dim i, j As Integer
            For i = 1 To AllCol.Count
                If Val(AllCol(i)("FEItemNo_FEItemNoID")) > 0 Then
                    For j = 0 To m_CustDt.Tables(0).Rows.Count - 1
                        ' Each customer's cell becomes that customer's FEQty. The row total FEHeJi
                        ' is written onto every customer's entry.
                        FSql = FSql & vbCrLf & "update PelbeNorHPSCDEntry set FEQty=" & Val(AllCol(i)("FECust_" & m_CustDt.Tables(0).Rows(j)("FID"))) & ",FEHeJi=" & Val(AllCol(i)("FEHeJi")) & " where FEID=" & m_Trans.m_Bill.m_FID & " and FEItemNoID=" & Val(AllCol(i)("FEItemNo_FEItemNoID")) & " and FECustID=" & m_CustDt.Tables(0).Rows(j)("FID")
                    Next
                End If
            Next
            ExecNoReturn(FSql)
            ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Records what was actually sent for a 1104 bill and moves stock in ststoreqty by the change
    ''' in sent quantities.
    ''' </summary>
    Private Sub UpdateData1104()
        Try
            Dim AllCol As Collection = DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetAllGridData
            Dim FSql As String
            ' This runs first and adds back the quantities stored as sent before this save, summed
            ' per item.
            FSql = "update a set a.fqty=a.fqty+b.FESendQty from ststoreqty a,(select FEItemNoID,Sum(FESendQty) FESendQty from PelbeNorHPSCDEntry where feid=" & m_Trans.m_Bill.m_FID & " group by FEItemNoID ) b where a.fid=b.FEItemNoID"
            FSql = FSql & vbCrLf & "update PelbeNorHPSCD set FBiller='" & GetUserName() & "',FHDate='" & Format(CDate(m_Trans.m_Bill.GetHeadText("FHDate")), "yyyy-MM-dd") & "',FHRemark='" & Replace(m_Trans.m_Bill.GetHeadText("FHRemark"), "'", "''") & "',FHBanCiID=" & Val(m_Trans.m_Bill.GetHeadText("FHBanCi_FHBanCiID")) & " where fid=" & m_Trans.m_Bill.m_FID
            Dim i, j As Integer
            For i = 1 To AllCol.Count
                If Val(AllCol(i)("FEItemNo_FEItemNoID")) > 0 Then
                    For j = 0 To m_CustDt.Tables(0).Rows.Count - 1
                        ' Marks each entry as sent and stores the grid values. The match uses the
                        ' row's own FEID column, not m_FID.
                        FSql = FSql & vbCrLf & "update PelbeNorHPSCDEntry set FSESended=1, FESendQty=" & Val(AllCol(i)("FECust_" & m_CustDt.Tables(0).Rows(j)("FID"))) & ",FESendHeJi=" & Val(AllCol(i)("FEHeJi")) & ",FERuKu=" & Val(AllCol(i)("FERuKu")) & ",FEDiff=" & Val(AllCol(i)("FEDiff")) & ",FEBaoFei=" & Val(AllCol(i)("FEBaoFei")) & "  where FEID=" & Val(AllCol(i)("FEID")) & " and FEItemNoID=" & Val(AllCol(i)("FEItemNo_FEItemNoID")) & " and FECustID=" & m_CustDt.Tables(0).Rows(j)("FID")
                    Next
                End If
            Next
            ' Subtracts the newly stored sent totals. Example: an item sent 10 before and 15 now
            ' gets +10 and then -15, a net change of -5, so saving again never counts twice.
            FSql = FSql & vbCrLf & "update a set a.fqty=a.fqty-b.FESendQty from ststoreqty a,(select FEItemNoID,Sum(FESendQty) FESendQty from PelbeNorHPSCDEntry where feid=" & m_Trans.m_Bill.m_FID & " group by FEItemNoID ) b where a.fid=b.FEItemNoID"
            ExecNoReturn(FSql)
            ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Loads an existing bill into the grid, and the head too when no shift filter is given. It
    ''' pivots the per-customer entry rows back into one row per item with a FECust_ column per
    ''' customer.
    ''' </summary>
    Private Sub FillDataEx(ByVal FID As Integer, Optional ByVal BANCI As String = "")
        Try
            Dim dt, dt1 As DataSet
            Dim FCustSel As String = ""
            Dim Fhejifield As String = ""
            Dim i As Integer
            ' The bill is marked as existing before the query runs, so a later save updates it
            ' instead of inserting it.
            m_Trans.m_Bill.m_IsNewRecord = False
            m_Trans.m_Bill.m_FID = FID
            dt1 = GetDataSet("select * from bscust order by fno", "DefaultTable")
            Dim FSql As String = "Create Table #Temp(FEID int ,FEIndex int ,FEItemNoID int,FEHeJi decimal(28,10),FEOrderQty decimal(28,14),FERuKu decimal(28,14) ,FEDiff decimal(28,14),FSESended smallint ,FEBaoFei decimal(28,14)"
            For i = 0 To dt1.Tables(0).Rows.Count - 1
                FSql = FSql & ",FECust_" & dt1.Tables(0).Rows(i)("FID") & " decimal(28,14)"
                FCustSel = FCustSel & ",0"
                ' 1101 shows the ordered FEQty. 1104 shows FEQty until the entry is sent, and
                ' FESendQty after that.
                If m_Trans.m_Bill.m_TempID = 1101 Then
                    Fhejifield = Fhejifield & vbCrLf & "update a set a.FECust_" & dt1.Tables(0).Rows(i)("FID") & "=b.feqty  from #Temp a,PelbeNorHPSCDEntry b  where b.FECustID=" & dt1.Tables(0).Rows(i)("FID") & " and a.FEItemNoID=b.FEItemNoID and a.feid=b.feid"
                Else
                    Fhejifield = Fhejifield & vbCrLf & "update a set a.FECust_" & dt1.Tables(0).Rows(i)("FID") & "=(case when a.FSESended=0 then b.feqty else b.FESendQty end) from #Temp a,PelbeNorHPSCDEntry b  where b.FECustID=" & dt1.Tables(0).Rows(i)("FID") & " and a.FEItemNoID=b.FEItemNoID and a.feid=b.feid"
                End If

            Next
            FSql = FSql & ") "
            If m_Trans.m_Bill.m_TempID = 1101 Then
                ' DISTINCT folds the per-customer entry rows into one row per item. This relies on
                ' SaveData and UpdateData1104 writing the same item-level values onto every
                ' customer's row.
                FSql = FSql & vbCrLf & "insert into #Temp select distinct b.feid,0,b.FEItemNoID,b.FEHeJi,0,b.FERuKu,b.FEDiff,b.FSESended ,0" & FCustSel & " from PelbeNorHPSCD a,PelbeNorHPSCDEntry b where a.fid=b.feid and a.fid=" & FID
            Else
                ' For 1104, FEOrderQty keeps the ordered FEHeJi, and FEHeJi shows the sent total
                ' once the entry is sent. The cell-changed handler compares FERuKu against
                ' FEOrderQty.
                FSql = FSql & vbCrLf & "insert into #Temp select distinct b.feid,0,b.FEItemNoID,(case when b.FSESended=0 then b.FEHeJi else b.FESendHeJi end) FEHeJi,b.FEHeJi,b.FERuKu,b.FEDiff,b.FSESended,b.FEBaoFei" & FCustSel & " from PelbeNorHPSCD a,PelbeNorHPSCDEntry b where a.fid=b.feid and a.fid=" & FID
            End If

            If BANCI = "" Then
                If m_Trans.m_Bill.m_TempID = 1101 Then
                    ' The *= joins are the older outer-join syntax, so a header without a matching
                    ' shift or product type still returns its rows.
                    FSql = FSql & vbCrLf & Fhejifield & vbCrLf & " select b.fno FEItemNo,b.fhname FEItemNo_FEItemName,b.fid FEItemNo_FEItemNoID,c.FHBanCiID FHBanCi_FHBanCiID,d.fname FHBanCi_FName,d.fno FHBanCi ,c.FHProTypeID FHProType_FHProTypeID,e.fname FHProType_FName,e.fno FHProType ,a.*, c.* from #Temp a,bsitem b ,PelbeNorHPSCD c,bssubmessage d ,bssubmessage e  where a.FEItemNoID=b.fid and a.feid=c.fid and  c.FHBanCiID*=d.fid and c.FHProTypeID*=e.fid"
                Else
                    FSql = FSql & vbCrLf & Fhejifield & vbCrLf & " select b.fno FEItemNo,b.fhname FEItemNo_FEItemName,b.fid FEItemNo_FEItemNoID,a.*, c.* from #Temp a,bsitem b ,PelbeNorHPSCD c where a.FEItemNoID=b.fid and a.feid=c.fid"
                End If
            Else
                ' With a shift given, only items whose FHSHSJ contains that shift text are listed.
                FSql = FSql & vbCrLf & Fhejifield & vbCrLf & " select c.fno FNo, b.fno FEItemNo,b.fhname FEItemNo_FEItemName,b.fid FEItemNo_FEItemNoID, FERuKu, FEDiff,a.*, c.* from #Temp a,bsitem b ,PelbeNorHPSCD c where a.FEItemNoID=b.fid and a.feid=c.fid  and CHARINDEX('" & Replace(BANCI, "'", "''") & "',b.FHSHSJ)>0"
            End If

            dt = GetDataSet(FSql, "DefaultTable")
            If BANCI = "" Then
                ' Head fields come from the first row. A bill with no entry rows makes Rows(0)
                ' throw, and the catch below reports the exception.
                m_Trans.m_Bill.SetHeadCtlText("FNo", dt.Tables(0).Rows(0)("FNo"))
                m_Trans.m_Bill.SetHeadCtlText("FBiller", dt.Tables(0).Rows(0)("FBiller"))
                m_Trans.m_Bill.SetHeadCtlText("FHDate", dt.Tables(0).Rows(0)("FHDate"))
                m_Trans.m_Bill.SetHeadCtlText("FHRemark", dt.Tables(0).Rows(0)("FHRemark"))
                If m_Trans.m_Bill.m_TempID = 1101 Then
                    m_Trans.m_Bill.SetHeadCtlText("FHBanCi_FName", GetDsValue(dt, 0, "FHBanCi_FName"))
                    m_Trans.m_Bill.SetHeadCtlText("FHBanCi_FHBanCiID", GetDsValue(dt, 0, "FHBanCi_FHBanCiID"))
                    m_Trans.m_Bill.SetHeadCtlText("FHBanCi", GetDsValue(dt, 0, "FHBanCi"))
                    m_Trans.m_Bill.SetHeadCtlText("FHProType_FName", GetDsValue(dt, 0, "FHProType_FName"))
                    m_Trans.m_Bill.SetHeadCtlText("FHProType_FHProTypeID", GetDsValue(dt, 0, "FHProType_FHProTypeID"))
                    m_Trans.m_Bill.SetHeadCtlText("FHProType", GetDsValue(dt, 0, "FHProType"))
                End If
            End If
            DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_DataTable = dt.Tables(0)
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Sums the current row's cells whose template MapName contains "FECust" into FEHeJi. Example:
    ''' 10 and 2.5 give 12.5.
    ''' </summary>
    Private Sub SumQty()
        Try
            Dim Qty As Double
            Dim i As Integer
            For i = 0 To m_Trans.m_Bill.DG.m_BsTemplateDs.Tables(0).Rows.Count - 1
                If m_Trans.m_Bill.DG.m_BsTemplateDs.Tables(0).Rows(i)("MapName").ToString.IndexOf("FECust") <> -1 Then
                    Qty = Qty + Val(DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).GetGridCurrentRowCellValue(m_Trans.m_Bill.DG.m_BsTemplateDs.Tables(0).Rows(i)("MapName")))
                End If
            Next
            DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).SetGridCurrentRowCellText("FEHeJi", RoundDec(Qty, 2).ToString)
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the 1043 requirement lines for department FID from FenveTraMrpMaoXuQiu. FEQty and
    ''' FEYingLing both start at the summed need, and FEYue holds the department balance.
    ''' </summary>
    Private Sub FillHongPeiLingLiaoData(ByVal FID As Integer)
        Try
            Dim DataTrans As New QueryTrans
            ' Department 0 empties the grid.
            If FID = 0 Then
                DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_DataTable = Nothing
                Exit Sub
            End If
            Dim FSql As String = "select 0 FEAmount,'' FEBatchNo,0 FEID,0 FEIndex,b.fno FEItemNo,b.fhname FEItemNo_FEItemName,b.fid FEItemNo_FEItemNoID,b.fhmoudle FEItemNo_FEMoudle"
            FSql = FSql & vbCrLf & ",b.fhunit FEItemNo_FEUnit,a.fhqty FEQty,'' FEStNo,'' FEStNo_FEStName,0 FEStNo_FEStNoID,a.fhqty FEYingLing,isnull(f.FHQty,0) FEYue from ("
            FSql = FSql & vbCrLf & "select FHItemID,sum(a.FHQty) FHQty ,e.fid fhdeptnoid"
            FSql = FSql & vbCrLf & "from FenveTraMrpMaoXuQiu a inner join PelbeNorHPSCD b on a.fhbillid=b.fid "
            ' Only items in category 0 or 49 are included, and the BOM's department must be the
            ' requested one.
            FSql = FSql & vbCrLf & "inner join bsitem c  on a.FHItemID=c.fid and ( c.FHFenLeiID=0 or c.FHFenLeiID=49) "
            FSql = FSql & vbCrLf & "inner join bsbom d on a.fhbomid=d.fid"
            FSql = FSql & vbCrLf & "inner join BsBuMen e on d.fhdeptid=e.fid"
            ' Date and shift both come from the PelbeNorHPSCD row with the highest FID, so the
            ' lines cover that bill's date and shift.
            FSql = FSql & vbCrLf & "where b.FHDate = (select top 1 FHDate from PelbeNorHPSCD order by FID desc) "
            FSql = FSql & vbCrLf & "and b.FHBanCiID=(select top 1 FHBanCiID from PelbeNorHPSCD order by FID desc) and e.fid=" & FID & " group by FHItemID,e.fid) "
            FSql = FSql & vbCrLf & "a inner join bsitem b on a.FHItemID=b.fid"
            ' The left join keeps items that have no PelbeNorDeptStore row, and isnull above then
            ' shows their balance as 0.
            FSql = FSql & vbCrLf & "left join PelbeNorDeptStore f on  a.fhdeptnoid=f.fhdeptnoid and b.fid=f.FHItemNoID and  a.fhqty>0 "
            DirectCast(m_Trans.m_Bill.DG, PelbeNorDataGridView).m_DataTable = GetDataSet(FSql, "DefaultTable").Tables(0)
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    Private Sub m_Trans_AEvHeadComboboxSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadComboboxSelectedIndexChanged
        Try
            '班次
            If m_Trans.m_Bill.m_TempID = 1104 Then
                FillDataEx(m_Trans.m_Bill.m_FID, m_Trans.m_Bill.GetHeadText("FHBanCi_FName"))
            End If
            If m_Trans.m_Bill.m_TempID = 1101 Then
                ' For 1101, only the product type and shift combos rebuild the grid. Both feed the
                ' item filter in FillData.
                If sender.name = "FHProType_FName" Or sender.name = "FHBanCi_FName" Then
                    FillData(m_Trans.m_Bill.m_ParCol("BillID"), Val(m_Trans.m_Bill.GetHeadText("FHProType_FHProTypeID")))
                End If
            End If
        Catch ex As System.Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextboxLeaveEnd
        If m_Trans.m_Bill.m_TempID = 1043 And g_AccountType = "FenveTra" Then
            ' Only new bills load the requirement lines, so an existing bill's grid is never
            ' overwritten by leaving the field.
            If sender.name = "FHDeptNo" And m_Trans.m_Bill.m_IsNewRecord Then
                FillHongPeiLingLiaoData(Val(m_Trans.m_Bill.GetHeadText("FHDeptNo_FHDeptNoID")))
            End If
        End If
    End Sub

    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        Try
            ' Appends SQL for the platform to run around its save of a 1043 bill. The before-part
            ' subtracts the stored bill's per-department and per-item sum of feqty minus
            ' FEYIngLing, and the after-part adds the new sum. Example: 2 before and 5 after give
            ' a net change of +3.
            If m_Trans.m_Bill.m_TempID = 1043 And g_AccountType = "FenveTra" Then
                Dim FSql As String
                FSql = "insert into PelbeNorDeptStore(FBiller,FParentID,FHDeptNoID,FHQty,FHItemNoID)"
                ' Items in category 0 or 49 that have no PelbeNorDeptStore row for any department
                ' get one with department 163 and quantity 0.
                FSql = FSql & vbCrLf & "select 'Admin',0,163,0,fid from bsitem where fid not in (select FHItemNoID from PelbeNorDeptStore) and  ( FHFenLeiID=0 or FHFenLeiID=49)"
                FSql = FSql & vbCrLf & "update a set  a.fhqty=a.fhqty-b.feqty from PelbeNorDeptStore a,(select a.FHDeptNoid,b.feitemnoid,sum(b.feqty-FEYIngLing) feqty from StStoreOut a,StStoreOutEntry b where a.fid=b.feid and a.fid=" & m_Trans.m_Bill.m_FID & " group by  a.FHDeptNoid,b.feitemnoid) b"
                FSql = FSql & vbCrLf & "where(a.FHDeptNoid = b.FHDeptNoid And a.fhitemnoid = b.feitemnoid)"
                ' This is appended to SQL already queued by the platform, so other handlers'
                ' statements are kept.
                m_Trans.m_Bill.m_SaveSqlBefore = m_Trans.m_Bill.m_SaveSqlBefore + vbCrLf + FSql
                FSql = "update a set  a.fhqty=a.fhqty+b.feqty from PelbeNorDeptStore a,(select a.FHDeptNoid,b.feitemnoid,sum(b.feqty-FEYIngLing) feqty from StStoreOut a,StStoreOutEntry b where a.fid=b.feid and a.fid=" & m_Trans.m_Bill.m_FID & " group by  a.FHDeptNoid,b.feitemnoid) b"
                FSql = FSql & vbCrLf & "where(a.FHDeptNoid = b.FHDeptNoid And a.fhitemnoid = b.feitemnoid)"
                m_Trans.m_Bill.m_SaveSqlAfter = m_Trans.m_Bill.m_SaveSqlAfter + vbCrLf + FSql
            End If
        Catch ex As Exception
            ' Any failure while building the SQL cancels the save.
            bCancel = True
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Blocks a save when an item of category 26 has a row total FEHeJi that is not a multiple of
    ''' 35. Example: 100 Mod 35 = 30, so the message suggests 105 or 70. Any exception also returns
    ''' False.
    ''' </summary>
    Private Function CheckDangGaoShuLiang(ByRef Col As Collection) As Boolean
        Try
            Dim FSql As String
            FSql = "select * from bsitem where FHFenLeiID=26"
            Dim DmItem As DataSet = GetDataSet(FSql, "DefaultTable")
            Dim i As Integer
            Dim icurindex As Integer
            For i = 1 To Col.Count
                ' GetDsIndex returns -1 when the row's item is not in category 26, and such rows
                ' are not checked.
                icurindex = GetDsIndex(DmItem, Col(i)("FEItemNo_FEItemNoID").ToString, "FID")
                If icurindex >= 0 Then
                    If Col(i)("FEHeJi") Mod 35 <> 0 Then
                        ShowMsgBox(Col(i)("FEItemNo_FEItemName") & "的数量不是35的倍数,不能保存，建议生产数量" & (Col(i)("FEHeJi") - Col(i)("FEHeJi") Mod 35 + 35).ToString & "或" & (Col(i)("FEHeJi") - Col(i)("FEHeJi") Mod 35).ToString, MsgBoxStyle.Critical)
                        Return False
                    End If
                End If
            Next

            Return True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Linear search of the first table that returns the index of the first row whose field equals
    ''' FKey, or -1, which includes the case of an empty table. The comparison is late-bound between
    ''' the field value and the key string.
    ''' </summary>
    Private Function GetDsIndex(ByVal Ds As DataSet, ByVal FKey As String, ByVal FieldName As String) As Integer
        Dim i As Integer
        For i = 0 To Ds.Tables(0).Rows.Count - 1
            If Ds.Tables(0).Rows(i)(FieldName) = FKey Then
                Return i
            End If
        Next
        Return -1
    End Function


End Class
