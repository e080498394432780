' Gathers the filter conditions entered on the Filter form into m_FilterCol, with one Hashtable
' per condition, and can also produce SQL text for them. PackageFilter reads its conditions in a
' fixed order: first the CsFilter editor when it is visible, otherwise the DG grid rows; then the
' nine quick-filter ComboBox/Label pairs through PackageComboboxFilter; then the row-level right
' filters from BaseFunction.CheckRightRowFilter. With FTyep = 1 the generated SQL lines are
' appended to m_SaveFilterSQL. Otherwise the entered values, grid settings and combo indexes are
' written to the ini section m_Path/m_Section, and m_SaveFilterSettingSQL is replaced. Exceptions
' are shown in a message box, and the function then returns its default False.
Imports Pelbenor.PingTai.BaseFunction
Imports PelbeNor.PingTai.ListGrid
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.ElsaNix


Partial Public Class Filter
    Inherits Form

#Region "打包筛选条件"

    ''' <summary>
    ''' FTyep 0 (the default) fills m_FilterCol and persists settings, and FTyep 1 builds SQL.
    ''' Returns True on success and False when a grid date row fails validation or anything throws.
    ''' In SQL mode the CsFilter branch still adds its conditions to m_FilterCol, but the grid and
    ''' right-filter branches do not.
    ''' </summary>
    Private Function PackageFilter(Optional ByVal FTyep As Short = 0) As Boolean

        Try


            ' A new collection is created on every call, so m_FilterCol holds only this call's
            ' conditions. When the method returns False partway through, it keeps only the
            ' conditions added before the failing row.
            m_FilterCol = New Microsoft.VisualBasic.Collection

            Dim SelItemCls As String
            Dim SelParentID As Integer
            Dim SelFieldName As String


            Dim i As Integer
            Dim Filter_Setting As String


            Dim FilterSedting As String

            Dim Map As String
            Dim ClsID As Integer
            Dim s3 As String
            Dim s4 As String
            Dim FieldName As String
            Dim HeadText As String

            Dim m_BsTemplateSettingHa As Hashtable
            Dim FilterSQL As String
            Dim SaveFilterSetingSQL As String
            Dim Temp As Short

            ' The accumulators start empty because later appends test for "" to decide whether a
            ' separator is needed.
            Filter_Setting = ""

            FilterSedting = ""

            SaveFilterSetingSQL = ""
            FilterSQL = ""

            ' When CsFilter is visible, each template row with FVisibleEdit = 1 is one candidate
            ' condition, and its value is read from CsFilter by MapName. Otherwise each DG row
            ' supplies its own operator, logic and brackets.
            If CsFilter.Visible Then
                For i = 0 To m_TextTempDs.Tables(0).Rows.Count - 1
                    If m_TextTempDs.Tables(0).Rows(i).Item("FVisibleEdit") = 1 Then
                        Map = m_TextTempDs.Tables(0).Rows(i).Item("MapName")

                        ClsID = m_TextTempDs.Tables(0).Rows(i).Item("ColType")

                        ' Date column values are reformatted to yyyy-MM-dd, so any date text CDate
                        ' accepts is stored in one form. If CDate cannot parse the text it throws,
                        ' and the outer Catch reports the error.
                        If ClsID = ColumnType.DateTimeCol AndAlso CsFilter.GetHeadText(Map).Trim <> "" Then
                            s4 = Format(CDate(CsFilter.GetHeadText(Map).Trim), "yyyy-MM-dd")
                        Else
                            s4 = CsFilter.GetHeadText(Map).Trim
                        End If

                        ' An empty value produces no condition. The value is still written to the
                        ' ini file further down, so a cleared field is saved as cleared.
                        If s4 <> "" Then
                            HeadText = m_TextTempDs.Tables(0).Rows(i).Item("HeadText")
                            SelItemCls = m_TextTempDs.Tables(0).Rows(i).Item("SelItemCls")
                            SelParentID = m_TextTempDs.Tables(0).Rows(i).Item("SelParentID")
                            SelFieldName = m_TextTempDs.Tables(0).Rows(i).Item("SelFieldName")
                            FieldName = Map
                            ' GetRealMapName supplies the comparison operator for the field, and
                            ' "=" is used when it returns an empty string.
                            s3 = GetRealMapName(FieldName)

                            If s3 = "" Then s3 = "="

                            ' Every CsFilter condition is joined with " And " and gets no
                            ' brackets.
                            m_BsTemplateSettingHa = BaseFunction.PackageFilter(HeadText, s3, s4, Map, ClsID, SelItemCls, SelParentID, SelFieldName, " And ", "", "")

                            ' The MapName is also stored under this extra key on the Hashtable
                            ' returned by BaseFunction.PackageFilter.
                            m_BsTemplateSettingHa.Item("FHFilterDateForHeadTextFiledName") = FieldName


                            m_FilterCol.Add(m_BsTemplateSettingHa)

                            If FTyep = 1 Then '生成SQL
                                FilterSQL = FilterSQL + vbCrLf + SaveFilterSQL(HeadText, s3, s4, Map, ClsID, SelItemCls, SelParentID, SelFieldName, " And ", "", "")
                            End If
                        End If

                        ' Outside SQL mode, the untrimmed head text is saved under its MapName for
                        ' every editable row, whether or not it produced a condition.
                        If FTyep <> 1 Then
                            '保存值
                            BaseFunction.SaveSettingIniFile(m_Path, m_Section, Map, CsFilter.GetHeadText(Map))
                        End If


                    End If
                Next

            Else
                ' Grid mode: each row yields one condition Hashtable with the keys that
                ' SaveFilterSQL and SaveFilterSettingSQL read back below.
                For i = 0 To DG.Rows.Count - 1
                    ' A row counts only when both its HeadText and FRe cells contain text, so rows
                    ' that are blank or only partly filled are skipped silently.
                    If Not DG.GetGridCellValue(i, "HeadText").Trim = "" And Not DG.GetGridCellValue(i, "FRe").Trim = "" Then

                        m_BsTemplateSettingHa = New Hashtable

                        m_BsTemplateSettingHa.Item("HeadText") = DG.GetGridCellValue(i, "HeadText")

                        ' The FRe cell holds a display name, and this lookup in table "-1000105"
                        ' of g_FilterDS_LuoJi turns it into the stored FID.
                        m_BsTemplateSettingHa.Item("FRe") = BaseFunction.GetDsRowIndexValue(g_FilterDS_LuoJi.Tables("-1000105"), "FName", DG.GetGridCellValue(i, "FRe"), "FID")
                        m_BsTemplateSettingHa.Item("FValue") = DG.GetGridCellValue(i, "FValue").Trim
                        s4 = m_BsTemplateSettingHa.Item("FValue")
                        m_BsTemplateSettingHa.Item("MapName") = DG.GetGridCellValue(i, "MapName")
                        m_BsTemplateSettingHa.Item("ColType") = Val(DG.GetGridCellValue(i, "ColType"))
                        m_BsTemplateSettingHa.Item("SelItemCls") = DG.GetGridCellValue(i, "SelItemCls")
                        m_BsTemplateSettingHa.Item("SelParentID") = Val(DG.GetGridCellValue(i, "SelParentID"))
                        m_BsTemplateSettingHa.Item("SelFieldName") = DG.GetGridCellValue(i, "SelFieldName")

                        ' The logic connector is resolved in three ways: a blank cell gives " And
                        ' ", a lookup in table "-1000117" that returns -112 gives " And ", and any
                        ' other result gives " Or ".
                        m_BsTemplateSettingHa.Item("FLuoJi") = DG.GetGridCellValue(i, "FLuoJi").Trim
                        If m_BsTemplateSettingHa.Item("FLuoJi") = "" Then
                            m_BsTemplateSettingHa.Item("FLuoJi") = " And "
                        ElseIf BaseFunction.GetDsRowIndexValue(g_FilterDS_LuoJi.Tables("-1000117"), "FName", DG.GetGridCellValue(i, "FLuoJi"), "FID") = -112 Then
                            m_BsTemplateSettingHa.Item("FLuoJi") = " And "
                        Else
                            m_BsTemplateSettingHa.Item("FLuoJi") = " Or "
                        End If
                        ' Opening and closing bracket texts are kept trimmed and passed unchanged
                        ' to the SQL and setting builders.
                        m_BsTemplateSettingHa.Item("FKuoHao") = DG.GetGridCellValue(i, "FKuoHao").Trim
                        m_BsTemplateSettingHa.Item("FFanKuoHao") = DG.GetGridCellValue(i, "FFanKuoHao").Trim



                        ' For date columns, every FRe id other than -314 and -315 needs a
                        ' parseable date. A bad value shows the 1-based row number (grid row 0 is
                        ' reported as row 1) and aborts the whole call before anything is saved.
                        If m_BsTemplateSettingHa.Item("ColType") = ColumnType.DateTimeCol Then
                            If m_BsTemplateSettingHa.Item("FRe") <> -314 And m_BsTemplateSettingHa.Item("FRe") <> -315 Then
                                If Not CheckIsDate(m_BsTemplateSettingHa.Item("FValue")) Then

                                    BaseFunction.ShowMsgBox("第" & i + 1 & "行" & "必须录入日期", MsgBoxStyle.OkOnly)
                                    Return False
                                End If

                                '是日期列

                                m_BsTemplateSettingHa.Item("FValue") = Format(CDate(m_BsTemplateSettingHa.Item("FValue")), "yyyy-MM-dd").Trim
                            Else
                                ' For FRe -314 and -315 the value is blanked, whatever was typed.
                                m_BsTemplateSettingHa.Item("FValue") = ""

                            End If


                        ElseIf m_BsTemplateSettingHa.Item("ColType") = ColumnType.CheckBox Or m_BsTemplateSettingHa.Item("ColType") = ColumnType.ComtolBoxClsList Or m_BsTemplateSettingHa.Item("ColType") = ColumnType.ComtolBox Then
                            ' For CheckBox and combo columns, the typed text is looked up by
                            ' HeadText in m_FillDs. If it is found, FValue becomes that row's
                            ' MapName while s4 keeps the display text. If it is not found, FValue
                            ' becomes Val of the text, so "12" gives 12 and "abc" gives 0.
                            Temp = BaseFunction.GetDsRowIndex(m_FillDs, "HeadText", m_BsTemplateSettingHa.Item("FValue"))
                            If Temp = -1 Then
                                m_BsTemplateSettingHa.Item("FValue") = Val(m_BsTemplateSettingHa.Item("FValue"))
                                s4 = m_BsTemplateSettingHa.Item("FValue")
                            Else
                                s4 = m_BsTemplateSettingHa.Item("FValue")
                                m_BsTemplateSettingHa.Item("FValue") = m_FillDs.Tables(0).Rows(Temp)("MapName")

                            End If
                        End If

                        If FTyep = 1 Then '生成SQL
                            ' The row's FLuoJi and bracket fields are saved with its SQL line.
                            FilterSQL = FilterSQL + vbCrLf + SaveFilterSQL(m_BsTemplateSettingHa.Item("HeadText"), m_BsTemplateSettingHa.Item("FRe"), m_BsTemplateSettingHa.Item("FValue"), m_BsTemplateSettingHa.Item("MapName"), m_BsTemplateSettingHa.Item("ColType"), m_BsTemplateSettingHa.Item("SelItemCls"), m_BsTemplateSettingHa.Item("SelParentID"), m_BsTemplateSettingHa.Item("SelFieldName"), m_BsTemplateSettingHa.Item("FLuoJi"), m_BsTemplateSettingHa.Item("FKuoHao"), m_BsTemplateSettingHa.Item("FFanKuoHao"))
                        Else
                            ' Conditions are added to the collection only in non-SQL mode.
                            m_FilterCol.Add(m_BsTemplateSettingHa)
                        End If

                        ' The quick-filter setting SQL is collected whenever
                        ' m_SetQuickFilterSetting is on, in both modes, using the resolved FRe id
                        ' and FValue.
                        If m_SetQuickFilterSetting = True Then ''保存快速查询设置
                            SaveFilterSetingSQL = SaveFilterSetingSQL + vbCrLf + SaveFilterSettingSQL(m_BsTemplateSettingHa.Item("HeadText"), m_BsTemplateSettingHa.Item("FRe"), m_BsTemplateSettingHa.Item("FValue"), m_BsTemplateSettingHa.Item("MapName"), m_BsTemplateSettingHa.Item("ColType"), m_BsTemplateSettingHa.Item("SelItemCls"), m_BsTemplateSettingHa.Item("SelParentID"), m_BsTemplateSettingHa.Item("SelFieldName"), m_BsTemplateSettingHa.Item("FLuoJi"), m_BsTemplateSettingHa.Item("FKuoHao"), m_BsTemplateSettingHa.Item("FFanKuoHao"))
                        End If

                        ' Filter_Setting stores one record per counted row, with records separated
                        ' by "|". Each record has 11 comma-separated fields: the raw FLuoJi text,
                        ' open bracket, HeadText, the FRe display name, s4, close bracket,
                        ' MapName, ColType, SelItemCls, SelFieldName and SelParentID. Display
                        ' names are stored here, not the resolved ids. For example, two counted
                        ' rows give "f1,...,f11|f1,...,f11".
                        If Filter_Setting = "" Then ''保存查询设置
                            Filter_Setting = DG.GetGridCellValue(i, "FLuoJi").Trim & "," & m_BsTemplateSettingHa.Item("FKuoHao") & "," & m_BsTemplateSettingHa.Item("HeadText") & "," & DG.GetGridCellValue(i, "FRe") & "," & s4 & "," & m_BsTemplateSettingHa.Item("FFanKuoHao") & "," & m_BsTemplateSettingHa.Item("MapName") & "," & m_BsTemplateSettingHa.Item("ColType") & "," & m_BsTemplateSettingHa.Item("SelItemCls") & "," & m_BsTemplateSettingHa.Item("SelFieldName") & "," & m_BsTemplateSettingHa.Item("SelParentID")
                        Else
                            Filter_Setting = Filter_Setting & "|" & DG.GetGridCellValue(i, "FLuoJi").Trim & "," & m_BsTemplateSettingHa.Item("FKuoHao") & "," & m_BsTemplateSettingHa.Item("HeadText") & "," & DG.GetGridCellValue(i, "FRe") & "," & s4 & "," & m_BsTemplateSettingHa.Item("FFanKuoHao") & "," & m_BsTemplateSettingHa.Item("MapName") & "," & m_BsTemplateSettingHa.Item("ColType") & "," & m_BsTemplateSettingHa.Item("SelItemCls") & "," & m_BsTemplateSettingHa.Item("SelFieldName") & "," & m_BsTemplateSettingHa.Item("SelParentID")

                        End If


                    End If
                Next
            End If

            ' FilterSedting starts from the grid settings, and each selected quick-filter combo
            ' then appends a segment prefixed with " And ", with segments separated by "|".
            FilterSedting = Filter_Setting

            '最上面快速函数
            If Label1.Visible And ComboBox1.SelectedIndex > 0 Then
                ' Quick filters are taken only from combos whose SelectedIndex is above 0, since
                ' index 0 means no choice. The first pair is gated on Label1 being visible, and
                ' the other eight on their ComboBox being visible. PackageComboboxFilter returns a
                ' Hashtable whose FilterSeting, SaveFilterSeting and SQL entries are used below.
                m_BsTemplateSettingHa = PackageComboboxFilter(ComboBox1, Label1, FTyep)

                If FilterSedting = "" Then
                    FilterSedting = " And " & m_BsTemplateSettingHa.Item("FilterSeting")
                Else
                    FilterSedting = FilterSedting & "|" & " And " & m_BsTemplateSettingHa.Item("FilterSeting")

                End If

                If m_SetQuickFilterSetting = True Then
                    SaveFilterSetingSQL = SaveFilterSetingSQL & vbCrLf & m_BsTemplateSettingHa.Item("SaveFilterSeting")

                End If

                If FTyep = 1 Then '生成SQL
                    FilterSQL = FilterSQL & vbCrLf & m_BsTemplateSettingHa.Item("SQL")

                End If
            End If

            ' ComboBox2 through ComboBox9 repeat the same steps in order, and that order sets the
            ' order of the appended setting segments and SQL lines.
            If ComboBox2.Visible And ComboBox2.SelectedIndex > 0 Then
                m_BsTemplateSettingHa = PackageComboboxFilter(ComboBox2, Label2, FTyep)

                If FilterSedting = "" Then
                    FilterSedting = " And " & m_BsTemplateSettingHa.Item("FilterSeting")
                Else
                    FilterSedting = FilterSedting & "|" & " And " & m_BsTemplateSettingHa.Item("FilterSeting")

                End If

                If m_SetQuickFilterSetting = True Then
                    SaveFilterSetingSQL = SaveFilterSetingSQL & vbCrLf & m_BsTemplateSettingHa.Item("SaveFilterSeting")

                End If

                If FTyep = 1 Then '生成SQL
                    FilterSQL = FilterSQL & vbCrLf & m_BsTemplateSettingHa.Item("SQL")

                End If
            End If

            If ComboBox3.Visible And ComboBox3.SelectedIndex > 0 Then
                m_BsTemplateSettingHa = PackageComboboxFilter(ComboBox3, Label3, FTyep)

                If FilterSedting = "" Then
                    FilterSedting = " And " & m_BsTemplateSettingHa.Item("FilterSeting")
                Else
                    FilterSedting = FilterSedting & "|" & " And " & m_BsTemplateSettingHa.Item("FilterSeting")

                End If

                If m_SetQuickFilterSetting = True Then
                    If ComboBox3.SelectedIndex > 0 Then
                        SaveFilterSetingSQL = SaveFilterSetingSQL & vbCrLf & m_BsTemplateSettingHa.Item("SaveFilterSeting")
                    End If
                End If

                If FTyep = 1 Then '生成SQL
                    FilterSQL = FilterSQL & vbCrLf & m_BsTemplateSettingHa.Item("SQL")

                End If
            End If

            If ComboBox4.Visible And ComboBox4.SelectedIndex > 0 Then
                m_BsTemplateSettingHa = PackageComboboxFilter(ComboBox4, Label4, FTyep)

                If FilterSedting = "" Then
                    FilterSedting = " And " & m_BsTemplateSettingHa.Item("FilterSeting")
                Else
                    FilterSedting = FilterSedting & "|" & " And " & m_BsTemplateSettingHa.Item("FilterSeting")

                End If

                If m_SetQuickFilterSetting = True Then
                    If ComboBox4.SelectedIndex > 0 Then
                        SaveFilterSetingSQL = SaveFilterSetingSQL & vbCrLf & m_BsTemplateSettingHa.Item("SaveFilterSeting")
                    End If
                End If

                If FTyep = 1 Then '生成SQL
                    FilterSQL = FilterSQL & vbCrLf & m_BsTemplateSettingHa.Item("SQL")

                End If
            End If

            If ComboBox5.Visible And ComboBox5.SelectedIndex > 0 Then
                m_BsTemplateSettingHa = PackageComboboxFilter(ComboBox5, Label5, FTyep)

                If FilterSedting = "" Then
                    FilterSedting = " And " & m_BsTemplateSettingHa.Item("FilterSeting")
                Else
                    FilterSedting = FilterSedting & "|" & " And " & m_BsTemplateSettingHa.Item("FilterSeting")

                End If

                If m_SetQuickFilterSetting = True Then
                    If ComboBox5.SelectedIndex > 0 Then
                        SaveFilterSetingSQL = SaveFilterSetingSQL & vbCrLf & m_BsTemplateSettingHa.Item("SaveFilterSeting")
                    End If
                End If

                If FTyep = 1 Then '生成SQL
                    FilterSQL = FilterSQL & vbCrLf & m_BsTemplateSettingHa.Item("SQL")

                End If
            End If


            If ComboBox6.Visible And ComboBox6.SelectedIndex > 0 Then
                m_BsTemplateSettingHa = PackageComboboxFilter(ComboBox6, Label6, FTyep)

                If FilterSedting = "" Then
                    FilterSedting = " And " & m_BsTemplateSettingHa.Item("FilterSeting")
                Else
                    FilterSedting = FilterSedting & "|" & " And " & m_BsTemplateSettingHa.Item("FilterSeting")

                End If

                If m_SetQuickFilterSetting = True Then
                    If ComboBox6.SelectedIndex > 0 Then
                        SaveFilterSetingSQL = SaveFilterSetingSQL & vbCrLf & m_BsTemplateSettingHa.Item("SaveFilterSeting")
                    End If
                End If

                If FTyep = 1 Then '生成SQL
                    FilterSQL = FilterSQL & vbCrLf & m_BsTemplateSettingHa.Item("SQL")

                End If
            End If

            If ComboBox7.Visible And ComboBox7.SelectedIndex > 0 Then
                m_BsTemplateSettingHa = PackageComboboxFilter(ComboBox7, Label7, FTyep)

                If FilterSedting = "" Then
                    FilterSedting = " And " & m_BsTemplateSettingHa.Item("FilterSeting")
                Else
                    FilterSedting = FilterSedting & "|" & " And " & m_BsTemplateSettingHa.Item("FilterSeting")

                End If

                If m_SetQuickFilterSetting = True Then
                    If ComboBox7.SelectedIndex > 0 Then
                        SaveFilterSetingSQL = SaveFilterSetingSQL & vbCrLf & m_BsTemplateSettingHa.Item("SaveFilterSeting")
                    End If
                End If

                If FTyep = 1 Then '生成SQL
                    FilterSQL = FilterSQL & vbCrLf & m_BsTemplateSettingHa.Item("SQL")

                End If
            End If

            If ComboBox8.Visible And ComboBox8.SelectedIndex > 0 Then
                m_BsTemplateSettingHa = PackageComboboxFilter(ComboBox8, Label8, FTyep)

                If FilterSedting = "" Then
                    FilterSedting = " And " & m_BsTemplateSettingHa.Item("FilterSeting")
                Else
                    FilterSedting = FilterSedting & "|" & " And " & m_BsTemplateSettingHa.Item("FilterSeting")

                End If

                If m_SetQuickFilterSetting = True Then
                    If ComboBox8.SelectedIndex > 0 Then
                        SaveFilterSetingSQL = SaveFilterSetingSQL & vbCrLf & m_BsTemplateSettingHa.Item("SaveFilterSeting")
                    End If
                End If

                If FTyep = 1 Then '生成SQL
                    FilterSQL = FilterSQL & vbCrLf & m_BsTemplateSettingHa.Item("SQL")

                End If
            End If

            If ComboBox9.Visible And ComboBox9.SelectedIndex > 0 Then
                m_BsTemplateSettingHa = PackageComboboxFilter(ComboBox9, Label9, FTyep)

                If FilterSedting = "" Then
                    FilterSedting = " And " & m_BsTemplateSettingHa.Item("FilterSeting")
                Else
                    FilterSedting = FilterSedting & "|" & " And " & m_BsTemplateSettingHa.Item("FilterSeting")

                End If

                If m_SetQuickFilterSetting = True Then
                    If ComboBox9.SelectedIndex > 0 Then
                        SaveFilterSetingSQL = SaveFilterSetingSQL & vbCrLf & m_BsTemplateSettingHa.Item("SaveFilterSeting")
                    End If
                End If

                If FTyep = 1 Then '生成SQL
                    FilterSQL = FilterSQL & vbCrLf & m_BsTemplateSettingHa.Item("SQL")

                End If
            End If

            Dim RightFilterCol As Microsoft.VisualBasic.Collection
            ' Right filters are computed from m_BsTemplateDs and m_RightDataRow. A result of
            ' Nothing or an empty collection adds no conditions.
            RightFilterCol = BaseFunction.CheckRightRowFilter(m_BsTemplateDs, m_RightDataRow)
            If Not RightFilterCol Is Nothing Then
                If RightFilterCol.Count > 0 Then
                    ' VisualBasic.Collection is 1-based, so the loop runs from 1 to Count.
                    For i = 1 To RightFilterCol.Count
                        If FTyep = 1 Then '生成SQL
                            m_BsTemplateSettingHa = RightFilterCol.Item(i)
                            ' Right filters are always joined with " And " and have no brackets,
                            ' whatever the user entered.
                            FilterSQL = FilterSQL + vbCrLf + SaveFilterSQL(m_BsTemplateSettingHa.Item("HeadText"), m_BsTemplateSettingHa.Item("FRe"), m_BsTemplateSettingHa.Item("FValue"), m_BsTemplateSettingHa.Item("MapName"), m_BsTemplateSettingHa.Item("ColType"), m_BsTemplateSettingHa.Item("SelItemCls"), m_BsTemplateSettingHa.Item("SelParentID"), m_BsTemplateSettingHa.Item("SelFieldName"), " And ", "", "")
                        Else
                            m_FilterCol.Add(RightFilterCol.Item(i))
                        End If
                    Next
                End If
            End If

            If FTyep = 1 Then
                ' SQL mode appends to m_SaveFilterSQL instead of replacing it, so each call in
                ' this mode adds more lines. Nothing is written to the ini file in this mode.
                m_SaveFilterSQL = m_SaveFilterSQL + vbCrLf + FilterSQL
                Return True
            Else
                ' m_SaveFilterSettingSQL is replaced here. Next, the "Filter" key receives
                ' Filter_Setting, which holds only the grid part without the quick-filter
                ' segments, and CheckBox1 is stored as "True" or "False".
                m_SaveFilterSettingSQL = SaveFilterSetingSQL

                '保存筛选设置
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "Filter", Filter_Setting)

                '保存快速函数复选，下拉框
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "CheckBox1", IIf(CheckBox1.Checked, "True", "False"))
                ' Each combo's SelectedIndex is saved as a number, including 0 for no choice and
                ' -1 when nothing is selected. These are the same indexes that gate the quick
                ' filters above.
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "ComboBox1", ComboBox1.SelectedIndex)
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "ComboBox2", ComboBox2.SelectedIndex)
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "ComboBox3", ComboBox3.SelectedIndex)
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "ComboBox4", ComboBox4.SelectedIndex)
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "ComboBox5", ComboBox5.SelectedIndex)
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "ComboBox6", ComboBox6.SelectedIndex)
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "ComboBox7", ComboBox7.SelectedIndex)
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "ComboBox8", ComboBox8.SelectedIndex)
                BaseFunction.SaveSettingIniFile(m_Path, m_Section, "ComboBox9", ComboBox9.SelectedIndex)

                Return True
            End If

        Catch ex As Exception
            ' The full exception text, including the stack trace, is shown. Execution then reaches
            ' End Function, so the caller receives False.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)

        End Try

    End Function


#End Region

End Class
