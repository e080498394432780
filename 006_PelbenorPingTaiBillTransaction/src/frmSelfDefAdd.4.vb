' Loads one saved column definition from the bstemplate table, keyed by m_FID, and copies it into
' the edit form's controls. FillData reads only row 0 of the result. It maps the stored codes to
' control states, resolves the selection-source description with extra lookups, and rebuilds the
' action grid from the packed FAction text. It also sets the shared fields m_DataDt and
' m_FHProperty for other code in the class. When a row exists, several controls are locked so that
' an existing column's identity cannot be changed.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.RalteZa
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.FlowCtl
Imports Pelbenor.PingTai.BaseFunction
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports CalsaVan.PingTai.SoftTools


Partial Public Class frmSelfDefAdd
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the table returned by the bstemplate query in FillData; it is assigned even when that
    ''' table has no rows.
    ''' </summary>
    Private m_DataDt As DataTable
    ''' <summary>
    ''' Receives the FHProperty value of the loaded template row.
    ''' </summary>
    Private m_FHProperty As String

    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Shows the stored SelItemCls when the column's ColType is 8.
    ''' </summary>
    Friend WithEvents TextBoxSelbill As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Action grid: cell 1 of each row holds one raw FAction segment, and cell 0 holds its readable
    ''' form built in FillData.
    ''' </summary>
    Friend WithEvents DG As System.Windows.Forms.DataGridView

    '赋值
    Private Sub FillData()
        Dim m_DataSet As DataSet
        Dim i, m_Count As Integer
        Dim m_Sql As String
        Dim m_Description As String
        Dim m_Arrary() As String
        Dim m_TempArrary() As String
        Try
            m_Sql = ""
            ' Only the first returned row is read below, so any extra rows with the same fid are
            ' ignored.
            m_Sql = "SELECT * from bstemplate where fid=" & Me.m_FID
            m_DataSet = GetDataSet(m_Sql, "DefaultTable")
            m_DataDt = m_DataSet.Tables(0)
            If Not (m_DataSet Is Nothing) Then
                If m_DataSet.Tables(0).Rows.Count > 0 Then
                    ' A found row means an existing column is being edited, so the option to
                    ' switch it to bill selection is locked.
                    RadioSelBill.Enabled = False
                    m_FHProperty = GetDsValue(m_DataSet, 0, "FHProperty")
                    TxtColName.Text = GetDsValue(m_DataSet, 0, "MapName") '列名称
                    ' Reserved map names fix the field type: FHChecker1 to FHChecker4 select combo
                    ' indexes 1 to 4, FHClosed selects 5 and FHZuoFei selects 6; each also
                    ' disables the type combo and GroupBox2.
                    If TxtColName.Text = "FHChecker1" Then
                        ComboFieldType.SelectedIndex = 1
                        ComboFieldType.Enabled = False
                        GroupBox2.Enabled = False
                    ElseIf TxtColName.Text = "FHChecker2" Then
                        ComboFieldType.SelectedIndex = 2
                        GroupBox2.Enabled = False
                        ComboFieldType.Enabled = False
                    ElseIf TxtColName.Text = "FHChecker3" Then
                        ComboFieldType.SelectedIndex = 3
                        ComboFieldType.Enabled = False
                        GroupBox2.Enabled = False
                    ElseIf TxtColName.Text = "FHChecker4" Then
                        ComboFieldType.SelectedIndex = 4
                        ComboFieldType.Enabled = False
                        GroupBox2.Enabled = False
                    ElseIf TxtColName.Text = "FHClosed" Then
                        ComboFieldType.SelectedIndex = 5
                        ComboFieldType.Enabled = False
                        GroupBox2.Enabled = False
                    ElseIf TxtColName.Text = "FHZuoFei" Then
                        ComboFieldType.SelectedIndex = 6
                        ComboFieldType.Enabled = False
                        GroupBox2.Enabled = False
                    ElseIf TxtColName.Text = "FEBatchNo" Then
                        '源头批次
                        ComboFieldType.Enabled = False
                        GroupBox2.Enabled = False
                    ElseIf TxtColName.Text = "FEStNo" Then
                        ComboFieldType.Enabled = False
                        GroupBox2.Enabled = False
                        '源头仓库
                    ElseIf TxtColName.Text = "FEQty" Then
                        ComboFieldType.Enabled = False
                        GroupBox2.Enabled = False
                        '源头数量
                    ElseIf TxtColName.Text = "FEAmount" Then
                        ComboFieldType.Enabled = False
                        GroupBox2.Enabled = False
                    End If
                    ' This runs for every loaded row, so the field type combo stays locked after
                    ' any of the branches above.
                    ComboFieldType.Enabled = False
                    TxtHeadText.Text = GetDsValue(m_DataSet, 0, "HeadText")
                    '列类型
                    If Val(GetDsValue(m_DataSet, 0, "ColType")) = 5 Then
                        ComboColDataType.Text = "整数"
                        CheckBox9.Checked = True
                        CheckBox9.Enabled = True
                    ElseIf Val(GetDsValue(m_DataSet, 0, "ColType")) = 4 Then
                        ComboColDataType.Text = "数字"
                    ElseIf Val(GetDsValue(m_DataSet, 0, "ColType")) = 3 Then
                        ComboColDataType.Text = "字符"
                    ElseIf Val(GetDsValue(m_DataSet, 0, "ColType")) = 6 Then
                        ComboColDataType.Text = "日期"
                        ' The filter option for date columns is enabled only when m_FTempID is not
                        ' -5 and m_FType is not -7.
                        If Not (m_FTempID = -5L) And Not (m_FType = -7) Then
                            CheckBox6.Enabled = True
                        End If
                        ' "yyyy" selects format index 2 and "yyyy-MM" selects 1; any other value,
                        ' including empty, selects 0.
                        Select Case GetDsValue(m_DataSet, 0, "FHFormat")
                            Case "yyyy"
                                CmbDataFormat.SelectedIndex = 2
                            Case "yyyy-MM"
                                CmbDataFormat.SelectedIndex = 1
                            Case Else
                                CmbDataFormat.SelectedIndex = 0
                        End Select
                    ElseIf Val(GetDsValue(m_DataSet, 0, "ColType")) = 2 Then
                        ComboColDataType.Text = "数字"
                    ElseIf Val(GetDsValue(m_DataSet, 0, "ColType")) = 7 Then
                        ComboColDataType.Text = "整数"
                    ElseIf Val(GetDsValue(m_DataSet, 0, "ColType")) = 1 Then
                        ComboColDataType.Text = "字符"
                    Else
                        ' ColType 8 marks a bill-selection column. It checks RadioSelBill, loads
                        ' the stored SelItemCls into TextBoxSelbill, and disables both radios and
                        ' GroupBox3, GroupBox5 and GroupBox6.
                        If Val(GetDsValue(m_DataSet, 0, "ColType")) = 8 Then '选择单据
                            RadioSelBill.Enabled = False
                            RadioButton1.Enabled = False
                            ComboColDataType.Text = "字符"
                            TextBoxSelbill.Text = GetDsValue(m_DataSet, 0, "SelItemCls")
                            TextBoxSelbill.Enabled = True
                            RadioSelBill.Checked = True
                            GroupBox3.Enabled = False
                            GroupBox5.Enabled = False
                            GroupBox6.Enabled = False
                        ElseIf Val(GetDsValue(m_DataSet, 0, "ColType")) = 3 Then
                            ComboColDataType.Text = "字符"
                            CheckBox8.Checked = True
                            CheckBox8.Enabled = True
                        ElseIf Val(GetDsValue(m_DataSet, 0, "ColType")) = 10 Then
                            ' ColType 10 is shown as a combo box column.
                            ComboColDataType.Text = "组合框"
                        End If
                    End If
                    TextBox2.Text = GetDsValue(m_DataSet, 0, "DValue")
                    TextBox3.Text = GetDsValue(m_DataSet, 0, "FDec")
                    ' FIsSum checks the box for any value other than 0, while the flags below
                    ' check their boxes only when the stored value is exactly 1.
                    CheckBox1.Checked = IIf(GetDsValue(m_DataSet, 0, "FIsSum") = 0, False, True)
                    CheckBox2.Checked = IIf(GetDsValue(m_DataSet, 0, "FReadOnly") = 1, True, False)
                    CheckVisible.Checked = IIf(GetDsValue(m_DataSet, 0, "Visible") = 1, True, False)
                    CheckBoxSave.Checked = IIf(GetDsValue(m_DataSet, 0, "NeedSave") = 1, True, False)
                    CheckBox5.Checked = IIf(GetDsValue(m_DataSet, 0, "FMustInput") = 1, True, False)
                    CheckBox6.Checked = IIf(GetDsValue(m_DataSet, 0, "FIsFilter") = 1, True, False)
                    CheckVisibleEdit.Checked = IIf(GetDsValue(m_DataSet, 0, "FVisibleEdit") = 1, True, False)
                    CheckBox8.Checked = IIf(GetDsValue(m_DataSet, 0, "ColType") = 3, True, False)
                    CheckBox11.Checked = IIf(GetDsValue(m_DataSet, 0, "FUsedPinYin") = 1, True, False)
                    ' The pinyin option is available only when the selection field is FNo and the
                    ' source class is neither -105 nor -115.
                    If GetDsValue(m_DataSet, 0, "SelFieldName") = "FNo" And Not Val(GetDsValue(m_DataSet, 0, "SelItemCls")) = -105 And Not Val(GetDsValue(m_DataSet, 0, "SelItemCls")) = -115 Then
                        CheckBox11.Enabled = True
                    Else
                        CheckBox11.Enabled = False
                    End If

                    ' CheckBox10 starts checked only when the selection field is non-empty and
                    ' equals the display field.
                    If GetDsValue(m_DataSet, 0, "SelFieldName") = GetDsValue(m_DataSet, 0, "FDispName") And GetDsValue(m_DataSet, 0, "SelFieldName") <> "" Then
                        CheckBox10.Checked = True
                        CheckBox10.Enabled = True
                    Else
                        CheckBox10.Enabled = False
                    End If
                    If GetDsValue(m_DataSet, 0, "SelFieldName") <> "" Then
                        ' Source class -105 reads tgroup by SelParentID and shows its number and
                        ' name joined by a space.
                        If Val(GetDsValue(m_DataSet, 0, "SelItemCls")) = -105 Then
                            TxtSelItemCls.Text = "-105 辅助资料"
                            m_Sql = "select fno +' ' + FName  FName from tgroup where fid=" & Val(GetDsValue(m_DataSet, 0, "SelParentID"))
                            TxtSelFieldName.Text = ExecReturnName(m_Sql, "FName")
                        ElseIf Val(GetDsValue(m_DataSet, 0, "SelItemCls")) = -115 Then
                            TxtSelItemCls.Text = "-115 组别资料"
                            ' Source class -115 reads BsTransaction by SelParentID and shows
                            ' SelParentID followed by the text returned by ExecReturnNoName.
                            m_Sql = "select * from BsTransaction where fid=" & Val(GetDsValue(m_DataSet, 0, "SelParentID"))
                            m_Description = "FNo"
                            m_Sql = ExecReturnNoName(m_Sql, "FDescription", m_Description)
                            TxtSelFieldName.Text = GetDsValue(m_DataSet, 0, "SelParentID") & " " & m_Sql
                        Else
                            ' For any other class, the class is read from the template row of type
                            ' m_FTempID whose map name is GetTextNo of this column's MapName split
                            ' at "_". An empty result becomes 0 through Val.
                            m_Sql = "select * from bstemplate where ftype=" & m_FTempID & " and mapname='" & Replace(GetTextNo(GetDsValue(m_DataSet, 0, "MapName"), "_"), "'", "''") & "'"
                            m_Count = CInt(Val(ExecReturnName(m_Sql, "SelItemCls")))
                            If m_Count = -105 Then
                                TxtSelItemCls.Text = "-105 辅助资料"
                            ElseIf m_Count = -115 Then
                                TxtSelItemCls.Text = "-115 组别资料"
                            Else
                                ' The label takes the form "class description". GetTextNo then
                                ' takes the class number back out of the label to find the
                                ' HeadText of SelFieldName in that template type, using the first
                                ' match by fid.
                                TxtSelItemCls.Text = m_Count.ToString & " " & GetBsTransaction(m_Count).Tables(0).Rows(0).Item("Fdescription")
                                m_Sql = "select * from bstemplate where ftype= " & Val(GetTextNo(TxtSelItemCls.Text.Trim)) & " and mapname='" & Replace(GetDsValue(m_DataSet, 0, "SelFieldName").ToString, "'", "''") & "' " & " order by fid"
                                TxtSelFieldName.Text = ExecReturnName(m_Sql, "HeadText")
                            End If

                        End If
                    End If
                    If GetDsValue(m_DataSet, 0, "FAction") <> "" Then
                        ' FAction packs segments separated by "|", and each segment holds at least
                        ' four comma-separated parts. For "A,B,+,C", cell 0 shows
                        ' GetTextNameFromDs(A) & "=" & GetTextNameFromDs(B) & "+" &
                        ' GetTextNameFromDs(C), so the third part is kept as typed. DG must
                        ' already have at least one row per segment, otherwise the indexing throws
                        ' and control passes to the Catch.
                        m_TempArrary = GetDsValue(m_DataSet, 0, "FAction").Split("|")
                        For i = 0 To m_TempArrary.Length - 1
                            DG.Rows(i).Cells(1).Value = m_TempArrary(i)
                            m_Arrary = m_TempArrary(i).Split(",")
                            m_Sql = GetTextNameFromDs(m_Arrary(0)) & "=" & GetTextNameFromDs(m_Arrary(1)) & m_Arrary(2) & GetTextNameFromDs(m_Arrary(3))
                            DG.Rows(i).Cells(0).Value = m_Sql
                        Next
                    End If
                    ' The save flag can only be set when a column is created, so it is locked
                    ' while editing.
                    CheckBoxSave.Enabled = False
                    ' The CheckBox8 option is enabled for -105 sources that select by FName.
                    If Val(GetDsValue(m_DataSet, 0, "SelItemCls")) = -105 AndAlso GetDsValue(m_DataSet, 0, "SelFieldName") = "FName" Then
                        CheckBox8.Enabled = True
                    End If
                    ' On page 0, CheckBox10 is shown only for columns whose selection field is FNo
                    ' and whose source class is not 0.
                    If m_FPage = 0 Then
                        If Not Val(GetDsValue(m_DataSet, 0, "SelItemCls")) = 0 Then
                            If GetDsValue(m_DataSet, 0, "SelFieldName") = "FNo" Then
                                CheckBox10.Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error shows its full text in a message box, and controls filled before the error
            ' keep their values.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
