' Supplies the bill form's attachment, Excel import, Excel print and bill-generation commands, and
' its handlers for the header fields (GB) and detail grid (DG). Most handlers first hand the event
' to m_Trans, which can set bCancel, and then add the form's own work. Header text changes run
' field actions and formulas; m_DoActioning is the shared flag that makes changes raised during
' those runs cancel instead of starting another run. A separate one-row grid, DataGridViewSumRow,
' holds column totals and is kept aligned with DG in scroll position and column widths.
Imports System.IO
Imports System.Windows.Forms
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.DataGridEdit
Imports PelbeNor.PingTai.ListGrid
Imports Pelbenor.PingTai.SelvaBex
Imports System.Runtime.InteropServices
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.BaseFunction
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.PelbeNorDataView


Partial Public Class BaseTextDG
    Inherits BaseForm

    ''' <summary>
    ''' Opens the attachment manager for the current bill. m_FID of 0 means the bill has not been
    ''' saved, so there is no ID to attach files to. The form key ends in the template ID, and the
    ''' hashtable passes on the bill identity and the caller's modify and delete rights.
    ''' </summary>
    Private Sub ShowFuJian()
        Try
            If m_FID = 0 Then
                ShowMsgBox("必须先保存单据", vbOKOnly)
                Exit Sub
            End If
            Dim th As ClsPub
            Dim m_Trans As Hashtable
            th = New ClsPub
            m_Trans = New Hashtable
            m_Trans("FHTempID") = m_TempID
            m_Trans("FHBillID") = m_FID
            m_Trans("m_ModifyRight") = m_ModifyRight
            m_Trans("m_DeleteRight") = m_DeleteRight
            m_Trans("m_RightListDs") = m_RightListDs
            m_Trans("m_RightGrandDs") = m_RightGrandDs
            m_Trans("FHBillNo") = m_FNo
            th.ShowFrom(Nothing, True, "FuJianGuanLi" & m_TempID.ToString, PelbeNorMenuID.FMenuID.FileManage, m_Trans)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds an empty dataset shaped by the detail grid's column definitions and fills it from
    ''' Excel using the import template ID in the transaction row. It then applies the column value
    ''' rules and gives m_Trans.ImportDataEnd a chance to change the result or cancel before the
    ''' grid is replaced.
    ''' </summary>
    Private Sub ImportsDataFromExcel()
        Try
            Dim isCancel As Boolean
            Dim OneClass As New ImportFromExcel
            Dim ResultDs As DataSet = GetEmptyDataset(m_Trans.m_Bill.DG.m_HeadCol)
            ResultDs = OneClass.ImportFromExcel(PackageHeadTextEx(m_BsTransactionDs.Tables(0).Rows(0)("FHDaoRuTempID")), ResultDs)
            ResultDs = OneClass.SetDataSetValues(m_Trans.m_Bill.DG.m_HeadCol, ResultDs)
            m_Trans.ImportDataEnd(ResultDs, isCancel)
            If isCancel Then Exit Sub
            ' The grid is made read-only while its table is swapped, then made editable again.
            m_Trans.m_Bill.DG.ReadOnly = True
            If ResultDs Is Nothing Then
                m_Trans.m_Bill.DG.m_DataTable = Nothing
            Else
                m_Trans.m_Bill.DG.m_DataTable = ResultDs.Tables(0)
            End If
            m_Trans.m_Bill.DG.ReadOnly = False
            OneClass = Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Prints the bill through an Excel template; FType 0 passes False as the last argument, and
    ''' any other value passes True.
    ''' </summary>
    Private Sub PrintFiles(ByVal FType As Integer)
        Try
            Dim FileName As String = GetPrintFile(m_FTaoDaFileName)
            ' An empty file name from GetPrintFile ends the print quietly.
            If FileName.Trim = "" Then
                Exit Sub
            Else
                Dim OneCast As New TaoDaExcelEx
                Dim sql As String = "FHBeforeSQL"

                ' Reads FHAfterSql from the bill's Print button row for this template. An empty
                ' result prints copies of the form's loaded header (m_Ds) and detail (m_DsB) data;
                ' otherwise the detail comes from that SQL and the header from sql.
                Dim newSql As String = ExecReturnNoName("select * from bsbutton where fhtype=" & m_TempID & " and FHKey='Print' and FHInQuery=2", "FHAfterSql", sql)
                Dim NewDs As DataSet
                Dim ATDs As DataSet
                If newSql.Trim = "" Then
                    NewDs = m_Ds.Copy
                    ATDs = m_DsB.Copy
                Else
                    ATDs = GetDataSet(newSql)
                    NewDs = GetDataSet(sql)
                End If
                ' A template in the application folder is used first; if it is not there, the
                ' PrintFileTemplate subfolder is used.
                If IO.File.Exists(GetAppPath() & "\" & FileName) = True Then
                    OneCast.PrintByExcel(NewDs.Tables(0), ATDs.Tables(0), m_Trans.m_Bill.GB.m_Headcol, m_Trans.m_Bill.DG.m_HeadCol, GetAppPath() & "\" & FileName, CBool(IIf(FType = 0, False, True)))
                Else
                    OneCast.PrintByExcel(NewDs.Tables(0), ATDs.Tables(0), m_Trans.m_Bill.GB.m_Headcol, m_Trans.m_Bill.DG.m_HeadCol, GetAppPath() & "\PrintFileTemplate\" & FileName, CBool(IIf(FType = 0, False, True)))
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, vbOKOnly)
        End Try
    End Sub

    Private Sub GB_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxLeaveEnd
        m_Trans.HeadTextboxLeaveEnd(sender, e, bCancel)
    End Sub
    ''' <summary>
    ''' After m_Trans, runs the field's FAction and any formula that reads this field. Nothing runs
    ''' while a bill is loading, and a change made while an action or formula is running is
    ''' cancelled.
    ''' </summary>
    Private Sub GB_AEvHeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextChanged
        m_Trans.HeadTextChanged(sender, e, bCancel)
        If m_BillLoading Then Exit Sub
        If Not m_DoActioning Then
            Dim InnerIndex As Integer = GetCtlIndex(GB.m_Headcol, sender.name)
            If GB.m_Headcol(InnerIndex)("FAction") <> "" Then
                Try
                    m_DoActioning = True
                    DoActionEx(GB.m_Headcol(InnerIndex)("MapName"), GB.m_Headcol(InnerIndex)("FAction"))
                    bCancel = True
                Catch ex As Exception
                    ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)

                Finally
                    m_DoActioning = False
                End Try
            End If
            If m_FormulaDt Is Nothing Then
                ' The formula table is read once per form and then reused.
                m_FormulaDt = GetDataTable("select a.*,b.FDec from BsFormu a left join bstemplate b on a.FHMapName=b.mapname and a.FHTempID=b.ftype where a.FHFormu<>'' and a.FHTempID=" & m_TempID)
            End If
            ' Builds a list of formula fields such as ",[Qty],[Price]" from rows named Qty and
            ' Price, skipping repeated names. The list is rebuilt on later changes only while it
            ' is still empty.
            If m_FormulaMapName = "" And m_FormulaDt.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To m_FormulaDt.Rows.Count - 1
                    If m_FormulaMapName.IndexOf("[" & m_FormulaDt.Rows(i)("FHName") & "]") = -1 Then
                        m_FormulaMapName = m_FormulaMapName & ",[" & m_FormulaDt.Rows(i)("FHName") & "]"
                    End If
                Next
            End If
            If m_FormulaMapName <> "" Then
                ' A field takes part in formulas only if its bracketed name appears in the list;
                ' bCancel is then set and the formula runs under the m_DoActioning guard.
                If m_FormulaMapName.IndexOf("[" & sender.name & "]") <> -1 Then
                    bCancel = True
                    m_DoActioning = True
                    Try
                        DoActionExecFormula(sender.name)
                    Catch ex As Exception

                    Finally
                        m_DoActioning = False
                    End Try
                End If
            End If
        Else
            bCancel = True
        End If
    End Sub
    Private Sub GB_AEvHeadTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextEnter
        m_Trans.HeadTextEnter(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextSelectItemBefore(ByVal Sender As Object, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles GB.AEvHeadTextSelectItemBefore
        m_Trans.HeadTextSelectItemBefore(Sender, Ht, bCancel)
    End Sub

    ''' <summary>
    ''' Puts a hint for the current cell in the form caption, such as how to pick base data and F4
    ''' for the previous cell's value. m_HeadCol is 1-based, so grid column 0 reads m_HeadCol(1).
    ''' Any error here is ignored, so a failed lookup leaves the caption as it was.
    ''' </summary>
    Private Sub DG_AEvDGCellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGCellEnter
        m_Trans.DGCellEnter(sender, e, bCancel)
        Try
            If DG.m_HeadCol(e.ColumnIndex + 1)("SelItemCls") <> "" Then
                If DG.m_HeadCol(e.ColumnIndex + 1)("FUsedPinYin") = 1 Then
                    Text = m_FDescription & "   双击 或 F7 或 输入名称拼音首字母选择基础资料 F4取上一单元格的值"
                Else
                    Text = m_FDescription & "   双击 或 F7 选择基础资料 F4取上一单元格的值"
                End If
            Else
                If Not DG.Columns(e.ColumnIndex).ReadOnly Then
                    Text = m_FDescription & " F4取上一单元格的值"
                ElseIf Text <> m_FDescription Then
                    Text = m_FDescription
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DG_AEvDGTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextChanged
        m_Trans.DGTextChanged(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' Scrolling the totals row scrolls DG to the same horizontal offset, which keeps each total
    ''' under its column.
    ''' </summary>
    Private Sub DataGridViewSumRow_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles DataGridViewSumRow.Scroll
        DG.HorizontalScrollingOffset = e.NewValue
    End Sub

    ''' <summary>
    ''' Copies each DG column width to the matching totals column; errors are ignored, for example
    ''' when the totals row lacks that column.
    ''' </summary>
    Private Sub DG_ColumnWidthChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DG.ColumnWidthChanged
        Try
            DataGridViewSumRow.Columns(e.Column.Index).Width = e.Column.Width
        Catch : End Try
    End Sub
    ''' <summary>
    ''' Recomputes totals only for columns that are visible and marked FIsSum = 2; each total is
    ''' DG.SumOneColumnData written into row 0 of the totals grid.
    ''' </summary>
    Public Sub CalculateSumRowS()
        Try
            Dim i As Integer
            For i = 1 To DG.m_HeadCol.Count
                '设置可见的，且需要合并的列的合计值
                If DG.m_HeadCol(i)("FVisibleEdit") = 1 And DG.m_HeadCol(i)("FIsSum") = 2 Then
                    CalculateSumRowOneColumn(DG.m_HeadCol(i)("MapName"))
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ' Under Mono a line typed into the new row gets its value only as the next new row is added,
    ' after the value-changed events, so the totals are computed again then.
    Private Sub DG_UserAddedRow(ByVal sender As Object, ByVal e As DataGridViewRowEventArgs) Handles DG.UserAddedRow
        ' While a bill is loading, totals are not recalculated on each added row.
        If Not m_BillLoading Then CalculateSumRowS()
    End Sub
    Public Sub CalculateSumRowOneColumn(ByVal ColName As String)
        Try
            DataGridViewSumRow.SetGridCellText(0, ColName, DG.SumOneColumnData(ColName).ToString)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Generates a follow-on bill from this saved bill. It stops if the bill has unsaved changes or
    ''' has no header rows. The target bill types selected for this template are read once and
    ''' cached in m_BsSelBillsDs.
    ''' </summary>
    Private Sub CreateBill()
        Try
            Dim SaveRowsHt As Hashtable
            Dim m_RowsCol As New Collection
            If m_IsNewRecord Then
                ShowMsgBox("单据已修改未保存，请先保存单据再生成")
                Exit Sub
            End If
            If m_Ds Is Nothing Then
                ShowMsgBox("没有需要生成的单据")
                Exit Sub
            End If
            If m_Ds.Tables(0).Rows.Count = 0 Then
                ShowMsgBox("没有需要生成的单据")
                Exit Sub
            End If
            If m_BsSelBillsDs Is Nothing Then
                Dim SQL = "select a.*,b.FType FDestBillType,b.FDescription,c.FType FSourBillType from BsSelBills a,bstransaction b,bstransaction c where " & _
                                "a.FHDestType=b.fid  and a.FHSourType=c.fid and a.FHSourType=" & m_TempID & " and a.FHSelected=1"
                m_BsSelBillsDs = GetDataSet(SQL)
            End If
            If m_BsSelBillsDs.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If
            Dim i As Integer
            ' Each detail row becomes one entry holding the bill ID as both FID and FEID plus its
            ' FEIndex; a bill with no detail rows generates nothing.
            For i = 0 To m_DsB.Tables(0).Rows.Count - 1
                SaveRowsHt = New Hashtable
                SaveRowsHt("FID") = m_FID
                SaveRowsHt("FEID") = m_FID
                SaveRowsHt("FEIndex") = m_DsB.Tables(0).Rows(i)("FEIndex")
                m_RowsCol.Add(SaveRowsHt)
            Next
            If m_RowsCol.Count = 0 Then Exit Sub

            ' With one target type the bill is generated directly; with several the user picks
            ' one, and only a ResultInt of 1 goes on to generate.
            If m_BsSelBillsDs.Tables(0).Rows.Count = 1 Then
                CreateBillGetData(m_RowsCol, m_BsSelBillsDs.Tables(0).Rows(0))
            Else
                Dim Collist As New Collection
                Collist.Add(PackageHeadText("FDestBillType", "类型", False, 1, False, Nothing))
                Collist.Add(PackageHeadText("FDescription", "单据类型"))
                Dim ResultRow As DataRow
                Dim ResultInt As Integer
                ResultRow = ClsSelectItem.SelectItem(Collist, m_BsSelBillsDs, "SelBill", ResultInt)
                If ResultInt = 1 Then
                    CreateBillGetData(m_RowsCol, ResultRow)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub DG_AEvDGSelectItemEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles DG.AEvDGSelectItemEnd
        m_Trans.DGSelectItemEnd(sender, e, Ht, bCancel)
    End Sub

    ''' <summary>
    ''' Restores the splitter position saved for this template, ignoring values of 10 or less.
    ''' Panel1 is then fixed so that resizing the form changes only the lower panel, and saved
    ''' column widths are applied per form name and template.
    ''' </summary>
    Private Sub BaseTextDG_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim ltemp As Integer
        ltemp = Val(GetIniFileInfo(m_Path, m_Section, "SplitterDistance" & m_TempID.ToString))
        If ltemp > 10 Then
            SplitContainer1.SplitterDistance = ltemp
        End If
        SplitContainer1.FixedPanel = FixedPanel.Panel1
        DG.SetColWidth(Me.Name & m_TempID.ToString, Me.m_Section)
    End Sub
    ''' <summary>
    ''' Runs the handler configured for EventName from m_Trans.m_EventDt, with this form as the
    ''' owner; bCancel is passed by reference so the handler can cancel.
    ''' </summary>
    Public Sub ExecEventFunctionEx(ByVal EventName As String, ByVal Sender As Object, ByVal e As Object, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        ExecEventFunction(EventName, m_Trans.m_EventDt, Sender, e, Me, Nothing, bCancel)
    End Sub
End Class
