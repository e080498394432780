' Routes events from GB to m_Trans, updates the form caption with input hints, and runs the
' toolbar command pipeline for the form. Each GB handler passes its arguments to m_Trans first,
' and m_Trans can set bCancel by reference to stop the handler's own follow-up work. TsItemClicked
' runs in a fixed order: it commits pending edits, lets m_Trans veto the click, checks the login
' timeout, prepares the before and after SQL, dispatches on the item name, and may refill the
' data. Load can attach an extension assembly named in the transaction record to m_Trans. Closing
' saves the splitter position and column widths under keys built from Me.Name and m_TempID.
Imports System.Security.Cryptography
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.ListGrid
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports System.Runtime.Remoting
Imports Pelbenor.PingTai.DataViewFullScreen

Partial Public Class BaseTextDG
    Inherits BaseForm
    ''' <summary>
    ''' Forwards to m_Trans; bCancel is passed by reference so m_Trans can signal cancellation, but
    ''' this handler has no later step for it to stop.
    ''' </summary>
    Private Sub GB_AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles GB.AEvCMenuItemClicked
        m_Trans.HeadCMenuItemClicked(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadButtonClick
        m_Trans.HeadButtonClick(sender, e, bCancel)
    End Sub
    Private Sub GB_AEvHeadCheckBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadCheckBoxClick
        m_Trans.HeadCheckBoxClick(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadCheckedChange(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadCheckedChange
        m_Trans.CheckedChange(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadComboboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadComboboxClick
        m_Trans.HeadComboboxClick(sender, e, bCancel)

    End Sub

    Private Sub GB_AEvHeadComboboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadComboboxLeave
        m_Trans.HeadComboboxLeave(sender, e, bCancel)
    End Sub


    Private Sub GB_AEvHeadComboboxSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadComboboxSelectedIndexChanged
        m_Trans.SelectedIndexChanged(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadDateTimePickGotFocus(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadDateTimePickGotFocus
        m_Trans.HeadDateTimePickGotFocus(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadDateTimePickLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadDateTimePickLeave
        m_Trans.HeadDateTimePickLeave(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadDateTimePickValueChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadDateTimePickValueChanged
        m_Trans.HeadDateTimePickValueChanged(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadLabelClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadLabelClick
        m_Trans.HeadLabelClick(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadPictureBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadPictureBoxClick
        m_Trans.HeadPictureBoxClick(sender, e, bCancel)
        ' The caption hint is written only when m_Trans did not cancel the click.
        If bCancel Then
            Exit Sub
        End If
        ' The caption is rebuilt from m_FDescription each time, so repeated clicks do not pile up
        ' hints.
        Me.Text = m_FDescription & "  鼠标右键添加图片，双击放大图片"
    End Sub
    Private Sub GB_AEvHeadPictureBoxDbClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadPictureBoxDbClick
        m_Trans.HeadPictureBoxdbClick(sender, e, bCancel)

    End Sub
    Private Sub GB_AEvHeadTeaxtboxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTeaxtboxkeypress
        m_Trans.HeadTextboxkeypress(sender, e, bCancel)

    End Sub
    Private Sub GB_AEvheadTextboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvheadTextboxClick
        ' m_Trans runs first, but its bCancel result is not checked here, so the caption update
        ' below always follows.
        m_Trans.headTextboxClick(sender, e, bCancel)
        Try
            Dim idx As Integer = 0

            ' The sender's Name is read late-bound and matched against GB.m_Headcol; -1 means no
            ' matching entry, and then the caption is left unchanged.
            idx = GetCtlIndex(GB.m_Headcol, sender.name)
            If idx <> -1 Then
                ' A non-empty SelItemCls marks a field filled from base data, so the caption shows
                ' the double-click or F7 hint; FUsedPinYin = 1 adds the pinyin-initials option.
                If GB.m_Headcol(idx)("SelItemCls") <> "" Then
                    If GB.m_Headcol(idx)("FUsedPinYin") = 1 Then
                        Me.Text = m_FDescription & "   双击 或 F7 或 输入名称拼音首字母选择基础资料"
                    Else
                        Me.Text = m_FDescription & "   双击 或 F7 选择基础资料"
                    End If
                Else
                    ' For ordinary fields the caption goes back to the plain m_FDescription, and
                    ' it is only assigned when it differs.
                    If Me.Text <> m_FDescription Then
                        Me.Text = m_FDescription
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub GB_AEvheadTextboxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvheadTextboxDoubleClick
        m_Trans.headTextboxDoubleClick(sender, e, bCancel)
        If bCancel Then
            Exit Sub
        End If

    End Sub
    Private Sub GB_AEvHeadTextboxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxKeyDown
        m_Trans.HeadTextboxKeyDown(sender, e, bCancel)
    End Sub

    Private Sub txtHead_Leave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxLeave
        m_Trans.HeadTextboxLeave(sender, e, bCancel)

    End Sub
    ''' <summary>
    ''' Each time the form is activated, m_bEnter and m_ActiveCtl go back to the same start values
    ''' that Load sets.
    ''' </summary>
    Private Sub frmBaseBill_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            m_bEnter = False
            m_ActiveCtl = 0
        Catch ex As Exception
        End Try
    End Sub
    Private Sub BaseTextDG_AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles Me.AEVTsItemClicked
        Call TsItemClicked(sender, e, bCancel)
    End Sub
    ''' <summary>
    ''' SetTextControlLeave and DG.EndDGEdit run before m_Trans.ButtonClick so that unfinished text
    ''' and grid edits are committed before any command sees the data. The outer Finally makes
    ''' m_Trans.ButtonClickEnd run on every path, including each Exit Sub and any caught exception.
    ''' </summary>
    Public Sub TsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        Try
            Try
                SetTextControlLeave()
                DG.EndDGEdit()
                m_Trans.ButtonClick(sender, e, bCancel)

                If bCancel Then
                    Exit Sub
                End If
                ' "Exits" closes the form before the timeout check; the "Exit" case further down
                ' closes it only after the check passes.
                If e.ClickedItem.Name = "Exits" Then
                    Me.Close()
                    Exit Sub
                ElseIf (PelbeNorEnum.g_LeaveTime > 0) Then
                    If PelbeNorEnum.g_DengLuUpdateTime.AddMinutes(PelbeNorEnum.g_LeaveTime) < PelbeNorEnum.g_SystemTime Then
                        BaseFunction.ExecNoReturn(" delete from bsdenglu where fid=" & PelbeNorEnum.g_ZhanDianID)
                        BaseFunction.ShowMsgBox("您当前不在线，不能进行操作" & "时间" & PelbeNorEnum.g_DengLuUpdateTime.ToString & "时长" & PelbeNorEnum.g_LeaveTime.ToString, MsgBoxStyle.OkOnly)
                        Exit Sub
                    Else
                        PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
                    End If
                End If
                ' Both SQL fields are cleared so that no text from an earlier click is left over.
                ' The before SQL is the return value, and m_SaveSqlAfter1 is passed in as the last
                ' argument.
                m_SaveSqlAfter1 = ""
                m_SaveSqlBefore1 = ""
                m_SaveSqlBefore1 = GetBeforeAfterSQL(m_BsButtonDs.Tables(0), m_TempID, e.ClickedItem.Name, m_SaveSqlAfter1)
                Select Case e.ClickedItem.Name
                    Case "Exit"
                        Me.Close()
                    ' Save refuses locked bills and fills default values in GB and DG before
                    ' SetFNo, so the rights message and the log text can quote GB.m_FNo. New
                    ' records need the add right; existing records go ahead only if WriteLog
                    ' succeeds.
                    Case "Save"
                        If m_LockBill Then
                            ShowMsgBox("不能进行操作", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        GB.SetDefaultValueForUpdate()
                        DG.SetDefaultValueForUpdate()
                        SetFNo()
                        If m_IsNewRecord = True Then
                            If Not CheckRightEx(m_AddNewRightNo, m_RightListDs, m_RightGrandDs, False, "单号:" & GB.m_FNo) Then
                                ShowMsgBox("没有新增权限", MsgBoxStyle.OkOnly)
                                Exit Sub
                            End If
                        Else
                            If Not WriteLog("保存单据" & m_Trans.m_Bill.m_BsTransactionDs.Tables(0).Rows(0)("FDescription") & "单号:" & GB.m_FNo) Then
                                Exit Sub
                            End If
                        End If
                        ' m_FID is copied from GB before SaveBefor, which can still cancel the
                        ' save through bCancel.
                        m_FID = GB.m_FID
                        m_Trans.SaveBefor(sender, e, bCancel)
                        If Not bCancel Then
                            ' A positive m_FHHeadTextFromBaseItemTempID selects the alternate save
                            ' routine in place of Save.
                            If m_FHHeadTextFromBaseItemTempID > 0 Then
                                SaveForFHHeadTextFromBaseItem()
                            Else
                                Save()
                            End If
                        End If
                    Case "Add"
                        If m_LockBill Then
                            ' Add clears the lock before AddNew, so a new bill always starts
                            ' unlocked.
                            lockbill(False)
                        End If
                        AddNew()

                    Case "Delete"
                        If m_LockBill Then
                            ShowMsgBox("不能进行操作", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        delete()
                        ' Totals are recalculated right after the delete so the sum rows match the
                        ' rows that remain.
                        CalculateSumRowS()
                    Case "Setup"
                        ' The layout key Me.Name & m_TempID is the same key FormClosing uses for
                        ' column widths, so saved settings and reapplied column order and
                        ' visibility stay paired.
                        FormSetUpEx(Me.Name & m_TempID, DG.m_HeadCol, m_TempID, Nothing)
                        DG.SetGDColIndex(Me.Name & m_TempID)
                        DG.SetDGColVisible(Me.Name & m_TempID)

                    Case "AddRow"
                        If m_LockBill Then
                            ShowMsgBox("不能进行操作", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        DG.AddNewRow()
                    Case "Check"
                        ' Check, UnCheck and both print commands stop without running when
                        ' CheckRightEx fails.
                        If Not CheckRightEx(m_CheckBillRight, m_RightListDs, m_RightGrandDs) Then
                            Exit Sub
                        End If
                        checkbill()
                    Case "UnCheck"
                        If Not CheckRightEx(m_UnCheckBillRight, m_RightListDs, m_RightGrandDs) Then
                            Exit Sub
                        End If
                        UnCheckBill()
                    Case "Print"
                        If Not CheckRightEx(m_PrintRight, m_RightListDs, m_RightGrandDs) Then
                            Exit Sub
                        End If
                        ' Printing needs a template file name and a loaded m_Ds; an unsaved bill
                        ' has no m_Ds, so the user is asked to save first.
                        If m_FTaoDaFileName = "" Then
                            ShowMsgBox("还没有指定套打模板，请先指定模板", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        If m_Ds Is Nothing Then
                            ShowMsgBox("请保存数据后再打印", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        PrintFiles(PrintType.Print)

                    Case "PrintPreView"
                        If Not CheckRightEx(m_PrintRight, m_RightListDs, m_RightGrandDs) Then
                            Exit Sub
                        End If
                        If m_FTaoDaFileName = "" Then
                            ShowMsgBox("还没有指定套打模板，请先指定模板", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        If m_Ds Is Nothing Then
                            ShowMsgBox("请保存数据后再预览", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        PrintFiles(PrintType.PrintPreview)

                    Case "Copy"
                        CopyBill()
                    Case Else
                        ' Every other name, including FuJian, DaoRuData and Create, runs
                        ' ExecDataBaseSQL with the item's Tag, so those three items also run their
                        ' extra action in the Select below.
                        ExecDataBaseSQL(m_TempID, e.ClickedItem.Tag)
                End Select
                Select Case e.ClickedItem.Name
                    Case "FuJian"
                        ShowFuJian()
                    Case "DaoRuData"
                        ImportsDataFromExcel()
                    Case "Create"
                        CreateBill()
                End Select
                ' When the button row whose FHKey equals the item name has FHFillData = 1, the
                ' data is reloaded once the action has finished.
                If GetDsRowIndexValue(m_BsButtonDs.Tables(0), "FHKey", e.ClickedItem.Name, "FHFillData") = 1 Then
                    ReFillData()
                End If
            Catch ex As Exception
                ' The full exception text is shown, and the Finally block still runs after it.
                ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        Finally
            m_Trans.ButtonClickEnd(sender, e, bCancel)
        End Try

    End Sub
    Private Sub BaseTextDG_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Only closes a tool window that Load actually opened.
            If Not (m_ToolWindow Is Nothing) Then
                m_ToolWindow.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub frmBaseBill_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Errors while saving the layout are ignored so that they cannot block the form from
            ' closing.
            SaveSettingIniFile(m_Path, m_Section, "SplitterDistance" & m_TempID.ToString, SplitContainer1.SplitterDistance.ToString)
            DG.SaveColWidth(Me.Name & m_TempID.ToString, m_Section)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub BaseTextDG_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
    End Sub
    Private Sub BaseTextDG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dsLoad As DataSet

        Try

            ' A transaction DataSet supplied before Load is reused; otherwise one is fetched by
            ' m_TempID.
            If Me.m_BsTransactionDs Is Nothing Then
                dsLoad = GetBsTransaction(m_TempID)
            Else
                dsLoad = Me.m_BsTransactionDs
            End If
            If Not dsLoad Is Nothing Then
                If dsLoad.Tables(0).Rows.Count > 0 Then
                    ' A non-empty FTransPosEdit names an assembly file in the application folder.
                    ' The type named by FTransNameEdit is created from it by reflection, and its
                    ' init method, called late-bound, receives m_Trans.
                    If dsLoad.Tables(0).Rows(0).Item("FTransPosEdit") <> "" Then
                        Dim o As ObjectHandle = Activator.CreateInstanceFrom(GetAppPath() & "\" & dsLoad.Tables(0).Rows(0)("FTransPosEdit"), dsLoad.Tables(0).Rows(0)("FTransNameEdit"))
                        Dim obj As Object = o.Unwrap()
                        obj.init(m_Trans)
                    End If
                End If
            End If
            m_bEnter = False
            m_ActiveCtl = 0
            ' A nonzero FHToolWindowTempID opens a tool window that FormClosed closes later.
            If dsLoad.Tables(0).Rows(0)("FHToolWindowTempID") <> 0 Then
                m_ToolWindow = ShowToolWindow(dsLoad.Tables(0).Rows(0)("FHToolWindowTempID"))
            End If
            ' FormLoadEnd runs last, after any extension has been given m_Trans and the tool
            ' window exists.
            m_Trans.FormLoadEnd()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub frmBaseBill_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub

    Public Function GetHeadCtlIndex(ByVal FName As String) As Integer
        Return -1
    End Function

    Public Function GetHeadText(ByVal FName As String) As String
        ' Looks up a header value by field name through GB.
        Return GB.GetHeadText(FName)
    End Function

End Class
