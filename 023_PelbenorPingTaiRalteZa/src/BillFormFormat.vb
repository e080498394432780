' Lets a user arrange the header controls of a bill template and store that layout. Run must be
' called first. It restores the window size kept in an ini file, loads the template's row from
' bstransaction, has GB build its controls in edit mode, and decides from the type whether the
' grid DG is shown. Toolbar items made by AddButton are routed through TS_ItemClicked. There, Save
' writes the positions of GB's controls to bstemplate and the restore action zeroes them.
' DropSender, set and cleared by GB's enter and leave events, tells the setup action which header
' control is current.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.BaseFunction
Public Class BillFormFormat
    Public m_HeadCol As Collection
    Public m_HeadColB As Collection
    Public m_TableName As String = ""
    Public m_TableNameEntry As String = ""
    ''' <summary>
    ''' Template id, used as fid in bstransaction and as ftype in bstemplate; it must be set before
    ''' Run.
    ''' </summary>
    Public m_TempID As Integer
    Dim DlHeight As Integer
    Dim LbHeight As Integer
    Dim CTop As Integer
    Dim m_AutoNo As String
    ''' <summary>
    ''' Becomes True at the end of Run's one-time setup, so a later Run call skips straight to the
    ''' grid and toolbar steps.
    ''' </summary>
    Dim m_InitCtl As Boolean = False
    Dim x As Integer
    Dim y As Integer
    Dim x1 As Integer
    Dim y1 As Integer
    Dim BeginDrag As Boolean = False
    ''' <summary>
    ''' Header control that last raised GB's enter event, or Nothing after it leaves. It is declared
    ''' without a type, so its members are bound late at run time.
    ''' </summary>
    Dim DropSender
    ''' <summary>
    ''' True only when the template's saved FFormHeight is above zero, meaning a layout has been
    ''' saved and not restored since.
    ''' </summary>
    Dim m_bFormat As Boolean
    Dim m_FType As Integer
    Dim FFormHeight As Integer
    Dim FGBHeight As Integer
    ''' <summary>
    ''' Ini key for the window size. Run fixes it before Me.Name is replaced by the head table name,
    ''' so loading and saving on close use the same key.
    ''' </summary>
    Dim m_IniKey As String = ""
    Private Sub TS_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS.ItemClicked
        ' Dispatches on the Name that AddButton gave each item, not on its caption.
        Select Case e.ClickedItem.Name
            Case "Exits"
                Me.Close()
            Case "Save"
                Save()
            Case "BiaoTi"
                Dim m_frmPrintSetup As New frmPrintSetup
                ' Builds the body columns with 0 as the last argument, where Run builds them with
                ' 1.
                m_frmPrintSetup.HeadCol = PackageHeadTextEx(m_TempID, enum_TemplateType.Body, 0)
                ' The key under which the bill, opened from its list as BillEdit<id>, reads its lines' columns.
                m_frmPrintSetup.m_FSaveKey = "BillEdit" & m_TempID & m_TempID
                m_frmPrintSetup.ShowDialog()
            Case "HuanYuan"
                Try
                    If ShowMsgBox("还原将造成全部的格式信息丢失，是否确定进行?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Dim SqlText As String
                        ' Zeroes the saved form and grid sizes and every control and label
                        ' position of this template in one batch. With FFormHeight at 0, the next
                        ' Run leaves m_bFormat False and skips the saved sizes.
                        SqlText = "update bstransaction set FFormHeight=0,FFormWidth=0,FGBHeight=0,FGBWidth=0 where fid=" & m_TempID & vbCrLf
                        SqlText &= "update bstemplate set CtlTop=0,CtlLeft=0,CtlHeight=0,CtlWidth=0 where ftype=" & m_TempID & vbCrLf
                        SqlText &= "update bstemplate set LabelTop=0,LabelLeft=0,LabelHeight=0,LabelWidth=0 where ftype=" & m_TempID & vbCrLf
                        ExecNoReturn(SqlText)
                        ShowMsgBox("还原成功", MsgBoxStyle.OkOnly)
                    End If
                Catch ex As Exception
                    ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
                End Try
            Case "Setup"
                ' Acts only on a current header text box; with no current control, or with any
                ' other kind of control, the click does nothing.
                If DropSender Is Nothing = False Then
                    If DropSender.GetType.ToString = "System.Windows.Forms.TextBox" Then
                        Dim frm As New Profile
                        frm.m_FType = m_TempID
                        frm.m_MapName = DropSender.name
                        frm.ShowDialog()
                        ' Applies the line mode chosen in Profile to the live text box at once.
                        DropSender.Multiline = frm.m_MutiLine
                    End If
                End If

        End Select
    End Sub
    Private Sub BillFormFormat_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Stores "width,height" under the key Run used, falling back to the form name plus
            ' template id if Run never set one. Any failure is swallowed, so it does not stop the
            ' form from closing.
            Dim SettingFileTmpIniFile As String = GetAppPath() + "\FormFormatSeting.ini"
            Dim Section As String = "Form"
            Dim value As String = Me.Width & "," & Me.Height
            SaveSettingIniFile(SettingFileTmpIniFile, Section, If(m_IniKey <> "", m_IniKey, Me.Name & m_TempID.ToString), value)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub frmBaseBill_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Select Case m_FType
            ' Types -4 and -3 keep their grid, so a resize leaves the splitter where it is.
            Case -4, -3
            Case Else
                ' With the grid hidden, the splitter is kept at the full height so the header area
                ' fills the window after each resize. Before Run has read the type (resizes while
                ' the form is built, its grid not yet shown) a bill's lines would lose their room.
                If m_InitCtl AndAlso DG.Visible = False Then
                    SplitContainer1.SplitterDistance = SplitContainer1.Height
                End If
        End Select
    End Sub
    Public Sub Run()
        Try
            If m_InitCtl = False Then
                Dim SettingFileTmpIniFile As String = GetAppPath() + "\FormFormatSeting.ini"
                Dim Section As String = "Form"
                m_IniKey = Me.Name & m_TempID.ToString
                Dim TmpValue As String = GetIniFileInfo(SettingFileTmpIniFile, Section, m_IniKey)
                Dim TmpValue1 As Double
                If TmpValue <> "" Then
                    ' The part before the comma is taken as the width and the part after it as the
                    ' height, matching what FormClosing writes. Widths of 50 or less and heights
                    ' of 30 or less are ignored, so "800,600" sets both while "40,600" changes
                    ' only the height.
                    TmpValue1 = Val(GetTextNo(TmpValue, ","))
                    If TmpValue1 > 50 Then
                        Me.Width = TmpValue1
                    End If
                    TmpValue1 = Val(GetTextName(TmpValue, ","))
                    If TmpValue1 > 30 Then
                        Me.Height = TmpValue1
                    End If
                End If
                ' Column collections are built only if the caller has not already supplied them.
                If m_HeadColB Is Nothing Then m_HeadColB = PackageHeadTextEx(m_TempID, enum_TemplateType.Body, 1)
                If m_HeadCol Is Nothing Then m_HeadCol = PackageHeadTextEx(m_TempID, enum_TemplateType.Head, 1)


                Dim dst As DataSet
                ' Uses the first row for the template; if there is none, Rows(0) throws and the
                ' catch below shows the error.
                dst = GetDataSet("select * from bstransaction where fid=" & m_TempID, "BT")
                m_FType = dst.Tables(0).Rows(0)("FType")

                ' The form is renamed after m_IniKey was fixed, so the ini key stays tied to the
                ' name the form had before.
                Me.Name = dst.Tables(0).Rows(0)("FHeadTable")
                Me.Text = dst.Tables(0).Rows(0)("FFormName")
                ' A saved layout overrides the size just restored from the ini file.
                If dst.Tables(0).Rows(0)("FFormHeight") > 0 Then
                    m_bFormat = True
                    Me.Height = dst.Tables(0).Rows(0)("FFormHeight")
                    Me.Width = dst.Tables(0).Rows(0)("FFormWidth")
                    FFormHeight = dst.Tables(0).Rows(0)("FFormHeight")
                End If
                ' Table names set by the caller win over the ones stored for the template.
                If m_TableName.Length = 0 Then m_TableName = dst.Tables(0).Rows(0)("FHeadTable")
                If m_TableNameEntry.Length = 0 Then m_TableNameEntry = dst.Tables(0).Rows(0)("FEntryTable")
                GB.m_TempID = m_TempID
                GB.m_EditControl = True
                GB.Run()
                ' Types -6 and -1 have no grid. Other types take the saved grid height when a
                ' layout exists.
                If dst.Tables(0).Rows(0)("FType") = -6 Or dst.Tables(0).Rows(0)("FType") = -1 Then
                    DG.Height = 0
                    DG.Visible = False
                Else
                    If m_bFormat Then
                        DG.Height = dst.Tables(0).Rows(0)("FGBHeight")
                        FGBHeight = dst.Tables(0).Rows(0)("FGBHeight")
                    End If
                End If
                m_InitCtl = True
            End If
            ' Only types -4 and -3 load the grid, starting at page 1.
            Select Case m_FType
                Case -4, -3
                    DG.m_TempID = m_TempID
                    DG.m_FPage = 1
                    DG.m_ColorRow = 0
                    DG.InitRun()
            End Select

            ' Buttons are added on every Run call. Exits is added last, and AddButton puts later
            ' buttons before an existing Exits, so Exits stays at the end.
            AddButton("表体", "BiaoTi", PelbeNorEnum.PelbeNorStripButton.Button)
            AddButton("还原", "HuanYuan", PelbeNorEnum.PelbeNorStripButton.Button)
            AddButton("设置", "Setup", PelbeNorEnum.PelbeNorStripButton.Button)
            AddButton("保存", "Save", PelbeNorEnum.PelbeNorStripButton.Button)
            AddButton("退出", "Exits", PelbeNorEnum.PelbeNorStripButton.Button)

            ' A minimum of 0 lets the splitter reach the bottom, so the second panel can shrink to
            ' nothing.
            SplitContainer1.Panel2MinSize = 0
            Select Case m_FType
                Case -4, -3
                    If m_bFormat Then
                        ' Sets the first panel's height to the saved FGBHeight.
                        SplitContainer1.SplitterDistance = FGBHeight
                    End If
                Case Else
                    ' Every other type hides the grid and pushes the splitter to the full height,
                    ' so the first panel fills the window.
                    DG.Visible = False
                    SplitContainer1.SplitterDistance = SplitContainer1.Height
            End Select
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one batch of update statements separated by line breaks and runs it with a single
    ''' ExecNoReturn call. If that call throws, the error is shown instead of the success message.
    ''' </summary>
    Private Sub Save()
        Try
            Dim SQL As String
            Dim i As Integer
            ' The form and GB sizes go to bstransaction; Run reads FGBHeight back as the grid
            ' height and as the splitter distance.
            SQL = "update bstransaction set FFormHeight=" & Me.Height & ",FFormWidth=" & Me.Width & ",FGBHeight=" & GB.Height & ",FGBWidth=" & GB.Width & " where fid=" & m_TempID & vbCrLf
            Dim Ctl As Control
            For i = 0 To GB.Controls.Count - 1
                ' Each direct child of GB, group boxes included, is matched to its bstemplate row
                ' by mapname. Its FGroupBoxName is cleared because it sits directly on GB.
                If GB.Controls(i).GetType.ToString <> "System.Windows.Forms.Label" Then
                    ' Single quotes in names are doubled so they stay inside the SQL string
                    ' literal.
                    SQL &= "update bstemplate set FGroupBoxName='', CtlTop=" & GB.Controls(i).Top & ",CtlLeft=" & GB.Controls(i).Left & ",CtlHeight=" & GB.Controls(i).Height & ",CtlWidth=" & GB.Controls(i).Width & " where ftype=" & m_TempID & " and mapname='" & Replace(GB.Controls(i).Name, "'", "''") & "'" & vbCrLf
                Else
                    ' Labels are matched by what GetTextName returns for their name and "$", not
                    ' by the whole name, and they fill the Label columns.
                    SQL &= "update bstemplate set FGroupBoxName='',LabelTop=" & GB.Controls(i).Top & ",LabelLeft=" & GB.Controls(i).Left & ",LabelHeight=" & GB.Controls(i).Height & ",LabelWidth=" & GB.Controls(i).Width & " where ftype=" & m_TempID & " and mapname='" & Replace(GetTextName(GB.Controls(i).Name, "$"), "'", "''") & "'" & vbCrLf
                End If
                ' Children of a group box are saved with Top and Left relative to the group box,
                ' since that is their parent. Only this one level of nesting is walked.
                If GB.Controls(i).GetType.ToString = "System.Windows.Forms.GroupBox" Then
                    For Each Ctl In GB.Controls(i).Controls
                        If Ctl.GetType.ToString <> "System.Windows.Forms.Label" Then
                            SQL &= "update bstemplate set CtlTop=" & Ctl.Top & ",CtlLeft=" & Ctl.Left & ",CtlHeight=" & Ctl.Height & ",CtlWidth=" & Ctl.Width & " where ftype=" & m_TempID & " and mapname='" & Replace(Ctl.Name, "'", "''") & "'" & vbCrLf
                        Else
                            SQL &= "update bstemplate set LabelTop=" & Ctl.Top & ",LabelLeft=" & Ctl.Left & ",LabelHeight=" & Ctl.Height & ",LabelWidth=" & Ctl.Width & " where ftype=" & m_TempID & " and mapname='" & Replace(GetTextName(Ctl.Name, "$"), "'", "''") & "'" & vbCrLf
                        End If
                        ' Non-label children record the name of the group box they sit in. A group
                        ' box nested inside another group box gets no FGroupBoxName here.
                        If Ctl.GetType.ToString <> "System.Windows.Forms.GroupBox" And Ctl.GetType.ToString <> "System.Windows.Forms.Label" Then
                            SQL &= "update bstemplate set FGroupBoxName='" & Replace(GB.Controls(i).Name, "'", "''") & "' where ftype=" & m_TempID & " and mapname='" & Replace(Ctl.Name, "'", "''") & "'" & vbCrLf
                        End If
                    Next
                End If
            Next
            ExecNoReturn(SQL)
            ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Creates a toolbar item of the requested kind, turning unknown kinds into plain buttons, and
    ''' shows its image above the text.
    ''' </summary>
    Public Sub AddButton(ByVal FText As String, ByVal FName As String, ByVal FButtonType As PelbeNorEnum.PelbeNorStripButton, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Try
            Dim DM As ToolStripItem
            If FButtonType = PelbeNorEnum.PelbeNorStripButton.Button Then
                DM = New ToolStripButton
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.ComboBox Then
                DM = New ToolStripComboBox
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.Splite Then
                DM = New ToolStripSeparator
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.Edit Then
                DM = New ToolStripTextBox
            Else
                DM = New ToolStripButton
            End If
            DM.Name = FName
            DM.Text = FText
            DM.Visible = FVisible
            If ImageKey <> "" Then
                DM.ImageKey = ImageKey
            Else
                ' Without an image key, the item uses the "Default" entry of the strip's image
                ' list.
                DM.ImageKey = "Default"
            End If
            DM.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            ' With InsertBefore empty, the item goes before Exits if Exits exists, otherwise at
            ' the end. A value of "-1" always appends, and any other value inserts before the item
            ' with that name.
            If InsertBefore = "" Then
                If Me.TS.Items.IndexOfKey("Exits") = -1 Then
                    Me.TS.Items.Add(DM)
                Else
                    Me.TS.Items.Insert(Me.TS.Items.IndexOfKey("Exits"), DM)
                End If
            Else
                If InsertBefore = "-1" Then
                    Me.TS.Items.Add(DM)
                Else
                    ' If no item has that name, IndexOfKey returns -1, Insert throws, and the
                    ' catch shows the error, so the item is not added.
                    Me.TS.Items.Insert(Me.TS.Items.IndexOfKey(InsertBefore), DM)
                End If
            End If
            Me.TS.ResumeLayout(False)
            Me.TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub GB_AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxLeave
        ' Clearing on leave limits the Setup action to a header control that is still current.
        DropSender = Nothing
    End Sub

    Private Sub GB_AEvHeadTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextEnter
        ' Remembers the header control that received focus, for the Setup action.
        DropSender = sender
    End Sub
End Class
