' A form for editing a record filter (grid DG) and a sort order (grid DG1). It restores both from
' an INI file section and writes the order back to that file as it is built. PackageData is the
' entry point: it calls PackageFilter(0) and then PackageOrder. It then either closes the form
' with m_OK set, or, in quick-filter mode (ShowType = 1), runs the query itself and raises
' AEvFindItem for the first match. SetInitSetting and SetInitSettingEx rebuild the two grids from
' text in which "|" separates records and "," separates the fields of a record.
Imports Pelbenor.PingTai.PelbenorEnum
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.BaseFunction


Partial Public Class Filter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The data sets and the template ID below are read but never loaded in this file, so they must
    ''' be set before the form runs.
    ''' </summary>
    Public m_BsTransactionDs As DataSet
    Public m_BsTemplateDs As DataSet
    Public m_TempID As Integer
    ''' <summary>
    ''' Filled by PackageFilter; PackageData in quick mode refuses to search while it is empty.
    ''' </summary>
    Public m_FilterCol As Collection
    ''' <summary>
    ''' Rebuilt from scratch by each PackageOrder call, one Hashtable per order row with keys
    ''' HeadText, MapName, ColType, SelFieldName and OrderDesc.
    ''' </summary>
    Public m_OrderCol As Collection
    ''' <summary>
    ''' Set to True only on the normal (non-quick) confirm path, just before the form closes.
    ''' </summary>
    Public m_OK As Boolean
    ''' <summary>
    ''' INI file path and section name; the order is stored under the section name with "Order"
    ''' appended.
    ''' </summary>
    Public m_Path As String
    Public m_Section As String
    Private m_FilterInDb As Boolean
    Public m_ShowpartData As Boolean
    Private m_F3Selecting As Boolean
    ''' <summary>
    ''' When this has rows, its FMustInput = 1 rows become fixed leading rows of the filter grid.
    ''' </summary>
    Public m_BsFilterDs As DataSet '过滤模板
    ''' <summary>
    ''' Lazily loaded pick list for F3Select1, kept for later picks once filled.
    ''' </summary>
    Private m_FillDs1 As DataSet
    Public m_TextTempDs As DataSet
    ''''''''''''''''''''''''''''''''''''设计快速过滤功能时加入的代码'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public ShowType As Integer '1表示快速过滤
    Public Event AEvFindItem As AEvFindItemEventHandler
    Private m_DsFindItem As DataSet
    ''' <summary>
    ''' Index of the shown match in m_DsFindItem; PackageData resets it to 0 on every search.
    ''' </summary>
    Private m_FindItemIndex As Integer '暂时为0
    ''' <summary>
    ''' PackageOrder appends the order SQL here when called with FTyep = 1.
    ''' </summary>
    Private m_SaveFilterSQL As String
    Private m_SaveFilterSettingSQL As String  '这个字符串用来保存所有的设置
    Public m_SetQuickFilterSetting As Boolean
    ''' <summary>
    ''' Keeps only DG1 rows with a non-blank HeadText whose MapName exists in m_BsTemplateDs.
    ''' Returns True on success; on an exception it shows the message and returns the default False.
    ''' </summary>
    Private Function PackageOrder(Optional ByVal FTyep As Short = 0) As Boolean
        Try
            m_OrderCol = New Collection
            Dim str, str1, str2 As String
            str = ""
            str1 = ""
            str2 = ""
            Dim i As Integer
            Dim Row As Hashtable
            For i = 0 To DG1.Rows.Count - 1
                ' Both tests are always evaluated, so GetCtlIndex runs even for blank rows.
                If DG1.GetGridCellValue(i, "HeadText").Trim <> "" And GetCtlIndex(m_BsTemplateDs, DG1.GetGridCellValue(i, "MapName")) <> -1 Then
                    Row = New Hashtable
                    Row("HeadText") = DG1.GetGridCellValue(i, "HeadText")
                    Row("MapName") = DG1.GetGridCellValue(i, "MapName")
                    Row("ColType") = DG1.GetGridCellValue(i, "ColType")
                    Row("SelFieldName") = DG1.GetGridCellValue(i, "SelFieldName")
                    Row("OrderDesc") = DG1.GetGridCellValue(i, "OrderDesc")

                    ' Val turns a non-numeric ColType or OrderDesc into 0.
                    str1 = str1 & vbCrLf & SaveOrderSQL(Row("HeadText"), Row("MapName"), Val(Row("ColType")), Row("SelFieldName"), Val(Row("OrderDesc")))
                    str2 = str2 & SaveFilterSettingOrderSQL(Row("HeadText"), Row("MapName"), Val(Row("ColType")), Row("SelFieldName"), Val(Row("OrderDesc")))
                    m_OrderCol.Add(Row)

                    ' Serialized field order is HeadText,OrderDesc,MapName,ColType,SelFieldName,
                    ' e.g. two rows give "Name,0,FNo,1,|Date,1,FDate,3,"; SetInitSettingEx
                    ' restores by position, so DG1's column order must match this.
                    If str = "" Then
                        str = Row("HeadText") & "," & Row("OrderDesc") & "," & Row("MapName") & "," & Row("ColType") & "," & Row("SelFieldName")
                    Else
                        str = str & "|" & Row("HeadText") & "," & Row("OrderDesc") & "," & Row("MapName") & "," & Row("ColType") & "," & Row("SelFieldName")
                    End If
                End If
            Next
            ' With no usable row, falls back to ascending FID, then ascending FEIndex, but FEIndex
            ' is only tried when FID exists in the template.
            If m_OrderCol.Count = 0 Then
                If GetCtlIndex(m_BsTemplateDs, "FID") <> -1 Then
                    Row = New Hashtable
                    Row("HeadText") = "内码"
                    Row("MapName") = "FID"
                    Row("ColType") = 2
                    Row("SelFieldName") = ""
                    Row("OrderDesc") = 0
                    m_OrderCol.Add(Row)
                    ' The fallback rows are not added to str, so an empty Order is saved and
                    ' SetInitSettingEx restores nothing next time.
                    str1 = str1 & vbCrLf & SaveOrderSQL(Row("HeadText"), Row("MapName"), Val(Row("ColType")), Row("SelFieldName"), Val(Row("OrderDesc")))
                    str2 = str2 & SaveFilterSettingOrderSQL(Row("HeadText"), Row("MapName"), Val(Row("ColType")), Row("SelFieldName"), Val(Row("OrderDesc")))
                    If GetCtlIndex(m_BsTemplateDs, "FEIndex") <> -1 Then
                        Row = New Hashtable
                        Row("HeadText") = "内码"
                        Row("MapName") = "FEIndex"
                        Row("ColType") = 2
                        Row("SelFieldName") = ""
                        Row("OrderDesc") = 0
                        m_OrderCol.Add(Row)
                        str1 = str1 & vbCrLf & SaveOrderSQL(Row("HeadText"), Row("MapName"), Val(Row("ColType")), Row("SelFieldName"), Val(Row("OrderDesc")))
                        str2 = str2 & SaveFilterSettingOrderSQL(Row("HeadText"), Row("MapName"), Val(Row("ColType")), Row("SelFieldName"), Val(Row("OrderDesc")))
                    End If
                End If
            End If
            ' Written on every call, before either SQL accumulator is touched.
            SaveSettingIniFile(m_Path, m_Section & "Order", "Order", str)
            ' FTyep = 1 appends only to m_SaveFilterSQL and returns before the quick-filter
            ' settings text is touched.
            If FTyep = 1 Then
                m_SaveFilterSQL = m_SaveFilterSQL & vbCrLf & str1
                Return True
            End If

            ' The settings SQL grows only while m_SetQuickFilterSetting is True; each call
            ' appends, so repeated calls accumulate.
            If m_SetQuickFilterSetting = True Then
                m_SaveFilterSettingSQL = m_SaveFilterSettingSQL & vbCrLf & str2
            End If
            Return True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function
    '新设置
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Cleared so that the PackageOrder call in PackageData does not append to
        ' m_SaveFilterSettingSQL.
        m_SetQuickFilterSetting = False
        PackageData()
    End Sub
    ''' <summary>
    ''' PackageFilter must succeed first; PackageOrder runs afterwards, so the order is saved to the
    ''' INI even when quick mode then rejects an empty filter.
    ''' </summary>
    Public Sub PackageData()
        '不要删除
        Try
            If ShowType = 1 Then
                If PackageFilter(0) = False Then Exit Sub
                '不要删除
                PackageOrder()
                ' Bundles filter, order and both data sets as the argument
                ' GetSelectSQLByTemplateIDEx uses to build the search query.
                Dim Rt As New Hashtable
                If m_FilterCol.Count = 0 Then
                    ShowMsgBox("请输入过滤条件", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                Rt("Filter") = m_FilterCol
                Rt("Order") = m_OrderCol
                Rt("BsTransactionDs") = m_BsTransactionDs
                Rt("BsTemplateDs") = m_BsTemplateDs
                ' The result needs FParentID and FNo columns, because the first row's values are
                ' passed to the event.
                m_DsFindItem = GetDataSet(GetSelectSQLByTemplateIDEx(m_TempID, 0, Rt), "DefaultTable")
                If m_DsFindItem.Tables(0).Rows.Count = 0 Then
                    ShowMsgBox("没有找到相应的项目", MsgBoxStyle.OkOnly)
                    Exit Sub
                Else
                    ' The form stays open in quick mode and its title reports the match count and
                    ' the current position.
                    Me.Text = "共找到" & "" & m_DsFindItem.Tables(0).Rows.Count.ToString & "条相应的记录,当前第1条"
                    m_FindItemIndex = 0
                    RaiseEvent AEvFindItem(m_DsFindItem.Tables(0).Rows(m_FindItemIndex).Item("FParentID"), m_DsFindItem.Tables(0).Rows(m_FindItemIndex).Item("FNo"))
                End If
            Else
                If PackageFilter(0) = False Then Exit Sub
                '不要删除
                PackageOrder()
                ' Normal mode hands results back through fields: the caller reads m_OK,
                ' m_ShowpartData, m_FilterCol and m_OrderCol after the form closes.
                m_OK = True
                m_ShowpartData = Me.CheckBox1.Checked
                Me.Close()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub


    ''' <summary>
    ''' Restores the check box, the combo boxes and the filter grid DG from the INI section.
    ''' </summary>
    Private Sub SetInitSetting()
        Try
            ' Any stored text other than exactly "False" leaves the box checked.
            Me.CheckBox1.Checked = IIf(GetIniFileInfo(m_Path, m_Section, "CheckBox1") = "False", False, True)
            ' A bad stored index throws here and is swallowed, which also skips every combo box
            ' after the failing one, leaving them unchanged.
            Try
                Me.ComboBox1.SelectedIndex = Val(GetIniFileInfo(m_Path, m_Section, "ComboBox1"))
                Me.ComboBox2.SelectedIndex = Val(GetIniFileInfo(m_Path, m_Section, "ComboBox2"))
                Me.ComboBox3.SelectedIndex = Val(GetIniFileInfo(m_Path, m_Section, "ComboBox3"))
                Me.ComboBox4.SelectedIndex = Val(GetIniFileInfo(m_Path, m_Section, "ComboBox4"))
                Me.ComboBox5.SelectedIndex = Val(GetIniFileInfo(m_Path, m_Section, "ComboBox5"))
                Me.ComboBox6.SelectedIndex = Val(GetIniFileInfo(m_Path, m_Section, "ComboBox6"))
                Me.ComboBox7.SelectedIndex = Val(GetIniFileInfo(m_Path, m_Section, "ComboBox7"))
                Me.ComboBox8.SelectedIndex = Val(GetIniFileInfo(m_Path, m_Section, "ComboBox8"))
                Me.ComboBox9.SelectedIndex = Val(GetIniFileInfo(m_Path, m_Section, "ComboBox9"))
            Catch ex As Exception

            End Try
            '设置上部的固定过滤
            Dim str As String
            str = GetIniFileInfo(m_Path, m_Section, "Filter").Trim
            Dim i As Integer
            Dim KuoHao As String
            Dim k As Integer
            Dim index As Integer
            ' A nonzero FHFilterTempID switches to header-control mode: each CsFilter control gets
            ' the INI value keyed by its MapName, and the grid is left untouched.
            If m_BsTransactionDs.Tables(0).Rows(0).Item("FHFilterTempID") <> 0 Then
                '修改上部的位置
                For i = 0 To m_TextTempDs.Tables(0).Rows.Count - 1
                    Try
                        ' Each control is set in its own Try, so one failure does not stop the
                        ' rest.
                        Me.CsFilter.SetHeadCtlText(m_TextTempDs.Tables(0).Rows(i).Item("MapName"), _
                            GetIniFileInfo(m_Path, m_Section, m_TextTempDs.Tables(0).Rows(i).Item("MapName")))
                    Catch ex As Exception

                    End Try
                Next
                Exit Sub
            End If
            Dim Row As Hashtable
            ' Fixed at 100 rows, so stored records map onto grid rows 0 to 99.
            DG.RowCount = 100
            '显示缺省行数

            If Me.m_BsFilterDs.Tables(0).Rows.Count > 0 Then
                For k = 0 To Me.m_BsFilterDs.Tables(0).Rows.Count - 1
                    ' Mandatory fields take the first rows in template order, with preset logic
                    ' and relation values and a read-only HeadText; index starts at 0.
                    If Me.m_BsFilterDs.Tables(0).Rows(k).Item("FMustInput") = 1 Then
                        DG.SetGridCellText(index, "FLuoJi", GetDsRowIndexValue(g_FilterDS_LuoJi.Tables("-1000117"), "FID", "-112", "FName").ToString)
                        DG.SetCellReadOnly(index, "HeadText", True)
                        DG.SetGridCellText(index, "FRe", GetDsRowIndexValue(g_FilterDS_LuoJi.Tables("-1000105"), "FID", "-306", "FName").ToString)
                        DG.SetGridCellText(index, "HeadText", GetDsValue(Me.m_BsFilterDs, k, "FHeadText"))

                        DG.SetGridCellText(index, "MapName", GetDsValue(Me.m_BsFilterDs, k, "MapName"))
                        DG.SetGridCellText(index, "ColType", GetDsValue(Me.m_BsFilterDs, k, "ColType"))
                        DG.SetGridCellText(index, "SelFieldName", GetDsValue(Me.m_BsFilterDs, k, "SelFieldName"))
                        DG.SetGridCellText(index, "SelItemCls", GetDsValue(Me.m_BsFilterDs, k, "SelItemCls"))
                        DG.SetGridCellText(index, "SelParentID", GetDsValue(Me.m_BsFilterDs, k, "SelParentID"))
                        index += 1
                    End If
                Next
            End If
            ' With no stored filter, only the mandatory rows remain.
            If str = "" Then Exit Sub
            Dim StrList() As String
            Dim SubStrList() As String
            Dim ShowCheck As Integer '0表示用户过滤设置（包括必填字段），1表示管理员过滤设置
            StrList = Nothing
            ' Stored record i is written to grid row i, so saved records must line up by position
            ' with the mandatory rows placed above.
            StrList = str.Split(New Char() {"|"c})
            SubStrList = Nothing
            Dim LineFilterSetting As Hashtable
            Dim _Index As Integer
            For i = 0 To StrList.Length() - 1
                KuoHao = StrList(i)

                SubStrList = KuoHao.Split(New Char() {","c})
                ' Parsing stops at the first record with too few fields; later records are
                ' dropped.
                If SubStrList.Length < FilterFiledEnumUser.SelParentID + 1 Then Exit For
                ' A field is looked up in the filter template when one exists, otherwise in the
                ' general template, where every field counts as a user field.
                If Me.m_BsFilterDs.Tables(0).Rows.Count > 0 Then
                    _Index = GetCtlIndex(m_BsFilterDs, SubStrList(FilterFiledEnumUser.MapName))
                    If _Index <> -1 Then ShowCheck = Me.m_BsFilterDs.Tables(0).Rows(_Index).Item("FMustInput")
                Else
                    _Index = GetCtlIndex(m_BsTemplateDs, SubStrList(FilterFiledEnumUser.MapName))
                    ShowCheck = 0
                End If

                If _Index <> -1 Then
                    ' For a mandatory field only logic, brackets and value are restored, so its
                    ' preset HeadText, MapName and type stay as the template set them.
                    If ShowCheck = 1 Then
                        DG.SetGridCellText(i, "FLuoJi", SubStrList(FilterFiledEnumUser.FLuoJi))
                        DG.SetGridCellText(i, "FKuoHao", SubStrList(FilterFiledEnumUser.FKuoHao))
                        DG.SetGridCellText(i, "FValue", SubStrList(FilterFiledEnumUser.FValue))
                        DG.SetGridCellText(i, "FFanKuoHao", SubStrList(FilterFiledEnumUser.FFanKuoHao))
                    Else
                        DG.SetGridCellText(i, "FLuoJi", SubStrList(FilterFiledEnumUser.FLuoJi))
                        DG.SetGridCellText(i, "FKuoHao", SubStrList(FilterFiledEnumUser.FKuoHao))
                        DG.SetGridCellText(i, "HeadText", SubStrList(FilterFiledEnumUser.HeadText))
                        DG.SetGridCellText(i, "FRe", SubStrList(FilterFiledEnumUser.FRe))
                        DG.SetGridCellText(i, "FValue", SubStrList(FilterFiledEnumUser.FValue))
                        DG.SetGridCellText(i, "FFanKuoHao", SubStrList(FilterFiledEnumUser.FFanKuoHao))


                        DG.SetGridCellText(i, "MapName", SubStrList(FilterFiledEnumUser.MapName))
                        DG.SetGridCellText(i, "ColType", SubStrList(FilterFiledEnumUser.ColType))
                        DG.SetGridCellText(i, "SelItemCls", SubStrList(FilterFiledEnumUser.SelItemCls))
                        DG.SetGridCellText(i, "SelFieldName", SubStrList(FilterFiledEnumUser.SelFieldName))
                        DG.SetGridCellText(i, "SelParentID", SubStrList(FilterFiledEnumUser.SelParentID))
                    End If
                End If

                '公式字段，修改背景色
                If DG.GetGridCellValue(i, "SelFieldName").ToString.Trim <> "" Then
                    DG.Rows(i).Cells("FValue").Style.BackColor = System.Drawing.Color.PowderBlue
                ElseIf DG.GetGridCellValue(i, "ColType") = 2 Then
                    DG.Rows(i).Cells("FValue").Style.BackColor = System.Drawing.Color.PowderBlue
                Else
                    DG.Rows(i).Cells("FValue").Style.BackColor = System.Drawing.Color.White
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Restores DG1 from the "Order" section, writing field j of each record into column j.
    ''' </summary>
    Private Sub SetInitSettingEx()
        Try
            Dim str As String
            str = GetIniFileInfo(m_Path, m_Section & "Order", "Order")
            If str = "" Then Exit Sub
            Dim StrList() As String
            Dim SubStrList() As String
            StrList = Nothing
            StrList = str.Split(New Char() {"|"c})
            SubStrList = Nothing
            Dim i As Integer
            Dim j As Integer
            ' One extra row beyond the stored records is left blank for a new entry.
            DG1.RowCount = StrList.Length + 1
            For i = 0 To StrList.Length() - 1
                SubStrList = StrList(i).Split(New Char() {","c})
                For j = 0 To SubStrList.Length - 1
                    DG1.SetGridCellText(i, j, SubStrList(j))
                Next
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' F3 pick handler for DG1. It acts only on the HeadText column, replaces the default edit via
    ''' bCancel, and does nothing while m_F3Selecting is set.
    ''' </summary>
    Private Sub F3Select1(ByVal sender As Object, ByRef bCancel As Boolean)
        Try
            If Not m_F3Selecting Then
                If DG1.Columns(DG1.CurrentCell.ColumnIndex).Name = "HeadText" Then
                    bCancel = True
                    Dim SelectCol As New Collection '准备显示的列信息
                    SelectCol.Add(PackageHeadText("FHeadText", "名称", True, 1, True, Nothing, 4, 1, ""))
                    SelectCol.Add(PackageHeadText("MapName", "字段", True, 1, False, Nothing, 4, 1, ""))
                    Dim Sql As String
                    ' The pick list is queried once and then reused from m_FillDs1.
                    If m_FillDs1 Is Nothing Then
                        ' The source is either the visible, editable template fields of this type,
                        ' ordered by page, index and ID, or the bsfilter rows whose fid equals
                        ' m_TempID.
                        If Not m_FilterInDb Then
                            Sql = "select HeadText FHeadText, * from bstemplate where fedittype=0 and Visible=1 and ftype=" & m_TempID & " order by fpage, findex ,fid"
                        Else
                            Sql = "select b.* from  bsfilter b  where  b.fid=" & m_TempID
                        End If
                        m_FillDs1 = BaseFunction.GetDataSet(Sql, "DefaultTable")
                    End If
                    Dim Row As DataRow = Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelectItem(SelectCol, m_FillDs1, "", 1)
                    ' Set after the picker returns; this code never clears it, so later F3 presses
                    ' skip the picker.
                    m_F3Selecting = True
                    ' Cancelling the pick clears the four field cells; OrderDesc is kept in both
                    ' cases.
                    If Row Is Nothing Then
                        sender.text = ""
                        DG1.SetGridCurrentRowCellText("MapName", "")
                        DG1.SetGridCurrentRowCellText("HeadText", "")
                        DG1.SetGridCurrentRowCellText("ColType", "")
                        DG1.SetGridCurrentRowCellText("SelFieldName", "")
                    Else
                        sender.text = Row.Item("FHeadText")
                        DG1.SetGridCurrentRowCellText("HeadText", Row.Item("FHeadText"))
                        DG1.SetGridCurrentRowCellText("MapName", Row.Item("MapName"))
                        DG1.SetGridCurrentRowCellText("ColType", Row.Item("ColType"))
                        DG1.SetGridCurrentRowCellText("SelFieldName", Row.Item("SelFieldName"))
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '''''''''''''''''''''''''''''窗体中的控件'''''''''''''''''''''''''''''''''''''''''''''''
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Order rows edited by F3Select1, saved by PackageOrder and restored by SetInitSettingEx.
    ''' </summary>
    Friend WithEvents DG1 As Pelbenor.PingTai.DataGridEdit.GalriFen
    ''' <summary>
    ''' Filter condition rows restored by SetInitSetting.
    ''' </summary>
    Friend WithEvents DG As Pelbenor.PingTai.DataGridEdit.GalriFen
    ''' <summary>
    ''' Header filter controls used instead of DG when FHFilterTempID is nonzero.
    ''' </summary>
    Friend WithEvents CsFilter As Pelbenor.PingTai.DataGridEdit.CSGroupBox
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox6 As System.Windows.Forms.ComboBox
End Class
