' Handles events from the header controls of a bill form built on a GroupBox: text boxes, picture
' boxes and labels. Each handler first returns while m_BillLoading is set, then raises a matching
' A-event with a local Cancel flag, and stops if Cancel comes back True. Text-box handlers find
' their settings row in m_Headcol by control name through GetCtlIndex. That row's ColType, FDec,
' SelItemCls, FUsedPinYin and SelFieldName then drive number filtering, pinyin lookup, item
' selection and mapping. TextChanged also runs per-field formulas from the template's formula
' table.
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.DataGridViewDateTime
Partial Public Class CSGroupBox
    Inherits GroupBox


#Region " 头部文本框keypress事件 "

    ''' <summary>
    ''' Number-type columns are filtered by TextKeyPress using the column's FDec. Pinyin-enabled
    ''' select columns look up an item as each letter is typed.
    ''' </summary>
    Private Sub txtHead_keypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            If m_BillLoading Then
                Exit Sub
            End If

            Dim Cancel As Boolean
            RaiseEvent AEvHeadTeaxtboxkeypress(sender, e, Cancel)

            If Cancel Then
                Exit Sub
            End If

            Dim index As Integer
            index = GetCtlIndex(m_Headcol, sender.name)
            If m_Headcol(index)("ColType") = PelbeNorEnum.ColumnType.小数 OrElse m_Headcol(index)("ColType") = PelbeNorEnum.ColumnType.金额 Then
                TextKeyPress(9, m_Headcol(index)("FDec"), sender, e)
            End If

            If Trim(m_Headcol(index)("SelItemCls")) <> "querybill" And Trim(m_Headcol(index)("SelItemCls")) <> "" Then
                If m_Headcol(index)("FUsedPinYin") = 1 Then
                    ' Nothing is looked up on the first key into an empty box, so the filter
                    ' always holds at least two characters.
                    If sender.text.ToString.Length >= 1 Then
                        Select Case e.KeyChar.ToString.ToLower
                            Case "a", "b", "b", "c", "d", "e", "f", "g", "h", "i", "j", _
                                "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"
                                Dim hsfilter As New Hashtable
                                hsfilter("TempID") = CInt(Val(m_Headcol(index)("SelItemCls")))
                                ' Single quotes in the existing text are doubled to keep the SQL
                                ' literal intact. For example, with text "zh" and key "g", the
                                ' filter becomes like '%zhg%'.
                                hsfilter("PingYinFilter") = " and a.FHNamePingYIn like '%" & Replace(sender.text.trim, "'", "''") & e.KeyChar & "%'"
                                hsfilter("PingYinChar") = sender.text.trim & e.KeyChar

                                Dim dt As DataRow
                                Dim cout As Integer
                                dt = ElsaNix.ClsSelectItem.SelectItemByPinYinEx(hsfilter, cout, "")
                                ' Only a single unique match fills the box. Zero or several
                                ' matches let the key be typed normally.
                                If cout = 1 AndAlso Not dt Is Nothing Then
                                    ' Marking the key handled stops the letter from being appended
                                    ' after the text is replaced with the matched value.
                                    e.Handled = True
                                    sender.text = dt.Item(m_Headcol(index)("SelFieldName"))
                                    '执行映射
                                    SetHeadSelectMapping(sender.TabIndex, dt)
                                End If
                            Case Else
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Sub

#End Region

#Region " 头部文本框Lostfocus事件 "

    ''' <summary>
    ''' On leaving a select-type box, the typed text is resolved to an item and its mappings are
    ''' applied. The box then shows the display text built from its Tag.
    ''' </summary>
    Private Sub txtHead_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_BillLoading Then
            Exit Sub
        End If

        ' The suggestion list stays visible only if focus moved into it.
        If Not m_SelftSoft_ListBox.Focused Then
            m_SelftSoft_ListBox.Visible = False
        End If

        Dim Cancel As Boolean
        RaiseEvent AEvHeadTextboxLeave(sender, e, Cancel)

        If Cancel Then
            Exit Sub
        End If

        Dim index As Integer
        index = GetCtlIndex(m_Headcol, sender.name)

        If m_Headcol(index)("SelItemCls") <> "" Then
            If Trim(m_Headcol(index)("SelItemCls")).ToLower <> "querybill" Then
                Dim Item As DataRow
                ' The lookup runs without a dialog and is limited by the column's SelParentID.
                Item = ElsaNix.ClsSelectItem.SelectItemNoForm(m_Headcol(index)("SelItemCls"), Trim(sender.text), "", m_Headcol(index)("SelParentID"))
                SetHeadSelectMapping(index, Item) '執行映射
            End If
        End If
        If m_Headcol(index)("SelItemCls") <> "" Then
            If Trim(m_Headcol(index)("SelFieldName")) <> "" And Trim(m_Headcol(index)("FDispName")) <> "" Then
                sender.text = GetTextName(sender.tag, "'")
            End If
        End If
        ' This event is raised after the built-in work, and its Cancel result is not checked.
        RaiseEvent AEvHeadTextboxLeaveEnd(sender, e, Cancel)

    End Sub

#End Region

