Imports Pelbenor.PingTai.PelbeNorEnum
Imports CalsaVan.PingTai.SoftTools

''' <summary>
''' Most of the state below is shared by the button handlers, so run must have filled it before the
''' first click. m_TempID is the key for rights, bsbutton rows, ini entries and grid layout names.
''' </summary>
Public Class TreeDgCtl
    ''' <summary>
    ''' Only row 0 of table 0 is ever read, for FTreeText, FHeadTable, FFormName, FGroupType,
    ''' FHBillTypeID, FHGroupTempID and FTransPos/FTransName. run queries bstransaction for it when
    ''' the caller has left it Nothing.
    ''' </summary>
    Public m_BsTransactionDs As DataSet
    Public m_BsTemplateDs As DataSet
    ''' <summary>
    ''' Must be set before run. InitRun turns it into rights codes, and it also selects the bsbutton
    ''' rows, the BsSQL saved queries and the ini keys.
    ''' </summary>
    Public m_TempID As Integer = 0
    Public m_BillLoading As Boolean
    Public m_RightListDs As DataSet
    Public m_RightGrandDs As DataSet
    Public m_RightDataRow As DataSet
    ''' <summary>
    ''' Lazily loaded delete hooks from the bsbutton row whose FHKey is 'delete'. Empty means not
    ''' loaded yet, and "-1" means loaded with nothing found, so the lookup runs at most once per
    ''' control.
    ''' </summary>
    Friend m_SaveSqlBefore1 As String = ""
    Friend m_SaveSqlAfter1 As String = ""
    Public m_FID As Integer
    ''' <summary>
    ''' Each rights code is m_TempID followed by a fixed suffix, filled in by InitRun. For example,
    ''' m_TempID 25 gives "25_001" for query and "25_012" for print. CheckRightEx compares them
    ''' against m_RightListDs and m_RightGrandDs.
    ''' </summary>
    Public m_QueryRightNo As String = ""
    Public m_PrintRight As String
    Public m_ModifyRight As String = ""
    Public m_DeleteRight As String = ""
    Public m_CheckBillRight As String
    Public m_UnCheckBillRight As String
    Public m_CloseBillRight As String
    Public m_UnCloseBillRight As String
    Public m_ZuoFeiBillRight As String
    Public m_UnZuoFeiBillRight As String
    Public m_DaoChuRight As String
    Public m_Path As String
    Public m_Section As String
    Public m_ParCol As Collections.Hashtable
    ''' <summary>
    ''' Base select for the listing, built once in run unless the caller supplied one. FillData,
    ''' Edit and ExportDataToExcel append " and ..." clauses and an order by to it, so its text must
    ''' accept further AND conditions at its end.
    ''' </summary>
    Public m_SQL As String = ""
    Public m_SQLOrg As String = ""
    Public m_QuitFindMapName As String
    Public m_QuitFindColType As String
    Public m_QuitFindLuoJi As String
    Public m_QuitFindSelFieldName As String
    ''' <summary>
    ''' True while DG holds search results that span groups, after the Find dialog or a quick-find
    ''' Enter. The next Edit, Delete or double-click first moves TV to the current row's group and
    ''' clears it, and TV_AfterSelect also clears it.
    ''' </summary>
    Public m_QuitFindItemKeyDown As Boolean
    Public TS As ToolStrip
    Public m_ButtonDs As DataSet
    Public m_BsSelBillsDs As DataSet
    Public m_BranchBill As Integer
    Public m_Ds As DataSet
    Public m_FGroupType As Integer
    Public m_RootTreeText As String
    Public m_HeadCol As Collection
    ''' <summary>
    ''' SQL fragment appended to each group listing and to the root count. It stays empty, so rows
    ''' of every FDeleted state are listed, unless run finds a visible FHUse or FHUse_FDeletedName
    ''' column.
    ''' </summary>
    Public m_DeletedFilter As String
    Public m_TableName As String
    Dim m_InitCtl As Boolean
    ''' <summary>
    ''' Hook object called before most actions. When a hook sets bCancel, the built-in behavior is
    ''' skipped; run hands it this control and the event table for m_TempID.
    ''' </summary>
    Dim m_Trans As New BaseTreeDGEvnet
    ''' <summary>
    ''' FID of a group cut while TV was the active control. While it is nonzero, Past moves that
    ''' group instead of any cut rows.
    ''' </summary>
    Dim m_JianFID As Integer
    ''' <summary>
    ''' FIDs of rows cut from DG. Element 0 being 0 means nothing is waiting to be pasted, and Past
    ''' resets the array to {0} after use.
    ''' </summary>
    Dim m_JianFItemID(0) As Integer
    Public m_SaveSqlBefore As String = ""
    Public m_SaveSqlAfter As String = ""
    Public m_ActiveCtl As ActiveCtl
    ''' <summary>
    ''' Index of the FHUse or FHUse_FDeletedName column in DG.m_HeadCol, or -1 when neither exists.
    ''' </summary>
    Public m_Deleted As Integer
    ''' <summary>
    ''' Read from the system item BaseEditEditAllData. A value of 0 makes Edit pass BaseDG a single
    ''' freshly queried record, while any other value hands it all of m_Ds.
    ''' </summary>
    Public m_BaseEditEditAllData As Integer = 0
    ''' <summary>
    ''' The same Filter dialog instance is reused by every FindItem call. Its AEvFindItem event
    ''' jumps TV and DG to a chosen record.
    ''' </summary>
    Private WithEvents m_FindItem As New Filter

    ''' <summary>
    ''' Each event passes bCancel ByRef, so a host handler can set it to stop the built-in handling
    ''' that follows the RaiseEvent.
    ''' </summary>
    Public Event AEVQuickFindTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    Public Event AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvQuickFindAfter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    Public Event AEvTreeViewTBClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Event AEvChangTile()
#Region "按钮相关操作"
    ''' <summary>
    ''' Placement rule shared by the Add helpers: with no InsertBefore, the item goes just before
    ''' the item keyed "Exits" so that Exits stays last, or at the end when there is no Exits. A key
    ''' given in InsertBefore that is not in TS makes IndexOfKey return -1, Insert throws, and the
    ''' catch shows the error without adding anything.
    ''' </summary>
    Public Sub AddToolStripButton(ByVal FText As String, ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Dim Tb As ToolStripButton
        Dim ToolStripLabel1 As ToolStripLabel
        Try
            Tb = New ToolStripButton
            Tb.Name = FName
            Tb.Text = FText
            Tb.Visible = FVisible
            ' Only the item named Exits is right-aligned, which keeps it apart from the other
            ' buttons.
            If Tb.Name = "Exits" Then
                Tb.Alignment = ToolStripItemAlignment.Right
            End If
            If ImageKey <> "" Then
                Tb.ImageKey = ImageKey
            Else
                Tb.ImageKey = "Default"
            End If
            Tb.TextImageRelation = TextImageRelation.ImageAboveText
            If InsertBefore = "" Then
                If TS.Items.IndexOfKey("Exits") = -1 Then
                    TS.Items.Add(Tb)
                Else
                    TS.Items.Insert(TS.Items.IndexOfKey("Exits"), Tb)
                End If
            Else
                TS.Items.Insert(TS.Items.IndexOfKey(InsertBefore), Tb)
            End If

            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the item type chosen by FButtonType, and any value not tested here becomes a plain
    ''' button. InsertBefore "-1" appends after everything, even after Exits, which
    ''' AddToolStripButton cannot do.
    ''' </summary>
    Public Sub AddButton(ByVal FText As String, ByVal FName As String, ByVal FButtonType As pelbenorstripbutton, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Dim Tb As ToolStripItem
        Dim ToolStripLabel1 As ToolStripLabel
        Try
            If FButtonType = PelbeNorEnum.PelbeNorStripButton.Button Then
                Tb = New ToolStripButton
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.ComboBox Then
                Tb = New ToolStripComboBox
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.Separator Then
                Tb = New ToolStripSeparator
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.TextBox Then
                Tb = New ToolStripTextBox
            Else
                Tb = New ToolStripButton
            End If
            Tb.Name = FName
            Tb.Text = FText
            Tb.Visible = FVisible
            If ImageKey <> "" Then
                Tb.ImageKey = ImageKey
            Else
                Tb.ImageKey = "Default"
            End If
            Tb.TextImageRelation = TextImageRelation.ImageAboveText
            If InsertBefore = "" Then
                If TS.Items.IndexOfKey("Exits") = -1 Then
                    TS.Items.Add(Tb)
                Else
                    TS.Items.Insert(TS.Items.IndexOfKey("Exits"), Tb)
                End If
            ElseIf InsertBefore = "-1" Then
                TS.Items.Add(Tb)
            Else
                TS.Items.Insert(TS.Items.IndexOfKey(InsertBefore), Tb)
            End If

            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same placement as the typed overload, but always creates a ToolStripButton.
    ''' AddDataBaseButton uses it for extra database buttons.
    ''' </summary>
    Public Sub AddButton(ByVal FText As String, ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Dim Tb As ToolStripItem
        Dim ToolStripLabel1 As ToolStripLabel
        Try

            Tb = New ToolStripButton
            Tb.Name = FName
            Tb.Text = FText
            Tb.Visible = FVisible
            If ImageKey <> "" Then
                Tb.ImageKey = ImageKey
            Else
                Tb.ImageKey = "Default"
            End If
            Tb.TextImageRelation = TextImageRelation.ImageAboveText


            If InsertBefore = "" Then
                If TS.Items.IndexOfKey("Exits") = -1 Then
                    TS.Items.Add(Tb)
                Else
                    TS.Items.Insert(TS.Items.IndexOfKey("Exits"), Tb)
                End If
            ElseIf InsertBefore = "-1" Then
                TS.Items.Add(Tb)
            Else
                TS.Items.Insert(TS.Items.IndexOfKey(InsertBefore), Tb)
            End If

            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Text-box variant used for bsbutton rows of type 3. FText becomes the box's initial text, and
    ''' placement follows the same Exits and "-1" rule.
    ''' </summary>
    Public Sub AddToolStripTextBox(ByVal FText As String, ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Dim Tb As ToolStripItem
        Dim ToolStripLabel1 As ToolStripLabel
        Try

            Tb = New ToolStripTextBox
            Tb.Name = FName
            Tb.Text = FText
            Tb.Visible = FVisible
            If ImageKey <> "" Then
                Tb.ImageKey = ImageKey
            Else
                Tb.ImageKey = "Default"
            End If
            Tb.TextImageRelation = TextImageRelation.ImageAboveText

            If InsertBefore = "" Then
                If TS.Items.IndexOfKey("Exits") = -1 Then
                    TS.Items.Add(Tb)
                Else
                    TS.Items.Insert(TS.Items.IndexOfKey("Exits"), Tb)
                End If
            ElseIf InsertBefore = "-1" Then
                TS.Items.Add(Tb)
            Else
                TS.Items.Insert(TS.Items.IndexOfKey(InsertBefore), Tb)
            End If

            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Combo-box variant used for bsbutton rows of type 4, with the same placement rule as the
    ''' other Add helpers.
    ''' </summary>
    Public Sub AddToolStripComboBox(ByVal FText As String, ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Dim Tb As ToolStripItem
        Dim ToolStripLabel1 As ToolStripLabel
        Try

            Tb = New ToolStripComboBox
            Tb.Name = FName
            Tb.Text = FText
            Tb.Visible = FVisible
            If ImageKey <> "" Then
                Tb.ImageKey = ImageKey
            Else
                Tb.ImageKey = "Default"
            End If
            Tb.TextImageRelation = TextImageRelation.ImageAboveText

            If InsertBefore = "" Then
                If TS.Items.IndexOfKey("Exits") = -1 Then
                    TS.Items.Add(Tb)
                Else
                    TS.Items.Insert(TS.Items.IndexOfKey("Exits"), Tb)
                End If
            ElseIf InsertBefore = "-1" Then
                TS.Items.Add(Tb)
            Else
                TS.Items.Insert(TS.Items.IndexOfKey(InsertBefore), Tb)
            End If

            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other helpers, an empty InsertBefore appends at the very end without looking for
    ''' Exits. The name is also copied into ImageKey.
    ''' </summary>
    Public Sub AddToolStripSeparator(ByVal FName As String, Optional ByVal InsertBefore As String = "", Optional ByVal FVisible As Boolean = True)
        Dim Tb As ToolStripItem
        Dim ToolStripLabel1 As ToolStripLabel
        Try

            Tb = New ToolStripSeparator
            Tb.Name = FName
            Tb.ImageKey = FName
            Tb.Visible = FVisible
            If InsertBefore = "" Then
                TS.Items.Add(Tb)
            Else
                TS.Items.Insert(TS.Items.IndexOfKey(InsertBefore), Tb)
            End If
            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Places an item that the caller has already built. run passes "-1" for the quick-find label
    ''' and text box so that they follow every other item, Exits included.
    ''' </summary>
    Public Sub AddButton(ByVal Tb As ToolStripItem, Optional ByVal InsertBefore As String = "")
        Try
            Tb.TextImageRelation = TextImageRelation.ImageAboveText
            If InsertBefore = "" Then
                If TS.Items.IndexOfKey("Exits") = -1 Then
                    TS.Items.Add(Tb)
                Else
                    TS.Items.Insert(TS.Items.IndexOfKey("Exits"), Tb)
                End If
            ElseIf InsertBefore = "-1" Then
                TS.Items.Add(Tb)
            Else
                TS.Items.Insert(TS.Items.IndexOfKey(InsertBefore), Tb)
            End If

            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Matches the name exactly, case included, after trimming only the argument. It acts only on
    ''' items whose runtime type is exactly ToolStripButton, and only on the first match.
    ''' </summary>
    Public Sub SetButtonPushed(ByVal FName As String, ByVal Pushed As Boolean)
        Dim tp As ToolStripItem
        For Each tp In TS.Items
            If tp.Name = Trim(FName) AndAlso tp.GetType.ToString = "System.Windows.Forms.ToolStripButton" Then
                CType(tp, ToolStripButton).Checked = Pushed
                TS.ResumeLayout(False)
                TS.PerformLayout()
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Name match ignores case here, unlike SetButtonPushed and ReNameButton, so "use" finds an
    ''' item keyed "Use". Only the first match changes.
    ''' </summary>
    Public Sub SetButtonVisible(ByVal FName As String, ByVal FVisible As Boolean)
        Dim tp As ToolStripItem
        For Each tp In TS.Items
            If tp.Name.ToLower = Trim(FName).ToLower Then
                tp.Visible = FVisible
                TS.ResumeLayout(False)
                TS.PerformLayout()
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Case-sensitive name match, and only the first matching item is renamed. SetQuitFind uses it
    ''' to label the quick-find caption.
    ''' </summary>
    Public Sub ReNameButton(ByVal FName As String, ByVal FText As String)
        Dim tp As ToolStripItem
        For Each tp In TS.Items
            If tp.Name = Trim(FName) Then
                tp.Text = FText
                TS.ResumeLayout(False)
                TS.PerformLayout()
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Called first by run, because the rights codes and ini settings it fills are used by every
    ''' handler after it.
    ''' </summary>
    Public Sub InitRun()
        TS.ImageList = Ilst
        TS.GripStyle = ToolStripGripStyle.Visible

        m_QueryRightNo = m_TempID.ToString & "_001"
        m_ModifyRight = m_TempID.ToString & "_003"
        m_DeleteRight = m_TempID.ToString & "_004"
        m_CheckBillRight = m_TempID.ToString & "_005"
        m_UnCheckBillRight = m_TempID.ToString & "_006"
        m_CloseBillRight = m_TempID.ToString & "_007"
        m_UnCloseBillRight = m_TempID.ToString & "_008"
        m_ZuoFeiBillRight = m_TempID.ToString & "_009"
        m_UnZuoFeiBillRight = m_TempID.ToString & "_010"
        m_DaoChuRight = m_TempID.ToString & "_011"
        m_PrintRight = m_TempID.ToString & "_012"
        ' FormSeting.ini sits in the startup folder. TreeDgCtl_Disposed writes the splitter
        ' settings to section "Form" and the Load handler reads them back.
        m_Path = Application.StartupPath & "\FormSeting.ini"
        m_Section = "Form"
    End Sub
    ''' <summary>
    ''' Turns bsbutton rows into toolbar items in row order, each placed before Exits. FHItemType 1
    ''' gives a button, 2 a separator, 3 a text box and 4 a combo box, and other values are skipped.
    ''' FHVisible 1 means visible. A Nothing set or an empty first table adds nothing.
    ''' </summary>
    Public Sub AddButton(ByVal Ds As DataSet)
        Dim i As Integer
        Try
            If Ds Is Nothing Then Exit Sub
            If Ds.Tables(0).Rows.Count = 0 Then Exit Sub
            For i = 0 To Ds.Tables(0).Rows.Count - 1
                If Ds.Tables(0).Rows(i).Item("FHItemType") = 1 Then
                    AddToolStripButton(Ds.Tables(0).Rows(i).Item("FHName"), Ds.Tables(0).Rows(i).Item("FHKey"), , Ds.Tables(0).Rows(i).Item("FHImageKey"), IIf(Ds.Tables(0).Rows(i).Item("FHVisible") = 1, True, False))
                ElseIf Ds.Tables(0).Rows(i).Item("FHItemType") = 2 Then
                    ' Separators use FHName as their key, not FHKey, and are always visible.
                    AddToolStripSeparator(Ds.Tables(0).Rows(i).Item("FHName"), , True)
                ElseIf Ds.Tables(0).Rows(i).Item("FHItemType") = 3 Then
                    AddToolStripTextBox(Ds.Tables(0).Rows(i).Item("FHName"), Ds.Tables(0).Rows(i).Item("FHKey"), , Ds.Tables(0).Rows(i).Item("FHImageKey"), IIf(Ds.Tables(0).Rows(i).Item("FHVisible") = 1, True, False))
                ElseIf Ds.Tables(0).Rows(i).Item("FHItemType") = 4 Then
                    AddToolStripComboBox(Ds.Tables(0).Rows(i).Item("FHName"), Ds.Tables(0).Rows(i).Item("FHKey"), , Ds.Tables(0).Rows(i).Item("FHImageKey"), IIf(Ds.Tables(0).Rows(i).Item("FHVisible") = 1, True, False))
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Case-insensitive lookup that returns "" when no item has that name. QuitFindItem_KeyDown
    ''' reads the quick-find caption through it.
    ''' </summary>
    Public Function GetButtonText(ByVal FName As String) As String
        Dim tp As ToolStripItem
        For Each tp In TS.Items
            If tp.Name.ToLower = Trim(FName).ToLower Then
                Return tp.Text
            End If
        Next
        Return ""
    End Function

#End Region
#Region ""
    ''' <summary>
    ''' When the transaction row's FHGroupTempID is 0, groups are edited in frmGroup. Otherwise they
    ''' are edited through EditTextGroup with that template. FID 0 creates a child of the selected
    ''' node, while a nonzero FID edits that group.
    ''' </summary>
    Private Sub AddNewGroup(Optional ByVal FID As Integer = 0)

        Try
            If m_BsTransactionDs.Tables(0).Rows(0).Item("FHGroupTempID") = 0 Then
                Dim F As New frmGroup
                If TV.SelectedNode IsNot Nothing Then
                    F.m_FParentID = CLng(TV.SelectedNode.Tag)
                    ' Root tag 0 has no number to pass, so m_ParentFNo is taken from the node text
                    ' only for real groups.
                    If Val(TV.SelectedNode.Tag) <> 0 Then
                        F.m_ParentFNo = GetTextNo(TV.SelectedNode.Text)
                    End If
                Else
                    F.m_FParentID = 0
                End If
                F.m_FType = m_FGroupType
                F.m_FID = FID
                F.ShowDialog()
                ' A node's Checked flag marks its children as loaded, because FillTreeNodes loads
                ' only when it is False. The flag is cleared, the children are dropped and
                ' reloaded, and then it is set again so that the new group appears.
                If F.m_SaveData = True Then
                    If FID = 0 Then
                        TV.SelectedNode.Checked = False
                        TV.SelectedNode.Nodes.Clear()
                        FillTreeNodes()
                        TV.SelectedNode.Checked = True
                    Else
                        ' The edited group is a child of the selected node's parent. The parent is
                        ' reloaded and the edited node is found again by its FID tag, because the
                        ' old node object was cleared with the other children.
                        TV.SelectedNode = TV.SelectedNode.Parent
                        TV.SelectedNode.Checked = False
                        TV.SelectedNode.Nodes.Clear()
                        FillTreeNodes()
                        TV.SelectedNode.Checked = True
                        TV.SelectedNode = FindNode(TV.SelectedNode, FID.ToString)
                    End If
                End If
            Else
                EditTextGroup(FID, m_BsTransactionDs.Tables(0).Rows(0).Item("FHGroupTempID"))
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Order per click: online-time check, m_Trans.ButtonClick, the AEVTsItemClicked event, then
    ''' the built-in case chosen by item name. Unknown names go to ExecDataBaseSQL with the item's
    ''' Tag as the bsbutton key. The Finally block runs ButtonClickEnd even when a hook cancels or a
    ''' case exits early.
    ''' </summary>
    Public Sub TsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        Dim Ci As PelbeNorEnum.ActiveCtl
        Dim SubTotalCol As String
        Dim TValue As String
        Dim TName As String
        Dim TmpGridCol As Collection
        Dim bCancel As Boolean
        Dim bDone As Boolean
        Dim SheZhiRight As String
        Dim i As Integer
        Try


            ' Idle timeout in minutes. For example, with g_LeaveTime 30, a last update at 10:00
            ' and a system time of 10:31, the station's bsdenglu row is deleted and the click is
            ' refused. Any click within the limit moves the stamp to the current system time.
            If PelbeNorEnum.g_LeaveTime > 0 Then
                If PelbeNorEnum.g_DengLuUpdateTime.AddMinutes(PelbeNorEnum.g_LeaveTime) < PelbeNorEnum.g_SystemTime Then
                    ExecNoReturn(" delete from bsdenglu where fid=" & PelbeNorEnum.g_ZhanDianID)
                    ShowMsgBox("您当前不在线，不能进行操作时间" & PelbeNorEnum.g_DengLuUpdateTime.ToString & "时长" & PelbeNorEnum.g_LeaveTime.ToString)
                    Exit Sub
                Else
                    PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
                End If
            End If


            Call m_Trans.ButtonClick(sender, e, bCancel)
            If bCancel = True Then Exit Sub
            RaiseEvent AEVTsItemClicked(sender, e, bCancel)
            If bCancel = True Then Exit Sub
            Select Case e.ClickedItem.Name
                Case "AddGroup"
                    ' Each built-in case first checks its own rights code. Group and record
                    ' changes use the modify right, deletes the delete right, Print and
                    ' PrintPreView the print right, and Export the export right.
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    AddNewGroup()
                Case "EditGroup"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    If TV.SelectedNode IsNot Nothing Then
                        If CLng(TV.SelectedNode.Tag) = 0 Then Exit Sub
                        AddNewGroup(CLng(TV.SelectedNode.Tag))
                    End If
                Case "Edit"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    If Me.DG.CurrentCell Is Nothing Then
                        ShowMsgBox("请选中需要编辑的数据")
                        Exit Sub
                    End If
                    ' After a search, the row may belong to a group other than the one shown. TV
                    ' is first moved to that group, which reloads DG, and the same FNo is selected
                    ' again before editing.
                    If m_QuitFindItemKeyDown Then
                        m_QuitFindItemKeyDown = False
                        If DG.CurrentCell Is Nothing = False AndAlso Me.DG.m_DataTable.Rows.Count > DG.CurrentCell.RowIndex Then
                            Dim NoValue As String = Me.DG.m_DataTable.Rows(DG.CurrentCell.RowIndex)("FNo")
                            ExpandAndSelectTreeNode(Me.DG.m_DataTable.Rows(DG.CurrentCell.RowIndex)("FParentID"), Me.DG.m_DataTable.Rows(DG.CurrentCell.RowIndex)("FNo"))
                            DG.SetRowSelected("FNo", NoValue)
                        End If
                    End If
                    ' A transaction whose FHBillTypeID is -141 edits records through BaseText. All
                    ' others go through Edit, where 1 means the current row.
                    If m_BsTransactionDs.Tables(0).Rows(0).Item("FHBillTypeID") = -141 Then
                        EditText(Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FID")))
                    Else
                        Call Edit(1)
                    End If
                Case "Add"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    If m_BsTransactionDs.Tables(0).Rows(0).Item("FHBillTypeID") = -141 Then
                        EditText(0)
                    Else
                        Call Edit(0)
                    End If
                Case "Save"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    Call Save()
                Case "Delete"
                    If Me.DG.CurrentCell Is Nothing Then
                        ShowMsgBox("请选中需要编辑的数据")
                        Exit Sub
                    End If
                    If m_QuitFindItemKeyDown Then
                        m_QuitFindItemKeyDown = False
                        If DG.CurrentCell Is Nothing = False AndAlso Me.DG.m_DataTable.Rows.Count > DG.CurrentCell.RowIndex Then
                            Dim NoValue As String = Me.DG.m_DataTable.Rows(DG.CurrentCell.RowIndex)("FNo")
                            ExpandAndSelectTreeNode(Me.DG.m_DataTable.Rows(DG.CurrentCell.RowIndex)("FParentID"), Me.DG.m_DataTable.Rows(DG.CurrentCell.RowIndex)("FNo"))
                            DG.SetRowSelected("FNo", NoValue)
                        End If
                    End If
                    ' Here the jump to the searched row's group happens before the rights check,
                    ' so the selection moves even when deletion is then refused.
                    If CheckRightEx(m_DeleteRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    Call delete()
                Case "DelGroup"
                    If CheckRightEx(m_DeleteRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    Call DelGroup()
                Case "Print"
                    If CheckRightEx(m_PrintRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    ' DisposeExcel sits in a Finally block so that the report object is released
                    ' even when printing throws.
                    Dim rp As New SelvaBex.CReport
                    Try
                        rp.PrintDoc(m_Ds, GetHeadColVisible(DG.m_HeadCol, DG))
                    Finally
                        rp.DisposeExcel()
                    End Try
                Case "PrintPreView"
                    If CheckRightEx(m_PrintRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    Dim Rp As New SelvaBex.CReport
                    Try
                        Rp.PrintPreviewDoc(m_Ds, GetHeadColVisible(DG.m_HeadCol, DG))
                    Finally
                        Rp.DisposeExcel()
                    End Try
                Case "Setup"
                    ' After the setup dialog, column order, column visibility and the quick-find
                    ' box are read again from the saved settings, so the changes show at once.
                    FormSetUpEx(Me.Name & Me.m_TempID, DG.m_HeadCol, m_TempID, Nothing)
                    DG.SetGDColIndex(Me.Name & Me.m_TempID)
                    DG.SetDGColVisible(Me.Name & Me.m_TempID)
                    SetQuitFind()
                Case "Find"
                    FindItem(0)
                Case "Cut"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    ' What gets cut depends on which control the user last clicked. For TV it is
                    ' the selected group's FID; otherwise it is the FIDs of all selected DG rows.
                    If m_ActiveCtl = PelbeNorEnum.ActiveCtl.TreeView Then
                        m_JianFID = CLng(TV.SelectedNode.Tag)
                        Exit Sub
                    Else
                        ' ReDim with the row count creates Count+1 slots, so the slot after the
                        ' last selected row stays 0.
                        ReDim m_JianFItemID(DG.SelectedRows.Count)
                        For i = 0 To DG.SelectedRows.Count - 1
                            m_JianFItemID(i) = Val(DG.SelectedRows(i).Cells("FID").Value)
                        Next

                    End If

                Case "Past"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub

                    If TV.SelectedNode Is Nothing Then Exit Sub
                    If m_JianFID <> 0 Then
                        Dim TempNode As TreeNode
                        TempNode = TV.SelectedNode
                        Dim IsEXIT As Integer
                        ' Walks from the target node up through its parents. Finding the cut group
                        ' anywhere on that path means pasting into itself or into its own subtree,
                        ' so the paste is refused. For example, cutting group 5 and pasting into
                        ' 8, whose parent is 5, is stopped.
                        While IsEXIT = 0
                            If TempNode Is Nothing Then
                                Exit While
                            Else
                                If Val(TempNode.Tag) = m_JianFID Then
                                    ShowMsgBox("不能往自身节点或自身节点包含的节点粘贴")
                                    Exit Sub
                                Else
                                    TempNode = TempNode.Parent
                                End If
                            End If
                        End While
                        Dim Tmp As String = ""
                        ' m_TempID 1007 also moves the same FID in bsdept, and m_TempID 9 runs
                        ' PelbeNor_BranchExpand after the move, all in one batch.
                        Tmp = "update tgroup set fparentid= " & CLng(TV.SelectedNode.Tag) & " where fid=" & m_JianFID
                        If m_TempID = 1007 Then
                            Tmp = Tmp & vbCrLf & "update bsdept set fparentid=" & CLng(TV.SelectedNode.Tag) & " where fid=" & m_JianFID
                        End If
                        If m_TempID = 9 Then
                            Tmp = Tmp & vbCrLf & "exec PelbeNor_BranchExpand"
                        End If
                        ExecNoReturn(Tmp)
                        m_JianFID = 0
                        ShowMsgBox("粘贴成功")
                        TV.InitTree()
                    Else

                        Dim Tmp As String
                        If Me.m_JianFItemID.Length > 0 Then
                            If Me.m_JianFItemID(0) = 0 Then
                                Exit Sub
                            Else
                                Tmp = ""
                                ' Statements are sent whenever i Mod 200 is 0, and the rest are
                                ' sent after the loop. For example, 450 FIDs go out as 1 statement
                                ' at i=0, then 200 at i=200, then 200 at i=400, then the last 49.
                                For i = 0 To m_JianFItemID.Length - 1
                                    Tmp = Tmp & vbCrLf & "update " & m_TableName & " set fparentid= " & CLng(Me.TV.SelectedNode.Tag) & " where fid=" & Me.m_JianFItemID(i)
                                    If i Mod 200 = 0 Then
                                        ExecNoReturn(Tmp)
                                        Tmp = ""
                                    End If
                                Next
                                m_JianFItemID = New Integer() {0}
                                If Tmp <> "" Then
                                    ExecNoReturn(Tmp)
                                End If
                                ShowMsgBox("粘贴成功")
                                FillData()
                            End If
                        End If
                    End If
                Case "UnUse"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    ' Both cases write FDeleted on the current row only: -151 for UnUse and -150
                    ' for Use.
                    DeletedItem(-151)
                Case "Use"
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    DeletedItem(-150)
                Case "Export"
                    If CheckRightEx(m_DaoChuRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                    ExportDataToExcel()
                Case "Create"
                    CreateBill()
                Case "BatchEdit"
                    BatchEdit()
                Case Else
                    ExecDataBaseSQL(m_TempID, e.ClickedItem.Tag)
            End Select
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Call m_Trans.ButtonClickEnd(sender, e, bDone)
        End Try
    End Sub
#Region "窗体事件"

    ''' <summary>
    ''' Saves the splitter distance and orientation under keys suffixed with m_TempID, so each
    ''' template keeps its own layout.
    ''' </summary>
    Private Sub TreeDgCtl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Call SaveSettingIniFile(m_Path, m_Section, "SplitterDistance" & m_TempID.ToString, SplitContainer1.SplitterDistance.ToString)
        If SplitContainer1.Orientation = Orientation.Vertical Then
            SaveSettingIniFile(m_Path, m_Section, "Orientation" & (m_TempID), "Vertical")
        Else
            SaveSettingIniFile(m_Path, m_Section, "Orientation" & (m_TempID), "Horizontal")
        End If


    End Sub
    Private Sub frmBaseManage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_ActiveCtl = PelbeNorEnum.ActiveCtl.TreeView
            Dim tempDs As DataSet = Me.m_BsTransactionDs
            If tempDs IsNot Nothing Then
                If tempDs.Tables(0).Rows.Count > 0 Then
                    ' FTransPos names an assembly file in the application folder and FTransName a
                    ' type in it. That type's init receives m_Trans through a late-bound call, so
                    ' it can attach its own handlers before the control is shown.
                    If tempDs.Tables(0).Rows(0).Item("FTransPos") <> "" Then
                        Dim SubForm As Object
                        Dim Hd As System.Runtime.Remoting.ObjectHandle
                        Hd = Activator.CreateInstanceFrom(GetAppPath() & "\" & tempDs.Tables(0).Rows(0).Item("FTransPos"), tempDs.Tables(0).Rows(0).Item("FTransName"))
                        SubForm = Hd.Unwrap()
                        SubForm.init(m_Trans)
                    End If
                End If
            End If


            Call Me.DG.SetColWidth(Me.Name & m_TempID.ToString, m_Section)

            Dim Orientation As String = GetIniFileInfo(m_Path, m_Section, "Orientation" & (m_TempID))
            If Orientation = "Vertical" Then
                Me.SplitContainer1.Orientation = Windows.Forms.Orientation.Vertical
            End If
            If Orientation = "Horizontal" Then
                Me.SplitContainer1.Orientation = Windows.Forms.Orientation.Horizontal
            End If

            ' A missing entry makes Val return 0, so a first run, or any saved distance of 10 or
            ' less, falls back to 200.
            Dim SplitterDistance As Integer = Val(GetIniFileInfo(m_Path, m_Section, "SplitterDistance" & m_TempID.ToString))
            If SplitterDistance > 10 Then
                Me.SplitContainer1.SplitterDistance = SplitterDistance
            Else
                Me.SplitContainer1.SplitterDistance = 200
            End If
            ' Fixing Panel1 makes resizing the control change only the second panel's size.
            SplitContainer1.FixedPanel = Windows.Forms.FixedPanel.Panel1

            Call m_Trans.FormLoadEnd()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Entry point after the caller has set m_TempID and any optional data sets. InitRun must come
    ''' first because later steps read its rights codes and paths, and m_Trans.m_Bill is set before
    ''' any hook can run.
    ''' </summary>
    Public Sub run()
        Dim Ds As DataSet
        Dim FiterSQL As String
        Dim Item As ToolStripTextBox
        Dim Lb As ToolStripLabel
        Dim HeadCol As Collection
        Dim TempParCol As Collections.Hashtable
        Dim FilterCol As Collection
        Try
            InitRun()
            m_Trans.m_Bill = Me
            m_Trans.m_EventDt = GetEventDatable(m_TempID)
            m_BaseEditEditAllData = Val(GetSysItem("BaseEditEditAllData", m_TempID))
            m_BranchBill = GetDsRowIndexValue(g_UseBranchManageDt, "FBillID", m_TempID.ToString, "FHRealValue")
            If m_BsTemplateDs Is Nothing Then
                m_BsTemplateDs = GetBsTemplate(m_TempID)
            End If
            If m_BsTransactionDs Is Nothing Then
                Ds = GetDataSet("select * from bstransaction where fid=" & m_TempID, "BT")
                m_BsTransactionDs = Ds
            Else
                Ds = m_BsTransactionDs
            End If

            ' Row 0 is required. When bstransaction has no row for m_TempID, this line throws and
            ' the catch ends run after showing the error.
            m_RootTreeText = Ds.Tables(0).Rows(0).Item("FTreeText")
            Me.m_TableName = Ds.Tables(0).Rows(0).Item("FHeadTable")
            If m_FGroupType = 0 Then
                m_FGroupType = Ds.Tables(0).Rows(0).Item("FGroupType")
            End If
            Dim T As DataTable


            ' A caller-supplied m_SQL is kept as it is. Otherwise the row-level filter from the
            ' user's rights, if it has any entries, is passed to GetSelectSQLByTemplateIDEx under
            ' "Filter".
            If m_SQL.Length = 0 Then
                TempParCol = New Collections.Hashtable
                TempParCol("BsTransactionDs") = m_BsTransactionDs
                TempParCol("BsTemplateDs") = m_BsTemplateDs
                m_RightDataRow = GetRightRowData(m_TempID, g_UserFID, g_JiaoSeID)
                FilterCol = CheckRightRowFilter(m_BsTemplateDs, m_RightDataRow)
                If FilterCol IsNot Nothing AndAlso FilterCol.Count > 0 Then
                    Dim TmpCol As New Collection
                    TmpCol.Add(FilterCol)
                    TempParCol("Filter") = FilterCol
                End If

                m_SQL = GetSelectSQLByTemplateIDEx(m_TempID, , TempParCol)
            End If

            Me.Text = Ds.Tables(0).Rows(0).Item("FFormName")


            ' m_BranchBill 2 never groups by branch, and 3 does so whenever the template has
            ' FHBranch_FHBranchID. Any other value groups by branch only when branch accounting is
            ' on and g_BranchID is nonzero.
            If m_BranchBill = 2 Then
            ElseIf m_BranchBill = 3 Then
                If GetCtlIndex(m_BsTemplateDs, "FHBranch_FHBranchID") <> -1 Then
                    TV.m_BranchGroup = True
                End If
            Else
                If g_BranchAccount = True And g_BranchID <> 0 Then
                    If GetCtlIndex(m_BsTemplateDs, "FHBranch_FHBranchID") <> -1 Then
                        TV.m_BranchGroup = True
                    End If
                End If
            End If
            ' TV receives the group type as its m_TempID, not this control's m_TempID, so it loads
            ' tgroup rows of that FType.
            TV.m_TempID = m_FGroupType
            TV.Run()
            DG.m_HeadCol = PackageHeadTextEx(m_BsTemplateDs)
            DG.m_ColorRow = 1
            DG.ReadOnly = True
            DG.MultiSelect = True
            DG.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            DG.InitRun()
            m_InitCtl = True
            DG.SetGDColIndex(Me.Name & m_TempID.ToString)
            DG.SetDGColVisible(Me.Name & m_TempID.ToString)
            Call DG.SetColWidth(Me.Name & m_TempID.ToString, "ColWidth")


            ' Buttons come from bsbutton rows for m_TempID, falling back to g_ButtonDs_110 when
            ' there are none. A caller-supplied but empty m_ButtonDs is treated like Nothing and
            ' queried again.
            If m_ButtonDs Is Nothing Then
                m_ButtonDs = GetDataSet("select * from bsbutton where fhtype=" & m_TempID & " order by fid")
                If m_ButtonDs.Tables(0).Rows.Count = 0 Then
                    AddButton(g_ButtonDs_110)
                Else
                    AddButton(m_ButtonDs)
                End If
            Else
                If m_ButtonDs.Tables(0).Rows.Count = 0 Then
                    m_ButtonDs = GetDataSet("select * from bsbutton where fhtype=" & m_TempID & " order by fid")
                    If m_ButtonDs.Tables(0).Rows.Count = 0 Then
                        AddButton(g_ButtonDs_110)
                    Else
                        AddButton(m_ButtonDs)
                    End If
                Else
                    AddButton(m_ButtonDs)
                End If
            End If
            ' The Use/UnUse pair is added to TreeViewTB only when the FHUse column, or failing
            ' that FHUse_FDeletedName, is visible. Use starts pressed, with FDeleted -150 or 0 as
            ' the filter.
            m_Deleted = GetCtlIndex(DG.m_HeadCol, "FHUse")
            If m_Deleted <> -1 Then
                If DG.m_HeadCol(m_Deleted)("Visible") = 1 Then
                    AddTreeTsButton("使用", "Use", PelbeNorStripButton.Button)
                    AddTreeTsButton("停用", "UnUse", PelbeNorStripButton.Button)
                    SetButtonVisible("Use", True)
                    SetButtonVisible("UnUse", True)
                    SetTreeTsButtonPushed("Use", True)
                    m_DeletedFilter = " and (a.FDeleted=-150 or  a.FDeleted=0)"
                Else
                    m_Deleted = GetCtlIndex(DG.m_HeadCol, "FHUse_FDeletedName")
                    If m_Deleted <> -1 Then
                        If DG.m_HeadCol(m_Deleted)("Visible") = 1 Then
                            AddTreeTsButton("使用", "Use", PelbeNorStripButton.Button)
                            AddTreeTsButton("停用", "UnUse", PelbeNorStripButton.Button)
                            SetButtonVisible("Use", True)
                            SetButtonVisible("UnUse", True)
                            SetTreeTsButtonPushed("Use", True)
                            m_DeletedFilter = " and (a.FDeleted=-150 or  a.FDeleted=0)"
                        End If
                    End If
                End If

            End If
            ' The label's text is set later by SetQuitFind from the ini file, and
            ' QuitFindItem_KeyDown reads it back as the search column's header text.
            Lb = New ToolStripLabel
            Lb.Name = "QuitFindText"
            Lb.Visible = True
            Lb.Enabled = False
            Lb.DisplayStyle = ToolStripItemDisplayStyle.Text
            Lb.Text = ""
            Call AddButton(Lb, "-1")
            Item = New ToolStripTextBox
            Item.Name = "QuitFindItem"
            Item.Visible = False
            Item.AutoSize = False
            Item.Width = 150
            AddHandler Item.KeyDown, AddressOf Me.QuitFindItem_KeyDown
            ' Under Mono the strip's layout (the box shown, or moved off the overflow) leaves the hosted
            ' TextBox 0-1 px wide, taking no click or typing: it gets the item's width after each.
            AddHandler TS.LayoutCompleted, Sub() Item.TextBox.Width = Item.Width
            Call AddButton(Item, "-1")
            Call SetQuitFind()
            Dim SQL As String
            ' The Create button is shown only when BsSelBills has a selected row with this
            ' template as its source type.
            SQL = "select * from BsSelBills where FHSourType=" & m_TempID & " and FHSelected=1"
            If ExecReturnRowCount(SQL) > 0 Then
                SetButtonVisible("Create", True)
            End If

            ' Queries that FindItem(1) saved for particular groups, keyed by node tag in
            ' FFieldName. FillData uses one of them in place of the default listing when the
            ' selected node's tag matches.
            SQL = "select * from bssql where FID=-105 AND FKey='" & m_TempID & "'"
            m_FilterDt = GetDataTable(SQL, "DefaultTable")

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' FType 0 opens an empty record and FType 1 opens the current row. A real group must be
    ''' selected because the group's tag and number become the record's parent. FHBillTypeID -140 or
    ''' 0 uses BaseDG, and any other value uses BaseTabToolStrip. DG is reloaded afterwards either
    ''' way.
    ''' </summary>
    Private Sub Edit(ByVal FType As Integer)
        Dim FID As Integer

        Try
            If TV.SelectedNode Is Nothing Then
                ShowMsgBox("请选中分组，如果还没有分组，请先建立分组")
                Exit Sub
            End If
            If TV.SelectedNode Is Nothing = False AndAlso Val(TV.SelectedNode.Tag) = 0 Then
                ShowMsgBox("请选中分组，如果还没有分组，请先建立分组")
                Exit Sub
            End If
            If m_BsTransactionDs.Tables(0).Rows(0).Item("FHBillTypeID") = -140 Or m_BsTransactionDs.Tables(0).Rows(0).Item("FHBillTypeID") = 0 Then
                If TV.SelectedNode Is Nothing Then Exit Sub
                If TV.SelectedNode Is Nothing = False Then
                    If Val(TV.SelectedNode.Tag) <> 0 Then
                        Dim BaseDG As New BaseDG
                        BaseDG.m_ParentID = Val(TV.SelectedNode.Tag)
                        BaseDG.m_TempID = m_TempID
                        BaseDG.m_BsTemplateDs = m_BsTemplateDs
                        BaseDG.m_BsTransactionDs = m_BsTransactionDs
                        BaseDG.m_ParentFNo = GetTextNo(TV.SelectedNode.Text)
                        BaseDG.Run()
                        ' In single-record mode, FID comes from the current row for FType 1, or
                        ' from row 0 otherwise. A record is loaded only when both FID and FType
                        ' are positive; otherwise the dialog opens without data.
                        If m_BaseEditEditAllData = 0 Then
                            If DG.CurrentCell Is Nothing = False And FType > 0 Then
                                FID = Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FID"))
                            Else
                                FID = Val(DG.GetGridCellValue(0, "FID"))
                            End If

                            If FID > 0 And FType > 0 Then
                                Dim Ds As DataSet
                                Ds = GetDataSet(m_SQL & " and a.fid=" & FID)
                                BaseDG.m_Ds = Ds
                                BaseDG.ShowDialog()
                            Else
                                BaseDG.ShowDialog()
                            End If
                        Else
                            If m_Ds IsNot Nothing Then
                                BaseDG.m_Ds = m_Ds
                            End If
                            BaseDG.ShowDialog()
                        End If
                    End If
                End If
            Else
                ' Only FType exactly 1 takes the current row's FID, so FType 0 passes FID 0 to
                ' BaseTabToolStrip.
                If DG.CurrentCell Is Nothing = False And FType = 1 Then
                    FID = Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FID"))
                End If
                Dim BaseTabToolStrip As New BaseTabToolStrip
                BaseTabToolStrip.m_TempID = m_TempID
                BaseTabToolStrip.m_BsTemplateDs = Me.m_BsTemplateDs
                BaseTabToolStrip.m_BsTransactionDs = Me.m_BsTransactionDs
                BaseTabToolStrip.m_FID = FID
                BaseTabToolStrip.m_ParentID = Val(Me.TV.SelectedNode.Tag)
                BaseTabToolStrip.m_ParentFNo = GetTextNo(TV.SelectedNode.Text)
                If DG.CurrentCell Is Nothing = False Then
                    BaseTabToolStrip.m_FNo = DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FNo")
                End If
                BaseTabToolStrip.Run()
                BaseTabToolStrip.ShowDialog()
            End If
            FillData()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' The Do loop always runs once, so Exit Do works as an early return that skips the dialog when
    ''' no node is selected. A node tagged 0 also gets no dialog. m_SQL is passed only for an
    ''' existing record, FID &gt; 0.
    ''' </summary>
    Private Sub EditText(ByVal FID As Integer)
        Do While True
            Try
                If TV.SelectedNode Is Nothing Then
                    Exit Do
                End If
                If TV.SelectedNode Is Nothing = False AndAlso TV.SelectedNode.Tag <> 0 Then
                    Dim BaseText As New BaseText
                    BaseText.m_TempID = m_TempID
                    BaseText.Name = "TextEdit" & m_TempID.ToString
                    BaseText.m_BsTransactionDs = m_BsTransactionDs

                    BaseText.m_BsTemplateDs = m_BsTemplateDs
                    BaseText.m_ParentID = Val(TV.SelectedNode.Tag)
                    BaseText.m_ParentFNo = GetTextNo(TV.SelectedNode.Text)
                    BaseText.m_FID = FID
                    If BaseText.m_FID > 0 Then
                        BaseText.m_SQL = m_SQL
                    End If
                    BaseText.Run()
                    BaseText.ShowDialog()
                    FillData()
                End If
            Catch ex As Exception
                ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Finally
            End Try
            Exit Do
        Loop

    End Sub
    ''' <summary>
    ''' Edits a group record through the group template TempID, with that template's own transaction
    ''' and template sets and this control's transaction set as the parent. A new group, FID 0,
    ''' hangs under the selected node; an edit treats the selected node as the group itself, so its
    ''' parent supplies the parent ID and number.
    ''' </summary>
    Private Sub EditTextGroup(ByVal FID As Integer, ByVal TempID As Integer)
        Do While True
            Try
                If TV.SelectedNode Is Nothing Then
                    Exit Do
                End If

                Dim BaseText As New BaseText
                BaseText.m_TempID = TempID
                BaseText.Name = "TextEdit" & TempID.ToString
                BaseText.m_ParentBsTransactionDs = m_BsTransactionDs
                BaseText.m_BsTransactionDs = GetBsTransaction(TempID)
                BaseText.m_BsTemplateDs = GetBsTemplate(TempID)

                If FID = 0 Then
                    BaseText.m_ParentID = Val(TV.SelectedNode.Tag)
                    BaseText.m_ParentFNo = GetTextNo(TV.SelectedNode.Text)
                Else
                    BaseText.m_ParentID = Val(TV.SelectedNode.Parent.Tag)
                    BaseText.m_ParentFNo = GetTextNo(TV.SelectedNode.Parent.Text)
                End If
                If FID = 0 Then
                    BaseText.m_FID = 0
                Else
                    BaseText.m_FID = FID
                End If
                BaseText.Run()
                BaseText.ShowDialog()
            Catch ex As Exception
                ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Finally
            End Try
            Exit Do
        Loop
    End Sub
    Private Sub Save()
        Try


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Shows a result set built elsewhere, such as a search, instead of the selected group's rows.
    ''' It puts the row count in the title and raises AEvChangTile so that a host can copy the new
    ''' title.
    ''' </summary>
    Public Sub FillData(ByVal Ds As DataSet)
        Try
            m_Ds = Ds
            If m_Ds Is Nothing Then
                Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName")
            Else
                Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName") & "  共查到" & m_Ds.Tables(0).Rows.Count & "条记录"
            End If
            If m_Ds Is Nothing Then
                DG.m_DataTable = Nothing
            Else
                DG.m_DataTable = m_Ds.Tables(0)
            End If


            RaiseEvent AEvChangTile()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' The m_Trans.FillData hook can cancel the reload. The root node, tag 0, lists nothing and
    ''' shows only the total row count of m_TableName under m_DeletedFilter. Any other group uses
    ''' its saved query from m_FilterDt when one exists, which replaces the whole select and ignores
    ''' m_DeletedFilter.
    ''' </summary>
    Private Sub FillData()
        Dim FiterSQL As String
        Dim I As Integer
        Dim TSQL As String
        Dim AppendParentID As Boolean
        Dim bCancel As Boolean
        Try

            Call m_Trans.FillData(bCancel)
            If bCancel = True Then Exit Sub
            Dim SQL As String = ""
            If CLng(TV.SelectedNode.Tag) = 0 Then
                Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName") & "  共查到" & ExecReturnName("select count(*) a from " & Me.m_TableName & " a where 1=1 " & m_DeletedFilter, "a") & "条记录"
                m_Ds = Nothing
                DG.m_DataTable = Nothing
                RaiseEvent AEvChangTile()
                Exit Sub
            Else
                For i = 0 To m_FilterDt.Rows.Count - 1
                    If m_FilterDt.Rows(i).Item("FFieldName") = TV.SelectedNode.Tag Then
                        SQL = m_FilterDt.Rows(i).Item("FSQL")
                        Exit For
                    End If
                Next
            End If
            ' Default listing. For example, with tag 12 and the Use filter, the query is m_SQL
            ' followed by " and a.fparentid=12 and (a.FDeleted=-150 or a.FDeleted=0) order by
            ' a.fno".
            If SQL = "" Then
                SQL = " and a.fparentid=" & CLng(TV.SelectedNode.Tag)
                m_Ds = GetDataSet(m_SQL & SQL & m_DeletedFilter & " order by a.fno")
            Else
                m_Ds = GetDataSet(SQL)
            End If

            ' An empty group keeps its new row, where Edit starts a record (009 drops the row of a
            ' read-only grid under Mono once records were shown).
            DG.AllowUserToAddRows = True
            If m_Ds Is Nothing Then
                Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName")
                DG.m_DataTable = Nothing
            Else
                Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName") & "  共查到" & m_Ds.Tables(0).Rows.Count & "条记录"
                DG.m_DataTable = m_Ds.Tables(0)
            End If

            RaiseEvent AEvChangTile()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the current row's record after confirmation and after CheckBeforeDelete, then
    ''' reloads. The batch is assembled as m_SaveSqlBefore, the bsbutton before-SQL, the delete, the
    ''' bsbutton after-SQL and m_SaveSqlAfter, with #FID# and #FPARENTID# filled in; the parent is 0
    ''' when no node is selected.
    ''' </summary>
    Private Sub delete()
        Dim Tmp As String
        Try

            If m_Ds Is Nothing Then Exit Sub
            If m_Ds.Tables(0).Rows.Count = 0 Then Exit Sub
            If Me.DG.CurrentCell Is Nothing = False Then
                If ShowDelMsg() = MsgBoxResult.No Then Exit Sub
                Dim FID As Integer
                FID = Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FID"))
                If CheckBeforeDelete(FID, m_TempID) = False Then
                    Exit Sub
                End If
                Tmp = "delete from " & Me.m_TableName & " where fid=" & FID
                If m_SaveSqlBefore1 <> "-1" Then
                    If m_SaveSqlBefore1 = "" Then
                        ' m_SaveSqlAfter1 goes into the call holding the column name FHAfterSql,
                        ' and the code afterwards treats what it holds as the after-SQL text.
                        m_SaveSqlAfter1 = "FHAfterSql"
                        m_SaveSqlBefore1 = ExecReturnNoName("select * from bsbutton where fhtype=" & m_TempID & " and FHKey='delete'", "FHBeforeSQL", m_SaveSqlAfter1)
                        If m_SaveSqlBefore1 = "" Then
                            m_SaveSqlBefore1 = "-1"
                        End If
                        If m_SaveSqlAfter1 = "" Then
                            m_SaveSqlAfter1 = "-1"
                        End If

                    End If
                End If
                Dim Tmp1 As String
                If m_SaveSqlBefore1 <> "-1" And m_SaveSqlBefore1 <> "" Then
                    Tmp1 = Replace(m_SaveSqlBefore1, "#FID#", Val(DG.GetGridCurrentRowCellValue("FID")))
                    If TV.SelectedNode IsNot Nothing Then
                        Tmp1 = Replace(Tmp1, "#FPARENTID#", Val(TV.SelectedNode.Tag))
                    Else
                        Tmp1 = Replace(Tmp1, "#FPARENTID#", "0")
                    End If
                    Tmp = Tmp1 & vbCrLf & Tmp
                End If
                If m_SaveSqlAfter1 <> "-1" And m_SaveSqlAfter1 <> "" Then
                    Tmp1 = Replace(m_SaveSqlAfter1, "#FID#", Val(DG.GetGridCurrentRowCellValue("FID")))
                    If TV.SelectedNode IsNot Nothing Then
                        Tmp1 = Replace(Tmp1, "#FPARENTID#", Val(TV.SelectedNode.Tag))
                    Else
                        Tmp1 = Replace(Tmp1, "#FPARENTID#", "0")
                    End If
                    Tmp = Tmp & vbCrLf & Tmp1
                End If

                If m_SaveSqlBefore <> "" Then
                    Tmp1 = Replace(m_SaveSqlBefore, "#FID#", Val(DG.GetGridCurrentRowCellValue("FID")))
                    If TV.SelectedNode IsNot Nothing Then
                        Tmp1 = Replace(Tmp1, "#FPARENTID#", Val(TV.SelectedNode.Tag))
                    Else
                        Tmp1 = Replace(Tmp1, "#FPARENTID#", "0")
                    End If
                    Tmp = Tmp1 & vbCrLf & Tmp
                End If
                If m_SaveSqlAfter <> "" Then
                    Tmp1 = Replace(m_SaveSqlAfter, "#FID#", Val(DG.GetGridCurrentRowCellValue("FID")))
                    If TV.SelectedNode IsNot Nothing Then
                        Tmp1 = Replace(Tmp1, "#FPARENTID#", Val(TV.SelectedNode.Tag))
                    Else
                        Tmp1 = Replace(Tmp1, "#FPARENTID#", "0")
                    End If
                    Tmp = Tmp & vbCrLf & Tmp1
                End If
                ExecNoReturn(Tmp)
                FillData()
            Else
                ShowMsgBox("请选中要删除的行")
                Exit Sub
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' A group can be removed only when it has no child nodes and the current listing in m_Ds has
    ''' no rows. The root, tag 0, is never deleted.
    ''' </summary>
    Private Sub DelGroup()
        Try
            If Me.TV.SelectedNode Is Nothing Then Exit Sub
            If Me.TV.SelectedNode.Nodes.Count > 0 Then
                ShowMsgBox("还有子组别，不能删除")
                Exit Sub
            End If
            If m_Ds IsNot Nothing Then
                If Me.m_Ds.Tables(0).Rows.Count > 0 Then
                    ShowMsgBox("该组别还有明细，不能删除")
                    Exit Sub
                End If
            End If

            Dim DialogResult As System.Windows.Forms.DialogResult = MessageBox.Show("你确认要删除此条记录吗？", "Confirm", MessageBoxButtons.YesNo)
            If DialogResult = Windows.Forms.DialogResult.No Then
                Exit Sub
            Else
                If CLng(TV.SelectedNode.Tag) > 0 Then
                    ' m_TempID 9 first checks every table that refers to this group through
                    ' FHBranchID. DeleteGroup returning -1 leaves the node in place, and m_TempID
                    ' 1007 also deletes the bsdept row.
                    If m_TempID = 9 Then
                        If CheckBeforeDeleteUserGroup(CLng(Me.TV.SelectedNode.Tag)) = False Then Exit Sub
                    End If
                    If DeleteGroup(CLng(TV.SelectedNode.Tag)) <> -1 Then
                        If m_TempID = 1007 Then
                            ExecNoReturn("delete from bsdept where fid=" & CLng(TV.SelectedNode.Tag))
                        End If
                        TV.SelectedNode.Remove()

                    End If

                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Loads the children of the selected node from tgroup, ordered by FNo, only when its Checked
    ''' flag is False. Checked marks the children as loaded, and callers set it after this call.
    ''' </summary>
    Private Sub FillTreeNodes(Optional ByVal ReFlash As Boolean = False)
        Dim ParentID As Integer
        Dim SQL As String
        Dim T As DataSet
        Try
            If TV.SelectedNode Is Nothing Then
                Exit Sub
            End If
            If TV.SelectedNode.Checked = False Then
                ParentID = CLng(TV.SelectedNode.Tag)
                If TV.m_BranchGroup = True Then
                    ' With branch grouping, a group is listed when it belongs to a branch under
                    ' g_BranchID or has FHBranchID 0.
                    SQL = "select * from tgroup where FType=" & m_FGroupType & " and fparentid=" & ParentID & " and (FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & ") or FHBranchID=0) Order by FNo"
                Else
                    SQL = "select * from tgroup where FType=" & m_FGroupType & " and fparentid=" & ParentID & " Order by FNo"
                End If
                T = GetDataSet(SQL)
                AddTreeNode(T.Tables(0), TV.SelectedNode)
                TV.SelectedNode.Expand()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Any group selection ends search mode and marks TV as the active control. The hook then runs,
    ''' and unless it cancels, DG is reloaded for the new group.
    ''' </summary>
    Private Sub TV_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean) Handles TV.AEvTreeViewAfterSelect
        m_QuitFindItemKeyDown = False
        Me.m_ActiveCtl = PelbeNorEnum.ActiveCtl.TreeView
        Call m_Trans.TreeViewAfterSelect(sender, e, bCancel)
        If bCancel = True Then
            Exit Sub
        End If
        FillData()
    End Sub

    ''' <summary>
    ''' With the root selected, after a confirmation, it exports every record of the template in
    ''' fparentid and fno order. Otherwise it exports the rows currently in m_Ds. The save key
    ''' matches the grid layout key.
    ''' </summary>
    Public Sub ExportDataToExcel()
        Try
            Dim Ep As SelvaBex.ExportToExcel
            If CLng(TV.SelectedNode.Tag) = 0 Then
                If ShowMsgBox("您确认需要将全部数据导出吗？如果数据量很大，导出将会非常慢！", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
                Ep = New SelvaBex.ExportToExcel
                Ep.m_FSaveKey = Me.Name & m_TempID
                Try
                    Ep.ExportToExcel(GetDataSet(m_SQL & " order by a.fparentid, a.fno"), DG.m_HeadCol, "", False)
                Finally
                    Ep.DisposeExcel()
                End Try
            Else
                Dim Ep1 As SelvaBex.ExportToExcel
                Ep1 = New SelvaBex.ExportToExcel
                Ep1.m_FSaveKey = Me.Name & m_TempID
                Try
                    Ep1.ExportToExcel(m_Ds, DG.m_HeadCol, "", False)
                Finally
                    Ep1.DisposeExcel()
                End Try
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Looks FNo up in m_TableName, limited to the same parent when FParentID is nonzero, with
    ''' single quotes doubled. When a row exists, it warns the user and clears the sender's
    ''' late-bound text property.
    ''' </summary>
    Private Sub CheckItemNumberused(ByVal FNo As String, ByRef sender As Object, Optional ByVal FParentID As Integer = 0)
        Dim SQL As String
        If FNo = "" Then Exit Sub
        SQL = "SELECT top 1 * FROM " & Me.m_TableName & " where fno='" & Replace(FNo, "'", "''") & "'"
        If FParentID <> 0 Then
            SQL = SQL & " and fparentid=" & FParentID
        End If
        FNo = ExecReturnName(SQL, "FNo")
        If FNo <> "" Then
            ShowMsgBox("此编号已在数据库存在，请重新编号")
            sender.text = ""
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Works like a radio group: the named button in TreeViewTB is checked and every other
    ''' ToolStripButton there is unchecked, whatever the Checked argument says.
    ''' </summary>
    Public Sub SetTreeTsButtonChecked(ByVal FName As String, ByVal Checked As Boolean)
        Dim I As Integer
        For I = 0 To Me.TreeViewTB.Items.Count - 1
            If Me.TreeViewTB.Items(I).GetType.ToString = "System.Windows.Forms.ToolStripButton" Then
                If Me.TreeViewTB.Items(I).Name = FName Then
                    CType(Me.TreeViewTB.Items(I), System.Windows.Forms.ToolStripButton).Checked = True
                Else
                    CType(Me.TreeViewTB.Items(I), System.Windows.Forms.ToolStripButton).Checked = False
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds a T-SQL batch that climbs tgroup from FID through fparentid. Level 0 is the group
    ''' itself and level n is its n-th ancestor, and the climb stops when a level finds no row. For
    ''' example, group 30 with parent 12, whose parent 0 is not in tgroup, returns 30 at level 0 and
    ''' 12 at level 1. It raises an error at 50 levels and returns Nothing when the call fails.
    ''' </summary>
    Public Function GetGroupPath(ByVal FID As Integer) As DataSet
        Dim SQL As String
        Try
            SQL = "create table #BomGroupRevByID" & vbCrLf
            SQL = SQL & "(" & vbCrLf
            SQL = SQL & "FInterID int," & vbCrLf
            SQL = SQL & "FParentID int," & vbCrLf
            SQL = SQL & "Levelcode Int " & vbCrLf
            SQL = SQL & ")  " & vbCrLf
            SQL = SQL & "declare @FInterID int" & vbCrLf
            SQL = SQL & "DECLARE @LevelCode      int             --组别层次代码  " & vbCrLf
            SQL = SQL & "set @FInterID=" & FID & vbCrLf
            SQL = SQL & "select @LevelCode=0  " & vbCrLf
            SQL = SQL & "insert  #BomGroupRevByID(FInterID,FParentID,Levelcode) select FID,FParentID,@LevelCode as Levelcode from tgroup where FID=@FInterID  " & vbCrLf
            SQL = SQL & "while (select Count(*) from #BomGroupRevByID where Levelcode=@Levelcode)=1  " & vbCrLf
            SQL = SQL & "begin" & vbCrLf
            SQL = SQL & "insert  #BomGroupRevByID(FInterID,FParentID,Levelcode)  " & vbCrLf
            SQL = SQL & "select a.FID,a.FParentID,@LevelCode+1 as Levelcode from tgroup a,#BomGroupRevByID b  " & vbCrLf
            SQL = SQL & "where a.FID=b.FParentID and Levelcode=@LevelCode  " & vbCrLf
            SQL = SQL & "select  @LevelCode=@LevelCode+1  " & vbCrLf
            SQL = SQL & "if @LevelCode =50 " & vbCrLf
            SQL = SQL & "RAISERROR ('层数过多，无法展开', 16, 1)" & vbCrLf
            SQL = SQL & "End" & vbCrLf
            SQL = SQL & "select a.*,b.* from #BomGroupRevByID a inner join tgroup b on a.finterid=b.fid order by levelcode " & vbCrLf
            SQL = SQL & "drop table #BomGroupRevByID"
            GetGroupPath = GetDataSet(SQL)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function
    Private Sub ExpandTreeNode(ByVal Ds As DataSet)
        Dim i As Integer
        Dim TmpFID As String
        Dim j As Integer
        Try
            If Ds Is Nothing Then Exit Sub
            If Ds.Tables(0).Rows.Count = 0 Then Exit Sub
            TmpFID = GetDsValue(Ds, i, "FID")

            For i = 0 To Ds.Tables(0).Rows.Count - 1
                If GetNetNode(TmpFID) Then

                    If i > 0 Then
                        For j = 1 To 0
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Function GetNetNode(ByVal FID As Integer) As Boolean
        Dim Nd As TreeNode
        For Each Nd In Me.TV.TV.Nodes
            If Val(Nd.Tag) = FID Then
                TV.SelectedNode = Nd
                Return True
            Else
                If Nd.Nodes.Count <> 0 Then
                    GetNetNode(FID)
                Else
                    Return False
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Shows the filter dialog, then lists its results across all groups and enters search mode.
    ''' Ftype 1 also stores the generated SQL in BsSQL for the selected node's tag, replacing any
    ''' earlier one, with single quotes doubled.
    ''' </summary>
    Private Sub FindItem(ByVal Ftype As Integer)
        Dim SQL As String
        Dim FitQuickSQL As String
        Dim TmpPar As Collections.Hashtable
        Try
            TmpPar = New Collections.Hashtable
            m_FindItem.ShowType = 0
            m_FindItem.Button3.Visible = False
            m_FindItem.Button4.Visible = False
            m_FindItem.m_TempID = m_TempID
            m_FindItem.m_BsTemplateDs = m_BsTemplateDs
            m_FindItem.m_BsTransactionDs = Me.m_BsTransactionDs
            m_FindItem.m_RightDataRow = Me.m_RightDataRow
            m_FindItem.Run()
            m_FindItem.ShowDialog()
            If m_FindItem.m_OK Then
                m_QuitFindItemKeyDown = True
                TmpPar("Filter") = m_FindItem.m_FilterCol
                TmpPar("Order") = m_FindItem.m_OrderCol
                TmpPar("BsTransactionDs") = m_BsTransactionDs
                TmpPar("BsTemplateDs") = m_BsTemplateDs
                SQL = GetSelectSQLByTemplateIDEx(m_TempID, 0, TmpPar)
                Call FillData(GetDataSet(SQL))
                If Ftype = 1 Then
                    If TV.SelectedNode Is Nothing = False Then
                        FitQuickSQL = "delete from BsSQL WHERE fid=-105 and FKey='" & m_TempID & "' and FFieldName='" & TV.SelectedNode.Tag & "'"
                        If SQL.Trim <> "" Then
                            FitQuickSQL = FitQuickSQL & vbCrLf & "insert into BsSQL(FID,FKey,FFieldName,FSQL) values(-105,'" & m_TempID & "','" & TV.SelectedNode.Tag & "','" & Replace(SQL.Trim, "'", "''") & "')"


                        End If
                        ExecNoReturn(FitQuickSQL)
                    End If
                End If


            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#Region "查找"
    ''' <summary>
    ''' Uses GetGroupPath rows from the last one, the top ancestor, down to the group itself. Each
    ''' is looked up among the children of the node found before it, starting at TV's first root
    ''' node, and its children are loaded when not yet loaded. For example, path 30→12 selects 12
    ''' under the root, then 30 under 12, then lists 30's rows and selects FNo.
    ''' </summary>
    Public Sub ExpandAndSelectTreeNode(ByVal FParentID As Integer, Optional ByVal FNo As String = "")
        ' Single-pass loop, so Exit Do ends the method when GetGroupPath returns Nothing.
        Do While True
            Try
                Dim Ds As DataSet = GetGroupPath(FParentID)
                Dim i As Integer
                Dim Nd As TreeNode
                Nd = TV.TV.Nodes(0)
                If Ds Is Nothing Then Exit Do
                For i = Ds.Tables(0).Rows.Count - 1 To 0 Step -1
                    If Nd IsNot Nothing Then
                        Nd = FindNode(Nd, Ds.Tables(0).Rows(i).Item("FID").ToString)
                        If Nd IsNot Nothing Then
                            TV.SelectedNode = Nd
                            If Nd.Checked = False Then
                                FillTreeNodes()
                            End If
                        End If
                    End If
                Next
                FillData()

                If FNo <> "" Then
                    DG.SetRowSelected("FNo", FNo)
                End If

            Catch ex As Exception
                ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Searches only the direct children of nd, not deeper levels, comparing each Tag with FKey. It
    ''' returns Nothing when there is no match or when the lookup throws.
    ''' </summary>
    Public Function FindNode(ByVal nd As TreeNode, ByVal FKey As String) As TreeNode
        Dim i As Integer
        Try
            If nd.Nodes.Count > 0 Then
                Dim Node As TreeNode
                For Each Node In nd.Nodes
                    If Node.Tag = FKey Then
                        Return Node
                    End If
                Next
            End If
            Return Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function
#End Region

    Private Sub DG_AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles DG.AEvCMenuItemClicked
        Call m_Trans.CMenuItemClicked(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' Makes the next Cut take the selected rows instead of the selected group.
    ''' </summary>
    Private Sub DG_AEvDGClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.Click
        m_ActiveCtl = PelbeNorEnum.ActiveCtl.DataGrid
    End Sub

    ''' <summary>
    ''' Column widths are saved on every change, under the same key that run and the Load handler
    ''' read them from.
    ''' </summary>
    Private Sub DG_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DG.ColumnWidthChanged
        Call Me.DG.SaveColWidth(Me.Name & m_TempID.ToString, m_Section)
    End Sub
    Private Sub DG_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.Disposed
    End Sub
    ''' <summary>
    ''' The hook can handle the double-click itself by setting bDone. Outside search mode it edits
    ''' the current row like the Edit button. In search mode it only moves TV to the row's group and
    ''' reselects the row, without opening an editor.
    ''' </summary>
    Private Sub DG_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.DoubleClick
        Dim bDone As Boolean
        Try

            m_ActiveCtl = PelbeNorEnum.ActiveCtl.DataGrid
            Call m_Trans.DGDoubleClick(sender, e, bDone)
            If bDone = True Then Exit Sub

            If m_QuitFindItemKeyDown = False Then
                If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                If Me.DG.CurrentCell Is Nothing Then
                    ShowMsgBox("请选中需要编辑的数据")
                    Exit Sub
                End If
                If m_BsTransactionDs.Tables(0).Rows(0).Item("FHBillTypeID") = -141 Then
                    EditText(Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FID")))
                Else
                    Call Edit(1)
                End If
            Else
                m_QuitFindItemKeyDown = False
                If DG.CurrentCell Is Nothing = False AndAlso Me.DG.m_DataTable.Rows.Count > DG.CurrentCell.RowIndex Then
                    Dim NoValue As String = Me.DG.m_DataTable.Rows(DG.CurrentCell.RowIndex)("FNo")
                    ExpandAndSelectTreeNode(Me.DG.m_DataTable.Rows(DG.CurrentCell.RowIndex)("FParentID"), Me.DG.m_DataTable.Rows(DG.CurrentCell.RowIndex)("FNo"))
                    DG.SetRowSelected("FNo", NoValue)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' The first eight bsbutton rows are treated as fixed. When there are at least eight, rows 0–3
    ''' are shown or hidden by FHInQuery, and every row from index 8 with FHInQuery 1 is added as a
    ''' new button.
    ''' </summary>
    Private Sub AddDataBaseButton()
        Dim Ds As DataSet
        Dim i As Integer
        Dim SQL As String
        Dim StaticCount As Integer
        Dim StaticNoDelStartIndex As Integer
        Try
            StaticCount = 8
            SQL = "select * from bsbutton where fhtype=" & m_TempID & " order by fid"
            Ds = GetDataSet(SQL)
            If Ds IsNot Nothing Then
                If Ds.Tables(0).Rows.Count > StaticCount - 1 Then
                    For i = 0 To 3
                        If GetDsValue(Ds, i, "FHInQuery") = 0 Then
                            SetButtonVisible(GetDsValue(Ds, i, "FHName"), False)
                        Else
                            SetButtonVisible(GetDsValue(Ds, i, "FHName"), True)
                        End If

                    Next
                End If

                If Ds.Tables(0).Rows.Count > StaticCount Then
                    For i = StaticCount To Ds.Tables(0).Rows.Count - 1
                        If GetDsValue(Ds, i, "FHInQuery") = 1 Then
                            AddButton(GetDsValue(Ds, i, "FHName"), GetDsValue(Ds, i, "FHKey"))
                        End If

                    Next
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Runs the FHBeforeSQL and FHAfterSql of the bsbutton row keyed FKey as one batch, replacing
    ''' the tokens #FID and #FPARENTID, which have no closing #. With FHFillData 1, the result
    ''' replaces DG's table directly and m_Ds is left unchanged; otherwise the SQL is only executed.
    ''' </summary>
    Private Sub ExecDataBaseSQL(ByVal FType As Integer, ByVal FKey As String)
        Dim SQL As String
        Dim SQLBefore As String
        Dim SQLAfter As String
        Dim Ds As DataSet
        Try

            SQL = ""
            Ds = GetDataSet("select * from bsbutton where fhtype=" & FType & " and FHKey='" & FKey & "'")
            If Ds.Tables(0).Rows.Count > 0 Then
                SQL = GetDsValue(Ds, 0, "FHBeforeSQL")
                SQLAfter = GetDsValue(Ds, 0, "FHAfterSql")
                SQL = SQL & vbCrLf & SQLAfter
            End If
            If SQL <> "" Then
                SQL = Replace(SQL, "#FID", Val(DG.GetGridCurrentRowCellValue("FID")))
                If TV.SelectedNode IsNot Nothing Then
                    SQL = Replace(SQL, "#FPARENTID", Val(TV.SelectedNode.Tag))
                Else
                    SQL = Replace(SQL, "#FPARENTID", "0")
                End If
                If Ds.Tables(0).Rows(0).Item("FHFillData") = 1 Then
                    DG.m_DataTable = GetDataSet(SQL).Tables(0)
                Else
                    ExecNoReturn(SQL)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Updates FDeleted in the database and patches the visible cells without reloading. The row
    ''' therefore stays listed until the next FillData, even if it no longer matches
    ''' m_DeletedFilter.
    ''' </summary>
    Private Sub DeletedItem(ByVal FType As Integer)
        Dim SQL As String
        Try
            If Me.DG.CurrentCell Is Nothing Then Exit Sub
            SQL = "update " & m_TableName & " set FDeleted= " & FType & " where fid=" & DG.GetGridCurrentRowCellValue("FID")
            ExecNoReturn(SQL)
            If FType = -150 Then
                DG.SetGridCurrentRowCellText("FHUse", "使用")
                DG.SetGridCurrentRowCellText("FHUse_FDeleted", "-150")
            Else
                DG.SetGridCurrentRowCellText("FHUse", "停用")
                DG.SetGridCurrentRowCellText("FHUse_FDeleted", "-151")
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' TV takes the panel's full height, minus TreeViewTB's height when that strip is shown.
    ''' </summary>
    Private Sub frmBaseManage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        If Me.TreeViewTB.Visible = True Then
            Me.TV.Height = Me.SplitContainer1.Panel1.Height - Me.TreeViewTB.Height
        Else
            Me.TV.Height = Me.SplitContainer1.Panel1.Height
        End If
    End Sub

    ''' <summary>
    ''' Use lists FDeleted -150 or 0, UnUse lists only -151, and the two buttons are kept in
    ''' opposite pressed states before the reload.
    ''' </summary>
    Private Sub ShowDeletedItem(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        Try
            If e.ClickedItem.Name = "Use" Then
                SetTreeTsButtonPushed("Use", True)
                SetTreeTsButtonPushed("UnUse", False)
                m_DeletedFilter = " and (a.FDeleted=-150 or a.FDeleted=0)"
                FillData()
            ElseIf e.ClickedItem.Name = "UnUse" Then
                m_DeletedFilter = " and a.FDeleted=-151 "
                SetTreeTsButtonPushed("Use", False)
                SetTreeTsButtonPushed("UnUse", True)
                FillData()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#Region "TreeView操作"
    ''' <summary>
    ''' Here the public event runs before the m_Trans hook, the reverse of TsItemClicked, and either
    ''' one can cancel the filter switch.
    ''' </summary>
    Private Sub TreeViewTB_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TreeViewTB.ItemClicked
        Dim bCancel As Boolean
        RaiseEvent AEvTreeViewTBClick(sender, e, bCancel)
        If bCancel = True Then Exit Sub
        Call m_Trans.TreeViewTBClick(sender, e, bCancel)
        If bCancel = True Then Exit Sub
        ShowDeletedItem(sender, e)
    End Sub
#End Region


    Private Sub m_FindItem_AEvFindItem(ByVal FParentID As Integer, ByVal FNo As String) Handles m_FindItem.AEvFindItem
        Try
            ExpandAndSelectTreeNode(FParentID, FNo)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Adds to TreeViewTB, not TS. It supports a label type and does not place items before an
    ''' Exits item.
    ''' </summary>
    Public Sub AddTreeTsButton(ByVal FText As String, ByVal FName As String, ByVal FButtonType As pelbenorstripbutton, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Dim Tb As ToolStripItem
        Try
            If FButtonType = PelbeNorEnum.PelbeNorStripButton.Button Then
                Tb = New ToolStripButton
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.ComboBox Then
                Tb = New ToolStripComboBox
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.Separator Then
                Tb = New ToolStripSeparator
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.TextBox Then
                Tb = New ToolStripTextBox
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.Label Then
                Tb = New ToolStripLabel
            End If
            Tb.Name = FName
            Tb.Text = FText
            Tb.Visible = FVisible
            If ImageKey <> "" Then
                Tb.ImageKey = ImageKey
            Else
                Tb.ImageKey = "Default"
            End If
            Tb.TextImageRelation = TextImageRelation.ImageAboveText
            If InsertBefore = "" Then
                Me.TreeViewTB.Items.Add(Tb)

            Else
                Me.TreeViewTB.Items.Insert(TreeViewTB.Items.IndexOfKey(InsertBefore), Tb)

            End If

            TreeViewTB.ResumeLayout(False)
            TreeViewTB.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Same matching as SetButtonPushed, applied to TreeViewTB: exact, case-sensitive name and
    ''' exact ToolStripButton type, first match only.
    ''' </summary>
    Public Sub SetTreeTsButtonPushed(ByVal FName As String, ByVal Pushed As Boolean)
        Dim tp As ToolStripItem
        For Each tp In TreeViewTB.Items
            If tp.Name = Trim(FName) AndAlso tp.GetType.ToString = "System.Windows.Forms.ToolStripButton" Then
                CType(tp, ToolStripButton).Checked = Pushed
                TreeViewTB.ResumeLayout(False)
                TreeViewTB.PerformLayout()
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Case-sensitive name match on TreeViewTB, first match only.
    ''' </summary>
    Public Sub SetTreeTsButtonVisible(ByVal FName As String, ByVal FVisible As Boolean)
        Dim tp As ToolStripItem
        For Each tp In TreeViewTB.Items
            If tp.Name = Trim(FName) Then
                tp.Visible = FVisible
                TreeViewTB.ResumeLayout(False)
                TreeViewTB.PerformLayout()
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Case-sensitive name match on TreeViewTB, first match only.
    ''' </summary>
    Public Sub ReNameTreeTsButton(ByVal FName As String, ByVal FText As String)
        Dim tp As ToolStripItem
        For Each tp In TreeViewTB.Items
            If tp.Name = Trim(FName) Then
                tp.Text = FText
                TreeViewTB.ResumeLayout(False)
                TreeViewTB.PerformLayout()
                Exit Sub
            End If
        Next
    End Sub
    Private m_FilterDt As DataTable
    ''' <summary>
    ''' Reads section Me.Name plus m_TempID from ColVisibleSetting.ini. FullTextSearch True searches
    ''' every text-like column with "in". Otherwise ShowQuitFind True takes the column whose
    ''' template HeadText equals ShowQuitFindItem. Both items are hidden first, so with neither
    ''' setting the box stays hidden and m_QuitFindMapName stays empty.
    ''' </summary>
    Private Sub SetQuitFind()
        Dim iniFilePath As String
        Dim i As Integer
        Dim SQL As String
        Dim TmpStr As String
        Try


            iniFilePath = GetAppPath + "\ColVisibleSetting.ini"
            m_QuitFindMapName = ""
            m_QuitFindSelFieldName = ""
            SetButtonVisible("QuitFindItem", False)
            SetButtonVisible("QuitFindText", False)
            If GetIniFileInfo(iniFilePath, Me.Name & m_TempID, "FullTextSearch") = "True" Then
                m_QuitFindLuoJi = "in"
                m_QuitFindMapName = "#FullTextSearch"
                SetButtonVisible("QuitFindItem", True)
                SetButtonVisible("QuitFindText", True)
                ReNameButton("QuitFindText", "全文检索")
            ElseIf GetIniFileInfo(iniFilePath, Me.Name & m_TempID, "ShowQuitFind") = "True" Then
                m_QuitFindLuoJi = GetIniFileInfo(iniFilePath, Me.Name & m_TempID, "ShowQuitFindLuoJi").Trim
                ' The operator name from the ini is looked up in table "-1000105" of
                ' g_FilterDS_LuoJi. FID -312 maps to "in", and every other value, an unknown name
                ' included, maps to "=".
                If GetDsRowIndexValue(g_FilterDS_LuoJi.Tables("-1000105"), "FName", m_QuitFindLuoJi, "FID").ToString = "-312" Then
                    m_QuitFindLuoJi = "in"
                Else
                    m_QuitFindLuoJi = "="
                End If

                TmpStr = GetIniFileInfo(iniFilePath, Me.Name & m_TempID, "ShowQuitFindItem").Trim
                If TmpStr <> "" Then
                    SetButtonVisible("QuitFindItem", True)
                    SetButtonVisible("QuitFindText", True)
                    ReNameButton("QuitFindText", TmpStr)
                    For i = 0 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                        If GetDsValue(m_BsTemplateDs, i, "HeadText") = TmpStr Then
                            m_QuitFindMapName = GetDsValue(m_BsTemplateDs, i, "MapName")
                            m_QuitFindColType = GetDsValue(m_BsTemplateDs, i, "ColType")
                            m_QuitFindSelFieldName = GetDsValue(m_BsTemplateDs, i, "SelFieldName")
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Every key press goes first to the hook and then to the event, and only Enter starts a
    ''' search. The typed text is matched against the configured column, or in full-text mode
    ''' against every column of type text box, reference or OWN.
    ''' </summary>
    Private Sub QuitFindItem_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim QuitFindParentCol As Collections.Hashtable
        Dim bCancel As Boolean
        Dim SQL As String
        Dim QuitFindFilter As String
        Dim bInFindParam As Boolean
        Dim Col As Collection
        Dim i As Integer
        Dim Dt As DataTable
        Dim TmpPar As Collections.Hashtable
        Dim QuitFindParam As QuitFindKeyEventArgs
        Try
            SQL = GetButtonText("QuitFindText").Trim

            QuitFindParam.HeadText = SQL
            QuitFindParam.QuitFindColType = m_QuitFindColType
            QuitFindParam.QuitFindLuoJi = m_QuitFindLuoJi
            QuitFindParam.QuitFindMapName = m_QuitFindMapName
            QuitFindParam.QuitFindSelFieldName = m_QuitFindSelFieldName
            Call m_Trans.QuickFindTextBoxKeyDown(sender, QuitFindParam, bCancel)
            If bCancel = True Then Exit Sub
            RaiseEvent AEVQuickFindTextBoxKeyDown(sender, e, bCancel)
            If bCancel = True Then Exit Sub
            If e.KeyCode = Keys.Enter Then
                If sender.Text.Trim = "" Then
                    ShowMsgBox("必须录入过虑条件")
                    Exit Sub
                End If
                If m_QuitFindMapName = "" Then
                    ShowMsgBox("过虑条件设置有误")
                    Exit Sub
                End If
                QuitFindParentCol = New Collections.Hashtable
                Col = New Collection
                Dim bFirst As Boolean
                If m_QuitFindMapName = "#FullTextSearch" Then
                    Dim q As Data.DataTable

                    For i = 0 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                        q = m_BsTemplateDs.Tables(0)
                        If q.Rows(i).Item("ColType") = ColumnType.TextBoxType Or q.Rows(i).Item("ColType") = ColumnType.Reference Or q.Rows(i).Item("ColType") = ColumnType.OWN Then
                            ' In full-text mode the first column's filter is joined with " And "
                            ' and each later one with " Or ", so the matches for one value are
                            ' combined across columns.
                            If bFirst = True Then
                                TmpPar = PackageFilter(q.Rows(i).Item("HeadText"), m_QuitFindLuoJi, sender.text.trim, _
                                                     q.Rows(i).Item("MapName"), _
                                                     q.Rows(i).Item("ColType"), "", q.Rows(i).Item("SelParentID"), q.Rows(i).Item("SelFieldName"), " Or ")
                                Col.Add(TmpPar)
                            Else
                                bFirst = True
                                TmpPar = PackageFilter(q.Rows(i).Item("HeadText"), m_QuitFindLuoJi, sender.text.trim,
                                                     q.Rows(i).Item("MapName"),
                                                     q.Rows(i).Item("ColType"), "", q.Rows(i).Item("SelParentID"), q.Rows(i).Item("SelFieldName"), " And ")
                                Col.Add(TmpPar)
                            End If
                        End If

                        q = Nothing
                    Next
                Else
                    TmpPar = PackageFilter(SQL, m_QuitFindLuoJi, sender.text.trim, m_QuitFindMapName, m_QuitFindColType, "", 0, m_QuitFindSelFieldName, " And ")
                    Col.Add(TmpPar)
                End If

                QuitFindParentCol("Filter") = Col
                If m_BranchBill = 2 Then
                ElseIf m_BranchBill = 3 Then
                    If GetCtlIndex(m_BsTemplateDs, "FHBranch_FHBranchID") <> -1 Then
                        QuitFindParentCol("FilterSQL") = " and a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & " )"


                    End If
                Else
                    If g_BranchAccount = True And g_BranchID <> 0 Then
                        If GetCtlIndex(m_BsTemplateDs, "FHBranch_FHBranchID") <> -1 Then
                            QuitFindParentCol("FilterSQL") = " and a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & " )"
                        End If


                    End If
                End If
                QuitFindParentCol("BsTransactionDs") = m_BsTransactionDs
                QuitFindParentCol("BsTemplateDs") = m_BsTemplateDs
                ' TV_AfterSelect clears m_QuitFindItemKeyDown, so the root is selected first and
                ' the flag is set afterwards, before the search results replace the listing.
                TV.SelectedNode = TV.TV.Nodes(0)
                m_QuitFindItemKeyDown = True
                FillData(GetDataSet(GetSelectSQLByTemplateIDEx(m_TempID, , QuitFindParentCol)))
                RaiseEvent AEvQuickFindAfter(sender, e, bCancel)
                Call m_Trans.QuickFindAfter(sender, e, bCancel)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub TV_AEVTVClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles TV.AEVTVClick
        m_ActiveCtl = PelbeNorEnum.ActiveCtl.TreeView
        Call m_Trans.TreeViewClick(sender, e, bCancel)
    End Sub

    Private Sub TV_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TV.Click
        m_ActiveCtl = PelbeNorEnum.ActiveCtl.TreeView
        Dim bCancel As Boolean
        Call m_Trans.TreeViewClick(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' Ctrl+S, D, A, E and Q act only when an item named save, delete, add, edit or exits, compared
    ''' without case, is visible and enabled. They run through TsItemClicked, so rights and hooks
    ''' apply as for a click. Errors here are swallowed.
    ''' </summary>
    Public Sub FormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.Control = True And e.KeyCode = Keys.S Then
                Dim tp As ToolStripItem
                For Each tp In TS.Items
                    If tp.Name.ToLower = "save" And tp.Visible = True And tp.Enabled = True Then
                        Dim ClickArgs As New ToolStripItemClickedEventArgs(tp)
                        Call TsItemClicked(Me.TS, ClickArgs)
                        Exit Sub
                    End If
                Next
            End If
            If e.Control = True And e.KeyCode = Keys.D Then
                Dim tp As ToolStripItem
                For Each tp In TS.Items
                    If tp.Name.ToLower = "delete" And tp.Visible = True And tp.Enabled = True Then
                        Dim ClickArgs As New ToolStripItemClickedEventArgs(tp)
                        Call TsItemClicked(Me.TS, ClickArgs)
                        Exit Sub
                    End If
                Next
            End If
            If e.Control = True And e.KeyCode = Keys.A Then
                Dim tp As ToolStripItem
                For Each tp In TS.Items
                    If tp.Name.ToLower = "add" And tp.Visible = True And tp.Enabled = True Then
                        Dim ClickArgs As New ToolStripItemClickedEventArgs(tp)
                        Call TsItemClicked(Me.TS, ClickArgs)
                        Exit Sub
                    End If
                Next
            End If
            If e.Control = True And e.KeyCode = Keys.E Then
                Dim tp As ToolStripItem
                For Each tp In TS.Items
                    If tp.Name.ToLower = "edit" And tp.Visible = True And tp.Enabled = True Then
                        Dim ClickArgs As New ToolStripItemClickedEventArgs(tp)
                        Call TsItemClicked(Me.TS, ClickArgs)
                        Exit Sub
                    End If
                Next
            End If
            If e.Control = True And e.KeyCode = Keys.Q Then
                Dim tp As ToolStripItem
                For Each tp In TS.Items
                    If tp.Name.ToLower = "exits" And tp.Visible = True And tp.Enabled = True Then
                        Dim ClickArgs As New ToolStripItemClickedEventArgs(tp)
                        Call TsItemClicked(Me.TS, ClickArgs)
                        Exit Sub
                    End If
                Next
            End If
            If e.KeyCode = Keys.F1 Then
                ShowSystemHelp(Me.m_TempID, 0, "0", Nothing)
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Lets a host or hook change the title and notifies listeners through AEvChangTile, as
    ''' FillData does.
    ''' </summary>
    Public Sub SetFormHeadText(ByVal FText As String)
        Me.Text = FText
        RaiseEvent AEvChangTile()
    End Sub

    ''' <summary>
    ''' Only the orientation changes here. TreeDgCtl_Disposed writes it to the ini file later.
    ''' </summary>
    Private Sub SplitMenu_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles SplitMenu.ItemClicked
        If e.ClickedItem.Name = "ToolStripMenuItem1" Then
            SplitContainer1.Orientation = Windows.Forms.Orientation.Vertical

        ElseIf e.ClickedItem.Name = "ToolStripMenuItem2" Then
            SplitContainer1.Orientation = Windows.Forms.Orientation.Horizontal

        End If
    End Sub

#Region "生成单据需要"
    ''' <summary>
    ''' Generates a bill from the current row only, and needs m_Ds with at least one row. The
    ''' BsSelBills link rows for this source template are queried once and cached in m_BsSelBillsDs.
    ''' </summary>
    Private Sub CreateBill()
        Dim ParCol As Collections.Hashtable
        Dim FID As Integer
        Try
            ParCol = New Collections.Hashtable
            FID = 0
            Dim Col As Collection
            Col = New Collection()
            If Me.DG.SelectedRows Is Nothing Then Exit Sub
            If m_Ds Is Nothing Then
                ShowMsgBox("没有需要生成的单据")
                Exit Sub
            End If
            If m_Ds.Tables(0).Rows.Count = 0 Then
                ShowMsgBox("没有需要生成的单据")
                Exit Sub
            End If
            If m_BsSelBillsDs Is Nothing Then
                Dim SQL As String
                SQL = "select a.*,b.FType FDestBillType,b.FDescription,c.FType FSourBillType from BsSelBills a,bstransaction b,bstransaction c where a.FHDestType=b.fid  and a.FHSourType=c.fid and a.FHSourType=" & m_TempID & " and a.FHSelected=1"
                m_BsSelBillsDs = GetDataSet(SQL)

            End If
            CreateBillByOneRow(Val(Me.DG.GetGridCurrentRowCellValue("FID")), 0, m_TempID, m_BsSelBillsDs, ParCol)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Finds other templates whose FHBranch field selects from template 9 with SelItemCls -115.
    ''' Deletion is refused when any of their head tables has a row with FHBranchID equal to FID. A
    ''' failed check also refuses, and no such tables allows it.
    ''' </summary>
    Private Function CheckBeforeDeleteUserGroup(ByVal FID As Integer) As Boolean
        Try
            Dim ds As DataSet
            Dim SQL As String
            Dim j As Integer
            SQL = "select distinct fid,fheadtable from (" & vbCrLf
            SQL = SQL & "select a.fid,fheadtable  from bstransaction a,bstemplate b where a.fid=b.ftype and b.mapname='FHBranch' and SelItemCls=-115 and SelParentID=9) a" & vbCrLf
            SQL = SQL & "where fheadtable<>'' and fid<>9" & vbCrLf
            ds = GetDataSet(SQL)
            If ds Is Nothing Then
                Return True
            End If
            If ds.Tables(0).Rows.Count = 0 Then
                Return True
            End If
            SQL = ""
            For j = 0 To ds.Tables(0).Rows.Count - 1

                SQL = "select * from " & ds.Tables(0).Rows(j).Item("fheadtable") & " where FHBranchID=" & FID
                If ExecReturnRowCount(SQL) > 0 Then
                    ShowMsgBox("已有数据关联，不能删除")
                    Return False
                End If
            Next
            Return True
        Catch ex As Exception
            ShowMsgBox("检查是否删除发生错误" & ex.ToString, MsgBoxStyle.OkOnly)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Find that also saves the resulting query for the selected group, so FillData uses it for
    ''' that group.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        Try

            FindItem(1)

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the saved query for the selected group and reloads m_FilterDt, so FillData goes back
    ''' to the default listing for that group.
    ''' </summary>
    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        Try
            If TV.SelectedNode Is Nothing Then
                Exit Sub
            End If

            Dim SQL As String = "delete from BsSQL WHERE fid=-105 and FKey='" & m_TempID & "' and FFieldName='" & TV.SelectedNode.Tag & "'"

            ExecNoReturn(SQL)
            ShowMsgBox("删除成功")
            SQL = "select * from bssql where FID=-105 AND FKey='" & m_TempID & "'"

            m_FilterDt = GetDataTable(SQL, "DefaultTable")
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Batch changes need a real group, because its tag, number and text are given to
    ''' PiLiangXiuGai. DG is reloaded after the dialog closes.
    ''' </summary>
    Private Sub BatchEdit()
        Try
            If TV.SelectedNode Is Nothing Then Exit Sub
            If Val(TV.SelectedNode.Tag) = 0 Then
                ShowMsgBox("必须选中分类才能执行批改")
                Exit Sub
            End If
            Dim PLXG As New CalsaVan.PingTai.SoftTools.PiLiangXiuGai
            PLXG.m_Bstemplate = m_BsTemplateDs
            PLXG.m_Bstransaction = m_BsTransactionDs
            PLXG.m_TempID = m_TempID
            PLXG.m_GroupID = Val(TV.SelectedNode.Tag)
            PLXG.m_GroupNo = GetTextNo(TV.SelectedNode.Text)
            PLXG.m_GroupName = TV.SelectedNode.Text
            PLXG.ShowDialog()
            FillData()
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub
End Class
