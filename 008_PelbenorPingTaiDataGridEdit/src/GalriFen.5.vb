Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.DataGridViewDateTime

Partial Public Class GalriFen
    Inherits PelbeNorDataGridView
    ''' <summary>
    ''' Opens the picker for the column at FIndex and returns what the user chose, or Nothing when a
    ''' handler cancels or an exception is caught. FSelected reports whether a choice was confirmed.
    ''' The Hashtable passed to AEvDGSelectItemBefore is the same one read later, so a handler can
    ''' add "HeadData" or "SQL" to steer the filters and the fallback below.
    ''' </summary>
    Private Function SelectItem(ByVal Sender As Object, ByVal FIndex As Integer, ByRef FSelected As Boolean, ByRef bCancel As Boolean) As Object
        Try
            Dim SelItemCls As Int16, obj As Object
            Dim Hsh As New Hashtable
            Hsh("MapName") = m_HeadCol(FIndex)("MapName")
            RaiseEvent AEvDGSelectItemBefore(Sender, Hsh, bCancel)
            If bCancel = True Then
                ' A handler that filled the cell itself: its editor shows that value, or Mono writes the old text back on leaving.
                If IsCurrentCellInEditMode Then RefreshEdit()
                obj = Nothing
                Return obj
            End If
            ' A "FHSelbillFromRpt^<n>" token inside the pipe-separated FHProperty overrides the
            ' column's SelItemCls for the template lookup. For example, "A|FHSelbillFromRpt^12|B"
            ' yields "12", so GetBufferTemplate(12) is used.
            If m_HeadCol(FIndex)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
                Dim Arr() As String = m_HeadCol(FIndex)("FHProperty").ToString.ToString.Split("|")
                For i% = 0 To Arr.Length - 1
                    If Arr(i%).IndexOf("FHSelbillFromRpt^") >= 0 Then
                        Dim Str As String = Arr(i%).Replace("FHSelbillFromRpt^", "")
                        SelItemCls = GetBufferTemplate(Val(Str))
                        Exit For
                    End If
                Next
            Else
                SelItemCls = GetBufferTemplate(Val(m_HeadCol(FIndex)("SelItemCls")))
            End If
            ' When a buffered template is found, every branch below returns. Only a result of -1
            ' reaches the SQL and tree fallbacks after this block.
            If SelItemCls <> -1 Then
                Hsh("BsTransactionDs") = g_SelectedTemplateCol(SelItemCls)("BsTransaction")
                ' FType in the first transaction row picks the picker. -5 is a list picker, -7 is
                ' the multi-select lock form, and any other value is a tree view.
                Dim FSelItemFType As Integer = CType(Hsh("BsTransactionDs"), DataSet).Tables(0).Rows(0).Item("FType")
                If FSelItemFType = -7 Or FSelItemFType = -5 Then
                    Hsh("BsTemplateDs") = g_SelectedTemplateCol(SelItemCls)("BsTemplate")
                    Hsh("HeadCol") = PackageHeadTextEx(CType(Hsh("BsTemplateDs"), DataSet), 0, 0)
                    Dim Sql As String = g_SelectedTemplateCol(SelItemCls)("SQL")
                    Dim FilterCol As New Collection
                    Dim m_DsTemplateFilter As DataSet = g_SelectedTemplateCol(SelItemCls)("FilterDs")
                    Dim i As Integer
                    If Not m_DsTemplateFilter Is Nothing Then
                        ' Each filter row becomes an "=" condition joined with " And ". Its value
                        ' comes from the current grid row when MapName is a grid column. Otherwise
                        ' it comes from a handler-supplied "HeadData" table. Rows matching neither
                        ' source add no condition.
                        For i = 0 To m_DsTemplateFilter.Tables(0).Rows.Count - 1
                            With m_DsTemplateFilter.Tables(0)
                                If GetCtlIndex(m_HeadCol, .Rows(i)("MapName")) <> -1 Then
                                    ' Combo-type values pass through Val, so they are compared as
                                    ' numbers: a blank cell becomes 0 and "12abc" becomes 12.
                                    If .Rows(i)("ColType") = ColumnType.AdvancedComboxCls Or _
                                .Rows(i)("ColType") = ColumnType.AdvancedComboxItem Or _
                                .Rows(i)("ColType") = ColumnType.ComboBox Then
                                        FilterCol.Add(PackageFilter("", "=", Val(GetGridCurrentRowCellValue(.Rows(i)("MapName"))), .Rows(i)("MapName"), .Rows(i)("ColType"), .Rows(i)("SelItemCls"), .Rows(i)("SelParentID"), .Rows(i)("SelFieldName"), " And ", "", ""))
                                    Else
                                        FilterCol.Add(PackageFilter("", "=", GetGridCurrentRowCellValue(.Rows(i)("MapName")), .Rows(i)("MapName"), .Rows(i)("ColType"), .Rows(i)("SelItemCls"), .Rows(i)("SelParentID"), .Rows(i)("SelFieldName"), " And ", "", ""))
                                    End If
                                Else
                                    If Hsh.Contains("HeadData") Then
                                        If .Rows(i)("ColType") = ColumnType.AdvancedComboxCls Or _
                                    .Rows(i)("ColType") = ColumnType.AdvancedComboxItem Or _
                                    .Rows(i)("ColType") = ColumnType.ComboBox Then
                                            FilterCol.Add(PackageFilter("", "=", Val(Hsh("HeadData")(.Rows(i)("MapName"))), .Rows(i)("MapName"), .Rows(i)("ColType"), .Rows(i)("SelItemCls"), .Rows(i)("SelParentID"), .Rows(i)("SelFieldName"), " And ", "", ""))
                                        Else
                                            FilterCol.Add(PackageFilter("", "=", Hsh("HeadData")(.Rows(i)("MapName")), .Rows(i)("MapName"), .Rows(i)("ColType"), .Rows(i)("SelItemCls"), .Rows(i)("SelParentID"), .Rows(i)("SelFieldName"), " And ", "", ""))
                                        End If

                                    End If
                                End If
                            End With
                        Next
                    End If
                    Hsh("Filter") = FilterCol
                    ' The template id given here is the column's own SelItemCls, not a number
                    ' taken from a FHSelbillFromRpt token.
                    Sql = GetReportSql(Hsh, m_DsTemplateFilter, Sql, Val(m_HeadCol(FIndex)("SelItemCls")))
                    If FSelItemFType = -5 Then
                        ' The key "SelItem" plus the column's SelItemCls identifies this list
                        ' picker's instance.
                        Return ClsSelectItem.SelectItem(CType(Hsh("HeadCol"), Collection), Sql, "SelItem" & m_HeadCol(FIndex)("SelItemCls").ToString, FSelected)
                    ElseIf FSelItemFType = -7 Then
                        ' m_frmSelectItem is a field, so its settings persist between calls. Every
                        ' option is reassigned before each ShowDialog, and m_Ds is reset so no
                        ' dataset from an earlier call is left on the form.
                        m_frmSelectItem.m_MutiSelect = 1
                        m_frmSelectItem.m_LockSelect = True
                        m_frmSelectItem.m_LockSelectFieldName = "FHSK"
                        m_frmSelectItem.m_LockSelectValue = "已锁库"
                        m_frmSelectItem.m_TempID = Val(m_HeadCol(FIndex)("SelItemCls"))
                        m_frmSelectItem.m_SQL = Sql
                        m_frmSelectItem.m_Ds = Nothing
                        m_frmSelectItem.ShowDialog(Me)
                        ' ShowDialog is modal, so m_OK and m_SelDataCol hold the user's final
                        ' choice by the time they are read here.
                        FSelected = m_frmSelectItem.m_OK
                        Return m_frmSelectItem.m_SelDataCol
                    End If
                Else
                    ' The tree is rooted at the transaction row's FID, and Me.Name plus that FID
                    ' keys the tree view.
                    Dim FParentID As Integer = CType(Hsh("BsTransactionDs"), DataSet).Tables(0).Rows(0).Item("FID")
                    Return ClsSelectItem.SelItemTreeViewList(FParentID, "", FSelected, Me.Name & CType(Hsh("BsTransactionDs"), DataSet).Tables(0).Rows(0).Item("FID").ToString, Val(m_HeadCol(FIndex)("SelParentID")))
                End If
            End If
            ' Hsh("SQL") can only be present if a before-event handler put it there. Without it,
            ' the column's SelItemCls and SelParentID drive a plain tree picker.
            If Hsh.Contains("SQL") Then
                Dim FDsMain As DataSet = GetDataSet(Hsh("SQL"), "DefaultTable")
                ' Defaults fill only the keys a handler did not already supply, so handler values
                ' take precedence.
                If Not Hsh.Contains("HeadCol") Then Hsh("HeadCol") = PackageHeadTextEx(Val(m_HeadCol(FIndex)("SelItemCls")), 0, 0)
                If Not Hsh.Contains("BsTemplateDs") Then Hsh("BsTemplateDs") = m_BsTemplateDs
                If Not Hsh.Contains("BsTransactionDs") Then Hsh("BsTransactionDs") = m_BsTransactionDs
                Return ClsSelectItem.SelItemTreeViewList(Hsh, FSelected, "")
            Else
                Return ClsSelectItem.SelItemTreeViewList(Val(m_HeadCol(FIndex)("SelItemCls")), "", FSelected, Me.Name & m_HeadCol(FIndex)("SelItemCls").ToString, Val(m_HeadCol(FIndex)("SelParentID")))
            End If
        Catch ex As Exception
            ' After the message is shown, the function returns Nothing and FSelected keeps
            ' whatever value it had.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
    ''' <summary>
    ''' Loads the SQL text stored in the BsSQL row whose fid is FSelBillID, fills in its
    ''' placeholders, and hands it with a header collection to ClsSelectItem.SelectBill.
    ''' </summary>
    Public Function SelBills(ByVal FSelBillID As Integer, ByRef FSelected As Boolean) As Collection
        Try
            Dim Hsh As New Hashtable
            Hsh("HeadCol") = PackageHeadTextEx(FSelBillID, 0, 0)
            Dim FSQL As String = "select * from BsSQL where fid=" & FSelBillID
            FSQL = ExecReturnName(FSQL, "FSQL")
            ' The user and template placeholders are replaced first. Then each column's
            ' "#@MapName@#" takes the current row's cell value, trimmed and with single quotes
            ' doubled, so "O'Neil " becomes "O''Neil".
            FSQL = Replace(FSQL, "#@@g_UserID@@#", g_UserID.ToString)
            FSQL = Replace(FSQL, "#@@m_TempID@@#", m_TempID.ToString)
            ' m_HeadCol is read here as a 1-based collection, from 1 to Count.
            For i% = 1 To m_HeadCol.Count
                If FSQL.IndexOf("#@" & m_HeadCol(i)("MapName") & "@#") <> -1 Then
                    FSQL = Replace(FSQL, "#@" & m_HeadCol(i)("MapName") & "@#", GetGridCurrentRowCellValue(m_HeadCol(i)("MapName")).Trim.ToString.Replace("'", "''"))
                End If
            Next
            Hsh("SQL") = FSQL
            Return ClsSelectItem.SelectBill(FSelBillID.ToString, Hsh)
        Catch ex As Exception
            ' On failure the message is shown and the function returns Nothing.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
End Class
