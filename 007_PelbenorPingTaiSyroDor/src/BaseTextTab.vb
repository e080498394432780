' Displays and edits one record defined by template rows: a header area (GB) sits above a tab
' control (CsTab) with one page per visible non-header template row. Run must be called first. It
' loads the transaction and template datasets, sets up the header and the tabs, and links m_Trans
' (a BaseTextTabEvent) as the hook object that every toolbar and header event is forwarded to, and
' that may cancel it. Toolbar clicks go through BaseText_AEVTsItemClicked, which dispatches to
' Save, AddNew, printing, attachments, copy and create. Header change events set m_ValueChanged,
' which drives the "save first?" prompts. FillData loads the header by id, then FillRelationData
' loads each tab filtered on the header's key field value.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.SelvaBex

Public Class BaseTextTab
    Inherits BaseForm


#Region "用途"
    'Trans Event 调用 基础资料窗口事件
    'AND 存放 元素
    ' AND 处理 事件
    'Call FMenuTrans Event 处理数据库数据
#End Region

#Region "事件 "

#End Region

    ''' <summary>
    ''' Read only when saving a transaction whose FType is -9: the FID of its first row is written
    ''' into the FType column of the tgroup row. It must be assigned before such a save.
    ''' </summary>
    Public m_ParentBsTransactionDs As DataSet
    Public m_Ds As DataSet
    ''' <summary>
    ''' Cached rows of follow-on bill mappings, loaded on first use by CreateBill; a caller that
    ''' assigns it beforehand skips that query.
    ''' </summary>
    Public m_BsSelBillsDs As DataSet
    Private m_bFormat As Boolean
    Private m_bEnter As Boolean

    ''' <summary>
    ''' Must run after m_TempID (and, if wanted, m_FID, m_SQL and m_ParCol) are set and before the
    ''' form loads, because Load and Shown read m_BsTransactionDs and CsTab.m_TabCol, which are
    ''' prepared here.
    ''' </summary>
    Public Sub Run()
        Dim ht As Hashtable
        Dim i As Integer
        Dim txt As ToolStripTextBox
        Dim lbl As ToolStripLabel
        Try
            AddButton(PelbeNorEnum.g_ButtonDs_112)
            Dim FTempID As Integer
            ' Each dataset is queried only when the caller has not already supplied it, so a
            ' parent form can pass in preloaded data.
            If m_BsTransactionDs Is Nothing Then
                m_BsTransactionDs = BaseFunction.GetDataSet("select * from bstransaction where fid=" & m_TempID, "BT")
            End If
            If m_BsTemplateDs Is Nothing Then
                m_BsTemplateDs = BaseFunction.GetBsTemplate(m_TempID)
            End If
            ' The header template id is the SelItemCls of the template row whose FPage is "0"; Val
            ' turns an empty or missing value into 0.
            FTempID = Val(BaseFunction.GetDsRowIndexValue(m_BsTemplateDs.Tables(0), "FPage", "0", "SelItemCls"))
            Dim FTitleNo As String
            ' Counts attachment rows for this template and the current m_FID, so the caption
            ' reflects the record id as it stands when Run is called; with 3 attachments the
            ' caption becomes the form name, "|", "3" and the attachment suffix.
            FTitleNo = BaseFunction.ExecReturnName("select count(*) A from BsFuJianGuanLi where FHTempID=" & m_TempID & " and FHBillID=" & m_FID, "A")
            Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName") & "|" & FTitleNo & "附件"
            ' The bare caption is kept so that the hints appended later by header clicks can be
            ' removed again.
            m_FDescription = Text
            m_RightTempID = m_TempID
            InitRun()

            ' The header column list is built for the header template FTempID, not m_TempID, and
            ' only when the caller has not provided one.
            If GB.m_Headcol Is Nothing Then GB.m_Headcol = BaseFunction.PackageHeadTextEx(FTempID, 0, 1)
            GB.m_TempID = FTempID
            GB.Run()
            ' When no SQL was supplied, it is generated from the header template. FillData later
            ' appends " and a.fid=", so any supplied SQL must use alias a and end in a WHERE
            ' clause that accepts an extra condition.
            If m_SQL = "" Then
                ht = New Hashtable
                m_SQL = BaseFunction.GetSelectSQLByTemplateIDEx(GB.m_TempID, 0, ht)
            End If
            GB.m_SQL = m_SQL
            ' Every template row with FPage other than 0 and Visible equal to 1 becomes one tab
            ' description, in template row order. Save and FillRelationData pair template row i
            ' with tab i-1, so they rely on the header row being first and on each later row
            ' producing a tab.
            Dim RCol As New Collection
            For i = 0 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                If m_BsTemplateDs.Tables(0).Rows(i).Item("FPage") <> 0 And m_BsTemplateDs.Tables(0).Rows(i).Item("Visible") = 1 Then
                    ht = New Hashtable
                    ht("TempID") = m_BsTemplateDs.Tables(0).Rows(i).Item("SelItemCls")
                    ht("ColType") = m_BsTemplateDs.Tables(0).Rows(i).Item("ColType")
                    ht("FVisibleEdit") = (m_BsTemplateDs.Tables(0).Rows(i).Item("FVisibleEdit"))
                    ht("Visible") = (m_BsTemplateDs.Tables(0).Rows(i).Item("Visible"))
                    RCol.Add(ht)
                End If
            Next


            CsTab.m_FTabCtlType = PelbeNorEnum.TabCtlType.BaseText '明细列表，还是 基础资料树状
            CsTab.m_TabCol = RCol
            CsTab.m_ParCol = m_ParCol
            CsTab.Run()

            ' With no tabs, the tab control is hidden and the splitter is pushed to the full
            ' height so that the header fills the form.
            If RCol.Count = 0 Then
                CsTab.Visible = False
                SplitContainer1.SplitterDistance = SplitContainer1.Height
            End If
            ' A disabled, empty label and a hidden text box, 150 pixels wide, are appended to the
            ' toolbar, both at position "-1".
            lbl = New ToolStripLabel
            lbl.Name = "QuitFindText"
            lbl.Visible = True
            lbl.Enabled = False
            lbl.DisplayStyle = ToolStripItemDisplayStyle.Text
            lbl.Text = ""
            AddButton(lbl, "-1")

            txt = New ToolStripTextBox
            txt.Name = "QuitFindItem"
            txt.Visible = False
            txt.AutoSize = False
            txt.Width = 150

            ' m_Trans receives the back-reference and the event table for m_TempID here, before
            ' Load calls the external init hook with it.
            m_Trans.m_Bill = Me
            m_Trans.m_EventDt = ModPub.GetEventDatable(m_TempID)


            AddButton(txt, "-1")

        Catch ex As Exception
            ' A failure anywhere in Run shows the full exception text and leaves the form only
            ' partly set up.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Re-exposes the base class template id; reading and writing go straight to the base member.
    ''' </summary>
    Public Overloads Property m_TempID() As Integer
        Get
            Return MyBase.m_TempID
        End Get
        Set(ByVal Value As Integer)
            MyBase.m_TempID = Value
        End Set
    End Property
    ''' <summary>
    ''' 打印时需要填数据
    ''' </summary>
    ''' <remarks></remarks>
    Private m_HeadColValue As Collection
    ''' <summary>
    ''' Kept separately from the header's own column list. PrintFile passes it to the print filler,
    ''' and CopyBill uses it to check which status fields exist; it is set only by callers.
    ''' </summary>
    Public Property m_HeadCol() As Collection
        Get
            Return m_HeadColValue
        End Get
        Set(ByVal Value As Collection)
            m_HeadColValue = Value
        End Set
    End Property

    ''' <summary>
    ''' This and the following forwarding properties hold no state of their own: they read and write
    ''' the same-named GB members, so setting them takes effect on GB directly.
    ''' </summary>
    Public Property m_TableName() As String
        Get
            Return GB.m_TableName
        End Get
        Set(ByVal Value As String)
            GB.m_TableName = Value
        End Set
    End Property
    ''' <summary>
    ''' 组合框 数据源
    ''' </summary>
    ''' <remarks></remarks>
    Public Property m_CmbDataSet() As DataSet
        Get
            Return GB.m_CmbDataSet
        End Get
        Set(ByVal Value As DataSet)
            GB.m_CmbDataSet = Value
        End Set
    End Property


    Public Property m_FNo() As String
        Get
            Return GB.m_FNo
        End Get
        Set(ByVal Value As String)
            GB.m_FNo = Value
        End Set
    End Property
    Public Property m_FID() As Integer
        Get
            Return GB.m_FID
        End Get
        Set(ByVal Value As Integer)
            GB.m_FID = Value
        End Set
    End Property

    Public Property m_ParentID() As Integer
        Get
            Return GB.m_ParentID
        End Get
        Set(ByVal Value As Integer)
            GB.m_ParentID = Value
        End Set
    End Property
    Public Property m_ParentFNo() As String
        Get
            Return GB.m_ParentFNo
        End Get
        Set(ByVal Value As String)
            GB.m_ParentFNo = Value
        End Set
    End Property
    Public Property m_ParCol() As Hashtable
        Get
            Return GB.m_ParCol
        End Get
        Set(ByVal Value As Hashtable)
            GB.m_ParCol = Value
        End Set
    End Property


    ''' <summary>
    ''' Save overwrites this value for transactions of FType -9, so for those a caller-supplied
    ''' value is lost.
    ''' </summary>
    Public Property m_SaveSqlBefore() As String
        Get
            Return GB.m_SaveSqlBefore
        End Get
        Set(ByVal Value As String)
            GB.m_SaveSqlBefore = Value
        End Set
    End Property

    Public Property m_SaveSqlAfter() As String
        Get
            Return GB.m_SaveSqlAfter
        End Get
        Set(ByVal Value As String)
            GB.m_SaveSqlAfter = Value
        End Set
    End Property

    ''' <summary>
    ''' FillData sets this from whether the record row exists, Save clears it, CopyBill sets it, and
    ''' CreateBill refuses to run while it is True.
    ''' </summary>
    Public Property m_IsNewRecord() As Boolean
        Get
            Return GB.m_IsNewRecord
        End Get
        Set(ByVal Value As Boolean)
            GB.m_IsNewRecord = Value
        End Set
    End Property


    Private m_FTaoDaFileNameValue As String
    ''' <summary>
    ''' Name of the print template document; PrintFile refuses to print while it is empty.
    ''' </summary>
    Public Property m_FTaoDaFileName() As String
        Get
            Return m_FTaoDaFileNameValue
        End Get
        Set(ByVal Value As String)
            m_FTaoDaFileNameValue = Value
        End Set
    End Property

    ''' <summary>
    ''' While True, the Save button is refused; CopyBill clears it and unlocks the header.
    ''' </summary>
    Public Property m_LockBill() As Boolean
        Get
            Return GB.m_LockBill
        End Get
        Set(ByVal Value As Boolean)
            GB.m_LockBill = Value
        End Set
    End Property

    ''' <summary>
    ''' Exceptions from the forwarded action are shown in a message box rather than passed to the
    ''' caller.
    ''' </summary>
    Public Sub DoAction(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            GB.DoAction(sender, e)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
        End Try
    End Sub
#Region "私有事件接口"
    ''' <summary>
    ''' Dirty flag. Header change events set it; the end of Load and a fully successful Save clear
    ''' it. SetHeadCtlText restores it, so programmatic writes through that wrapper do not count as
    ''' edits.
    ''' </summary>
    Public m_ValueChanged As Boolean
#End Region

#Region "事件处理 Handles"
    ''' <summary>
    ''' m_bEnter is reset on every activation; only the end of Load sets it to True.
    ''' </summary>
    Private Sub TextEdit_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            m_bEnter = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Pending text edits are committed first so that the hook and any save see current values. The
    ''' m_Trans hook can then cancel the whole click before any built-in handling.
    ''' </summary>
    Private Sub BaseText_AEVTsItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles Me.AEVTsItemClicked
        GB.SetTextControlLeave()
        m_Trans.ButtonClick(sender, e, bCancel)
        If bCancel = True Then Exit Sub
        ' On exit with unsaved changes: Yes fires a synthetic "Save" click through this same
        ' handler and closes the form only if that save cleared m_ValueChanged. No closes without
        ' saving, and Cancel keeps the form open.
        If e.ClickedItem.Name = "Exits" Then
            If m_ValueChanged = True Then
                Dim Rs As MsgBoxResult = BaseFunction.ShowMsgBox("数据已修改，是否需要保存", MsgBoxStyle.YesNoCancel)
                If Rs = MsgBoxResult.Yes Then
                    Dim tst As ToolStripButton = New ToolStripButton
                    tst.Name = "Save"
                    Dim Ce As ToolStripItemClickedEventArgs = New ToolStripItemClickedEventArgs(tst)
                    BaseText_AEVTsItemClicked(tst, Ce, bCancel)
                    If m_ValueChanged = False Then
                        Me.Close()
                    End If
                ElseIf Rs = MsgBoxResult.No Then
                    Me.Close()
                End If
            Else
                Me.Close()
            End If
        Else
            ' Idle check for every button except Exits. If g_LeaveTime minutes have passed since
            ' g_DengLuUpdateTime, this station's bsdenglu row is deleted and the click is dropped;
            ' otherwise the timestamp is refreshed. Example: last update 10:00, limit 30 and
            ' system time 10:31 mean the click is rejected. A limit of 0 or less disables the
            ' check.
            If PelbeNorEnum.g_LeaveTime > 0 Then
                If PelbeNorEnum.g_DengLuUpdateTime.AddMinutes(PelbeNorEnum.g_LeaveTime) < PelbeNorEnum.g_SystemTime Then
                    BaseFunction.ExecNoReturn(" delete from bsdenglu where fid=" & PelbeNorEnum.g_ZhanDianID)
                    BaseFunction.ShowMsgBox("您当前不在线，不能进行操作时间" & PelbeNorEnum.g_DengLuUpdateTime.ToString() & "时长" & PelbeNorEnum.g_LeaveTime.ToString(), MsgBoxStyle.OkOnly)
                    Exit Sub
                Else
                    PelbeNorEnum.g_DengLuUpdateTime = PelbeNorEnum.g_SystemTime
                End If
            End If

        End If
        ' Two separate Select blocks; any item name matches at most one case across both.
        Select Case e.ClickedItem.Name
            Case "Save"
                If m_LockBill Then
                    BaseFunction.ShowMsgBox("不能进行操作", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                ' If no rights code was set, one is derived from the header template id, for
                ' example 205 gives "205_001". It then stays in m_QueryRightNo for later saves. A
                ' template id of 0 leaves the code empty and skips the rights check.
                If m_QueryRightNo = "" And Not GB.m_TempID = 0 Then
                    m_QueryRightNo = GB.m_TempID.ToString & "_001"
                End If
                If m_QueryRightNo <> "" Then
                    If Not BaseFunction.CheckRightEx(m_QueryRightNo, m_RightListDs, m_RightGrandDs) Then
                        Exit Sub
                    End If
                End If
                ' Text and combo box edits are committed before the number is generated, so the
                ' saved values and the key read by Save are current.
                GB.SetTextControlLeave()
                GB.setComboBoxLeave()
                SetFNo()
                m_FID = GB.m_FID
                m_FNo = GB.m_FNo

                ' Uses the wrapper so that stamping the current user as biller does not mark the
                ' form dirty.
                SetHeadCtlText("FBiller", BaseFunction.GetUserName)
                ' For transaction FType -9, the pre-save SQL is rebuilt as a delete and re-insert
                ' of the tgroup row with the same FID. Single quotes in the number and in FHName
                ' are doubled, so a number O'B is written as 'O''B'.
                If m_BsTransactionDs.Tables(0).Rows(0).Item("FType") = -9 Then
                    m_SaveSqlBefore = ""
                    m_SaveSqlBefore = m_SaveSqlBefore & vbCrLf & "delete from tgroup where fid=" & m_FID
                    m_SaveSqlBefore = m_SaveSqlBefore & vbCrLf & "insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(" & m_FID & ",'" & Replace(m_FNo, "'", "''") & "','" & Replace(GB.Controls("FHName").Text, "'", "''") & "'," & m_ParentBsTransactionDs.Tables(0).Rows(0).Item("FID") & "," & m_ParentID & ",1)"
                End If
                ' The hook gets a last chance to cancel; Save runs only when bCancel is still
                ' False.
                m_Trans.SaveBefor(sender, e, bCancel)
                If bCancel = False Then
                    Save()
                End If
            Case "Add"
                AddNew()
            Case "Delete"
            ' Delete and Setup clicks have no built-in action here; only the earlier m_Trans hook
            ' sees them.
            Case "Setup"
            Case "PrintPreView"
                PrintFile(1)
            Case "Print"
                ' After printing, Timer1 fires after 5000 ms, that is 5 seconds, and its tick
                ' releases the print object, so the next print builds a fresh one.
                PrintFile(0)
                Timer1.Interval = 5000
                Timer1.Start()
        End Select

        Select Case e.ClickedItem.Name
            ' These actions need no rights or lock check here and run after the idle check above.
            Case "FuJian"
                ShowFuJian()
            Case "Copy"
                CopyBill()
            Case "Create"
                CreateBill()

        End Select
    End Sub
    Private Sub BaseText_AutoSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AutoSizeChanged

    End Sub

#End Region
    Private m_Trans As New BaseTextTabEvent
    Private Sub BaseTextTab_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Drops the hook reference when the form is disposed.
        m_Trans = Nothing
    End Sub

    Private Sub TextEdit_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        m_Trans.BillClosed(sender, e)
    End Sub

    Private Sub frmBaseBill_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The splitter position is stored under a key that includes the template id, and grid
            ' column widths are stored per form name plus template id. Errors are ignored so that
            ' closing is never blocked.
            BaseFunction.SaveSettingIniFile(m_Path, m_Section, "SplitterDistance" & m_TempID.ToString, SplitContainer1.SplitterDistance.ToString)
            CsTab.SaveDGColWidth(Me.Name & m_TempID.ToString(), m_Section)
        Catch ex As Exception
        End Try
    End Sub
    Private m_InitCtl As Boolean = False
    ''' <summary>
    ''' If the transaction row names an assembly in FTransPosEdit, the type FTransNameEdit is
    ''' created from it (path relative to the application folder), and its init method is called
    ''' late-bound with m_Trans. That type must therefore expose a public init that accepts the
    ''' event object.
    ''' </summary>
    Private Sub frmBaseBill_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim Trans As DataSet = m_BsTransactionDs
            If Not (Trans Is Nothing) Then
                If Trans.Tables(0).Rows.Count > 0 Then
                    If Trans.Tables(0).Rows(0).Item("FTransPosEdit") <> "" Then
                        Dim ob As System.Runtime.Remoting.ObjectHandle
                        ob = Activator.CreateInstanceFrom(BaseFunction.GetAppPath & "\" & Trans.Tables(0).Rows(0).Item("FTransPosEdit"), Trans.Tables(0).Rows(0).Item("FTransNameEdit"))

                        Dim obj As Object = ob.Unwrap()
                        obj.init(m_Trans)
                    End If
                End If
            End If
            ' Tabs stay hidden when there are none; otherwise the column widths saved at closing
            ' are restored under the same key.
            If CsTab.m_TabCol.Count = 0 Then
                CsTab.Visible = False
            Else
                CsTab.SetDGColWidth(Me.Name & m_TempID.ToString(), m_Section)
            End If

            m_Trans.FormLoadEnd()
            ' The dirty flag is cleared only after the load hook, so any values filled in during
            ' loading do not count as user edits.
            m_ValueChanged = False

            m_bEnter = True
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
        End Try
    End Sub


    ''' <summary>
    ''' Case-insensitive search of the header's controls by name: "fno" finds "FNo". Returns the
    ''' control index, or -1 when no control matches.
    ''' </summary>
    Public Function GetHeadCtlIndex(ByVal FName As String) As Integer

        For I As Integer = 0 To GB.Controls.Count - 1
            If GB.Controls(I).Name.ToLower = FName.ToLower Then
                Return I
            End If
        Next
        Return -1
    End Function

    Public Function GetHeadText(ByVal FName As String) As String
        Return GB.GetHeadText(FName)
    End Function

    Public Function GetLabelText(ByVal FName As String) As String
        Return GB.GetLabelText(FName)
    End Function

    Public Sub SetFNo()
        GB.SetFNo()
    End Sub
    ''' <summary>
    ''' If the form is dirty, the user is prompted. Yes runs a synthetic Save click and closes the
    ''' form when that save clears m_ValueChanged; no new record is started on that path. No
    ''' discards the changes and starts a new record. Cancel does nothing.
    ''' </summary>
    Public Sub AddNew()

        If m_ValueChanged Then
            Dim Rs As MsgBoxResult = BaseFunction.ShowMsgBox("数据已修改，是否需要保存", MsgBoxStyle.YesNoCancel)
            If Rs = MsgBoxResult.Yes Then
                Dim tst As ToolStripButton = New ToolStripButton
                tst.Name = "Save"
                Dim Ce As ToolStripItemClickedEventArgs = New ToolStripItemClickedEventArgs(tst)
                Dim bCancel As Boolean
                BaseText_AEVTsItemClicked(tst, Ce, bCancel)
                If m_ValueChanged = False Then
                    Me.Close()
                End If
            ElseIf Rs = MsgBoxResult.No Then
                GB.AddNew()
                NewBillRelation()
                m_Trans.NewBillEnd()
            End If
        Else
            GB.AddNew()
            NewBillRelation()
            m_Trans.NewBillEnd()

        End If
    End Sub

    ''' <summary>
    ''' Resets each tab for a new record. Template rows from 1 on with a non-empty SelFieldName
    ''' reset the tab at index TempID: grid tabs lose their data table, and other tabs get AddNew.
    ''' </summary>
    Private Sub NewBillRelation()
        Dim TempID As Integer
        Dim FControl As Object
        Dim FsqlTable As String
        Dim i As Integer
        For i = 1 To m_BsTemplateDs.Tables(0).Rows.Count - 1

            FsqlTable = m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName")

            If FsqlTable <> "" Then

                FControl = CsTab.GetControlCSGridView(TempID)

                ' Controls are told apart by their full type name, and members are reached
                ' late-bound through Object.
                If Not FControl Is Nothing AndAlso FControl.GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then
                    FControl.DG.m_DataTable = Nothing
                ElseIf Not FControl Is Nothing Then
                    FControl.AddNew()
                End If
            End If
            ' The counter advances for every row, including skipped ones, so the tab index stays
            ' at row index minus one. With rows 1 to 3 and row 2 empty, tabs 0 and 2 are reset.
            TempID = TempID + 1
        Next
    End Sub
    Public Sub lockbill(ByVal bLock As Boolean)
        GB.lockbill(bLock)
    End Sub
    ''' <summary>
    ''' Writes a header field without changing the dirty flag. Errors from GB are swallowed, and the
    ''' flag is restored in Finally even then.
    ''' </summary>
    Public Sub SetHeadCtlText(ByVal Fkey As String, ByVal FText As String)
        Dim bChanged As Boolean = m_ValueChanged
        Try
            GB.SetHeadCtlText(Fkey, FText)
        Catch ex As Exception

        Finally
            m_ValueChanged = bChanged
        End Try
    End Sub

    ''' <summary>
    ''' Loads the bsbutton rows for the header template, ordered by fid. With at least 8 rows,
    ''' FHInEdit of rows 0 to 3 shows (1) or hides (0) the existing buttons named in FHName. Rows
    ''' from index 8 on with FHInEdit = 1 are added as new buttons. Rows 4 to 7 are not used here.
    ''' Example: 10 rows toggle rows 0 to 3 and may add rows 8 and 9.
    ''' </summary>
    Private Sub AddDataBaseButton()
        Try
            Dim StartIndex As Integer = 8
            Dim FSql As String = "select * from bsbutton where fhtype=" & GB.m_TempID & " order by fid"
            Dim dsTmp As DataSet = BaseFunction.GetDataSet(FSql, "DefaultTable")
            Dim i As Integer
            If Not (dsTmp Is Nothing) Then
                If dsTmp.Tables(0).Rows.Count > StartIndex - 1 Then
                    For i = 0 To 3
                        If BaseFunction.GetDsValue(dsTmp, i, "FHInEdit") = 0 Then
                            SetButtonVisible(BaseFunction.GetDsValue(dsTmp, i, "FHName"), False)

                        Else
                            SetButtonVisible(BaseFunction.GetDsValue(dsTmp, i, "FHName"), True)
                        End If
                    Next

                End If
                If dsTmp.Tables(0).Rows.Count > StartIndex Then
                    For i = StartIndex To dsTmp.Tables(0).Rows.Count - 1
                        If BaseFunction.GetDsValue(dsTmp, i, "FHInEdit") = 1 Then
                            AddButton(BaseFunction.GetDsValue(dsTmp, i, "FHName"), BaseFunction.GetDsValue(dsTmp, i, "FHKey"))

                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' The header is saved first. Its key text, the field named by template row 0, is then written
    ''' into the matching field of each group-box tab, and that tab is saved. The first tab that
    ''' fails stops the loop with a message saying the basic data was already saved; later tabs stay
    ''' unsaved and the flags keep their values. Grid tabs are not saved by this method.
    ''' </summary>
    Public Sub Save()
        Try
            If GB.SaveNoSuccessMsg(Nothing) Then
                Dim FNo As String = GB.GetHeadText(m_BsTemplateDs.Tables(0).Rows(0).Item("SelFieldName"))
                ' The loop runs from 1 to Count so that template row i pairs with tab i-1,
                ' skipping the header row 0.
                For i As Integer = 1 To CsTab.m_TabCol.Count
                    Dim FControl As System.Windows.Forms.Control = CsTab.GetControlCSGridView(i - 1)
                    If FControl.GetType.ToString = "Pelbenor.PingTai.DataGridEdit.CSGroupBox" Then
                        Dim FKey As String = m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName")
                        CType(FControl, CSGroupBox).SetHeadCtlText(FKey, FNo)
                        If Not CType(FControl, CSGroupBox).SaveNoSuccessMsg(Nothing) Then
                            BaseFunction.ShowMsgBox("基本资料已经保存成功", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                    End If
                Next
                ' Only after the header and all group-box tabs succeed are the update, new-record
                ' and dirty flags set, and SaveEnd called with an empty hashtable.
                BaseFunction.ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
                m_HadUpdateData = True
                m_IsNewRecord = False
                m_ValueChanged = False
                Dim ParCol As New Hashtable
                m_Trans.SaveEnd(ParCol)

            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Set to True after a full save and never reset here, so callers can tell after closing that
    ''' data changed.
    ''' </summary>
    Public m_HadUpdateData As Boolean

    ''' <summary>
    ''' FType 1 previews and 0 prints. Printing requires the print right, a template name and loaded
    ''' header data. The print object is created, opened and filled only once; later calls reuse it
    ''' until Timer1 releases it. So a print that follows a preview uses the document opened in
    ''' preview mode with the data from that time.
    ''' </summary>
    Private Sub PrintFile(ByVal FType As Integer)
        If Not BaseFunction.CheckRightEx(m_PrintRight, m_RightListDs, m_RightGrandDs) Then Exit Sub
        If m_FTaoDaFileName = "" Then

            BaseFunction.ShowMsgBox("还没有指定套打模板，请先指定模板", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        If GB.m_Ds Is Nothing Then
            BaseFunction.ShowMsgBox("请保存数据后再打印", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        If m_PrintObj Is Nothing Then
            m_PrintObj = New Pelbenor.PingTai.SelvaBex.TaoDaWord
            m_PrintObj.m_TemLateName = m_FTaoDaFileName
            m_PrintObj.OpenWord()
            If FType = 1 Then
                m_PrintObj.OpenDoc(True)
            Else
                m_PrintObj.OpenDoc(False)
            End If
            m_PrintObj.FillDate(GB.m_Ds, m_HeadCol)
        End If
        If FType = 1 Then
            m_PrintObj.PrintPreview()
        Else
            m_PrintObj.PrintDoc()
        End If

    End Sub

    ''' <summary>
    ''' Held as Object, so its methods are resolved late-bound at run time.
    ''' </summary>
    Private m_PrintObj As Object
    Public Sub SetHeadCtlEnable(ByVal Fkey As String, ByVal FEnable As Boolean)
        GB.SetHeadCtlEnable(Fkey, FEnable)

    End Sub
    ''' <summary>
    ''' Base caption saved by Run; hints are appended to it and removed by restoring it.
    ''' </summary>
    Dim m_FDescription As String

#Region "打印"

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            ' The timer stops only after it has released an existing print object.
            If Not m_PrintObj Is Nothing Then
                m_PrintObj.QuitWord()
                m_PrintObj = Nothing
                Timer1.Stop()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' The attachment form needs a saved record, so an id of 0 is refused. The template id, record
    ''' id, number and rights datasets are passed in a hashtable, and the delete rights code is
    ''' built as the template id plus "_004".
    ''' </summary>
    Private Sub ShowFuJian()
        Try

            If m_FID = 0 Then
                BaseFunction.ShowMsgBox("必须先保存单据", MsgBoxStyle.OkOnly)
                Exit Sub
            End If


            Dim Cpub As New ClsPub
            Dim ht As New Hashtable
            ht("FHTempID") = GB.m_TempID
            ht("FHBillID") = m_FID
            ht("m_ModifyRight") = m_ModifyRight
            ht("m_DeleteRight") = GB.m_TempID.ToString & "_004"
            ht("m_RightListDs") = m_RightListDs
            ht("m_RightGrandDs") = m_RightGrandDs
            ht("FHBillNo") = m_FNo
            Cpub.ShowFrom(Nothing, True, "FuJianGuanLi" & GB.m_TempID.ToString, -117, ht)


        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
        End Try
    End Sub
#Region "gb cmenu behart"
    ''' <summary>
    ''' Each header event below is forwarded to the same-named m_Trans handler with bCancel passed
    ''' ByRef, so the hook can cancel GB's default handling. Change events (checked, combo
    ''' selection, date value, text) also set m_ValueChanged.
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
        m_ValueChanged = True
        m_Trans.CheckedChange(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadComboboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadComboboxClick
        m_Trans.HeadComboboxClick(sender, e, bCancel)
    End Sub
    Private Sub GB_AEvHeadComboboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadComboboxLeave
        m_Trans.HeadComboboxLeave(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadComboboxSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadComboboxSelectedIndexChanged
        m_ValueChanged = True
        m_Trans.SelectedIndexChanged(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadDateTimePickGotFocus(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadDateTimePickGotFocus
    End Sub
    Private Sub GB_AEvHeadDateTimePickLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadDateTimePickLeave
        m_Trans.HeadDateTimePickLeave(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadDateTimePickValueChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadDateTimePickValueChanged
        ' A date value change only marks the form dirty; nothing is forwarded to the hook.
        m_ValueChanged = True
    End Sub

    Private Sub GB_AEvHeadLabelClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadLabelClick
        m_Trans.HeadLabelClick(sender, e, bCancel)
    End Sub
    Private Sub GB_AEvHeadPictureBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadPictureBoxClick
        m_Trans.HeadPictureBoxClick(sender, e, bCancel)
        ' A cancelled hook leaves the caption unchanged; otherwise the picture-box usage hint is
        ' appended to the base caption.
        If bCancel = True Then Exit Sub
        Me.Text = m_FDescription & "  鼠标右键添加图片，双击放大图片"
    End Sub
    Private Sub GB_AEvHeadPictureBoxDbClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadPictureBoxDbClick
        m_Trans.HeadPictureBoxdbClick(sender, e, bCancel)
    End Sub
    Private Sub GB_AEvHeadTeaxtboxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTeaxtboxkeypress
        m_Trans.HeadTextboxkeypress(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvheadTextboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvheadTextboxClick
        ' The hook runs first and its bCancel is not checked, so the caption hint below is always
        ' updated.
        m_Trans.headTextboxClick(sender, e, bCancel)
        Try
            ' When the clicked field has a SelItemCls, the caption shows a selection hint, with
            ' the longer variant when FUsedPinYin is 1. Otherwise the base caption is restored,
            ' but only if it differs, which avoids needless caption writes. Lookup errors are
            ' ignored.
            Dim ItemIndex As Integer = BaseFunction.GetCtlIndex(GB.m_Headcol, sender.name)
            If ItemIndex <> -1 Then
                If GB.m_Headcol(ItemIndex)("SelItemCls") <> "" Then
                    If GB.m_Headcol(ItemIndex)("FUsedPinYin") = 1 Then
                        Text = m_FDescription & "   双击 或 F7 或 输入名称拼音首字母选择基础资料"
                    Else
                        Text = m_FDescription & "   双击 或 F7 选择基础资料"

                    End If
                Else
                    If Not Text = m_FDescription Then
                        Text = m_FDescription
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub GB_AEvheadTextboxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvheadTextboxDoubleClick
        m_Trans.headTextboxDoubleClick(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextboxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxKeyDown
        m_Trans.HeadTextboxKeyDown(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxLeave
        m_Trans.HeadTextboxLeave(sender, e, bCancel)
    End Sub
    Private Sub GB_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxLeaveEnd
        m_Trans.HeadTextboxLeaveEnd(sender, e, bCancel)
    End Sub
    Private Sub GB_AEvHeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextChanged
        ' The flag is only ever raised here, never cleared.
        If Not m_ValueChanged Then
            m_ValueChanged = True
        End If
        m_Trans.HeadTextChanged(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextEnter
        m_Trans.HeadTextEnter(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextSelectItemBefore(ByVal Sender As System.Object, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles GB.AEvHeadTextSelectItemBefore
        ' Ht is ByRef, so the hook may replace the selection parameters before the selection runs.
        m_Trans.HeadTextSelectItemBefore(Sender, Ht, bCancel)
    End Sub
#End Region

    ''' <summary>
    ''' Turns the loaded record into an unsaved copy: number and id are cleared, the record is
    ''' marked new, the current user becomes biller, and any lock is lifted. FNo and FBiller are
    ''' written straight to GB rather than through the flag-preserving wrapper.
    ''' </summary>
    Public Sub CopyBill()
        Try
            m_FNo = ""
            m_FID = 0
            GB.SetHeadCtlText("FNo", "")
            m_IsNewRecord = True
            GB.SetHeadCtlText("FBiller", BaseFunction.GetUserName)
            If m_LockBill Then
                m_LockBill = False
                Me.lockbill(False)
            End If
            ' Each optional status group is reset only if its field exists in m_HeadCol: names are
            ' cleared and the ID fields are set to the fixed values 54, 50 and 56.
            If BaseFunction.GetCtlIndex(m_HeadCol, "FHClosed") <> -1 Then
                SetHeadCtlText("FHClosed", "")
                SetHeadCtlText("FHClosed_FHClosedID", "54")
                SetHeadCtlText("FHClosed_FName", "")
            End If
            If BaseFunction.GetCtlIndex(m_HeadCol, "FHChecker1") <> -1 Then
                SetHeadCtlText("FHChecker1", "")

                SetHeadCtlText("FHStatus", "")
                SetHeadCtlText("FHStatus_FName", "")
                SetHeadCtlText("FHStatus_FHStatusID", "50")
            End If

            If BaseFunction.GetCtlIndex(m_HeadCol, "FHChecker2") <> -1 Then
                SetHeadCtlText("FHChecker2", "")
            End If
            If BaseFunction.GetCtlIndex(m_HeadCol, "FHChecker3") <> -1 Then
                SetHeadCtlText("FHChecker3", "")
            End If
            If BaseFunction.GetCtlIndex(m_HeadCol, "FHZuoFei") <> -1 Then
                SetHeadCtlText("FHZuoFei", "")
                SetHeadCtlText("FHZuoFei_FHZuoFeiID", "56")
                SetHeadCtlText("FHZuoFei_FName", "")
            End If

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Refuses while the record is new or unsaved. Otherwise it loads, once, the BsSelBills rows
    ''' whose source type is this header template and whose FHSelected is 1, joined twice with
    ''' bstransaction to get the destination and source types. It then passes the record id and
    ''' these rows to ModPub.CreateBillByOneRow.
    ''' </summary>
    Private Sub CreateBill()
        Try

            Dim ht As New Hashtable
            Dim cl As New Collection
            If m_IsNewRecord Then
                BaseFunction.ShowMsgBox("单据已修改未保存，请先保存单据再生成", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If m_BsSelBillsDs Is Nothing Then
                Dim ssql As String = "select a.*,b.FType FDestBillType,b.FDescription,c.FType FSourBillType from BsSelBills a,bstransaction b,bstransaction c where a.FHDestType=b.fid " & _
                     " and a.FHSourType=c.fid and a.FHSourType=" & GB.m_TempID & " and a.FHSelected=1"
                m_BsSelBillsDs = BaseFunction.GetDataSet(ssql, "DefaultTable")
            End If
            ModPub.CreateBillByOneRow(m_FID, 0, GB.m_TempID, m_BsSelBillsDs, ht)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Appends " and a.fid=&lt;FID&gt;" to m_SQL. A found row marks an existing record, no row a
    ''' new one, and GB is filled in both cases before the tabs are reloaded. Errors are shown
    ''' without the critical icon.
    ''' </summary>
    Public Sub FillData(ByVal FID As Integer)


        Try
            Dim Ds As DataSet = BaseFunction.GetDataSet(m_SQL & " and a.fid=" & FID, "DefaultTable")

            If Ds.Tables(0).Rows.Count > 0 Then
                m_IsNewRecord = False
            Else
                m_IsNewRecord = True
            End If
            GB.FillData(Ds, 0)
            FillRelationData()
        Catch EX As Exception
            BaseFunction.ShowMsgBox(EX.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Restores the saved splitter position only when it is above 10, so a missing entry (Val of
    ''' empty is 0) or a tiny value such as 8 keeps the default, while 250 is applied.
    ''' </summary>
    Private Sub BaseTextTab_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            If CsTab.m_TabCol.Count = 0 Then
                SplitContainer1.SplitterDistance = SplitContainer1.Height
            Else

                Dim sp As Integer = Val(BaseFunction.GetIniFileInfo(m_Path, m_Section, "SplitterDistance" & m_TempID.ToString))
                If sp > 10 Then SplitContainer1.SplitterDistance = sp
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reloads every tab from the header's current data, pairing template row i with tab i-1 as
    ''' NewBillRelation does.
    ''' </summary>
    Public Sub FillRelationData()
        Try
            Dim TempID As Integer
            ' With no header data loaded, every tab with a non-empty SelFieldName is cleared:
            ' grids lose their table and other tabs are filled with Nothing.
            If GB.m_Ds Is Nothing Then

                For i As Integer = 1 To m_BsTemplateDs.Tables(0).Rows.Count - 1

                    Dim FsqlTable As String = m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName")

                    If FsqlTable <> "" Then

                        Dim FControl As Object = CsTab.GetControlCSGridView(TempID)

                        If Not FControl Is Nothing AndAlso FControl.GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then
                            FControl.DG.m_DataTable = Nothing
                        ElseIf Not FControl Is Nothing Then
                            FControl.FillData(Nothing, 0)
                        End If
                    End If
                    TempID = TempID + 1
                Next
                Exit Sub
            End If

            ' The key value comes from the header field named by the FPage "0" template row, read
            ' from the first row of GB.m_Ds.
            Dim FFieldName As String = BaseFunction.GetDsRowIndexValue(m_BsTemplateDs.Tables(0), "FPage", "0", "SelFieldName")
            Dim FFieldValue As String = BaseFunction.GetDsValue(GB.m_Ds, 0, FFieldName).ToString
            ' For each grid tab, every grid head column whose GetTextNo of MapName (separator "_")
            ' equals that of the template row's SelFieldName, and which has its own SelFieldName,
            ' is recorded. The record holds MapName and the header value of that SelFieldName. The
            ' list is stored in m_ParCol under "PelbeNorPreFillData" before any tab is filled.
            Dim PreCol As Collection = New Collection

            For i As Integer = 1 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                Dim FControl As Object = CsTab.GetControlCSGridView(i - 1)
                Dim FText As String = BaseFunction.GetTextNo(m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName"), "_")
                Dim TempID2 As Integer
                If Not FControl Is Nothing Then
                    If FControl.GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then

                        ' m_HeadCol is a Collection, so its items are indexed from 1.
                        For TempID2 = 1 To FControl.DG.m_HeadCol.Count


                            If BaseFunction.GetTextNo(FControl.DG.m_HeadCol.Item(TempID2)("MapName"), "_") = FText And FControl.DG.m_HeadCol.Item(TempID2)("SelFieldName") <> "" Then

                                Dim m_MapHt As New Hashtable
                                m_MapHt.Item("FiledName") = FControl.DG.m_HeadCol.Item(TempID2)("MapName")
                                m_MapHt.Item("FValue") = GB.m_Ds.Tables(0).Rows(0).Item(FControl.DG.m_HeadCol.Item(TempID2)("SelFieldName"))
                                PreCol.Add(m_MapHt)

                            End If
                        Next
                    End If
                End If
            Next

            m_ParCol.Item("PelbeNorPreFillData") = PreCol


            ' Second pass. Grid tabs are filtered on the column named by the row's SelFieldName; a
            ' missing column gives a message and that tab is left unfilled. Other tabs run their
            ' own m_SQL plus " and a.<field>='<value>'" with quotes doubled, so A'1 becomes
            ' 'A''1'.
            For i As Integer = 1 To m_BsTemplateDs.Tables(0).Rows.Count - 1

                Dim FsqlTable As String = m_BsTemplateDs.Tables(0).Rows(i).Item("SelFieldName")

                Dim FControl As Object = CsTab.GetControlCSGridView(TempID)
                If Not FControl Is Nothing AndAlso FControl.GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then
                    If Not FControl Is Nothing Then
                        Dim ColIndex As Integer = BaseFunction.GetCtlIndex(FControl.DG.m_HeadCol, FsqlTable)
                        If ColIndex = -1 Then
                            BaseFunction.ShowMsgBox("对应字段设置错误，单据上没有字段：" & FsqlTable, MsgBoxStyle.OkOnly)
                        End If


                        If FsqlTable <> "" And ColIndex <> -1 Then
                            Dim PackageFilter As Hashtable = New Hashtable
                            Dim FCol As Collection = New Collection
                            PackageFilter = FControl.PackageInitFileFilter()
                            ' If the tab's own filter package already has a Filter collection, the
                            ' key equality filter is inserted before its first item: [A, B]
                            ' becomes [key, A, B]. Otherwise a new collection is attached and the
                            ' filter is added to it.
                            If PackageFilter.Contains("Filter") Then '已经包括子Tab的过滤试图，所以不需要了
                                FCol = PackageFilter.Item("Filter")
                            Else
                                PackageFilter.Item("Filter") = FCol
                            End If
                            If FCol Is Nothing Then
                                FCol = New Collection
                            End If
                            If FCol.Count > 0 Then

                                FCol.Add(BaseFunction.PackageFilter(FControl.DG.m_HeadCol.Item(ColIndex)("HeadText"), "=", FFieldValue, FsqlTable, FControl.DG.m_HeadCol.Item(ColIndex)("ColType"), FControl.DG.m_HeadCol.Item(ColIndex)("SelItemCls"), FControl.DG.m_HeadCol.Item(ColIndex)("SelParentID"), FControl.DG.m_HeadCol.Item(ColIndex)("SelFieldName"), " and ", "", ""), , 1)

                            Else


                                FCol.Add(BaseFunction.PackageFilter(FControl.DG.m_HeadCol.Item(ColIndex)("HeadText"), "=", FFieldValue, FsqlTable, FControl.DG.m_HeadCol.Item(ColIndex)("ColType"), FControl.DG.m_HeadCol.Item(ColIndex)("SelItemCls"), FControl.DG.m_HeadCol.Item(ColIndex)("SelParentID"), FControl.DG.m_HeadCol.Item(ColIndex)("SelFieldName"), " and ", "", ""))


                            End If
                            FControl.FillData(PackageFilter)
                        End If
                    End If
                ElseIf Not FControl Is Nothing Then

                    ' Non-grid tabs are filled only when both the key value and the field name are
                    ' non-empty; otherwise they keep their previous contents.
                    If FFieldValue <> "" And FsqlTable <> "" Then
                        Dim ds As DataSet = BaseFunction.GetDataSet(FControl.m_SQL & " and a." & FsqlTable & "='" & Replace(FFieldValue, "'", "''") & "'", "DefaultTable")
                        FControl.FillData(ds, 0)
                    End If
                End If
                ' Advances for every template row, so TempID always equals i-1 and matches the tab
                ' order built in Run.
                TempID = TempID + 1
            Next
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
        End Try


    End Sub
End Class
