' Lets the user choose which grid columns are shown, their order, a frozen-column value and a
' quick-find column, and stores these in two INI files under the key m_FSaveKey. On load,
' FillCoboQuitFind fills the quick-find combo from HeadCol. FillMsGrid then builds the list view
' in the saved order, or in HeadCol order, and calls GetSettingFromInitFile to apply the saved
' check states and options. The up and down buttons swap neighbouring list items, and the save
' button writes the list order and checks back through SaveSetToInitFile. HeadCol and m_FSaveKey
' must both be assigned before the form loads.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Public Class frmPrintSetup


    ''' <summary>
    ''' One-based collection of column entries, each read by key for "Visible", "HeadText",
    ''' "MapName" and "FEditType". FillMsGrid also writes a "SetColIndex" mark into entries, and
    ''' that mark stays on the caller's objects.
    ''' </summary>
    Public HeadCol As Collection = Nothing

    ''' <summary>
    ''' Names this grid's settings: it is the key in the "DisplayIndex" and "ColVisible" sections,
    ''' and the section name for FrozenCol, ShowQuitFind and ShowQuitFindItem.
    ''' </summary>
    Public m_FSaveKey As String

    Private Sub frmPrintSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The combo is filled first because FillMsGrid ends by loading saved settings, and those
        ' set the combo's text.
        FillCoboQuitFind()

        FillMsGrid()

    End Sub


    Private Sub FillMsGrid()

        Dim DisByIndexArr() As String, i As Integer

        Try

            ' Makes the list's single column fill the control's width.
            Me.lvHead.Columns.Item(0).Width = Me.lvHead.Width

            Dim strFilePath As String = BaseFunction.GetAppPath & "\DisplayIndex.ini"

            ' The saved order is a comma-separated list of MapName values, as written by
            ' SaveSetToInitFile.
            Dim sDisplayIndex As String = BaseFunction.GetIniFileInfo(strFilePath, "DisplayIndex", m_FSaveKey)

            Dim ValIndex As Integer, itemx As ListViewItem

            Dim InitDisplayIndex As String = ""

            ' With no saved order, visible columns are listed in HeadCol order, showing HeadText
            ' with MapName kept in Tag.
            If Trim(sDisplayIndex) = "" Then

                With Me.lvHead

                    .Items.Clear()

                    For i = 1 To Me.HeadCol.Count

                        If Me.HeadCol.Item(i).Item("Visible") = 0 Then Continue For

                        itemx = .Items.Add(HeadCol.Item(i).Item("HeadText"))

                        itemx.Tag = Me.HeadCol.Item(i).Item("MapName")

                    Next

                End With

            Else

                ' Example: saved "B,A" with visible columns A, B and C. This first pass yields
                ' "B,HeadB,A,HeadA" and marks B and A, then the second pass appends C.
                DisByIndexArr = Split(sDisplayIndex, ",")

                For i = 0 To UBound(DisByIndexArr)

                    ' Only non-negative positions are used, so saved names that GetCtlIndex does
                    ' not resolve are skipped.
                    ValIndex = BaseFunction.GetCtlIndex(Me.HeadCol, DisByIndexArr(i))

                    If ValIndex >= 0 Then

                        If Me.HeadCol.Item(ValIndex)("Visible") <> 0 Then

                            If InitDisplayIndex = "" Then

                                InitDisplayIndex = Me.HeadCol.Item(ValIndex)("MapName") & "," & Me.HeadCol.Item(ValIndex)("HeadText")

                            Else

                                InitDisplayIndex = InitDisplayIndex & "," & Me.HeadCol.Item(ValIndex)("MapName") & "," & Me.HeadCol.Item(ValIndex)("HeadText")

                            End If

                            ' Marks the column as already placed, so the second pass does not list
                            ' it twice.
                            Me.HeadCol.Item(ValIndex)("SetColIndex") = 1

                        End If


                    End If

                Next

                Dim k As Integer

                ' Second pass appends every visible column not placed by the saved order, in
                ' HeadCol order. Entries with no "SetColIndex" key are always appended.
                For k = 1 To Me.HeadCol.Count

                    If Me.HeadCol.Item(k)("Visible") <> 0 Then

                        If Me.HeadCol.Item(k).Contains("SetColIndex") = True Then

                            If Me.HeadCol.Item(k)("SetColIndex") = 1 Then Continue For

                            If InitDisplayIndex = "" Then

                                InitDisplayIndex = Me.HeadCol.Item(k)("MapName") & "," & Me.HeadCol.Item(k)("HeadText")

                            Else

                                InitDisplayIndex = InitDisplayIndex & "," & Me.HeadCol.Item(k)("MapName") & "," & Me.HeadCol.Item(k)("HeadText")

                            End If

                        Else

                            If InitDisplayIndex = "" Then

                                InitDisplayIndex = Me.HeadCol.Item(k)("MapName") & "," & Me.HeadCol.Item(k)("HeadText")

                            Else

                                InitDisplayIndex = InitDisplayIndex & "," & Me.HeadCol.Item(k)("MapName") & "," & Me.HeadCol.Item(k)("HeadText")

                            End If

                        End If

                    End If

                Next

                ' The result is a flat list of MapName,HeadText pairs. Even positions hold the
                ' MapName used as Tag, and the next position holds the text shown.
                DisByIndexArr = Split(InitDisplayIndex, ",")

                With Me.lvHead

                    .Items.Clear()

                    For i = 0 To UBound(DisByIndexArr)

                        If (i Mod 2) = 0 Then

                            itemx = .Items.Add(DisByIndexArr(i + 1))

                            itemx.Tag = DisByIndexArr(i)

                        End If

                    Next

                End With

            End If

            ' Runs after the items exist, because check states are applied to items by position.
            Me.GetSettingFromInitFile()

        Catch ex As Exception

            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)


        End Try

    End Sub

    Private Sub SelectRow(ByVal RowIndex As Integer, ByVal IsSelected As Boolean)
        With Me.lvHead
            ' Rows past the end are ignored, and a row already in the wanted state is left alone.
            If RowIndex >= .Items.Count Then Exit Sub
            If .Items.Item(RowIndex).Checked = IsSelected Then Exit Sub
            .Items(RowIndex).Checked = IsSelected
        End With
    End Sub

    ' Description: 根据字段名取列头
    Private Function GetHeadTextByField(ByVal FKey As String) As String
        ' Matches MapName without regard to case and returns the header only for a column whose
        ' Visible is 1; otherwise it returns an empty string.
        If Me.HeadCol Is Nothing Then Return ""
        Dim i As Integer

        For i = 1 To Me.HeadCol.Count

            If Me.HeadCol.Item(i)("MapName").ToLower = FKey.ToLower Then
                If Me.HeadCol.Item(i)("Visible") = 1 Then
                    Return Me.HeadCol.Item(i)("HeadText")
                End If
            End If
        Next

        Return ""
    End Function

    Private Function SetHeadColVisible(ByVal FKey As String, ByVal FVisible As Boolean) As String
        Dim colcount As Integer
        If Me.HeadCol Is Nothing Then Return ""

        For colcount = 1 To Me.HeadCol.Count

            ' Matches the header text exactly and updates only the first matching column.
            If Me.HeadCol.Item(colcount)("HeadText") = FKey Then

                Me.HeadCol.Item(colcount)("Visible") = FVisible
                Return ""

            End If

        Next
    End Function

    Private Function GetItemSelected(ByVal FKey As String) As Boolean
        Dim i As Integer

        With Me.lvHead

            For i = 0 To .Items.Count - 1

                ' Returns the check state of the first item with this text, or False when no item
                ' matches.
                If .Items(i).Text = FKey Then

                    Return .Items(i).Checked

                End If

            Next

        End With
    End Function

    Private Function CheckItemSelect() As Boolean
        Dim i As Integer

        With Me.lvHead

            For i = 0 To .Items.Count - 1

                ' True as soon as any item is checked; False when none is or the list is empty.
                If .Items(i).Checked = True Then Return True

            Next
        End With

    End Function

    Private Sub GetSettingFromInitFile()
        Try

            Dim strFilePath As String = BaseFunction.GetAppPath & "\ColVisibleSetting.ini"

            Dim IniInfo As String = BaseFunction.GetIniFileInfo(strFilePath, "ColVisible", Me.m_FSaveKey)

            Dim ColVisibleSetArr As Object

            ' When nothing is saved under this key, the defaults stay, and FrozenCol and the
            ' quick-find values are not read either.
            If Trim(IniInfo) = "" Then Exit Sub

            ' Stored as Checked,MapName pairs in list order. For example, "True,A,False,B" checks
            ' item 0 and unchecks item 1. The flags are applied by position rather than by
            ' MapName, so they fit only while the list order matches the saved DisplayIndex order.
            ColVisibleSetArr = Split(IniInfo, ",")

            Dim i As Integer, FItemIndex As Integer

            With Me.lvHead

                For i = 0 To UBound(ColVisibleSetArr)

                    If (i Mod 2) = 0 Then

                        ' i is even here, so i / 2 is exact before it is stored as an Integer.
                        FItemIndex = i / 2

                        If FItemIndex < .Items.Count Then _
                            .Items(FItemIndex).Checked = IIf(ColVisibleSetArr(i) = "True", True, False)

                    End If

                Next

            End With

            ' These three values use m_FSaveKey as the section with fixed key names, the reverse
            ' of the ColVisible layout.
            Me.TextBox1.Text = BaseFunction.GetIniFileInfo(strFilePath, Me.m_FSaveKey, "FrozenCol")

            Me.CheckBox1.Checked = IIf(BaseFunction.GetIniFileInfo(strFilePath, Me.m_FSaveKey, "ShowQuitFind") = "True", True, False)

            Me.CoboQuitFind.Text = BaseFunction.GetIniFileInfo(strFilePath, Me.m_FSaveKey, "ShowQuitFindItem")

            If Me.CheckBox1.Checked = True Then

                Me.CoboQuitFind.Enabled = True

            Else

                Me.CoboQuitFind.Enabled = False

            End If


        Catch ex As Exception

            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)

        End Try
    End Sub

    Private Sub SaveSetToInitFile()
        Try

            Dim strFilePath As String = BaseFunction.GetAppPath & "\ColVisibleSetting.ini"

            Dim SetStr As String

            Dim SetDisplayIndex As String

            Dim i As Integer

            With Me.lvHead

                ' Walks the list in its current, possibly reordered, order, building
                ' Checked,MapName pairs and a matching MapName-only order list.
                For i = 0 To .Items.Count - 1


                    If i = 0 Then

                        SetStr = IIf(.Items(i).Checked = True, "True", "False") & "," & _
                                 .Items(i).Tag

                        SetDisplayIndex = CType(.Items(i).Tag, String)

                    ElseIf i < Me.HeadCol.Count Then

                        SetStr = SetStr & "," & IIf(.Items(i).Checked = True, "True", "False") & "," & _
                                 .Items(i).Tag

                        SetDisplayIndex = SetDisplayIndex & "," & .Items(i).Tag

                    End If

                Next

            End With

            ' The check pairs and the order list are written from the same pass, so the next load
            ' restores the order and then applies the checks in that same order.
            BaseFunction.SaveSettingIniFile(strFilePath, "ColVisible", Me.m_FSaveKey, SetStr)

            BaseFunction.SaveSettingIniFile(strFilePath, Me.m_FSaveKey, "FrozenCol", Me.TextBox1.Text)

            BaseFunction.SaveSettingIniFile(strFilePath, Me.m_FSaveKey, "ShowQuitFindItem", Me.CoboQuitFind.Text)


            BaseFunction.SaveSettingIniFile(strFilePath, Me.m_FSaveKey, "ShowQuitFind", IIf(Me.CheckBox1.Checked = True, "True", "False"))

            strFilePath = BaseFunction.GetAppPath & "\DisplayIndex.ini"

            BaseFunction.SaveSettingIniFile(strFilePath, "DisplayIndex", Me.m_FSaveKey, SetDisplayIndex)

        Catch ex As Exception

            MsgBox(ex.ToString)

        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Try

            ' Moves the focused item up by swapping its text, tag and check state with the item
            ' above, since the ListViewItem objects themselves stay in place. Errors are ignored.
            If Me.lvHead.FocusedItem Is Nothing = True Then Exit Sub

            Dim LVText As String = Me.lvHead.FocusedItem.Text

            Dim LVTag As String = Me.lvHead.FocusedItem.Tag

            Dim LVIndex As Integer = Me.lvHead.FocusedItem.Index

            Dim LVIsVisible As Boolean = Me.lvHead.FocusedItem.Checked

            ' Deselects the old position before the swap so that only the moved item ends up
            ' selected.
            Me.lvHead.FocusedItem.Selected = False

            If LVIndex - 1 >= 0 Then


                Me.lvHead.FocusedItem.Text = Me.lvHead.Items.Item(LVIndex - 1).Text

                Me.lvHead.FocusedItem.Tag = Me.lvHead.Items.Item(LVIndex - 1).Tag

                Me.lvHead.FocusedItem.Checked = Me.lvHead.Items.Item(LVIndex - 1).Checked

                Me.lvHead.Items.Item(LVIndex - 1).Text = LVText

                Me.lvHead.Items.Item(LVIndex - 1).Tag = LVTag

                Me.lvHead.Items.Item(LVIndex - 1).Checked = LVIsVisible

                ' Focus and selection follow the moved item, so repeated clicks keep moving the
                ' same column.
                Me.lvHead.Items.Item(LVIndex - 1).Focused = True

                Me.lvHead.Items.Item(LVIndex - 1).Selected = True

            End If


        Catch ex As Exception
        End Try

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try

            ' Mirror of the move-up button: swaps with the item below, and does nothing when the
            ' focused item is last.
            If Me.lvHead.FocusedItem Is Nothing = True Then Exit Sub

            Dim LVText As String = Me.lvHead.FocusedItem.Text

            Dim LVTag As String = Me.lvHead.FocusedItem.Tag

            Dim LVIndex As Integer = Me.lvHead.FocusedItem.Index

            Dim LVIsVisible As Boolean = Me.lvHead.FocusedItem.Checked

            Me.lvHead.FocusedItem.Selected = False

            If LVIndex + 1 <= Me.lvHead.Items.Count - 1 Then

                Me.lvHead.FocusedItem.Text = Me.lvHead.Items.Item(LVIndex + 1).Text

                Me.lvHead.FocusedItem.Tag = Me.lvHead.Items.Item(LVIndex + 1).Tag

                Me.lvHead.FocusedItem.Checked = Me.lvHead.Items.Item(LVIndex + 1).Checked

                Me.lvHead.Items.Item(LVIndex + 1).Checked = LVIsVisible

                Me.lvHead.Items.Item(LVIndex + 1).Text = LVText

                Me.lvHead.Items.Item(LVIndex + 1).Tag = LVTag

                Me.lvHead.Items.Item(LVIndex + 1).Focused = True

                Me.lvHead.Items.Item(LVIndex + 1).Selected = True

            End If


        Catch ex As Exception
        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

        ' The quick-find column and the cmbLuoJi choice are editable only while quick find is
        ' turned on.
        If Me.CheckBox1.Checked = True Then
            Me.CoboQuitFind.Enabled = True
            Me.cmbLuoJi.Enabled = True
        Else
            Me.CoboQuitFind.Enabled = False
            Me.cmbLuoJi.Enabled = False
        End If
    End Sub

    Private Sub FillCoboQuitFind()
        Try
            Dim i As Integer
            ' Offers only columns that are visible and have FEditType 0. Errors are ignored, so a
            ' missing HeadCol leaves the combo empty.
            For i = 1 To Me.HeadCol.Count
                If (Me.HeadCol.Item(i)("FEditType") = 0) And _
                        (Me.HeadCol.Item(i)("Visible") = 1) Then
                    Me.CoboQuitFind.Items.Add(Me.HeadCol.Item(i)("HeadText"))
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim i As Integer

        ' Checks every row; the next handler unchecks every row.
        For i = 0 To Me.lvHead.Items.Count - 1

            SelectRow(i, True)
        Next
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim i As Integer

        For i = 0 To Me.lvHead.Items.Count - 1

            SelectRow(i, False)
        Next
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        ' Saves the list order, checks and options, then closes; the Button4 handler closes
        ' without saving.
        Me.SaveSetToInitFile()

        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Me.Close()

    End Sub
End Class
