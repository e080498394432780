' Turns the choice in a quick-filter ComboBox into filter conditions for the form, in one of two
' modes picked by FType. Each function fills Hashtables of condition fields: header text, relation
' code, value, mapped column, column type, logic word and brackets. With FType 1, the first
' condition is turned into text by SaveFilterSQL and returned under the "SQL" key. With any other
' FType, the conditions are appended to the shared m_FilterCol. Every successful call also returns
' a "FilterSeting" string and, for some selections while m_SetQuickFilterSetting is True, a
' "SaveFilterSeting" string from SaveFilterSettingSQL.
Partial Public Class Filter
    Inherits System.Windows.Forms.Form
    '设置查询条件
    Private Function PackageComboboxDateFilter(ByVal cb As System.Windows.Forms.ComboBox, ByVal Lb As System.Windows.Forms.Label, ByVal FType As Integer) As Hashtable
        ' Index 1 yields one condition on today's date. Indexes 2, 3 and 4 yield a begin condition
        ' (code -307) and an end condition (-308 or -310) for this week, this month or last month.
        ' Any other index adds nothing and returns an empty SQL. With FType 1, only the begin
        ' table reaches SaveFilterSQL; with other values, begin and end are appended to
        ' m_FilterCol in that order.
        Try
            ' On success the returned table always holds the three keys "FilterSeting",
            ' "SaveFilterSeting" and "SQL", whatever the selected index.
            Dim FilterSetingHasbTable As New Hashtable
            ' Each piece appended here is prefixed with vbCrLf, so a non-empty result starts with
            ' a line break.
            Dim m_SQL As String = ""
            ' Built the same way for every selection, including index 0, from the label text and
            ' cb.Tag with the fixed code -306 and type 6. The commas keep the empty positions of
            ' the comma-separated fields.
            FilterSetingHasbTable("FilterSeting") = ",," & Lb.Text & _
                ",-306 ,,," & cb.Tag & ",6,,,"

            ' Set to empty first so the key exists even when no saved setting is produced.
            FilterSetingHasbTable("SaveFilterSeting") = ""
            ' Only indexes 1 to 3 produce a saved setting, with the keyword "ThisDate" in the
            ' value position. Index 4 still builds conditions but leaves this empty.
            If m_SetQuickFilterSetting = True AndAlso (cb.SelectedIndex = 1 Or cb.SelectedIndex = 2 Or cb.SelectedIndex = 3) Then
                FilterSetingHasbTable("SaveFilterSeting") = SaveFilterSettingSQL(Lb.Text, _
                "-306", "", CStr(cb.Tag), 6, "", 0, "ThisDate", " And ", "", "")
            End If
            If cb.SelectedIndex = 1 Then
                ' Every condition table carries the same eleven keys, matching the arguments that
                ' SaveFilterSQL receives in the FType 1 path.
                Dim PelbeNorsearchHashTable As New Hashtable
                PelbeNorsearchHashTable("HeadText") = Lb.Text
                PelbeNorsearchHashTable("FRe") = -306
                ' Today comes from the local clock Now, while the month choices read
                ' PelbeNorEnum.g_SystemTime.
                PelbeNorsearchHashTable("FValue") = Format(Now(), "yyyy-MM-dd").Trim
                ' The mapped column comes from cb.Tag, the same value used in the FilterSeting
                ' string, so the ComboBox Tag must hold that name.
                PelbeNorsearchHashTable("MapName") = cb.Tag
                PelbeNorsearchHashTable("ColType") = 6
                PelbeNorsearchHashTable("SelFieldName") = ""
                PelbeNorsearchHashTable("SelItemCls") = ""
                PelbeNorsearchHashTable("SelParentID") = 0
                PelbeNorsearchHashTable("FLuoJi") = " And "
                PelbeNorsearchHashTable("FKuoHao") = ""
                PelbeNorsearchHashTable("FFanKuoHao") = ""
                ' The SQL text gets the keyword "Today" rather than the formatted date stored in
                ' FValue, so the date computed above only reaches m_FilterCol.
                If FType = 1 Then
                    m_SQL = m_SQL & vbCrLf & SaveFilterSQL(PelbeNorsearchHashTable("HeadText"), _
                     PelbeNorsearchHashTable("FRe"), "Today", PelbeNorsearchHashTable("MapName"), _
                     PelbeNorsearchHashTable("ColType"), PelbeNorsearchHashTable("SelItemCls"), _
                      PelbeNorsearchHashTable("SelParentID"), PelbeNorsearchHashTable("SelFieldName"), _
                      " And ", "", "")
                Else
                    ' m_FilterCol accumulates across calls; nothing here clears it, so repeated
                    ' calls add duplicate conditions.
                    m_FilterCol.Add(PelbeNorsearchHashTable)
                End If
            ElseIf cb.SelectedIndex = 2 Then
                Dim PelbeNorsearchHashTable As New Hashtable
                PelbeNorsearchHashTable("HeadText") = Lb.Text
                PelbeNorsearchHashTable("FRe") = -307
                ' The week's begin value is GetWeekBeginEndDate called with 0, trimmed, under code
                ' -307.
                PelbeNorsearchHashTable("FValue") = BaseFunction.GetWeekBeginEndDate(0).Trim
                PelbeNorsearchHashTable("MapName") = cb.Tag
                PelbeNorsearchHashTable("ColType") = 6
                PelbeNorsearchHashTable("SelFieldName") = ""
                PelbeNorsearchHashTable("SelItemCls") = ""
                PelbeNorsearchHashTable("SelParentID") = 0
                PelbeNorsearchHashTable("FLuoJi") = " And "
                PelbeNorsearchHashTable("FKuoHao") = ""
                PelbeNorsearchHashTable("FFanKuoHao") = ""

                If FType = 1 Then
                    ' Passes the keyword "ThisWeek" instead of the computed week dates.
                    m_SQL = m_SQL & vbCrLf & SaveFilterSQL(PelbeNorsearchHashTable("HeadText"), _
                         PelbeNorsearchHashTable("FRe"), "ThisWeek", PelbeNorsearchHashTable("MapName"), _
                         PelbeNorsearchHashTable("ColType"), PelbeNorsearchHashTable("SelItemCls"), _
                          PelbeNorsearchHashTable("SelParentID"), PelbeNorsearchHashTable("SelFieldName"), _
                          " And ", "", "")
                Else
                    m_FilterCol.Add(PelbeNorsearchHashTable)
                End If
                ' The end-of-week condition uses GetWeekBeginEndDate with 1 and code -308.
                Dim PelbeNorsearchHashTable1 As New Hashtable
                PelbeNorsearchHashTable1("HeadText") = Lb.Text
                PelbeNorsearchHashTable1("FRe") = -308
                PelbeNorsearchHashTable1("FValue") = BaseFunction.GetWeekBeginEndDate(1).Trim
                PelbeNorsearchHashTable1("MapName") = cb.Tag
                PelbeNorsearchHashTable1("ColType") = 6
                PelbeNorsearchHashTable1("SelItemCls") = ""
                PelbeNorsearchHashTable1("SelParentID") = 0
                PelbeNorsearchHashTable1("SelFieldName") = ""
                PelbeNorsearchHashTable1("FLuoJi") = " And "
                PelbeNorsearchHashTable1("FKuoHao") = ""
                PelbeNorsearchHashTable1("FFanKuoHao") = ""

                ' This table is used only outside FType 1; in SQL mode it is built and dropped.
                If FType <> 1 Then
                    m_FilterCol.Add(PelbeNorsearchHashTable1)
                End If

            ElseIf cb.SelectedIndex = 3 Then
                ' Any profile value other than the exact string "True" falls through to plain
                ' calendar months starting on day 01.
                If BaseFunction.GetSystemProfile("UseMonthBeginDate") = "True" Then

                    Dim PelbeNorsearchHashTable As New Hashtable
                    PelbeNorsearchHashTable("HeadText") = Lb.Text
                    PelbeNorsearchHashTable("FRe") = -307
                    ' CInt throws on a non-numeric profile value; the Catch below then shows the
                    ' error and the function returns Nothing.
                    Dim MonthBeginDate As Integer = CInt(BaseFunction.GetSystemProfile("MonthBeginDate"))
                    Dim m_FirstDate As String
                    ' A period runs from MonthBeginDate of one month up to the next. With
                    ' MonthBeginDate 26 in month 3: on day 10 the period began on day 26 of month
                    ' 2; on day 28 it began on day 26 of month 3.
                    If PelbeNorEnum.g_SystemTime.Day < MonthBeginDate Then
                        ' Year and month both come from the same AddMonths(-1) result, so in month
                        ' 1 this gives month 12 of the previous year.
                        m_FirstDate = PelbeNorEnum.g_SystemTime.AddMonths(-1).Year & "-" & _
                            PelbeNorEnum.g_SystemTime.AddMonths(-1).Month & "-" & BaseFunction.GetSystemProfile("MonthBeginDate")
                    Else
                        ' The month is not zero-padded, and the day is the raw profile text, so
                        ' the value looks like "Y-3-26" and is not checked against the month's
                        ' length.
                        m_FirstDate = PelbeNorEnum.g_SystemTime.Year & "-" & PelbeNorEnum.g_SystemTime.Month & "-" & BaseFunction.GetSystemProfile("MonthBeginDate")

                    End If
                    PelbeNorsearchHashTable("FValue") = m_FirstDate.Trim
                    PelbeNorsearchHashTable("MapName") = cb.Tag
                    PelbeNorsearchHashTable("ColType") = 6
                    PelbeNorsearchHashTable("SelItemCls") = ""
                    PelbeNorsearchHashTable("SelParentID") = 0
                    PelbeNorsearchHashTable("SelFieldName") = ""
                    PelbeNorsearchHashTable("FLuoJi") = " And "
                    PelbeNorsearchHashTable("FKuoHao") = ""
                    PelbeNorsearchHashTable("FFanKuoHao") = ""

                    If FType = 1 Then
                        m_SQL = m_SQL & vbCrLf & SaveFilterSQL(PelbeNorsearchHashTable("HeadText"), _
                             PelbeNorsearchHashTable("FRe"), "ThisMonth", PelbeNorsearchHashTable("MapName"), _
                             PelbeNorsearchHashTable("ColType"), PelbeNorsearchHashTable("SelItemCls"), _
                              PelbeNorsearchHashTable("SelParentID"), PelbeNorsearchHashTable("SelFieldName"), _
                              " And ", "", "")
                    Else
                        m_FilterCol.Add(PelbeNorsearchHashTable)
                    End If
                    Dim PelbeNorsearchHashTable1 As New Hashtable
                    PelbeNorsearchHashTable1("HeadText") = Lb.Text
                    PelbeNorsearchHashTable1("FRe") = -308
                    ' The end of the period uses MonthEndDate. With begin 26 and end 25 in month
                    ' 3, day 10 gives day 25 of month 3, and day 28 gives day 25 of month 4.
                    Dim m_LastDate As String
                    If PelbeNorEnum.g_SystemTime.Day < MonthBeginDate Then
                        m_LastDate = PelbeNorEnum.g_SystemTime.Year & "-" & PelbeNorEnum.g_SystemTime.Month & "-" & BaseFunction.GetSystemProfile("MonthEndDate")
                    Else
                        ' AddMonths(1) in month 12 moves both year and month forward, giving month
                        ' 1 of the next year.
                        m_LastDate = PelbeNorEnum.g_SystemTime.AddMonths(1).Year & "-" & _
                            PelbeNorEnum.g_SystemTime.AddMonths(1).Month & "-" & BaseFunction.GetSystemProfile("MonthEndDate")
                    End If
                    PelbeNorsearchHashTable1("FValue") = m_LastDate.Trim
                    PelbeNorsearchHashTable1("MapName") = cb.Tag
                    PelbeNorsearchHashTable1("ColType") = 6
                    PelbeNorsearchHashTable1("SelItemCls") = ""
                    PelbeNorsearchHashTable1("SelParentID") = 0
                    PelbeNorsearchHashTable1("SelFieldName") = ""
                    PelbeNorsearchHashTable1("FLuoJi") = " And "
                    PelbeNorsearchHashTable1("FKuoHao") = ""
                    PelbeNorsearchHashTable1("FFanKuoHao") = ""

                    ' Added only outside FType 1, after the begin condition, so m_FilterCol holds
                    ' begin then end.
                    If FType <> 1 Then
                        m_FilterCol.Add(PelbeNorsearchHashTable1)
                    End If
                Else
                    ' Calendar month branch: the period begins on day 01 of the system month.
                    Dim PelbeNorsearchHashTable As New Hashtable
                    PelbeNorsearchHashTable("HeadText") = Lb.Text
                    PelbeNorsearchHashTable("FRe") = -307
                    Dim m_FirstDate As String
                    ' For example, month 3 of year Y gives "Y-3-01", without padding.
                    m_FirstDate = PelbeNorEnum.g_SystemTime.Year & "-" & _
                        PelbeNorEnum.g_SystemTime.Month & "-01"
                    PelbeNorsearchHashTable("FValue") = m_FirstDate.Trim
                    PelbeNorsearchHashTable("MapName") = cb.Tag
                    PelbeNorsearchHashTable("ColType") = 6
                    PelbeNorsearchHashTable("SelItemCls") = ""
                    PelbeNorsearchHashTable("SelParentID") = 0
                    PelbeNorsearchHashTable("SelFieldName") = ""
                    PelbeNorsearchHashTable("FLuoJi") = " And "
                    PelbeNorsearchHashTable("FKuoHao") = ""
                    PelbeNorsearchHashTable("FFanKuoHao") = ""

                    If FType = 1 Then
                        m_SQL = m_SQL & vbCrLf & SaveFilterSQL(PelbeNorsearchHashTable("HeadText"), _
                             PelbeNorsearchHashTable("FRe"), "ThisMonth", PelbeNorsearchHashTable("MapName"), _
                             PelbeNorsearchHashTable("ColType"), PelbeNorsearchHashTable("SelItemCls"), _
                              PelbeNorsearchHashTable("SelParentID"), PelbeNorsearchHashTable("SelFieldName"), _
                              " And ", "", "")
                    Else
                        m_FilterCol.Add(PelbeNorsearchHashTable)
                    End If
                    Dim PelbeNorsearchHashTable1 As New Hashtable
                    PelbeNorsearchHashTable1("HeadText") = Lb.Text
                    ' The end uses code -310 rather than -308, and its value is the first day of
                    ' the next month, not the last day of this one.
                    PelbeNorsearchHashTable1("FRe") = -310
                    Dim m_LastDate As String
                    ' CDate parses the unpadded begin string and AddMonths(1) moves it a month.
                    ' "Y-3-01" becomes "Y-04-01", zero-padded by the format; month 12 becomes
                    ' "Y+1-01-01".
                    m_LastDate = Format(CDate(m_FirstDate).AddMonths(1), "yyyy-MM-dd")
                    PelbeNorsearchHashTable1("FValue") = m_LastDate.Trim
                    PelbeNorsearchHashTable1("MapName") = cb.Tag
                    PelbeNorsearchHashTable1("ColType") = 6
                    PelbeNorsearchHashTable1("SelItemCls") = ""
                    PelbeNorsearchHashTable1("SelParentID") = 0
                    PelbeNorsearchHashTable1("SelFieldName") = ""
                    PelbeNorsearchHashTable1("FLuoJi") = " And "
                    PelbeNorsearchHashTable1("FKuoHao") = ""
                    PelbeNorsearchHashTable1("FFanKuoHao") = ""

                    If FType <> 1 Then
                        m_FilterCol.Add(PelbeNorsearchHashTable1)
                    End If
                End If
            ElseIf cb.SelectedIndex = 4 Then
                ' The same two schemes as index 3, shifted one period back.
                If BaseFunction.GetSystemProfile("UseMonthBeginDate") = "True" Then

                    Dim PelbeNorsearchHashTable As New Hashtable
                    PelbeNorsearchHashTable("HeadText") = Lb.Text
                    PelbeNorsearchHashTable("FRe") = -307
                    Dim MonthBeginDate As Integer = CInt(BaseFunction.GetSystemProfile("MonthBeginDate"))
                    Dim m_FirstDate As String
                    ' With MonthBeginDate 26, MonthEndDate 25, in month 3: day 10 gives day 26 of
                    ' month 1 to day 25 of month 2; day 28 gives day 26 of month 2 to day 25 of
                    ' month 3.
                    If PelbeNorEnum.g_SystemTime.Day < MonthBeginDate Then
                        m_FirstDate = PelbeNorEnum.g_SystemTime.AddMonths(-2).Year & "-" & _
                            PelbeNorEnum.g_SystemTime.AddMonths(-2).Month & "-" & BaseFunction.GetSystemProfile("MonthBeginDate")
                    Else
                        m_FirstDate = PelbeNorEnum.g_SystemTime.AddMonths(-1).Year & "-" & _
                            PelbeNorEnum.g_SystemTime.AddMonths(-1).Month & "-" & BaseFunction.GetSystemProfile("MonthBeginDate")
                    End If
                    PelbeNorsearchHashTable("FValue") = m_FirstDate.Trim
                    PelbeNorsearchHashTable("MapName") = cb.Tag
                    PelbeNorsearchHashTable("ColType") = 6
                    PelbeNorsearchHashTable("SelItemCls") = ""
                    PelbeNorsearchHashTable("SelParentID") = 0
                    PelbeNorsearchHashTable("SelFieldName") = ""
                    PelbeNorsearchHashTable("FLuoJi") = " And "
                    PelbeNorsearchHashTable("FKuoHao") = ""
                    PelbeNorsearchHashTable("FFanKuoHao") = ""
                    If FType = 1 Then
                        ' Passes the keyword "LastMonth"; the computed dates are kept only in the
                        ' tables.
                        m_SQL = m_SQL & vbCrLf & SaveFilterSQL(PelbeNorsearchHashTable("HeadText"), _
                             PelbeNorsearchHashTable("FRe"), "LastMonth", PelbeNorsearchHashTable("MapName"), _
                             PelbeNorsearchHashTable("ColType"), PelbeNorsearchHashTable("SelItemCls"), _
                              PelbeNorsearchHashTable("SelParentID"), PelbeNorsearchHashTable("SelFieldName"), _
                              " And ", "", "")
                    Else
                        m_FilterCol.Add(PelbeNorsearchHashTable)
                    End If
                    Dim PelbeNorsearchHashTable1 As New Hashtable
                    PelbeNorsearchHashTable1("HeadText") = Lb.Text
                    PelbeNorsearchHashTable1("FRe") = -308
                    Dim m_LastDate As String
                    If PelbeNorEnum.g_SystemTime.Day < MonthBeginDate Then
                        ' Both AddMonths(-1) calls act on g_SystemTime, so year and month stay
                        ' consistent across a January rollback.
                        m_LastDate = PelbeNorEnum.g_SystemTime.AddMonths(-1).Year & "-" & PelbeNorEnum.g_SystemTime.AddMonths(-1).Month & "-" & BaseFunction.GetSystemProfile("MonthEndDate")
                    Else
                        m_LastDate = PelbeNorEnum.g_SystemTime.Year & "-" & PelbeNorEnum.g_SystemTime.Month & "-" & BaseFunction.GetSystemProfile("MonthEndDate")
                    End If
                    PelbeNorsearchHashTable1("FValue") = m_LastDate.Trim
                    PelbeNorsearchHashTable1("MapName") = cb.Tag
                    PelbeNorsearchHashTable1("ColType") = 6
                    PelbeNorsearchHashTable1("SelItemCls") = ""
                    PelbeNorsearchHashTable1("SelParentID") = 0
                    PelbeNorsearchHashTable1("SelFieldName") = ""
                    PelbeNorsearchHashTable1("FLuoJi") = " And "
                    PelbeNorsearchHashTable1("FKuoHao") = ""
                    PelbeNorsearchHashTable1("FFanKuoHao") = ""
                    If FType <> 1 Then
                        m_FilterCol.Add(PelbeNorsearchHashTable1)
                    End If
                Else
                    Dim PelbeNorsearchHashTable As New Hashtable
                    PelbeNorsearchHashTable("HeadText") = Lb.Text
                    PelbeNorsearchHashTable("FRe") = -307
                    Dim m_FirstDate As String
                    ' In month 1 this gives "(Y-1)-12-01", because year and month both come from
                    ' the shifted date.
                    m_FirstDate = PelbeNorEnum.g_SystemTime.AddMonths(-1).Year & "-" & _
                        PelbeNorEnum.g_SystemTime.AddMonths(-1).Month & "-01"
                    PelbeNorsearchHashTable("FValue") = m_FirstDate.Trim
                    PelbeNorsearchHashTable("MapName") = cb.Tag
                    PelbeNorsearchHashTable("ColType") = 6
                    PelbeNorsearchHashTable("SelItemCls") = ""
                    PelbeNorsearchHashTable("SelParentID") = 0
                    PelbeNorsearchHashTable("SelFieldName") = ""
                    PelbeNorsearchHashTable("FLuoJi") = " And "
                    PelbeNorsearchHashTable("FKuoHao") = ""
                    PelbeNorsearchHashTable("FFanKuoHao") = ""
                    If FType = 1 Then
                        m_SQL = m_SQL & vbCrLf & SaveFilterSQL(PelbeNorsearchHashTable("HeadText"), _
                             PelbeNorsearchHashTable("FRe"), "LastMonth", PelbeNorsearchHashTable("MapName"), _
                             PelbeNorsearchHashTable("ColType"), PelbeNorsearchHashTable("SelItemCls"), _
                              PelbeNorsearchHashTable("SelParentID"), PelbeNorsearchHashTable("SelFieldName"), _
                              " And ", "", "")
                    Else
                        m_FilterCol.Add(PelbeNorsearchHashTable)
                    End If
                    Dim PelbeNorsearchHashTable1 As New Hashtable
                    PelbeNorsearchHashTable1("HeadText") = Lb.Text
                    ' As with the calendar branch of index 3, the end is code -310 with the first
                    ' day of the following month.
                    PelbeNorsearchHashTable1("FRe") = -310
                    Dim m_LastDate As String
                    ' Adding one month to the first day of last month gives the first day of the
                    ' current month, e.g. "Y-2-01" becomes "Y-03-01".
                    m_LastDate = Format(CDate(m_FirstDate).AddMonths(1), "yyyy-MM-dd")
                    PelbeNorsearchHashTable1("FValue") = m_LastDate.Trim
                    PelbeNorsearchHashTable1("MapName") = cb.Tag
                    PelbeNorsearchHashTable1("ColType") = 6
                    PelbeNorsearchHashTable1("SelItemCls") = ""
                    PelbeNorsearchHashTable1("SelParentID") = 0
                    PelbeNorsearchHashTable1("SelFieldName") = ""
                    PelbeNorsearchHashTable1("FLuoJi") = " And "
                    PelbeNorsearchHashTable1("FKuoHao") = ""
                    PelbeNorsearchHashTable1("FFanKuoHao") = ""
                    If FType <> 1 Then
                        m_FilterCol.Add(PelbeNorsearchHashTable1)
                    End If
                End If

            End If

            ' Stays empty unless FType is 1 and the index is 1 to 4.
            FilterSetingHasbTable("SQL") = m_SQL
            Return FilterSetingHasbTable
        Catch ex As Exception
            ' After an exception the message is shown and the function ends without Return, so the
            ' caller receives Nothing rather than a table.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    '设置查询条件
    Private Function PackageComboboxCheckFilter(ByVal cb As System.Windows.Forms.ComboBox, ByVal Lb As System.Windows.Forms.Label, ByVal FType As Integer) As Hashtable
        ' Filters on FHStatus_FHStatusID. Index 1 gives value "51", and every other index,
        ' including 0, gives "50". Unlike the date variant, a condition is always produced.
        Try
            Dim FilterSetingHasbTable As New Hashtable
            Dim m_SQL As String = ""
            ' Fixed column FHStatus_FHStatusID and type 2, with the same -306 code and comma
            ' layout as the date variant.
            FilterSetingHasbTable("FilterSeting") = ",," & Lb.Text & _
                ",-306 ,,,FHStatus_FHStatusID,2,,,"

            FilterSetingHasbTable("SaveFilterSeting") = ""
            ' Any index above 0 produces a saved setting, with the keyword "FHStatusCheck" in the
            ' value position.
            If m_SetQuickFilterSetting = True AndAlso cb.SelectedIndex > 0 Then
                FilterSetingHasbTable("SaveFilterSeting") = SaveFilterSettingSQL(Lb.Text, _
                "-306", "", "FHStatus_FHStatusID", 2, "", 0, "FHStatusCheck", " And ", "", "")
            End If
            Dim PelbeNorsearchHashTable As New Hashtable
            PelbeNorsearchHashTable("HeadText") = Lb.Text
            PelbeNorsearchHashTable("FRe") = -306
            ' Only index 1 is distinguished; index 0, 2 or higher all map to "50".
            If cb.SelectedIndex = 1 Then
                PelbeNorsearchHashTable("FValue") = "51"
            Else
                PelbeNorsearchHashTable("FValue") = "50"
            End If

            PelbeNorsearchHashTable("MapName") = "FHStatus_FHStatusID"
            PelbeNorsearchHashTable("ColType") = 2
            ' SelItemCls "-105" and SelParentID 385 are fixed values passed through to
            ' SaveFilterSQL or m_FilterCol.
            PelbeNorsearchHashTable("SelItemCls") = "-105"
            PelbeNorsearchHashTable("SelParentID") = 385
            PelbeNorsearchHashTable("SelFieldName") = ""
            PelbeNorsearchHashTable("FLuoJi") = " And "
            PelbeNorsearchHashTable("FKuoHao") = ""
            PelbeNorsearchHashTable("FFanKuoHao") = ""
            If FType = 1 Then
                ' Here the chosen value itself goes into the SQL text, unlike the date keywords.
                m_SQL = m_SQL & vbCrLf & SaveFilterSQL(PelbeNorsearchHashTable("HeadText"), _
                 PelbeNorsearchHashTable("FRe"), PelbeNorsearchHashTable("FValue"), PelbeNorsearchHashTable("MapName"), _
                 PelbeNorsearchHashTable("ColType"), PelbeNorsearchHashTable("SelItemCls"), _
                  PelbeNorsearchHashTable("SelParentID"), PelbeNorsearchHashTable("SelFieldName"), _
                  " And ", "", "")
            Else
                ' One condition per call is appended to m_FilterCol, and nothing here clears it.
                m_FilterCol.Add(PelbeNorsearchHashTable)
            End If
            FilterSetingHasbTable("SQL") = m_SQL

            Return FilterSetingHasbTable
        Catch ex As Exception
            ' As in the other functions, an exception leads to a message box and a Nothing result.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
    '设置查询条件
    Private Function PackageComboboxCloseFilter(ByVal cb As System.Windows.Forms.ComboBox, ByVal Lb As System.Windows.Forms.Label, ByVal FType As Integer) As Hashtable
        ' Mirrors the status check on FHClosed_FHClosedID. Index 1 gives "55", any other index
        ' gives "54", the saved-setting keyword is "FHStatusClosed", and SelParentID is 386.
        Try
            Dim FilterSetingHasbTable As New Hashtable
            Dim m_SQL As String = ""
            ' Uses the fixed column FHClosed_FHClosedID with type 2, independent of cb.Tag.
            FilterSetingHasbTable("FilterSeting") = ",," & Lb.Text & _
                ",-306 ,,,FHClosed_FHClosedID,2,,,"

            FilterSetingHasbTable("SaveFilterSeting") = ""
            ' Any index above 0 produces a saved setting.
            If m_SetQuickFilterSetting = True AndAlso cb.SelectedIndex > 0 Then
                FilterSetingHasbTable("SaveFilterSeting") = SaveFilterSettingSQL(Lb.Text, _
                "-306", "", "FHClosed_FHClosedID", 2, "", 0, "FHStatusClosed", " And ", "", "")
            End If
            Dim PelbeNorsearchHashTable As New Hashtable
            PelbeNorsearchHashTable("HeadText") = Lb.Text
            PelbeNorsearchHashTable("FRe") = -306
            ' As with the check filter, index 0 still yields a condition, here with value "54".
            If cb.SelectedIndex = 1 Then
                PelbeNorsearchHashTable("FValue") = "55"
            Else
                PelbeNorsearchHashTable("FValue") = "54"
            End If
            PelbeNorsearchHashTable("MapName") = "FHClosed_FHClosedID"
            PelbeNorsearchHashTable("ColType") = 2
            PelbeNorsearchHashTable("SelItemCls") = "-105"
            PelbeNorsearchHashTable("SelParentID") = 386
            PelbeNorsearchHashTable("SelFieldName") = ""
            PelbeNorsearchHashTable("FLuoJi") = " And "
            PelbeNorsearchHashTable("FKuoHao") = ""
            PelbeNorsearchHashTable("FFanKuoHao") = ""
            If FType = 1 Then
                ' The selected status value goes into the SQL text directly.
                m_SQL = m_SQL & vbCrLf & SaveFilterSQL(PelbeNorsearchHashTable("HeadText"), _
                 PelbeNorsearchHashTable("FRe"), PelbeNorsearchHashTable("FValue"), PelbeNorsearchHashTable("MapName"), _
                 PelbeNorsearchHashTable("ColType"), PelbeNorsearchHashTable("SelItemCls"), _
                  PelbeNorsearchHashTable("SelParentID"), PelbeNorsearchHashTable("SelFieldName"), _
                  " And ", "", "")
            Else
                m_FilterCol.Add(PelbeNorsearchHashTable)
            End If
            FilterSetingHasbTable("SQL") = m_SQL
            Return FilterSetingHasbTable
        Catch ex As Exception
            ' The message is shown and the caller receives Nothing.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
End Class
