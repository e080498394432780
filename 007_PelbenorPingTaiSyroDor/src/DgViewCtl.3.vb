' Provides the grid actions for the control's bound result set m_Ds: deleting, approving and
' un-approving the selected bills, generating downstream bills from the selection, and opening
' linked views of source or destination bills. Each action reads the selection from DG. It maps
' rows back to m_Ds either through the FID cell or through the row header number minus one.
' Delete, approve and un-approve end by calling Reflash to reload the grid. CreateBill and
' ViewDown share m_BsSelBillsDs, which whichever runs first loads and caches. GetOrderStrForRpt
' appends a descending marker to a field expression when the report's sort settings ask for it.
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.GalriFen

Partial Public Class DgViewCtl
    Inherits UserControl

    ''' <summary>
    ''' Right code that CheckRightEx checks once for the whole batch before any bill is deleted; it
    ''' is public, so the host sets it.
    ''' </summary>
    Public m_DeleteRight As String
    ''' <summary>
    ''' Destination bill types configured for m_TempID. It is loaded on first need and not reloaded
    ''' here, so it reflects m_TempID as it was at first load.
    ''' </summary>
    Private m_BsSelBillsDs As DataSet


    ''' <summary>
    '''  把查询条件(Fstr)加排序处理
    ''' </summary>
    ''' <param name="Fstr">查询字符串</param>
    ''' <param name="FieldName">开始排序的字段名</param>
    ''' <param name="Ht">排序的Hashtable</param>
    ''' <returns>返回 String</returns>
    ''' <remarks></remarks>

    Private Function GetOrderStrForRpt(ByVal Fstr As String, ByVal FieldName As String, ByVal Ht As Hashtable) As String
        ' Every non-matching path returns an empty string. If an exception is caught, the message
        ' is shown and the function falls off its end, returning Nothing.
        Try
            '1.0 判断是否有排序,没有就返回
            If Ht Is Nothing Then
                Return ""
            End If
            ' Ht("Order") is expected to be a 1-based Collection whose items are indexed by
            ' "MapName" and "OrderDesc".
            If Ht.Contains("Order") Then
                Dim OrderCol As Collection = Ht("Order")
                '没有需要排序的段列,返回
                If OrderCol.Count = 0 Then
                    Return ""
                End If
                '如果有排序,则需要整理,取出源查询的字串,加上排序
                For i As Integer = 1 To OrderCol.Count
                    ' The first matching entry wins. For example, FieldName "FDate" with OrderDesc
                    ' "1" returns Fstr & " desc ", while any other OrderDesc returns Fstr
                    ' unchanged.
                    If FieldName = OrderCol(i)("MapName") Then
                        If OrderCol(i)("OrderDesc") = "1" Then
                            Return Fstr & " desc "
                        Else
                            Return Fstr
                        End If
                    End If
                Next

            Else
                Return ""
            End If
            ' No sort entry names FieldName, so this field adds nothing to the ordering.
            Return ""

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function

    Private Sub Delete()
        Try
            '暂时使用
            Dim IdList As String = ""
            Dim BillNo As String = ""
            If DG.SelectedRows Is Nothing Then
                Exit Sub
            End If
            If DG.SelectedRows Is Nothing Then
                ShowMsgBox("请选中要删除的行", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim NowFid As String
            For i As Integer = 0 To DG.SelectedRows.Count - 1
                ' The header cell holds a 1-based row number, so minus one gives the index into
                ' m_Ds.Tables(0); this relies on grid rows and table rows being in the same order.
                NowFid = "#" & m_Ds.Tables(0).Rows(Val(DG.SelectedRows(i).HeaderCell.Value) - 1).Item("FID") & "#"
                If IdList = "" Then
                    IdList = NowFid
                    ' BillNo gathers the bill numbers, prefixed once with "单号:", so CheckRightEx
                    ' can name the bills concerned.
                    BillNo = "单号:" & GetBillNo(m_Ds, m_Ds.Tables(0).Rows(Val(DG.SelectedRows(i).HeaderCell.Value) - 1).Item("FID"))
                Else
                    ' Several grid rows can carry the same FID. Only the first is kept, so the
                    ' prompt counts distinct bills rather than selected rows.
                    If IdList.IndexOf(NowFid) = -1 Then
                        IdList = IdList & "," & NowFid
                        BillNo = BillNo & "," & GetBillNo(m_Ds, m_Ds.Tables(0).Rows(Val(DG.SelectedRows(i).HeaderCell.Value) - 1).Item("FID"))
                    End If
                End If
            Next
            If IdList = "" Then
                ShowMsgBox("还没有选中要删除的行", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' For example, "#5#,#9#" splits into two items, and the prompt then reports 2 bills.
            Dim Fids As String() = IdList.Split(",")

            '判断是否可以
            Dim Ans As MsgBoxResult = ShowMsgBox("总共将删除: " & Fids.Length & " 张单据.点<是>确认删除,点<否>取消删除", MsgBoxStyle.YesNo)
            If Ans = MsgBoxResult.No Then
                Exit Sub
            End If

            If CheckRightEx(m_DeleteRight, m_RightListDs, m_RightGrandDs, False, BillNo) = False Then
                Exit Sub
            End If

            Dim Fid As Integer
            For i As Integer = 0 To Fids.Length - 1
                ' Stripping the hashes turns "#9#" back into the number 9.
                Fid = Val(Fids(i).ToString.Replace("#", ""))
                ' Takes the first table row with this FID. A row-rights failure leaves bills
                ' already deleted in this loop in place and exits without Reflash.
                If CheckRightRowEdit(m_Ds.Tables(0).Select("FID=" & Fid)(0), m_TempID, m_BsTemplateDs, m_RightDataRow, Nothing) = False Then
                    ShowMsgBox("没有行授权,不能删除当前单据", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                ' A failed deletion stops the remaining bills, but the grid is still refreshed
                ' below.
                If DeleteOneRow(Fid) = False Then
                    Exit For
                End If


            Next
            Reflash()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub CheckBill()
        Try
            Dim Flag As Boolean
            If DG.SelectedRows Is Nothing Then
                Exit Sub
            End If
            ' TempId remembers the last FID handled, so consecutive selected rows of one bill are
            ' approved once; only adjacent repeats are skipped.
            Dim TempId As Integer = 0
            ' This is -1 when the grid has no FNo column. In that case the bill number passed on
            ' is empty and failure messages cite the row header instead.
            Dim ColAns As Integer = GetCtlIndex(DG.m_HeadCol, "FNo")
            Dim i As Integer
            For i = 0 To DG.SelectedRows.Count - 1

                If TempId <> Val(DG.SelectedRows(i).Cells("FID").Value) Then
                    If ColAns = -1 Then
                        ' The first failure stops the loop, so i still indexes the failing row
                        ' when the message below is built.
                        If checkbillOneRow(Val(DG.SelectedRows(i).Cells("FID").Value), "") = False Then
                            Flag = True
                            Exit For
                        End If
                    Else
                        If checkbillOneRow(Val(DG.SelectedRows(i).Cells("FID").Value), DG.SelectedRows(i).Cells("FNo").Value) = False Then
                            Flag = True
                            Exit For
                        End If
                    End If

                    TempId = Val(DG.SelectedRows(i).Cells("FID").Value)
                End If

            Next
            ' Flag is set only on a failure; otherwise it keeps its default of False.
            If Flag = True Then
                If ColAns = -1 Then
                    ShowMsgBox("审核完成,但是第:" & DG.SelectedRows(i).HeaderCell.Value & "行审核失败", MsgBoxStyle.OkOnly)
                Else
                    ShowMsgBox("审核完成,但是单号:" & DG.SelectedRows(i).Cells("FNo").Value & "审核失败", MsgBoxStyle.OkOnly)
                End If
            Else
                ShowMsgBox("审核成功", MsgBoxStyle.OkOnly)
            End If
            Reflash()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub CreateBill()
        Try

            Dim ColFCol As New Collection
            '生成单据，用户选中行
            If DG.SelectedRows Is Nothing Then
                Exit Sub
            End If
            If m_Ds Is Nothing Then
                ShowMsgBox("没有需要生成的单据", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If m_Ds.Tables(0).Rows.Count = 0 Then
                ShowMsgBox("没有需要生成的单据", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            '判断是否有可以生成的单据
            If m_BsSelBillsDs Is Nothing Then
                ' Lists the enabled (FHSelected=1) destination types for the current template as
                ' source, joining bstransaction twice to get both the destination and the source
                ' type.
                Dim Filter As String = "select a.*,b.FType FDestBillType,b.FDescription,c.FType FSourBillType from BsSelBills a,bstransaction b,bstransaction c where a.FHDestType=b.fid  and a.FHSourType=c.fid and a.FHSourType=" & m_TempID & " and a.FHSelected=1"
                m_BsSelBillsDs = GetDataSet(Filter, "DefaultTable")
            End If
            ' With no configured destination type, the action ends without a message.
            If m_BsSelBillsDs.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If
            If DG.SelectedRows.Count = 0 Then
                Exit Sub
            End If

            '将所有的单据存放在ColFCol中，key=fid,ColCol=FEcol(key=FEID,FEIndex)
            Dim Ht As Hashtable
            Dim FID As Integer
            Dim j As Integer
            Dim Rew As Integer

            '添加统计性质的判断
            If m_FType = FTypeRptType.RptTypeType5 Then
                Dim m_DsPrint As DataSet
                ' Working on a copy keeps the deletions below from touching m_Ds.
                m_DsPrint = m_Ds.Copy
                ' Grid row index m is used as the table row index. Unselected rows are marked
                ' deleted, and AcceptChanges then removes them, leaving only the selected rows.
                For m As Integer = DG.RowCount - 1 To 0 Step -1

                    If DG.Rows(m).Selected Then
                        Continue For
                    End If

                    m_DsPrint.Tables(0).Rows(m).Delete()
                Next
                m_DsPrint.AcceptChanges()


                ' With exactly one destination type it is used directly, without asking the user.
                If m_BsSelBillsDs.Tables(0).Rows.Count = 1 Then
                    CreateBillForRpt(m_DsPrint, m_BsSelBillsDs.Tables(0).Rows(0))
                    Exit Sub
                End If


                Dim BsCol As New Collection
                BsCol.Add(PackageHeadText("FDestBillType", "类型", False, 1, False, Nothing, 4, 1, ""))
                BsCol.Add(PackageHeadText("FDescription", "单据类型", False, 1, True, Nothing, 4, 1, ""))


                Dim NewRow As DataRow
                ' Shows the destination types in a two-column pick list. Generation goes ahead
                ' only when j comes back as 1.
                NewRow = ClsSelectItem.SelectItem(BsCol, m_BsSelBillsDs, "SelBill", j)
                If j <> 1 Then
                    Exit Sub
                End If
                CreateBillForRpt(m_DsPrint, NewRow)
                Exit Sub
            End If

            For i As Integer = 0 To DG.SelectedRows.Count - 1
                Rew = DG.SelectedRows(i).Index
                Ht = New Hashtable
                ' The FID is stored under both the FID and FEID keys.
                Ht("FID") = Val(DG.SelectedRows(i).Cells("FID").Value)
                Ht("FEID") = Val(DG.SelectedRows(i).Cells("FID").Value)
                ' Without an FEIndex column every row gets 0, so the de-duplication below leaves
                ' one entry per bill.
                If GetCtlIndex(DG.m_HeadCol, "FEIndex") <> -1 Then
                    Ht("FEIndex") = Val(DG.SelectedRows(i).Cells("FEIndex").Value)
                Else
                    Ht("FEIndex") = 0
                End If
                ColFCol.Add(Ht)
            Next
            ' For each position j, items from the end down to j+1 with the same FID and FEIndex
            ' are removed. Going backwards keeps Remove from shifting unvisited items. For
            ' example, (5,1),(5,1),(5,2) becomes (5,1),(5,2).
            j = 1
            Dim Flag As Boolean = True

            '去掉重复的行
            While Flag = True
                ' The collection is 1-based and holds at least one item, because a selection of
                ' zero rows has already exited.
                FID = ColFCol(j).Item("FID")
                Rew = ColFCol(j).Item("FEIndex")
                For i As Integer = ColFCol.Count To j + 1 Step -1
                    If FID = ColFCol(i).Item("FID") And Rew = ColFCol(i).Item("FEIndex") Then
                        ColFCol.Remove(i)
                    End If

                Next

                j = j + 1

                If j > ColFCol.Count Then
                    Flag = False
                End If
            End While


            If ColFCol.Count = 0 Then
                Exit Sub
            End If

            ' This is the same single-type shortcut as the report branch above.
            If m_BsSelBillsDs.Tables(0).Rows.Count = 1 Then
                CreateBillGetData(ColFCol, m_BsSelBillsDs.Tables(0).Rows(0))
                Exit Sub
            End If

            Dim BsColll As New Collection
            BsColll.Add(PackageHeadText("FDestBillType", "类型", False, 1, False, Nothing, 4, 1, ""))
            BsColll.Add(PackageHeadText("FDescription", "单据类型", False, 1, True, Nothing, 4, 1, ""))


            Dim NewRow1 As DataRow
            NewRow1 = ClsSelectItem.SelectItem(BsColll, m_BsSelBillsDs, "SelBill", j)
            If j <> 1 Then
                Exit Sub
            End If
            CreateBillGetData(ColFCol, NewRow1)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    '向下查看
    Public Sub ViewDown()
        Try
            Dim FilterCol As Collection
            Dim NewHt As Hashtable
            If m_Ds Is Nothing Then
                Exit Sub
            End If

            If m_Ds.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If
            If DG.SelectedRows Is Nothing Then
                Exit Sub
            End If
            ' A linked view is built around exactly one source bill.
            If DG.SelectedRows.Count > 1 Then
                ShowMsgBox("只能选定一行", MsgBoxStyle.Critical)
                Exit Sub
            End If

            Dim i As Integer
            Dim TabCol As New Collection
            Dim Hts As Hashtable
            Dim FilterStr As String


            '设置分割的点
            If m_BsSelBillsDs Is Nothing Then
                ' This is the same query as in CreateBill with the columns reordered; whichever
                ' method runs first fills the shared cache.
                FilterStr = "select a.*,c.FType FSourBillType,b.FDescription,b.FType FDestBillType from BsSelBills a,bstransaction b,bstransaction c where a.FHDestType=b.fid and a.FHSourType=c.fid and a.FHSourType=" & m_TempID & " and a.FHSelected=1"
                m_BsSelBillsDs = GetDataSet(FilterStr, "DefaultTable")
            End If

            Hts = New Hashtable
            ' Builds one tab per destination type. Its filters match header FHSourID or entry
            ' FESourID against the selected FID, and the source type against m_TempID, each filter
            ' carrying " and " as its connector.
            For i = 0 To m_BsSelBillsDs.Tables(0).Rows.Count - 1
                NewHt = New Hashtable()
                NewHt("TempID") = m_BsSelBillsDs.Tables(0).Rows(i).Item("FHDestType")
                FilterCol = New Collection
                ' The FID is read from the grid cell here, not through the header row number.
                FilterCol.Add(PackageFilter("源单ID", "=", Val(DG.SelectedRows(0).Cells("FID").Value).ToString, "FHSourID", 2, "", TemplateParaType.keyValue, "", " and ", "", ""))
                FilterCol.Add(PackageFilter("源单类型", "=", m_TempID.ToString, "FHSourTypeName_FHSourTypeID", 2, "", TemplateParaType.keyValue, "", " and ", "", ""))
                FilterCol.Add(PackageFilter("源单ID", "=", Val(DG.SelectedRows(0).Cells("FID").Value).ToString, "FESourID", 2, "", TemplateParaType.keyValue, "", " and ", "", ""))
                FilterCol.Add(PackageFilter("源单类型", "=", m_TempID.ToString, "FESourTypeName_FESourTypeID", 2, "", TemplateParaType.keyValue, "", " and ", "", ""))
                NewHt("PelbeNorLianChaFillData") = 1
                NewHt("Filter") = FilterCol
                TabCol.Add(NewHt)
            Next

            Hts("TabCol") = TabCol
            Hts("PelbeNorLianChaFillData") = 1
            Dim clspub As New ClsPub
            ' ShowFrom receives the tab list and the fill flag in Hts; the other arguments are
            ' passed as shown.
            clspub.ShowFrom(Nothing, True, "LianCha", -119, Hts)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub ViewUp()
        Try
            '向上查看
            If m_Ds Is Nothing Then
                Exit Sub
            End If

            If m_Ds.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If
            If DG.SelectedRows Is Nothing Then
                Exit Sub
            End If
            If DG.SelectedRows.Count > 1 Then
                ShowMsgBox("只能选定一行", MsgBoxStyle.Critical)
                Exit Sub
            End If

            Dim TabCol As New Collection

            '设置分割的点
            Dim Hts As New Hashtable, NewHt As Hashtable
            NewHt = New Hashtable
            Dim FilterCol As Collection

            ' The header-level source type column is tried first, and the entry-level column only
            ' when the header one is absent. A value of 0 means the row has no source, and nothing
            ' opens.
            If DG.Columns.Contains("FHSourTypeName_FHSourTypeID") = True Then
                ' The row is located through the header number minus one, as in Delete.
                NewHt("TempID") = m_Ds.Tables(0).Rows(Val(DG.SelectedRows(0).HeaderCell.Value) - 1).Item("FHSourTypeName_FHSourTypeID")

                If NewHt("TempID") = 0 Then
                    Exit Sub
                End If
            ElseIf DG.Columns.Contains("FESourTypeName_FESourTypeID") = True Then
                NewHt("TempID") = m_Ds.Tables(0).Rows(Val(DG.SelectedRows(0).HeaderCell.Value) - 1).Item("FESourTypeName_FESourTypeID")

                If NewHt("TempID") = 0 Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            FilterCol = New Collection
            ' Each available source-id column adds a filter on FID, so when both columns exist,
            ' both filters are added.
            If GetCtlIndex(DG.m_HeadCol, "FHSourID") <> -1 Then
                FilterCol.Add(PackageFilter("源单ID", "=", m_Ds.Tables(0).Rows(Val(DG.SelectedRows(0).HeaderCell.Value) - 1).Item("FHSourID").ToString, "FID", 2, "", TemplateParaType.keyValue, "", " and ", "", ""))
            End If
            If GetCtlIndex(DG.m_HeadCol, "FESourID") <> -1 Then
                FilterCol.Add(PackageFilter("源单ID", "=", m_Ds.Tables(0).Rows(Val(DG.SelectedRows(0).HeaderCell.Value) - 1).Item("FESourID").ToString, "FID", 2, "", TemplateParaType.keyValue, "", " and ", "", ""))
            End If
            NewHt("PelbeNorLianChaFillData") = 1
            NewHt("Filter") = FilterCol
            TabCol.Add(NewHt)


            Hts("TabCol") = TabCol
            Hts("PelbeNorLianChaFillData") = 1
            Dim clspub As New ClsPub
            clspub.ShowFrom(Nothing, True, "LianCha", -119, Hts)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UnCheckBill()
        Try
            Dim Flag As Boolean
            If DG.SelectedRows Is Nothing Then
                Exit Sub
            End If
            ' TempId skips adjacent rows of the same bill, so each bill is un-approved once.
            Dim TempId As Integer = 0
            Dim ColAns As Integer = GetCtlIndex(DG.m_HeadCol, "FNo")
            Dim i As Integer
            For i = 0 To DG.SelectedRows.Count - 1

                If TempId <> Val(DG.SelectedRows(i).Cells("FID").Value) Then
                    If ColAns = -1 Then
                        ' The first failure stops the loop, leaving i on the failing row for the
                        ' message.
                        If UnCheckBillOneRow(Val(DG.SelectedRows(i).Cells("FID").Value), "") = False Then
                            Flag = True
                            Exit For
                        End If
                    Else
                        If UnCheckBillOneRow(Val(DG.SelectedRows(i).Cells("FID").Value), DG.SelectedRows(i).Cells("FNo").Value) = False Then
                            Flag = True
                            Exit For
                        End If
                    End If

                    TempId = Val(DG.SelectedRows(i).Cells("FID").Value)
                End If

            Next
            ' As in CheckBill, Flag is True only when a bill failed, and the message names either
            ' its row header or its FNo.
            If Flag = True Then
                If ColAns = -1 Then
                    ShowMsgBox("反审核完成,但是第:" & DG.SelectedRows(i).HeaderCell.Value & "行反审核失败", MsgBoxStyle.OkOnly)
                Else
                    ShowMsgBox("反审核完成,但是单号:" & DG.SelectedRows(i).Cells("FNo").Value & "反审核失败", MsgBoxStyle.OkOnly)
                End If

            Else
                ShowMsgBox("反审核成功", MsgBoxStyle.OkOnly)
            End If
            Reflash()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
