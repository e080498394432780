' Saves the edits made in a custom-field dialog to that field's bstemplate row and maintains the
' formula grid that feeds it. UpdateData validates the heading, works out the lookup source
' (SelItemCls, SelFieldName, SelParentID) from the text boxes, builds one batch of UPDATE
' statements separated by line breaks, runs it with a single ExecNoReturn call and then reloads
' m_DataDt. Formulas are composed in DG: DG_Click picks the row, Button1 writes a readable formula
' and a hidden comma-separated list of map names into it, FillCalCombo reads that list back into
' the combo boxes, and GetFor joins the hidden cells into the FAction text. GetFieldNameFromDs and
' GetTextNameFromDs translate between headings and map names through m_Ds, so m_Ds must be loaded
' before formulas are built or shown. ControlbyRadioButton switches the form between a select-bill
' field and an ordinary FH/FE field.
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.RalteZa
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataView
Imports Pelbenor.PingTai.GalriFen.GalriFen
Imports Pelbenor.PingTai.SyroDor.SyroDor
Imports Pelbenor.PingTai.SyroDor


Partial Public Class frmSelfDefAdd

    Inherits System.Windows.Forms.Form

    Private Sub UpdateData()
        Try
            Dim Fsql As String
            Dim SelItemCls As String = ""
            Dim SelFieldName As String = ""
            Dim SelParentID As Integer
            ' Trims the heading in place so the duplicate check and the saved HeadText both use
            ' the trimmed text.
            TxtHeadText.Text = TxtHeadText.Text.Trim
            If Trim(Me.TxtHeadText.Text) = "" Then
                MsgBox("必须录入字段名称 ")
                Exit Sub
            End If
            ' A heading of only FH or FE is refused with the same message as an empty one; these
            ' are the bare prefixes ControlbyRadioButton writes as column names.
            If Trim(Me.TxtHeadText.Text) = "FH" Then
                MsgBox("必须录入字段名称 ")
                Exit Sub
            End If
            If Trim(Me.TxtHeadText.Text) = "FE" Then
                MsgBox("必须录入字段名称 ")
                Exit Sub

            End If

            '判断标题是否重复
            Fsql = " select * from bstemplate where ftype= " & m_FTempID & "  and HeadText='" & SqlStr(Trim(Me.TxtHeadText.Text)) & "' and fid<>" & m_FID
            If ExecReturnRowCount(Fsql) > 0 Then
                MsgBox("录入字段名称和已有的重复，请修改后保存")
                Exit Sub
            End If

            ' A select-bill field carries no lookup source, so the source box is cleared before it
            ' is read below.
            If RadioSelBill.Checked = True Then
                TxtSelItemCls.Text = ""
            End If
            If TxtSelItemCls.Text.Trim <> "" Then
                If TxtSelItemCls.Text.Trim = "-105 辅助资料" Then
                    ' An underscore at index 2 or later marks a display sub-column (for
                    ' "FH12_FName" the index is 4), which stores the class code and looks up by
                    ' FName. Otherwise the main column takes its class from the source box and its
                    ' parent group from tgroup, and looks up by FNo.
                    If TxtColName.Text.IndexOf("_") > 1 Then
                        SelItemCls = "-105"
                        SelFieldName = "FName"
                    Else
                        SelItemCls = GetTextNo(TxtSelItemCls.Text.Trim, " ")
                        ' The parent is the FID of the -105 group whose fno equals the code taken
                        ' from TxtSelFieldName; Val gives 0 for an empty result.
                        SelParentID = Val(ExecReturnName("select * from tgroup where ftype=-105 and fno='" & SqlStr(GetTextNo(Me.TxtSelFieldName.Text, " ")) & "'", "FID"))

                        SelFieldName = "FNo"
                    End If
                ElseIf GetTextNo(TxtSelItemCls.Text.Trim, " ") = "-115" Then
                    If TxtColName.Text.IndexOf("_") > 1 Then
                        SelItemCls = "-115"
                        SelFieldName = "FName"
                    Else
                        SelItemCls = GetTextNo(TxtSelItemCls.Text.Trim, " ")
                        ' For -115 the code in TxtSelFieldName is used directly as the parent id,
                        ' with no tgroup lookup.
                        SelParentID = Val(GetTextNo(TxtSelFieldName.Text.Trim, " "))

                        SelFieldName = "FNo"
                    End If
                Else
                    ' Any other source is a transaction type: SelItemCls is the FID found in
                    ' bstransaction for that code, and SelFieldName is the MapName of that type's
                    ' template column whose heading matches TxtSelFieldName.
                    SelItemCls = ExecReturnName("select * from bstransaction where fid=" & CStr(Val(GetTextNo(TxtSelItemCls.Text.Trim, " "))), "FID")
                    SelFieldName = ExecReturnName("select * from bstemplate where ftype=" + CStr(Val(GetTextNo(TxtSelItemCls.Text.Trim, " "))) + " and  Headtext='" + SqlStr(Me.TxtSelFieldName.Text) + "'", "MapName")

                End If
            Else
                Dim FSql1 As String
                Dim colType As Integer

                ' With no source chosen, the column's base row (name before the underscore)
                ' decides: a base with class -105 or -115 gives FName as the display field;
                ' otherwise the column name is replaced with what GetTextName returns for it.
                FSql1 = "select * from bstemplate where ftype=" + CStr(m_FTempID) + " and mapname='" + SqlStr(GetTextNo(TxtColName.Text, "_")) + "'"
                colType = Val(ExecReturnName(FSql1, "SelItemCls"))
                If colType = -105 Or colType = -115 Then
                    SelFieldName = "FName"
                Else
                    TxtColName.Text = GetTextName(TxtColName.Text, "_")
                End If
            End If

            ' For types other than -5, a field stored without a lookup class stays without one,
            ' whatever the source box held.
            If m_FType <> -5 Then
                If ExecReturnName("select * from bstemplate where fid=" & CStr(m_FID), "SelItemCls") = "" Then
                    SelItemCls = ""
                End If
            End If
            Dim FVisible As Integer
            ' FVisible is written to FIsSum. It is 0 when CheckBox1 is clear, and otherwise 3 for
            ' data type index 0 and 2 for the rest. For types -5 and -7, a field with a lookup
            ' source always gets 2. Example: type -5, CheckBox1 checked, no source, index 1 gives
            ' 2.
            If CheckBox1.Checked = True Then
                If m_FType <> -5 And m_FType <> -7 Then
                    If ComboColDataType.SelectedIndex = 0 Then
                        FVisible = 3
                    Else
                        FVisible = 2
                    End If
                Else
                    If TxtSelItemCls.Text.Trim <> "" Then
                        FVisible = 2
                    Else
                        If ComboColDataType.SelectedIndex = 0 Then
                            FVisible = 3
                        Else
                            FVisible = 2
                        End If
                    End If
                End If

            Else
                FVisible = 0
            End If

            ' Everything below is joined with line breaks into one batch; user text passes through
            ' SqlStr, and numbers are inserted with CStr.
            Fsql = "update bstemplate set mapname='" + SqlStr(TxtColName.Text.Trim) + "',HeadText='" + SqlStr(TxtHeadText.Text.Trim) + "',FIsSum=" + CStr(FVisible) + ",FReadOnly=" + CStr(IIf(CheckBox2.Checked, 1, 0)) + vbCrLf
            Fsql = Fsql + ",Visible=" + CStr(IIf(Me.CheckVisible.Checked, 1, 0)) + ",NeedSave=" + CStr(IIf(CheckBoxSave.Checked, 1, 0)) + " ,DValue='" + SqlStr(Me.TextBox2.Text.Trim) + "'" + vbCrLf
            ' FAction holds GetFor's pipe-joined formula list, which is empty when the formula
            ' group is disabled.
            Fsql = Fsql + ",FDec=" + CStr(Val(Me.TextBox3.Text)) + ",SelFieldName='" + SqlStr(SelFieldName) + "',SelItemCls='" + SqlStr(SelItemCls) + "',FAction='" + SqlStr(GetFor()) + "',SelParentID=" & CStr(SelParentID) & vbCrLf
            Fsql = Fsql + ",FMustInput=" + CStr(IIf(CheckBox5.Checked, 1, 0)) + ",FIsFilter=" + CStr(IIf(CheckBox6.Checked, 1, 0))
            Fsql = Fsql + ",FVisibleEdit=" + CStr(IIf(CheckVisibleEdit.Checked, 1, 0)) + vbCrLf

            Fsql = Fsql + " where fid=" + CStr(m_FID)

            ' For -105 and -115 sources, the companion column named with the _FName suffix is also
            ' set to look up by FName.
            If GetTextNo(TxtSelItemCls.Text.Trim, " ") = "-105" Or GetTextNo(TxtSelItemCls.Text.Trim, " ") = "-115" Then
                Fsql = Fsql + vbCrLf + "update bstemplate set SelFieldName='FName' where ftype=" + CStr(m_FTempID) + " and mapname='" + SqlStr(TxtColName.Text.Trim) + "_FName'"
            End If
            If RadioSelBill.Checked = True Then
                Fsql = Fsql + vbCrLf + "update bstemplate set SelItemCls='" + SqlStr(TextBoxSelbill.Text.Trim) + "' where fid=" + CStr(m_FID)
                ' Only a field saved as 选单类型 opens with this option (FillData), and its source
                ' rows were added with it (Save); a source typed into the box gets its BsSelBills row.
                Fsql = Fsql + vbCrLf + CreateSelectTemplateSql()
            End If
            ' These ColType choices read the value loaded in m_DataDt, not earlier statements in
            ' this batch. A stored 1 or 3 becomes 3 when CheckBox8 is checked and 1 otherwise; a
            ' stored 5 or 2 becomes 5 when CheckBox9 is checked and 2 otherwise.
            If (m_DataDt.Rows(0).Item("ColType") = 1 Or m_DataDt.Rows(0).Item("ColType") = 3) AndAlso CheckBox8.Enabled = True Then
                If CheckBox8.Checked = True Then
                    Fsql = Fsql + vbCrLf + "update bstemplate set coltype=3 where fid=" + CStr(m_FID)
                Else
                    Fsql = Fsql + vbCrLf + "update bstemplate set coltype=1 where fid=" + CStr(m_FID)


                End If
            End If
            If m_DataDt.Rows(0).Item("ColType") = 5 Or m_DataDt.Rows(0).Item("ColType") = 2 Then
                If CheckBox9.Checked = True Then
                    Fsql = Fsql + vbCrLf + "update bstemplate set coltype=5 where fid=" + CStr(m_FID)
                Else
                    Fsql = Fsql + vbCrLf + "update bstemplate set coltype=2 where fid=" + CStr(m_FID)

                End If
            End If
            ' Data-type index to ColType code: 0→1, 1→2, 2→6, 3→7. With nothing selected, FColType
            ' stays 0.
            Dim FColType As Integer
            If Me.ComboColDataType.SelectedIndex = 0 Then
                FColType = 1
            ElseIf Me.ComboColDataType.SelectedIndex = 1 Then
                FColType = 2
            ElseIf Me.ComboColDataType.SelectedIndex = 2 Then
                FColType = 6
            ElseIf Me.ComboColDataType.SelectedIndex = 3 Then
                FColType = 7
            End If
            ' For types -5 and -7 this statement comes after the CheckBox8/CheckBox9 updates in
            ' the same batch, so the type chosen here is what the row ends with.
            If m_FType = -5 Or m_FType = -7 Then
                Fsql = Fsql + vbCrLf + "update bstemplate set coltype=" + CStr(FColType) + " where fid=" + CStr(m_FID)
            End If
            ' Every column whose name starts with the base name loses its FDispName first. When
            ' CheckBox10 is checked, the column and its base then get SelFieldName, so only those
            ' two rows of the group carry it.
            If CheckBox10.Enabled = True And RadioButton1.Checked = True Then
                If CheckBox10.Checked = True Then
                    Fsql = Fsql + vbCrLf + "update bstemplate set FDispName='' where ftype=" + CStr(m_FTempID) + " and MapName like '" + SqlStr(GetTextNo(TxtColName.Text, "_")) + "%' and FDispName<>''"
                    Fsql = Fsql + vbCrLf + "update bstemplate set FDispName='" + SqlStr(SelFieldName) + "' where ftype=" + CStr(m_FTempID) + " and mapname='" + SqlStr(TxtColName.Text) + "'"
                    Fsql = Fsql + vbCrLf + "update bstemplate set FDispName='" + SqlStr(SelFieldName) + "' where ftype=" + CStr(m_FTempID) + " and mapname='" + SqlStr(GetTextNo(TxtColName.Text, "_")) + "'"
                Else
                    Fsql = Fsql + vbCrLf + "update bstemplate set FDispName='' where ftype=" + CStr(m_FTempID) + " and MapName like '" + SqlStr(GetTextNo(TxtColName.Text, "_")) + "%'  and FDispName<>''"
                End If

            End If
            If CheckBox11.Checked = True Then
                Fsql = Fsql + vbCrLf + "update bstemplate set FUsedPinYin=1 where ftype=" + CStr(m_FTempID) + " and mapname='" + SqlStr(TxtColName.Text) + "'"
            Else
                Fsql = Fsql + vbCrLf + "update bstemplate set FUsedPinYin=0 where ftype=" + CStr(m_FTempID) + " and mapname='" + SqlStr(TxtColName.Text) + "'"
            End If
            ' For date columns (ColType 6), format index 2 stores yyyy, index 1 stores yyyy-MM,
            ' and anything else stores yyyy-MM-dd.
            If FColType = 6 Then
                Dim FPro As String
                If CmbDataFormat.SelectedIndex = 2 Then
                    FPro = "yyyy"
                ElseIf CmbDataFormat.SelectedIndex = 1 Then
                    FPro = "yyyy-MM"
                Else
                    FPro = "yyyy-MM-dd"
                End If
                Fsql = Fsql + vbCrLf + "update bstemplate set FHFormat='" + FPro + "' where ftype=" + CStr(m_FTempID) + " and mapname='" + SqlStr(TxtColName.Text) + "'"
            End If

            Fsql = Fsql + vbCrLf + "update bstemplate set FHProperty= '" + SqlStr(m_FHProperty) + "' where ftype=" + CStr(m_FTempID) + " and mapname='" + SqlStr(TxtColName.Text) + "'"

            ' The whole batch runs in one call; if it throws, the exception text is shown and
            ' m_DataDt keeps its old row.
            ExecNoReturn(Fsql)
            Fsql = "select * from bstemplate where fid=" + CStr(m_FID)
            ' Reloading m_DataDt makes the next save compare ColType against what was just
            ' written.
            m_DataDt = GetDataTable(Fsql, "DefaultTable")
            ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the text stays inside a SQL string literal, e.g. a'b becomes
    ''' a''b.
    ''' </summary>
    Private Function SqlStr(ByVal FStr As String) As String
        Return Replace(FStr, "'", "''")
    End Function

    Private Sub InitGrid()
        Try
            ' The visible column shows the readable formula. The hidden Text1 column holds the
            ' map-name form that GetFor saves and FillCalCombo reads back.
            Dim ColText1 As New DataGridViewTextBoxColumn
            ColText1.Name = "Text"
            ColText1.HeaderText = "公式"
            ColText1.DefaultCellStyle.NullValue = ""
            ColText1.Width = 300
            DG.Columns.Add(ColText1)

            ColText1 = New DataGridViewTextBoxColumn
            ColText1.Name = "Text1"
            ColText1.HeaderText = "公式"
            ColText1.DefaultCellStyle.NullValue = ""
            ColText1.Visible = False
            DG.Columns.Add(ColText1)

            ' The grid is read-only with 15 fixed rows, numbered 1 to 15 in the row headers, so
            ' formulas are entered only through Button1 and cleared only through DeleteRow.
            DG.ReadOnly = True
            DG.RowCount = 15
            Try
                For i As Integer = 0 To DG.Rows.Count - 1
                    DG.Rows(i).HeaderCell.Value = (i + 1).ToString()
                Next
            Catch
            End Try
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim TempStr As String = ""
            If ComboBox4.SelectedIndex = -1 Then
                ShowMsgBox("必须选择结果字段", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If ComboBox5.SelectedIndex = -1 Then
                ShowMsgBox("必须选择第一个计算字段", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            ' The operator and second operand are required only when the result column's map name
            ' contains FE; otherwise a one-operand assignment such as X=Y is accepted.
            If GetFieldNameFromDs(ComboBox4.Text).IndexOf("FE") >= 0 Then
                If ComboBox6.SelectedIndex = -1 Then
                    ShowMsgBox("必须选择运算符", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                If ComboBox7.SelectedIndex = -1 Then
                    ShowMsgBox("必须选择第二个选择计算字段", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            End If

            ' Writes into row m_Row, the last clicked row. Example: headings A, B, operator * and
            ' C with map names FE1, FE2 and FE3 give A=B*C here and FE1,FE2,*,FE3 in the hidden
            ' cell.
            TempStr = ComboBox4.Text & "=" + ComboBox5.Text + ComboBox6.Text + ComboBox7.Text
            DG.Rows(m_Row).Cells(0).Value = TempStr

            ' An unmatched heading gives Nothing, which concatenates as an empty part, so the
            ' hidden text always has four comma-separated parts.
            TempStr = GetFieldNameFromDs(ComboBox4.Text) & "," + GetFieldNameFromDs(ComboBox5.Text) + "," & ComboBox6.Text & "," & GetFieldNameFromDs(ComboBox7.Text)
            DG.Rows(m_Row).Cells(1).Value = TempStr
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '根据显示字段得到字段名称
    Private Function GetFieldNameFromDs(ByVal FText As String) As String
        Dim i As Integer
        Try
            If m_Ds Is Nothing = True Then
                Exit Function
            End If
            ' Linear search of the first table in m_Ds, where the first row whose HeadText matches
            ' wins; if m_Ds is Nothing or no row matches, the function returns Nothing.
            For i = 0 To m_Ds.Tables(0).Rows.Count - 1
                If m_Ds.Tables(0).Rows(i).Item("HeadText") = FText Then
                    GetFieldNameFromDs = CStr(m_Ds.Tables(0).Rows(i).Item("MapName"))
                    Exit Function
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
            GetFieldNameFromDs = ""
        End Try
    End Function


    '根据字段名称得到显示字段
    Private Function GetTextNameFromDs(ByVal FText As String) As String
        Dim i As Integer
        Try
            If m_Ds Is Nothing = True Then
                Exit Function
            End If
            ' Reverse of GetFieldNameFromDs: the first row whose MapName matches supplies its
            ' HeadText, otherwise Nothing is returned.
            For i = 0 To m_Ds.Tables(0).Rows.Count - 1
                If m_Ds.Tables(0).Rows(i).Item("MapName") = FText Then
                    GetTextNameFromDs = CStr(m_Ds.Tables(0).Rows(i).Item("HeadText"))
                    Exit Function
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
            GetTextNameFromDs = ""
        End Try
    End Function

    Private Sub FillCalCombo()
        Dim TextNo() As String
        Dim SelStr As String
        Try
            TextNo = Nothing
            If DG.CurrentCell Is Nothing = True Then
                Exit Sub
            End If
            ' The hidden cell is expected in Button1's form (result,first,operator,second); an
            ' empty or unset cell compares equal to "" and clears all four combos.
            SelStr = DG.Rows(DG.CurrentCell.RowIndex).Cells(1).Value
            If SelStr = "" Then
                ComboBox4.SelectedIndex = -1
                ComboBox5.SelectedIndex = -1
                ComboBox6.SelectedIndex = -1
                ComboBox7.SelectedIndex = -1
                Exit Sub
            End If
            ' A value with fewer than four parts raises an index error, which is caught and shown.
            TextNo = SelStr.Split(",")


            ComboBox4.Text = GetTextNameFromDs(TextNo(0))

            ComboBox5.Text = GetTextNameFromDs(TextNo(1))
            ComboBox6.Text = TextNo(2)
            ComboBox7.Text = GetTextNameFromDs(TextNo(3))
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub DG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DG.Click
        Try
            ' Records the clicked row so Button1 writes its formula there.
            m_Row = DG.CurrentCell.RowIndex
            FillCalCombo()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DeleteRow(-1)
    End Sub
    Public Function DeleteRow(Optional ByVal FRow As Integer = -1) As Integer
        Try
            If DG.CurrentCell Is Nothing = True Then
                Exit Function
            End If
            ' Both cells are emptied. Because GetFor stops at the first empty row, clearing a
            ' middle row also leaves the formulas below it out of the saved FAction.
            DG.Rows(DG.CurrentCell.RowIndex).Cells(0).Value = ""
            DG.Rows(DG.CurrentCell.RowIndex).Cells(1).Value = ""
        Catch ex As Exception
            DeleteRow = -1
        End Try
    End Function

    Private Function GetFor() As String
        Dim FStr As String = ""
        Dim FStr1 As String = ""
        Dim i As Long
        Try
            ' The formula group is disabled in select-bill mode, and then no formulas are saved.
            If Me.GroupBox3.Enabled = False Then
                GetFor = ""
                Exit Function
            End If
            FStr = DG.Rows(0).Cells(1).Value
            If FStr = "" Then
                GetFor = ""
                Exit Function
            End If

            ' Collects hidden cells from row 0 downward, joined with |, stopping at the first
            ' empty row. Example: rows 0 and 1 filled and row 2 empty give row0|row1; an empty row
            ' 0 gives an empty string.
            For i = 1 To DG.Rows.Count - 1
                FStr1 = DG.Rows.Item(i).Cells(1).Value
                If FStr1 = "" Then
                    GetFor = FStr
                    Exit Function
                Else
                    FStr = FStr + "|" & FStr1
                End If
            Next
            GetFor = FStr
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            GetFor = ""
        End Try

    End Function

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ControlbyRadioButton()
    End Sub

    Private Sub ControlbyRadioButton()
        ' Nothing changes while the form is loading or when m_FPage is 1.
        If m_Loading = True Then
            Exit Sub
        End If
        If m_FPage = 1 Then
            Exit Sub
        End If
        ' Select-bill mode fixes the column name to FHSelBills and the heading to 选单类型. It
        ' disables the formula and data-type controls, enables the bill selector and clears the
        ' save flag.
        If RadioSelBill.Checked = True Then
            Me.GroupBox3.Enabled = False
            Me.GroupBox5.Enabled = False
            Me.GroupBox6.Enabled = False
            Me.ComboColDataType.Enabled = False
            Me.TextBox4.ReadOnly = True

            Me.ComboFieldType.Enabled = False
            Me.TxtColName.Text = "FHSelBills"
            Me.TxtColName.ReadOnly = True

            TxtHeadText.Text = "选单类型"
            Me.ButtonSelbill.Enabled = True
            Me.TextBoxSelbill.Enabled = True
            Me.CheckBoxSave.Checked = False
        Else
            ' Ordinary mode resets the column name to FH for page 0 and to FE for any other page
            ' that reaches here. It then clears the heading and restores data type index 0.
            If m_FPage = 0 Then
                Me.TxtColName.Text = "FH"
            Else
                Me.TxtColName.Text = "FE"
            End If
            TxtHeadText.Text = ""
            Me.TxtColName.ReadOnly = False

            If ComboColDataType.SelectedIndex <> 0 Then
                ComboColDataType.SelectedIndex = 0
            End If
            Me.ComboColDataType.Enabled = True
            Me.TextBox4.ReadOnly = False

            Me.ComboFieldType.Enabled = True
            Me.CheckBoxSave.Checked = True
            Me.GroupBox3.Enabled = True
            Me.GroupBox5.Enabled = True

            Me.GroupBox6.Enabled = True
            Me.ButtonSelbill.Enabled = False
            Me.TextBoxSelbill.Enabled = False
        End If

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The dialog works on a saved row, so a field not yet saved (m_FID 0) is refused.
            If m_FID = 0 Then
                ShowMsgBox("先保存再录入", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' SelBillSql receives the template id and the trimmed column name.
            Dim MyFm As New SelBillSql
            MyFm.m_FTypeID = m_FTempID
            MyFm.m_FFieldName = Me.TxtColName.Text.Trim
            MyFm.ShowDialog()

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try
            ' The Formula dialog receives the template id and the column map name, untrimmed.
            Dim MyFm As New Formula
            MyFm.m_FTempID = m_FTempID
            MyFm.m_MapName = Me.TxtColName.Text
            MyFm.ShowDialog()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
