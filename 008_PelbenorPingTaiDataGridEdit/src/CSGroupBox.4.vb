' Handles user interaction with the header controls of this group box: picking a referenced value
' for a header field, and the click, focus, enter, leave, key and selection events of its text
' boxes, date pickers, buttons and combo boxes. Many handlers raise a matching public event whose
' ByRef cancel flag lets a host stop the default action, and several skip their work while
' m_BillLoading is set. Metadata for each header field is read from m_Headcol, a collection of
' Hashtables found by control name through GetCtlIndex. A chosen DataRow is written back either by
' SetReturnDRow or by SetHeadSelectMapping, so list dialogs, tree views and combo boxes all end in
' the same mapping path. In design mode (m_EditControl), clicks attach a new ResizeControls object
' to the clicked control.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.DataGridViewDateTime

Partial Public Class CSGroupBox
    Inherits System.Windows.Forms.GroupBox

    ''' <summary>
    ''' Opens a selection dialog for the header field at index FRow and maps the chosen row back.
    ''' Handlers of AEvHeadTextSelectItemBefore receive the empty hsFilterMap and can either cancel
    ''' or pre-fill it. The template branch always exits before the later "SQL" check, so a "SQL"
    ''' entry added by a handler is what selects the Hashtable overload of SelItemTreeViewList. Any
    ''' exception, including an empty transaction table at Rows(0), is shown with ShowMsgBox and not
    ''' rethrown.
    ''' </summary>
    Private Sub SelectItem(ByVal Sender As Object, ByVal FRow As Integer)
        Try
            Dim InCancel As Boolean

            Dim hsFilterMap As Hashtable
            hsFilterMap = New Hashtable

            RaiseEvent AEvHeadTextSelectItemBefore(Sender, hsFilterMap, InCancel)
            If InCancel Then Exit Sub

            RowChanged(FRow, m_CurCol)

            Dim m_MapTemplate As Short

            '获取其选择项目的模板编号
            If CType(m_Headcol.Item(FRow), Hashtable).Item("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
                ' Example: "A|FHSelbillFromRpt^12|B" splits on "|" into three parts. The second
                ' part holds the marker and leaves "12", and Val gives 12 for GetBufferTemplate.
                ' Only the first marked part is used.
                Dim av() As String = CType(m_Headcol(FRow), Hashtable).Item("FHProperty").ToString.ToString.Split("|")

                For I As Integer = 0 To av.Length - 1
                    If av(I).IndexOf("FHSelbillFromRpt^") >= 0 Then
                        Dim strTemplate As String = av(I).Replace("FHSelbillFromRpt^", "")
                        m_MapTemplate = GetBufferTemplate(Val(strTemplate))
                        Exit For
                    End If
                Next
            Else
                m_MapTemplate = GetBufferTemplate(Val(CType(m_Headcol.Item(FRow), Hashtable).Item("SelItemCls")))
            End If

            Dim dw As DataRow
            Dim iType As Integer

            '通过它的报表进行数据选择
            If m_MapTemplate <> -1 Then
                hsFilterMap.Item("BsTransactionDs") = g_SelectedTemplateCol(m_MapTemplate).Item("BsTransaction")
                iType = CType(hsFilterMap("BsTransactionDs"), DataSet).Tables(0).Rows(0).Item("FType")
                If iType = -7 Or iType = -5 Then
                    hsFilterMap.Item("BsTemplateDs") = g_SelectedTemplateCol(m_MapTemplate).Item("BsTemplate")
                    hsFilterMap.Item("HeadCol") = PackageHeadTextEx(CType(hsFilterMap("BsTemplateDs"), DataSet), Nothing, 0)

                    '定义模板SQL语句做为被参照的SQL 
                    hsFilterMap.Item("SQL") = g_SelectedTemplateCol(m_MapTemplate).Item("SQL")

                    '获取单据模板的过滤数据集,主要用于过滤明细行在进行填充的时候
                    Dim colItem As New Collection
                    ' FilterDs may be Nothing, and then the Filter collection stays empty. Each of
                    ' its rows adds one "=" condition joined by " And ", built from MapName,
                    ' ColType, SelItemCls, SelParentID and SelFieldName, with the value
                    ' GetHeadText returns for that MapName.
                    Dim ds As DataSet = g_SelectedTemplateCol(m_MapTemplate).Item("FilterDs")

                    If Not IsNothing(ds) Then
                        Dim intRows As Integer
                        Dim dt As DataTable
                        For intRows = 0 To ds.Tables(0).Rows.Count - 1
                            dt = ds.Tables(0)

                            colItem.Add(PackageFilter("", "=", GetHeadText(dt.Rows(intRows).Item("MapName")), dt.Rows(intRows).Item("MapName"), dt.Rows(intRows).Item("ColType"), dt.Rows(intRows).Item("SelItemCls"), dt.Rows(intRows).Item("SelParentID"), dt.Rows(intRows).Item("SelFieldName"), " And "))
                            dt = Nothing
                        Next
                    End If

                    hsFilterMap.Item("Filter") = colItem


                    '将相应的字段全部进行过滤

                    '定义模板SQL语句做为被参照的SQL 
                    hsFilterMap.Item("SQL") = GetReportSql(hsFilterMap, ds, hsFilterMap.Item("SQL"), CType(m_Headcol(FRow), Hashtable).Item("SelItemCls"))

                    Dim iSelBill As Integer
                    If iType = -5 Then
                        ' iSelBill is passed to the dialog and checked afterwards; only 1 leads to
                        ' mapping. Report-based fields (marker present) return through
                        ' SetReturnDRow, and other fields map through SetHeadSelectMapping for
                        ' FRow. Both -5 and -7 exit after this, so they never reach the tree view
                        ' path.
                        dw = CType(Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelectItem(hsFilterMap.Item("HeadCol"), hsFilterMap.Item("SQL"), "SelItem" & CType(m_Headcol(FRow), Hashtable).Item("SelItemCls"), iSelBill), DataRow)
                        If iSelBill = 1 Then
                            If CType(m_Headcol(FRow), Hashtable).Item("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
                                Call SetReturnDRow(dw)
                            Else
                                Call SetHeadSelectMapping(FRow, dw)
                            End If
                            Exit Sub
                        End If
                    Else

                        dw = CType(Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelectItem(hsFilterMap.Item("HeadCol"), hsFilterMap.Item("SQL"), "SelItem" & CType(m_Headcol(FRow), Hashtable).Item("SelItemCls"), iSelBill), DataRow)
                        If iSelBill = 1 Then
                            If CType(m_Headcol(FRow), Hashtable).Item("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
                                Call SetReturnDRow(dw)
                            Else
                                Call SetHeadSelectMapping(FRow, dw)
                            End If
                        End If
                    End If

                    Exit Sub
                End If
            End If

            Dim iSelectBill As Integer

            ' Reached when no buffered template exists or FType is neither -7 nor -5. Missing
            ' HeadCol, BsTemplateDs and BsTransactionDs entries are filled with this control's
            ' defaults before the Hashtable overload runs.
            If hsFilterMap.Contains("SQL") = True Then
                If hsFilterMap.Contains("HeadCol") = False Then hsFilterMap.Item("HeadCol") = PackageHeadTextEx(m_Headcol(FRow).Item("SelItemCls"), 0)
                If hsFilterMap.Contains("BsTemplateDs") = False Then hsFilterMap.Item("BsTemplateDs") = m_BsTemplateDs
                If hsFilterMap.Contains("BsTransactionDs") = False Then hsFilterMap.Item("BsTransactionDs") = m_BsTransactionDs

                dw = ClsSelectItem.SelItemTreeViewList(hsFilterMap, iSelectBill)
            Else
                ' Without SQL in the map, the tree view opens with the item class, empty text, a
                ' key made of this control's Name plus SelItemCls, and SelParentID converted to
                ' Integer.
                Dim intSelItem As Integer = m_Headcol(FRow).Item("SelItemCls")
                Dim strText As String = ""
                Dim strSelItem As String = Me.Name & m_Headcol(FRow).Item("SelItemCls").ToString
                Dim strFieldValue As Integer = m_Headcol(FRow).Item("SelParentID")

                dw = ClsSelectItem.SelItemTreeViewList(intSelItem, strText, iSelectBill, strSelItem, strFieldValue)
            End If

            ' Same dispatch as the dialog branch: only iSelectBill = 1 maps the row.
            If iSelectBill = 1 Then
                If CType(m_Headcol(FRow), Hashtable).Item("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
                    Call SetReturnDRow(dw)
                Else
                    Call SetHeadSelectMapping(FRow, dw)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

#Region "  Textbox的事件  "

    ''' <summary>
    ''' Shows the configured tooltip for the clicked text box, found by MapName in the 1-based
    ''' m_CalsaVan_ToolTipControls, then raises AEvheadTextboxClick. Unless a handler cancels,
    ''' design mode makes the text box the resize target.
    ''' </summary>
    Private Sub txtHead_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_BillLoading Then Exit Sub

        Dim I As Integer
        Dim bCancel As Boolean

        For I = 1 To m_CalsaVan_ToolTipControls.Count
            If m_CalsaVan_ToolTipControls(I).Item("MapName") = sender.name Then
                m_CalsaVan_ToolTip.SetToolTip(CType(sender, Control), m_CalsaVan_ToolTipControls(I).Item("ToolTipText"))
                Exit For
            End If
        Next

        RaiseEvent AEvheadTextboxClick(sender, e, bCancel)

        If bCancel = False Then
            If m_EditControl = True Then
                m_EditObj = New ResizeControls(CType(sender, Control), CType(sender, Control).Parent)
            End If
        End If
    End Sub

    Private Sub txtHead_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            If m_BillLoading Then Exit Sub

            '(11-13-01)隐藏选择列表
            If m_SelftSoft_ListBox.Visible = True AndAlso m_CalsaVan_ListBox_ParentControl.Equals(sender) = False Then
                m_SelftSoft_ListBox.Visible = False
            End If
            '(11-13-01)隐藏选择列表

            Dim I As Integer
            For I = 1 To m_CalsaVan_ListItem.Count
                If m_CalsaVan_ListItem(I).Item("MapName") = sender.name Then
                    m_CalsaVan_ListBox_ParentControl = CType(sender, Control)
                    If m_SelftSoft_ListBox.Parent.Equals(sender.Parent) = False Then
                        ' When the list box has a different parent, the sender's parent offset is
                        ' added so the list appears just below the text box. Example: parent at
                        ' (10,20) and text box at (5,8) with height 21 give (15,49). Only one
                        ' level of nesting is covered.
                        m_SelftSoft_ListBox.Location = New Point(sender.Parent.Location.X + sender.Location.X, sender.Parent.Location.Y + sender.Location.Y + sender.Height)
                    Else
                        m_SelftSoft_ListBox.Location = New Point(sender.Location.X, sender.Location.Y + sender.Height)
                    End If
                    m_SelftSoft_ListBox.Items.Clear()
                    ' ListItem is a comma-separated string, and each part becomes one entry. The
                    ' list is cleared first, so entries from the previous owner do not remain.
                    Dim av() As String = m_CalsaVan_ListItem(I).Item("ListItem").ToString.Split(",")
                    m_SelftSoft_ListBox.Items.AddRange(av)
                    m_SelftSoft_ListBox.Visible = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    '当textbox接受到focus的时候发生的事件
    Private Sub txtHead_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Handlers of AEvHeadTextEnter can cancel before m_bEnter is set and before the text is
        ' changed.
        If m_BillLoading Then Exit Sub

        Dim InCancel As Boolean

        RaiseEvent AEvHeadTextEnter(sender, e, InCancel)
        If InCancel Then Exit Sub

        If m_bEnter = False Then m_bEnter = True

        '获取当前的控件指针
        Dim iCtlIndex As Integer = GetCtlIndex(m_Headcol, sender.name)
        '如果参照本表则进行数据剪切
        If CType(m_Headcol.Item(iCtlIndex), Hashtable).Item("SelItemCls") <> "" Then
            ' For a field that references a selection item and has both SelFieldName and FDispName
            ' set, the shown text is replaced by what GetTextNo extracts from Tag with the
            ' apostrophe separator.
            If Trim(CType(m_Headcol.Item(iCtlIndex), Hashtable).Item("SelFieldName")) <> "" And Trim(CType(m_Headcol.Item(iCtlIndex), Hashtable).Item("FDispName")) <> "" Then
                sender.text = GetTextNo(sender.tag, "'")
            End If
        End If
    End Sub
#End Region

#Region "  GroupBox的事件  "

    ''' <summary>
    ''' In design mode, a click on the group box itself makes it the resize target; no event is
    ''' raised and m_BillLoading is not checked.
    ''' </summary>
    Private Sub GBHead_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_EditControl = True Then
            m_EditObj = New ResizeControls(CType(sender, Control), CType(sender, Control).Parent)
        End If
    End Sub

#End Region

#Region "  DateTimePick的事件  "

    Private Sub DtHead_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only forwards the leave to host handlers, and only when no bill is loading.
        If m_BillLoading Then Exit Sub

        Dim bCancel As Boolean
        RaiseEvent AEvHeadDateTimePickLeave(sender, e, bCancel)
    End Sub

#End Region

#Region "  Button的事件  "

    ''' <summary>
    ''' Follows the text box click pattern without the loading check or tooltip lookup: raise the
    ''' event, then make the control the resize target in design mode unless a handler cancels.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bCancel As Boolean

        RaiseEvent AEvHeadButtonClick(sender, e, bCancel)

        If bCancel = False Then
            If m_EditControl = True Then
                m_EditObj = New ResizeControls(CType(sender, Control), CType(sender, Control).Parent)
            End If
        End If
    End Sub

#End Region

    Private Sub cbHead_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bCancel As Boolean

        RaiseEvent AEvHeadComboboxClick(sender, e, bCancel)

        If bCancel = False Then
            If m_EditControl = True Then
                m_EditObj = New ResizeControls(CType(sender, Control), CType(sender, Control).Parent)
            End If
        End If
    End Sub

    Private Sub HeadComboboxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim bCancel As Boolean
        RaiseEvent AEvHeadComboboxKeyDown(sender, e, bCancel)

        '模拟Tab键的按下
        Try
            ' Enter becomes a Tab keystroke so that focus advances in tab order. SendWait blocks
            ' until the key is processed, errors are ignored, and the host event has already fired
            ' by this point.
            If e.KeyCode = Keys.Enter Then
                SendKeys.SendWait("{TAB}")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cbHead_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' ActiveControl is set before the loading check, so it tracks the combo box even while a
        ' bill loads.
        ActiveControl = CType(sender, Control)

        If m_BillLoading Then Exit Sub

        ' m_CmbDataSet holds tables matched by name to the combo's Name. Combo item k maps to row
        ' k-1, so SelectedIndex 3 maps row 2, while 0 or -1 passes Nothing to clear the mapping.
        ' The header index comes from the part of the name that GetTextNo extracts with "_".
        If m_CmbDataSet Is Nothing = False Then
            '获取dataset中的每一个table,然后将它与combobox进行匹配
            Dim dt As DataTable
            Dim dw As DataRow
            For Each dt In m_CmbDataSet.Tables
                If dt.TableName = sender.Name Then
                    If sender.SelectedIndex - 1 >= 0 Then
                        dw = dt.Rows(sender.SelectedIndex - 1)
                        '将它映射到相应的Textbox上
                        SetHeadSelectMapping(GetCtlIndex(m_Headcol, GetTextNo(sender.name, "_")), dw)
                        Exit For
                    Else
                        SetHeadSelectMapping(GetCtlIndex(m_Headcol, GetTextNo(sender.name, "_")), Nothing)
                    End If
                End If
            Next
        End If

        Dim bCancel As Boolean
        ' The host event fires after the mapping, so its handlers see the mapped values.
        RaiseEvent AEvHeadComboboxSelectedIndexChanged(sender, e, bCancel)
    End Sub

    Private Sub cbHead_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Cleared before the loading check, which undoes the assignment made in
        ' cbHead_SelectedIndexChanged.
        ActiveControl = Nothing

        If m_BillLoading Then Exit Sub
        Dim bCancel As Boolean
        RaiseEvent AEvHeadComboboxLeave(sender, e, bCancel)
    End Sub
End Class
