' Builds SQL insert statements that save filter conditions and sort orders for the current user
' and template, lays out up to nine label/combo pairs from rows of a field-definition dataset, and
' picks how each combo's choice is packaged back into a filter. ShowComboCtl or ShowCheckboxCtl
' picks a numbered pair and hands it to InitComboCtl or InitCheckboxCtl. Those set the combo Tag
' to the row's MapName, the label text to HeadText and the label Tag to a code (505 to 509) or a
' field name, then fill the items. PackageComboboxFilter later reads that label Tag to choose the
' packager. Every insert carries the shared g_UserFID and m_TempID, and the YQS ones also carry
' m_CreateFilteType.
Imports System.Windows.Forms
Imports Pelbenor.PingTai.GalriFen
Partial Public Class Filter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Labels 7 to 9 pair with ComboBox7 to ComboBox9 by number, the same way the lower-numbered
    ''' labels and combos are paired in ShowComboCtl and ShowCheckboxCtl.
    ''' </summary>
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ComboBox7 As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ComboBox8 As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ComboBox9 As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label

    ''' <summary>
    ''' Finds the m_TextTempDs row whose MapName equals the argument and returns "" if there is
    ''' none. Otherwise it parses FHProperty as "|"-separated key^value entries: FHFilterMapName
    ''' overwrites MapName, which is ByRef so the caller sees the new name, and FHFilterRe becomes
    ''' the result. For example "FHFilterMapName^A_FName|FHFilterRe^=" sets MapName to "A_FName" and
    ''' returns "=". A blank FHProperty or a caught exception ends the function without a Return, so
    ''' it yields Nothing.
    ''' </summary>
    Private Function GetRealMapName(ByRef MapName As String) As String
        Try
            Dim frowindex As Integer = GetDsRowIndex(m_TextTempDs, "MapName", MapName)
            If frowindex = -1 Then
                Return ""
            End If
            Dim FHRe As String
            If m_TextTempDs.Tables(0).Rows(frowindex).Item("FHProperty").ToString().Trim() <> "" Then
                Dim SplitArrNose() As String = m_TextTempDs.Tables(0).Rows(frowindex).Item("FHProperty").Split("|")

                For j As Integer = 0 To SplitArrNose.Length - 1
                    ' An entry whose key matches but has no "^" value throws on strArr(1) and is
                    ' skipped by this empty Catch. When a key repeats, the last entry wins.
                    Try
                        Dim strArr() As String = SplitArrNose(j).Split("^")
                        If "FHFilterMapName" = strArr(0) Then
                            MapName = strArr(1)
                        End If
                        If "FHFilterRe" = strArr(0) Then
                            FHRe = strArr(1)
                        End If
                    Catch ex As Exception

                    End Try

                Next
                ' FHRe is still Nothing here when no FHFilterRe entry was found.
                Return FHRe
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try

    End Function
    ''' <summary>
    ''' Returns one insert into YQSFilterProfile. String values have single quotes doubled, so "
    ''' O'Brien " becomes 'O''Brien' (only HeadText is trimmed). ColType and SelParentID go in
    ''' unquoted as numbers. FLuoJi defaults to " And " with its surrounding spaces stored as is,
    ''' and the bracket arguments default to empty strings.
    ''' </summary>
    Private Function SaveFilterSQL(ByVal HeadText As String, ByVal FRe As String, _
                            ByVal FValue As String, ByVal MapName As String, _
                            ByVal ColType As Integer, ByVal SelItemCls As String, _
                            ByVal SelParentID As Integer, ByVal SelFieldName As String, _
                               Optional ByVal FLuoJi As String = " And ", Optional ByVal FKuoHao As String = "", _
                               Optional ByVal FFanKuoHao As String = "") As String
        Dim SQLStr As String = "insert into YQSFilterProfile(FHeadText,FHRe,FHValue,FHMapName,FHColType,FHSelItemCls,FHSelParentID,FHSelFieldName,FHLuoJi,FHKuoHao,FHFanKuoHao,FHUserID,FHTempID,FHType)"
        SQLStr &= vbCrLf & _
        "values('" & Replace(HeadText.Trim(), "'", "''") & "','" & Replace(FRe, "'", "''") & "','" & Replace(FValue, "'", "''") & "','" & Replace(MapName, "'", "''") & "'," & _
        ColType & ",'" & Replace(SelItemCls, "'", "''") & "'," & SelParentID & ",'" & Replace(SelFieldName, "'", "''") & "','" & Replace(FLuoJi, "'", "''") & "','" & Replace(FKuoHao, "'", "''") & "','" & Replace(FFanKuoHao, "'", "''") & "'," & g_UserFID & "," & m_TempID & "," & m_CreateFilteType & ")"
        Return SQLStr
    End Function


    ''' <summary>
    ''' FHColType is a String but is spliced in without quotes, so it must hold numeric text. With
    ''' no As clause, the built string comes back typed as Object.
    ''' </summary>
    Private Function SaveOrderSQL(ByVal FHeadText As String, ByVal FHMapName As String, ByVal FHColType As String, ByVal FHSelFieldName As String, ByVal OrderDesc As Short)
        Dim SQLStr As String = "insert into YQSFilterOrderProfile(FHeadText,FHMapName,FHColType,FHSelFieldName,OrderDesc,FHUserID,FHTempID,FHType)"
        SQLStr &= vbCrLf & _
        "values('" & Replace(FHeadText, "'", "''") & "','" & Replace(FHMapName, "'", "''") & "'," & FHColType & ",'" & Replace(FHSelFieldName, "'", "''") & "'," & OrderDesc & "," & g_UserFID & "," & m_TempID & "," & m_CreateFilteType & ")"
        Return SQLStr
    End Function


    ''' <summary>
    ''' The order matters: the flag is set and the buffer cleared before PackageData runs, and the
    ''' SQL runs only if PackageData left text in m_SaveFilterSettingSQL.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_SetQuickFilterSetting = True
            m_SaveFilterSettingSQL = ""
            PackageData()
            If m_SaveFilterSettingSQL <> "" Then
                ' The two deletes come before the collected inserts in one batch, so this user's
                ' earlier rows for this template in both FilterSetting tables are replaced, not
                ' duplicated. The deletes are separated only by a space, and vbCrLf sets off the
                ' insert text.
                m_SaveFilterSettingSQL = "delete from FilterSettingProfile where fhuserid=" & g_UserFID & _
                " and FHTempID=" & m_TempID & _
                " delete from FilterSettingOrderProfile where fhuserid= " & _
                g_UserFID & " and FHTempID=" & m_TempID & vbCrLf & _
                m_SaveFilterSettingSQL
                ExecNoReturn(m_SaveFilterSettingSQL)
            End If
            ' Close runs even when nothing was packaged. If an exception occurs, the message is
            ' shown and the form stays open.
            Close()
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as SaveFilterSQL, but it targets FilterSettingProfile and leaves out FHType, so
    ''' these rows are keyed only by user and template. Button5_Click's deletes match that key.
    ''' </summary>
    Private Function SaveFilterSettingSQL(ByVal HeadText As String, ByVal FRe As String, _
                               ByVal FValue As String, ByVal MapName As String, _
                               ByVal ColType As Integer, ByVal SelItemCls As String, _
                               ByVal SelParentID As Integer, ByVal SelFieldName As String, _
                                  Optional ByVal FLuoJi As String = " And ", Optional ByVal FKuoHao As String = "", _
                                  Optional ByVal FFanKuoHao As String = "") As String
        Dim SQLStr As String = "insert into FilterSettingProfile(FHeadText,FHRe,FHValue,FHMapName,FHColType,FHSelItemCls,FHSelParentID,FHSelFieldName,FHLuoJi,FHKuoHao,FHFanKuoHao,FHUserID,FHTempID)"
        SQLStr &= vbCrLf & _
        "values('" & Replace(HeadText.Trim(), "'", "''") & "','" & Replace(FRe, "'", "''") & "','" & Replace(FValue, "'", "''") & "','" & Replace(MapName, "'", "''") & "'," & _
        ColType & ",'" & Replace(SelItemCls, "'", "''") & "'," & SelParentID & ",'" & Replace(SelFieldName, "'", "''") & "','" & Replace(FLuoJi, "'", "''") & "','" & Replace(FKuoHao, "'", "''") & "','" & Replace(FFanKuoHao, "'", "''") & "'," & g_UserFID & "," & m_TempID & ")"
        Return SQLStr
    End Function

    ''' <summary>
    ''' Order counterpart for FilterSettingOrderProfile, also without FHType. As in SaveOrderSQL,
    ''' FHColType must be numeric text.
    ''' </summary>
    Private Function SaveFilterSettingOrderSQL(ByVal FHeadText As String, ByVal FHMapName As String, ByVal FHColType As String, ByVal FHSelFieldName As String, ByVal OrderDesc As Short)
        Dim SQLStr As String = "insert into FilterSettingOrderProfile(FHeadText,FHMapName,FHColType,FHSelFieldName,OrderDesc,FHUserID,FHTempID)"
        SQLStr &= vbCrLf & _
        "values('" & Replace(FHeadText, "'", "''") & "','" & Replace(FHMapName, "'", "''") & "'," & FHColType & ",'" & Replace(FHSelFieldName, "'", "''") & "'," & OrderDesc & "," & g_UserFID & "," & m_TempID & ")"
        Return SQLStr
    End Function

    ''' <summary>
    ''' Makes pair FCtlIndex (1 to 9) visible and initialises it as a combo filter. Any other index
    ''' does nothing. Ds and Frowindex name the field-definition row that supplies the caption and
    ''' MapName.
    ''' </summary>
    Private Sub ShowComboCtl(ByVal FCtlIndex As Integer, ByVal Ds As DataSet, ByVal Frowindex As Integer)
        Try
            If FCtlIndex = 1 Then
                Label1.Visible = True
                ComboBox1.Visible = True
                InitComboCtl(ComboBox1, Label1, Ds, Frowindex)
            ElseIf FCtlIndex = 2 Then
                Label2.Visible = True
                ComboBox2.Visible = True
                InitComboCtl(ComboBox2, Label2, Ds, Frowindex)
            ElseIf FCtlIndex = 3 Then
                Label3.Visible = True
                ComboBox3.Visible = True
                InitComboCtl(ComboBox3, Label3, Ds, Frowindex)
            ElseIf FCtlIndex = 4 Then
                Label4.Visible = True
                ComboBox4.Visible = True
                InitComboCtl(ComboBox4, Label4, Ds, Frowindex)
            ElseIf FCtlIndex = 5 Then
                Label5.Visible = True
                ComboBox5.Visible = True
                InitComboCtl(ComboBox5, Label5, Ds, Frowindex)
            ElseIf FCtlIndex = 6 Then
                Label6.Visible = True
                ComboBox6.Visible = True
                InitComboCtl(ComboBox6, Label6, Ds, Frowindex)
            ElseIf FCtlIndex = 7 Then
                Label7.Visible = True
                ComboBox7.Visible = True
                InitComboCtl(ComboBox7, Label7, Ds, Frowindex)
            ElseIf FCtlIndex = 8 Then
                Label8.Visible = True
                ComboBox8.Visible = True
                InitComboCtl(ComboBox8, Label8, Ds, Frowindex)
            ElseIf FCtlIndex = 9 Then
                Label9.Visible = True
                ComboBox9.Visible = True
                InitComboCtl(ComboBox9, Label9, Ds, Frowindex)
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Same selection by index as ShowComboCtl, but initialises through InitCheckboxCtl. Exceptions
    ''' from that routine, which has no handler of its own, are shown by the Catch here.
    ''' </summary>
    Private Sub ShowCheckboxCtl(ByVal FCtlIndex As Integer, ByVal Ds As DataSet, ByVal Frowindex As Integer)
        Try
            If FCtlIndex = 1 Then
                Label1.Visible = True
                ComboBox1.Visible = True
                InitCheckboxCtl(ComboBox1, Label1, Ds, Frowindex)

            ElseIf FCtlIndex = 2 Then
                Label2.Visible = True
                ComboBox2.Visible = True

                InitCheckboxCtl(ComboBox2, Label2, Ds, Frowindex)
            ElseIf FCtlIndex = 3 Then
                Label3.Visible = True
                ComboBox3.Visible = True

                InitCheckboxCtl(ComboBox3, Label3, Ds, Frowindex)
            ElseIf FCtlIndex = 4 Then
                Label4.Visible = True
                ComboBox4.Visible = True
                InitCheckboxCtl(ComboBox4, Label4, Ds, Frowindex)
            ElseIf FCtlIndex = 5 Then
                Label5.Visible = True
                ComboBox5.Visible = True
                InitCheckboxCtl(ComboBox5, Label5, Ds, Frowindex)
            ElseIf FCtlIndex = 6 Then
                Label6.Visible = True
                ComboBox6.Visible = True
                InitCheckboxCtl(ComboBox6, Label6, Ds, Frowindex)
            ElseIf FCtlIndex = 7 Then
                Label7.Visible = True
                ComboBox7.Visible = True
                InitCheckboxCtl(ComboBox7, Label7, Ds, Frowindex)
            ElseIf FCtlIndex = 8 Then
                Label8.Visible = True
                ComboBox8.Visible = True
                InitCheckboxCtl(ComboBox8, Label8, Ds, Frowindex)
            ElseIf FCtlIndex = 9 Then
                Label9.Visible = True
                ComboBox9.Visible = True
                InitCheckboxCtl(ComboBox9, Label9, Ds, Frowindex)
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' The "509" label Tag later routes this pair to PackageCheckboxFilter. Items come from parent
    ''' id 509, and the third argument is False, as for the fixed status lists.
    ''' </summary>
    Private Sub InitCheckboxCtl(ByVal cb As ComboBox, ByVal Lb As Label, ByVal Ds As DataSet, ByVal Frowindex As Integer)
        cb.Tag = GetDsValue(Ds, Frowindex, "MapName")
        Lb.Text = GetDsValue(Ds, Frowindex, "HeadText")
        Lb.Tag = "509"
        Dim SelParentID As Integer = 509
        AddSubmessageComboItemName(SelParentID, cb, False)
    End Sub


    ''' <summary>
    ''' Branch order decides the label Tag: ColType 6 gets 505 (the date packager) before any
    ''' MapName checks. Next come FName lookups flagged FIsFilter 1, then the fixed FHStatus,
    ''' FHClosed and FHZuoFei names (506 to 508), then a general lookup. Any exception is swallowed
    ''' silently here, leaving the pair partly set up.
    ''' </summary>
    Private Sub InitComboCtl(ByVal cb As ComboBox, ByVal Lb As Label, ByVal Ds As DataSet, ByVal Frowindex As Integer)
        Try

            cb.Tag = GetDsValue(Ds, Frowindex, "MapName")
            Lb.Text = GetDsValue(Ds, Frowindex, "HeadText")
            Dim SelParentID As Integer
            ' The ElseIf below joins its tests with And, not AndAlso, so all three GetDsValue
            ' calls always run.
            If GetDsValue(Ds, Frowindex, "ColType") = "6" Then
                Lb.Tag = "505"
                SelParentID = 505
                AddSubmessageComboItemName(SelParentID, cb, True)
            ElseIf GetDsValue(Ds, Frowindex, "ColType") = "3" And _
            GetDsValue(Ds, Frowindex, "SelFieldName").ToString.Trim() = "FName" And _
             GetDsValue(Ds, Frowindex, "FIsFilter") = "1" Then
                ' The label Tag holds the field name, so PackageComboboxFilter sends this pair to
                ' PackageComboboxAllFilter.
                Lb.Tag = GetDsValue(Ds, Frowindex, "SelFieldName").ToString.Trim()
                ' GetCtlIndex's result is then used as a row number in the same table, and that
                ' row's SelParentID is the parent id. A value of zero or less leaves the combo
                ' empty.
                SelParentID = GetCtlIndex(Ds, GetTextNo(Ds.Tables(0).Rows(Frowindex).Item("MapName"), "_"))
                SelParentID = Ds.Tables(0).Rows(SelParentID).Item("SelParentID")
                If SelParentID > 0 Then
                    AddSubmessageComboItemName(SelParentID, cb, True)
                End If
            ElseIf cb.Tag = "FHStatus_FName" Then
                Lb.Tag = "506"
                SelParentID = 506
                AddSubmessageComboItemName(SelParentID, cb, False)
            ElseIf cb.Tag = "FHClosed_FName" Then
                Lb.Tag = "507"
                SelParentID = 507
                AddSubmessageComboItemName(SelParentID, cb, False)
            ElseIf cb.Tag = "FHZuoFei_FName" Then
                Lb.Tag = "508"
                SelParentID = 508
                AddSubmessageComboItemName(SelParentID, cb, False)
            Else
                Lb.Tag = GetDsValue(Ds, Frowindex, "SelFieldName").ToString.Trim()

                ' Val of SelFieldName is used as the row index, so non-numeric text such as
                ' "FName" gives 0 and row 0's SelParentID is read. Val of that value then gives
                ' the parent id.
                SelParentID = Val(GetDsValue(Ds, Val(GetDsValue(Ds, Frowindex, "SelFieldName").ToString.Trim()), "SelParentID"))
                If SelParentID > 0 Then
                    AddSubmessageComboItemName(SelParentID, cb, True)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Chooses the packager by the label Tag that InitComboCtl or InitCheckboxCtl set. Any Tag
    ''' other than 505 to 509, such as a field name, goes to PackageComboboxAllFilter. When an
    ''' exception occurs, the message is shown and the function returns Nothing.
    ''' </summary>
    Private Function PackageComboboxFilter(ByVal cb As ComboBox, ByVal Lb As Label, ByVal FType As Integer) As Hashtable
        Try
            If Lb.Tag = "505" Then
                Return PackageComboboxDateFilter(cb, Lb, FType)
            ElseIf Lb.Tag = "506" Then
                Return PackageComboboxCheckFilter(cb, Lb, FType)
            ElseIf Lb.Tag = "507" Then
                Return PackageComboboxCloseFilter(cb, Lb, FType)
            ElseIf Lb.Tag = "508" Then
                Return PackageComboboxZuoFeiFilter(cb, Lb, FType)
            ElseIf Lb.Tag = "509" Then
                Return PackageCheckboxFilter(cb, Lb, FType)
            Else
                Return PackageComboboxAllFilter(cb, Lb, FType)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Function
End Class
