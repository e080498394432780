' Provides a base Windows form whose tool strip TS is filled with buttons, text boxes, combo boxes
' and separators, either one by one or from rows of a DataSet. Clicks on strip items and the Ctrl
' shortcuts handled in KeyDown are both passed to derived forms through AEVTsItemClicked. InitRun
' attaches the image list and builds twelve permission codes from one prefix. It also sets m_Path
' and m_Section, which Load and FormClosing read to restore and save the window state and size in
' FormSeting.ini. Only InitRun sets those two fields, so it needs to run before the form loads.
' Insert positions are found by item name, and most add methods place new items just before an
' item named "Exits" when one exists.
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SelvaBex
Imports PelbeNor.PingTai.ListGrid
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Public Class BaseForm

    Public m_BsTransactionDs, m_BsTemplateDs, m_BsButtonDs As DataSet
    ''' <summary>
    ''' Used in the ini keys for window size and state, as the help id for F1, and as the fallback
    ''' permission prefix when m_RightTempID is still 0.
    ''' </summary>
    Public m_TempID As Integer = 0
    ''' <summary>
    ''' Prefix for the permission codes built in InitRun; 0 means unset, and InitRun then copies
    ''' m_TempID into it.
    ''' </summary>
    Public m_RightTempID As Integer = 0
    Public m_BillLoading As Boolean
    Public m_RightListDs, m_RightGrandDs, m_RightDataRow As DataSet

    Friend m_SaveSqlBefore1 As String = ""
    Friend m_SaveSqlAfter1 As String = ""

    Public m_FID As Integer

    ''' <summary>
    ''' This and the following permission fields receive prefix + "_001" to "_012" in InitRun;
    ''' values set before InitRun are overwritten.
    ''' </summary>
    Public m_QueryRightNo As String = ""

    Public m_PrintRight As String
    Public m_ModifyRight As String = ""
    Public m_AddNewRightNo As String = ""
    Public m_DeleteRight As String = ""
    Public m_CheckBillRight As String
    Public m_UnCheckBillRight As String
    Public m_CloseBillRight As String
    Public m_UnCloseBillRight As String
    Public m_ZuoFeiBillRight As String
    Public m_UnZuoFeiBillRight As String
    Public m_DaoChuRight As String
    ''' <summary>
    ''' Ini file path and section used by Load and FormClosing; both are assigned only in InitRun.
    ''' </summary>
    Public m_Path As String
    Public m_Section As String
    ''' <summary>
    ''' Optional parameters. InitRun reads "CalsaVanRightListNo" from it.
    ''' </summary>
    Public m_ParCol As Hashtable
    Public m_SQL As String = ""
    Public m_SQLOrg As String = ""

    ''' <summary>
    ''' bCancel is passed by reference so subscribers can set it; the raising code here starts it as
    ''' False.
    ''' </summary>
    Public Event AEVTsItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    ''' <summary>
    ''' Adds a plain button. Blank InsertBefore places it before "Exits", or at the end if there is
    ''' none; any other value must name an existing item. There is no "-1" option here. If the name
    ''' is not found, IndexOfKey gives -1 and Insert throws, which ends up in the message box below.
    ''' </summary>
    Public Sub AddToolStripButton(ByVal FText As String, ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Try
            Dim NewButton As ToolStripItem

            NewButton = New ToolStripButton
            CType(NewButton, ToolStripButton).Name = FName
            CType(NewButton, ToolStripButton).Text = FText
            CType(NewButton, ToolStripButton).Visible = FVisible

            ' Only this overload right-aligns an item named "Exits"; the AddButton overloads do
            ' not.
            If CType(NewButton, ToolStripButton).Name = "Exits" Then
                NewButton.Alignment = ToolStripItemAlignment.Right
            End If

            If ImageKey <> "" Then
                CType(NewButton, ToolStripButton).ImageKey = ImageKey
            Else
                ' Items given no image key still get the fixed key "Default", so they look up that
                ' entry in TS.ImageList.
                CType(NewButton, ToolStripButton).ImageKey = "Default"
            End If


            CType(NewButton, ToolStripButton).TextImageRelation = TextImageRelation.ImageAboveText

            If InsertBefore = "" Then
                If Me.TS.Items.IndexOfKey("Exits") = -1 Then
                    Me.TS.Items.Add(NewButton)
                Else
                    Me.TS.Items.Insert(Me.TS.Items.IndexOfKey("Exits"), NewButton)
                End If

            Else
                Me.TS.Items.Insert(Me.TS.Items.IndexOfKey(InsertBefore), NewButton)

            End If
            ' Forces the strip to lay out again so the new item is shown at once.
            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)

        End Try
    End Sub
    ''' <summary>
    ''' General add that creates the item type chosen by the enum; any value not listed falls back
    ''' to a button. InsertBefore blank goes before "Exits", "-1" appends at the very end (even
    ''' after "Exits"), and any other text inserts before that named item.
    ''' </summary>
    Public Sub AddButton(ByVal FText As String, ByVal FName As String, ByVal FButtonType As PelbeNorEnum.PelbeNorStripButton, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Try
            Dim NewButton As ToolStripItem = Nothing
            If FButtonType = PelbeNorEnum.PelbeNorStripButton.PelbeNorButton Then
                NewButton = New ToolStripButton

            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.PelbeNorComboBox Then
                NewButton = New ToolStripComboBox

            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.PelbeNorSeparator Then
                NewButton = New ToolStripSeparator

            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.PelbeNorTextBox Then
                NewButton = New ToolStripTextBox

            Else
                NewButton = New ToolStripButton

            End If

            NewButton.Name = FName
            NewButton.Text = FText
            NewButton.Visible = FVisible


            If ImageKey <> "" Then
                NewButton.ImageKey = ImageKey
            Else
                NewButton.ImageKey = "Default"
            End If

            ' TextImageRelation is set for every item type, including separators, combo boxes and
            ' text boxes.
            NewButton.TextImageRelation = TextImageRelation.ImageAboveText

            If InsertBefore = "" Then
                If Me.TS.Items.IndexOfKey("Exits") = -1 Then
                    Me.TS.Items.Add(NewButton)
                Else
                    Me.TS.Items.Insert(Me.TS.Items.IndexOfKey("Exits"), NewButton)
                End If

            ElseIf InsertBefore = "-1" Then
                Me.TS.Items.Add(NewButton)

            Else
                Me.TS.Items.Insert(Me.TS.Items.IndexOfKey(InsertBefore), NewButton)

            End If
            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)

        End Try
    End Sub

    ''' <summary>
    ''' Button-only form of the enum overload, with the same three placement rules for InsertBefore.
    ''' </summary>
    Public Sub AddButton(ByVal FText As String, ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Try
            Dim NewButton As ToolStripItem
            NewButton = New ToolStripButton
            NewButton.Name = FName
            NewButton.Text = FText
            NewButton.Visible = FVisible

            If ImageKey <> "" Then
                NewButton.ImageKey = ImageKey
            Else
                NewButton.ImageKey = "Default"
            End If

            NewButton.TextImageRelation = TextImageRelation.ImageAboveText

            If InsertBefore = "" Then
                If Me.TS.Items.IndexOfKey("Exits") = -1 Then
                    Me.TS.Items.Add(NewButton)
                Else
                    Me.TS.Items.Insert(Me.TS.Items.IndexOfKey("Exits"), NewButton)
                End If
            ElseIf InsertBefore = "-1" Then
                Me.TS.Items.Add(NewButton)
            Else
                Me.TS.Items.Insert(Me.TS.Items.IndexOfKey(InsertBefore), NewButton)

            End If
            TS.ResumeLayout(False)
            TS.PerformLayout()

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)

        End Try
    End Sub
    ''' <summary>
    ''' FText becomes the box's initial text; placement follows the same rules as AddButton,
    ''' including "-1" for the end.
    ''' </summary>
    Public Sub AddToolStripTextBox(ByVal FText As String, ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Try
            Dim NewButton As ToolStripItem
            NewButton = New ToolStripTextBox
            NewButton.Name = FName
            NewButton.Text = FText
            NewButton.Visible = FVisible

            If ImageKey <> "" Then
                NewButton.ImageKey = ImageKey
            Else
                NewButton.ImageKey = "Default"
            End If

            NewButton.TextImageRelation = TextImageRelation.ImageAboveText

            If InsertBefore = "" Then
                If Me.TS.Items.IndexOfKey("Exits") = -1 Then
                    Me.TS.Items.Add(NewButton)
                Else
                    Me.TS.Items.Insert(Me.TS.Items.IndexOfKey("Exits"), NewButton)
                End If
            ElseIf InsertBefore = "-1" Then
                Me.TS.Items.Add(NewButton)
            Else
                Me.TS.Items.Insert(Me.TS.Items.IndexOfKey(InsertBefore), NewButton)

            End If
            TS.ResumeLayout(False)
            TS.PerformLayout()

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)

        End Try
    End Sub
    ''' <summary>
    ''' FText becomes the combo box's editable text; the list itself starts empty.
    ''' </summary>
    Public Sub AddToolStripComboBox(ByVal FText As String, ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Try
            Dim NewButton As ToolStripItem
            NewButton = New ToolStripComboBox
            NewButton.Name = FName
            NewButton.Text = FText
            NewButton.Visible = FVisible

            If ImageKey <> "" Then
                NewButton.ImageKey = ImageKey
            Else
                NewButton.ImageKey = "Default"
            End If

            NewButton.TextImageRelation = TextImageRelation.ImageAboveText

            If InsertBefore = "" Then
                If Me.TS.Items.IndexOfKey("Exits") = -1 Then
                    Me.TS.Items.Add(NewButton)
                Else
                    Me.TS.Items.Insert(Me.TS.Items.IndexOfKey("Exits"), NewButton)
                End If
            ElseIf InsertBefore = "-1" Then
                Me.TS.Items.Add(NewButton)

            Else
                Me.TS.Items.Insert(Me.TS.Items.IndexOfKey(InsertBefore), NewButton)
            End If
            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other add methods, a blank InsertBefore appends at the end without checking for
    ''' "Exits", so a separator can land to the right of it.
    ''' </summary>
    Public Sub AddToolStripSeparator(ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal FVisible As Boolean = True)
        Try
            Dim NewButton As ToolStripItem

            NewButton = New ToolStripSeparator
            NewButton.Name = FName
            ' The name is also used as the image key; no "Default" fallback is applied here.
            NewButton.ImageKey = FName
            NewButton.Visible = FVisible
            If InsertBefore = "" Then
                Me.TS.Items.Add(NewButton)
            Else
                Me.TS.Items.Insert(Me.TS.Items.IndexOfKey(InsertBefore), NewButton)

            End If
            TS.ResumeLayout(False)
            TS.PerformLayout()

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Places an item the caller has already built and named; only the text/image layout is changed
    ''' here, and the same InsertBefore rules apply.
    ''' </summary>
    Public Sub AddButton(ByVal Tb As ToolStripItem, Optional ByVal InsertBefore As String = "")
        Try
            Tb.TextImageRelation = TextImageRelation.ImageAboveText

            If InsertBefore = "" Then
                If Me.TS.Items.IndexOfKey("Exits") = -1 Then
                    Me.TS.Items.Add(Tb)
                Else
                    Me.TS.Items.Insert(Me.TS.Items.IndexOfKey("Exits"), Tb)
                End If
            ElseIf InsertBefore = "-1" Then
                Me.TS.Items.Add(Tb)
            Else
                Me.TS.Items.Insert(Me.TS.Items.IndexOfKey(InsertBefore), Tb)
            End If
            TS.ResumeLayout(False)
            TS.PerformLayout()

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)

        End Try
    End Sub
    ''' <summary>
    ''' Matches the trimmed name case-sensitively, and compares the full type name, so only exact
    ''' ToolStripButton items qualify; subclasses of it are skipped. Only the first match changes,
    ''' and no match does nothing.
    ''' </summary>
    Public Sub SetButtonPushed(ByVal FName As String, ByVal Pushed As Boolean)
        Dim FItem As ToolStripItem

        For Each FItem In Me.TS.Items
            If FItem.Name = Trim(FName) AndAlso FItem.GetType.ToString = "System.Windows.Forms.ToolStripButton" Then
                CType(FItem, ToolStripButton).Checked = Pushed
                TS.ResumeLayout(False)
                TS.PerformLayout()
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' The name match ignores case. Only the first matching item is shown or hidden, whatever its
    ''' type.
    ''' </summary>
    Public Sub SetButtonVisible(ByVal FName As String, ByVal FVisible As Boolean)
        Dim FItem As ToolStripItem

        For Each FItem In Me.TS.Items
            If FItem.Name.ToLower = Trim(FName).ToLower Then
                FItem.Visible = FVisible
                TS.ResumeLayout(False)
                TS.PerformLayout()
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Changes only the displayed Text; the Name stays the same, so later lookups by name still use
    ''' the old key. The match is case-sensitive.
    ''' </summary>
    Public Sub ReNameButton(ByVal FName As String, ByVal FText As String)
        Dim FItem As ToolStripItem

        For Each FItem In Me.TS.Items
            If FItem.Name = Trim(FName) Then
                FItem.Text = FText
                TS.ResumeLayout(False)
                TS.PerformLayout()
                Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' Prepares the strip and the permission codes, and sets where window settings live. Call it
    ''' before the form loads.
    ''' </summary>
    Public Sub InitRun()
        Me.TS.ImageList = Me.Ilst
        Me.TS.GripStyle = ToolStripGripStyle.Visible

        If m_RightTempID = 0 Then
            m_RightTempID = m_TempID
        End If

        ' A missing hashtable and a hashtable without the key both fall back to m_RightTempID.
        ' Example: m_TempID 1203 and m_RightTempID 0 give "1203_001" for query through "1203_012"
        ' for print.
        If m_ParCol Is Nothing Then
            m_QueryRightNo = m_RightTempID.ToString + "_001"
            m_AddNewRightNo = m_RightTempID.ToString + "_002"
            m_ModifyRight = m_RightTempID.ToString + "_003"
            m_DeleteRight = m_RightTempID.ToString + "_004"
            m_CheckBillRight = m_RightTempID.ToString + "_005"
            m_UnCheckBillRight = m_RightTempID.ToString + "_006"
            m_CloseBillRight = m_RightTempID.ToString + "_007"
            m_UnCloseBillRight = m_RightTempID.ToString + "_008"
            m_ZuoFeiBillRight = m_RightTempID.ToString + "_009"
            m_UnZuoFeiBillRight = m_RightTempID.ToString + "_010"
            m_DaoChuRight = m_RightTempID.ToString + "_011"
            m_PrintRight = m_RightTempID.ToString + "_012"
        ElseIf m_ParCol.Contains("CalsaVanRightListNo") = True Then  '首先看有无参数'
            ' When the parameter is present, its value is used as the prefix instead. "&" turns it
            ' into text, so a value of A7 yields "A7_005" for the check-bill right.
            m_QueryRightNo = m_ParCol.Item("CalsaVanRightListNo") & "_001"
            m_AddNewRightNo = m_ParCol.Item("CalsaVanRightListNo") & "_002"
            m_ModifyRight = m_ParCol.Item("CalsaVanRightListNo") & "_003"
            m_DeleteRight = m_ParCol.Item("CalsaVanRightListNo") & "_004"
            m_CheckBillRight = m_ParCol.Item("CalsaVanRightListNo") & "_005"
            m_UnCheckBillRight = m_ParCol.Item("CalsaVanRightListNo") & "_006"
            m_CloseBillRight = m_ParCol.Item("CalsaVanRightListNo") & "_007"
            m_UnCloseBillRight = m_ParCol.Item("CalsaVanRightListNo") & "_008"
            m_ZuoFeiBillRight = m_ParCol.Item("CalsaVanRightListNo") & "_009"
            m_UnZuoFeiBillRight = m_ParCol.Item("CalsaVanRightListNo") & "_010"
            m_DaoChuRight = m_ParCol.Item("CalsaVanRightListNo") & "_011"
            m_PrintRight = m_ParCol.Item("CalsaVanRightListNo") & "_012"

        Else
            m_QueryRightNo = m_RightTempID.ToString + "_001"
            m_AddNewRightNo = m_RightTempID.ToString + "_002"
            m_ModifyRight = m_RightTempID.ToString + "_003"
            m_DeleteRight = m_RightTempID.ToString + "_004"
            m_CheckBillRight = m_RightTempID.ToString + "_005"
            m_UnCheckBillRight = m_RightTempID.ToString + "_006"
            m_CloseBillRight = m_RightTempID.ToString + "_007"
            m_UnCloseBillRight = m_RightTempID.ToString + "_008"
            m_ZuoFeiBillRight = m_RightTempID.ToString + "_009"
            m_UnZuoFeiBillRight = m_RightTempID.ToString + "_010"
            m_DaoChuRight = m_RightTempID.ToString + "_011"
            m_PrintRight = m_RightTempID.ToString + "_012"
        End If

        ' The settings file sits in the application's startup folder, and all forms share the
        ' "Form" section.
        m_Path = Application.StartupPath + "\FormSeting.ini"
        m_Section = "Form"
        ' Lets the form's KeyDown see keys before the focused control, which the shortcuts in
        ' BaseForm_KeyDown depend on.
        Me.KeyPreview = True

    End Sub
    ''' <summary>
    ''' Forwards every strip click unchanged. Here the sender is the ToolStrip, whereas
    ''' shortcut-raised events pass the form's sender.
    ''' </summary>
    Private Sub TS_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS.ItemClicked
        Dim bCancel As Boolean

        RaiseEvent AEVTsItemClicked(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' Builds the strip from the first table, in row order. FHItemType 1, 3 and 4 add a button,
    ''' text box and combo box before "Exits", using FHKey as the name. Type 2 appends a separator
    ''' named by FHName. Other types are skipped. FHVisible = 1 means visible. A null DataSet or an
    ''' empty table does nothing. An error on one row stops the loop, and rows already added stay on
    ''' the strip.
    ''' </summary>
    Public Sub AddButton(ByVal Ds As DataSet)
        Try
            If Ds Is Nothing Then Exit Sub
            If Ds.Tables(0).Rows.Count = 0 Then Exit Sub

            Dim i As Integer

            For i = 0 To Ds.Tables(0).Rows.Count - 1
                If Ds.Tables(0).Rows(i).Item("FHItemType") = 1 Then
                    AddToolStripButton(Ds.Tables(0).Rows(i).Item("FHName"), Ds.Tables(0).Rows(i).Item("FHKey"), "", _
                        Ds.Tables(0).Rows(i).Item("FHImageKey"), IIf(Ds.Tables(0).Rows(i).Item("FHVisible") = 1, True, False))
                ElseIf Ds.Tables(0).Rows(i).Item("FHItemType") = 2 Then
                    ' Separators take FHName as their name and ignore FHKey, FHImageKey and
                    ' FHVisible.
                    AddToolStripSeparator(Ds.Tables(0).Rows(i).Item("FHName"))
                ElseIf Ds.Tables(0).Rows(i).Item("FHItemType") = 3 Then
                    AddToolStripTextBox(Ds.Tables(0).Rows(i).Item("FHName"), Ds.Tables(0).Rows(i).Item("FHKey"), "", _
                        Ds.Tables(0).Rows(i).Item("FHImageKey"), IIf(Ds.Tables(0).Rows(i).Item("FHVisible") = 1, True, False))
                ElseIf Ds.Tables(0).Rows(i).Item("FHItemType") = 4 Then
                    AddToolStripComboBox(Ds.Tables(0).Rows(i).Item("FHName"), Ds.Tables(0).Rows(i).Item("FHKey"), "", _
                        Ds.Tables(0).Rows(i).Item("FHImageKey"), IIf(Ds.Tables(0).Rows(i).Item("FHVisible") = 1, True, False))
                End If
            Next

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Case-insensitive lookup that returns the first match's text. "" comes back both when no item
    ''' matches and when the item's text is empty.
    ''' </summary>
    Public Function GetButtonText(ByVal FName As String) As String
        Dim FItem As ToolStripItem

        For Each FItem In Me.TS.Items
            If FItem.Name.ToLower = Trim(FName).ToLower Then
                Return FItem.Text
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Saves two keys: Name + "WindowState" + m_TempID holds "True" or "False", and Name + m_TempID
    ''' holds "width,height". For example, form OrderForm with m_TempID 12 at 800x600 writes
    ''' OrderForm12 = "800,600". Any error is swallowed so closing is never blocked.
    ''' </summary>
    Private Sub BaseForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Me.WindowState = FormWindowState.Maximized Then
                SaveSettingIniFile(Me.m_Path, m_Section, Me.Name + "WindowState" + m_TempID.ToString, "True")
            Else
                SaveSettingIniFile(Me.m_Path, m_Section, Me.Name + "WindowState" + m_TempID.ToString, "False")
            End If

            Dim FParameter As String

            If Me.WindowState = FormWindowState.Minimized Then
                ' A minimized form reports a tiny size, so the restored bounds are saved instead.
                ' A maximized form saves its current, maximized, size.
                FParameter = CStr(Me.RestoreBounds.Width) + "," + CStr(Me.RestoreBounds.Height)
            Else
                FParameter = CStr(Me.Width) + "," + CStr(Me.Height)
            End If

            SaveSettingIniFile(Me.m_Path, m_Section, Me.Name + m_TempID.ToString, FParameter)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+S, Ctrl+D, Ctrl+A, Ctrl+E and Ctrl+Q raise AEVTsItemClicked for the items named save,
    ''' delete, add, edit and exits, in any case. They fire only when that item is visible and
    ''' enabled. Each shortcut fires the first matching item and then returns. F1 opens help for
    ''' m_TempID. Errors are shown in a message box.
    ''' </summary>
    Private Sub BaseForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            Dim bCancel As Boolean

            ' "=" binds tighter than "And", so each test reads as Control pressed and that key
            ' code. The five checks are separate Ifs, but only one key code can match.
            If e.Control And e.KeyCode = Keys.S Then
                Dim Tb As ToolStripItem
                For Each Tb In Me.TS.Items
                    If Tb.Name.ToLower = "save" And Tb.Visible = True And Tb.Enabled Then
                        ' A click is faked for the found item, so handlers treat a shortcut the
                        ' same as a click on it. Here sender is the form, not the ToolStrip.
                        Dim FEventArgs As New System.Windows.Forms.ToolStripItemClickedEventArgs(Tb)
                        RaiseEvent AEVTsItemClicked(sender, FEventArgs, bCancel)
                        Exit Sub
                    End If
                Next
            End If

            If e.Control And e.KeyCode = Keys.D Then
                Dim Tb As ToolStripItem
                For Each Tb In Me.TS.Items
                    If Tb.Name.ToLower = "delete" And Tb.Visible = True And Tb.Enabled Then
                        Dim FEventArgs As New System.Windows.Forms.ToolStripItemClickedEventArgs(Tb)
                        RaiseEvent AEVTsItemClicked(sender, FEventArgs, bCancel)
                        Exit Sub
                    End If
                Next
            End If


            If e.Control And e.KeyCode = Keys.A Then
                Dim Tb As ToolStripItem
                For Each Tb In Me.TS.Items
                    If Tb.Name.ToLower = "add" And Tb.Visible = True And Tb.Enabled Then
                        Dim FEventArgs As New System.Windows.Forms.ToolStripItemClickedEventArgs(Tb)
                        RaiseEvent AEVTsItemClicked(sender, FEventArgs, bCancel)
                        Exit Sub
                    End If
                Next
            End If

            If e.Control And e.KeyCode = Keys.E Then
                Dim Tb As ToolStripItem
                For Each Tb In Me.TS.Items
                    If Tb.Name.ToLower = "edit" And Tb.Visible = True And Tb.Enabled Then
                        Dim FEventArgs As New System.Windows.Forms.ToolStripItemClickedEventArgs(Tb)
                        RaiseEvent AEVTsItemClicked(sender, FEventArgs, bCancel)
                        Exit Sub
                    End If
                Next
            End If

            If e.Control And e.KeyCode = Keys.Q Then
                Dim Tb As ToolStripItem
                For Each Tb In Me.TS.Items
                    If Tb.Name.ToLower = "exits" And Tb.Visible = True And Tb.Enabled Then
                        Dim FEventArgs As New System.Windows.Forms.ToolStripItemClickedEventArgs(Tb)
                        RaiseEvent AEVTsItemClicked(sender, FEventArgs, bCancel)
                        Exit Sub
                    End If
                Next
            End If

            ' F1 needs no modifier and is checked even when Ctrl is held.
            If e.KeyCode = Keys.F1 Then
                ShowSystemHelp(m_TempID, 0, "0", Nothing)
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the settings that FormClosing wrote. A saved "True" maximizes the form and skips
    ''' both sizing and centering.
    ''' </summary>
    Private Sub BaseForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If GetIniFileInfo(Me.m_Path, Me.m_Section, Me.Name + "WindowState" + m_TempID.ToString) = "True" Then
                Me.WindowState = FormWindowState.Maximized
            Else
                Dim FResult As String
                Dim FVal As Double

                FResult = GetIniFileInfo(Me.m_Path, Me.m_Section, Me.Name + m_TempID.ToString)

                If FResult <> "" Then
                    ' Val turns non-numeric text into 0. The limits of more than 50 wide and more
                    ' than 30 high keep the designer size when a value is missing or too small.
                    FVal = Val(GetTextNo(FResult, ","))
                    If FVal > 50 Then
                        Me.Width = CInt(FVal)
                    End If

                    FVal = Val(GetTextName(FResult, ","))
                    If FVal > 30 Then
                        Me.Height = CInt(FVal)
                    End If
                End If

                ' Centers on the primary monitor's full size. For example, a 1920-pixel screen and
                ' an 800-pixel form give Left = 560. A form wider or taller than the screen keeps
                ' its current position on that axis.
                If (SystemInformation.PrimaryMonitorSize.Width - Me.Width) / 2 > 0 Then
                    Me.Left = CInt((SystemInformation.PrimaryMonitorSize.Width - Me.Width) / 2)
                End If
                If (SystemInformation.PrimaryMonitorSize.Height - Me.Height) / 2 > 0 Then
                    Me.Top = CInt((SystemInformation.PrimaryMonitorSize.Height - Me.Height) / 2)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BaseForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    End Sub


End Class