#Region " 头部文本框KeyDown事件 "

    Private Sub txtHead_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If m_BillLoading Then
            Exit Sub
        End If


        Dim Cancel As Boolean
        RaiseEvent AEvHeadTextboxKeyDown(sender, e, Cancel)

        If Cancel Then
            Exit Sub
        End If

        ' Read-only boxes skip HeadKeyDown, but Enter can still move focus.
        If Not CType(sender, TextBox).ReadOnly Then
            HeadKeyDown(sender, e)
        End If
        '回车键转tab

        Try
            If e.KeyCode = System.Windows.Forms.Keys.Enter And m_KeyCode_Enter_SendTab Then
                ' Enter is turned into Tab only when m_KeyCode_Enter_SendTab is set. Errors from
                ' SendWait are ignored.
                System.Windows.Forms.SendKeys.SendWait("{TAB}")
            End If
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region " 头部文本框TextChanged事件 "

    ''' <summary>
    ''' After DoAction, any formula tied to this field is run.
    ''' </summary>
    Private Sub txtHead_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_BillLoading Then
                Exit Sub
            End If

            Dim Cancel As Boolean
            RaiseEvent AEvHeadTextChanged(sender, e, Cancel)

            If Cancel Then
                Exit Sub
            End If

            DoAction(sender, e)

            '执行当前字段的公式
            If m_FormulaDt Is Nothing Then
                ' The formula table for template m_TempID is loaded once per instance, in FHZXSX
                ' order, and then reused.
                m_FormulaDt = GetDataTable("select a.*,b.FDec from BsFormu a left join bstemplate b on a.FHMapName=b.mapname and a.FHTempID=b.ftype where a.FHFormu<>'' and a.FHTempID=" & m_TempID & " order by a.FHZXSX", "DefaultTable")
            End If
            ' A name list is built from the formula rows. Rows "Qty" and "Price" give
            ' ",[Qty],[Price]", and duplicates are skipped. If there are no rows, it stays empty
            ' and no formula runs.
            If m_FormulaMapName = "" And m_FormulaDt.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To m_FormulaDt.Rows.Count - 1
                    If m_FormulaMapName.IndexOf("[" & m_FormulaDt.Rows(i)("FHName") & "]") = -1 Then
                        m_FormulaMapName = m_FormulaMapName & ",[" & m_FormulaDt.Rows(i)("FHName") & "]"
                    End If
                Next
            End If
            If m_FormulaMapName <> "" Then
                ' The brackets make the match exact, so a box named "Qty" does not match
                ' "[QtyTotal]". Errors from the formula are swallowed so typing is not
                ' interrupted.
                If m_FormulaMapName.IndexOf("[" & sender.name & "]") <> -1 Then
                    Try
                        DoActionExecFormula(sender.name)
                    Catch ex As Exception

                    Finally

                    End Try

                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

#End Region

#Region " PictureBoxHead Click事件 "

    ''' <summary>
    ''' Focus moves to the picture even while a bill is loading. In edit mode, the click replaces
    ''' m_EditObj with a ResizeControls wrapper on the control and its parent.
    ''' </summary>
    Private Sub PictureBoxHead_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ActiveControl = CType(sender, Control)
        If m_BillLoading Then Exit Sub

        Dim Cancel As Boolean
        RaiseEvent AEvHeadPictureBoxClick(sender, e, Cancel)
        If (Not Cancel) And m_EditControl Then
            m_EditObj = New ResizeControls(CType(sender, Control), CType(sender, Control).Parent)
        End If
    End Sub

#End Region

#Region " PictureBoxHead DoubleClick事件 "

    ''' <summary>
    ''' An empty picture box opens an image file. Otherwise the image is shown in a modal frmImage.
    ''' </summary>
    Private Sub PictureBoxHead_DbClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ActiveControl = CType(sender, Control)
        If m_BillLoading Then
            Exit Sub
        End If

        Dim Cancel As Boolean
        RaiseEvent AEvHeadPictureBoxDbClick(sender, e, Cancel)
        If Cancel Then Exit Sub

        '弹出图象
        If CType(sender, PictureBox).Image Is Nothing Then
            OpenImageFile()
        Else
            Dim dlg As frmImage
            dlg = New frmImage
            dlg.Pict.Image = CType(sender, PictureBox).Image
            dlg.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            dlg.Dispose()
        End If
    End Sub

#End Region

#Region " PictureBoxHead MouseDown事件 "

    ''' <summary>
    ''' PictureBoxHead MouseDown事件
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PictureBoxHead_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Pressing on the picture only gives it focus.
        ActiveControl = CType(sender, Control)
    End Sub

#End Region

#Region " LabelHead Click事件 "

    ''' <summary>
    ''' Works the same as the picture click, but does not move focus.
    ''' </summary>
    Private Sub LabelHead_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_BillLoading Then Exit Sub
        Dim Cancel As Boolean
        RaiseEvent AEvHeadLabelClick(sender, e, Cancel)
        If (Not Cancel) And m_EditControl Then
            m_EditObj = New ResizeControls(CType(sender, Control), CType(sender, Control).Parent)
        End If
    End Sub

#End Region

#Region " 头部选择控件 DoubleClick事件 "

    ''' <summary>
    ''' Double-click opens item selection for editable boxes.
    ''' </summary>
    Private Sub txtHead_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_BillLoading Then
            Exit Sub
        End If


        Dim Cancel As Boolean
        RaiseEvent AEvheadTextboxDoubleClick(sender, e, Cancel)

        If Cancel Then
            Exit Sub
        End If


        Dim index As Integer
        index = GetCtlIndex(m_Headcol, sender.name)

        ' In VB, And binds tighter than Or. So a box qualifies if it has a select class other than
        ' "querybill", or if its FHProperty contains "FHSelbillFromRpt^", even when SelItemCls is
        ' empty.
        If Trim(m_Headcol(index)("SelItemCls")) <> "querybill" And Trim(m_Headcol(index)("SelItemCls")) <> "" Or m_Headcol(index)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
            If Not CType(sender, TextBox).ReadOnly Then
                SelectItem(sender, index)
            End If

        End If
    End Sub

#End Region
End Class
