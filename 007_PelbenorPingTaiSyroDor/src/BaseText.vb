' Hosts a record-edit form driven by a template ID: `Run` loads the button, template and
' transaction datasets, fills the caption and size, pushes these settings into GB, runs it, and
' then loads the record for `m_FID`, locking it by status and rights. Toolbar clicks go through
' one dispatcher. It lets `m_Trans` (a `BaseTextEvent`) veto a click, enforces the login timeout,
' and then saves, adds, prints, checks, unchecks, copies, creates or opens attachments. Every
' header-control event raised by GB is forwarded to the matching `m_Trans` method with a shared
' `ByRef` cancel flag. The change events also set `m_ValueChanged`, which Exits and `AddNew` read
' to decide whether to offer a save, and which a successful save clears. Most properties store
' nothing locally and read or write the member of the same name on GB, so the form and GB always
' see the same values.
Option Strict Off

Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.DormeZo
Public Class BaseText
    Inherits BaseForm
    ''' <summary>
    ''' Dirty flag. The GB change handlers below set it. Load end, a successful `Save` and a
    ''' successful check or uncheck clear it. Exits and `AddNew` read it to decide whether to
    ''' prompt, and after a prompted save they read it again to tell whether the save worked.
    ''' </summary>
    Public m_ValueChanged As Boolean
    ''' <summary>
    ''' The setter writes the ID to three places: `m_RightTempID`, the base form's `m_TempID` and
    ''' `GB.m_TempID`. The getter reads only GB, so a value set on the base property alone is never
    ''' returned here.
    ''' </summary>
    Public Overloads Property m_TempID() As Integer
        Get
            Return GB.m_TempID
        End Get
        Set(ByVal Value As Integer)
            m_RightTempID = Value
            MyBase.m_TempID = Value
            GB.m_TempID = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the neighbouring properties this one has its own backing field. `Run` fills it from
    ''' the template when the caller left it `Nothing`, and the Word print path passes it as the
    ''' header description.
    ''' </summary>
    Private m_HeadColValue As Collection
    Public Property m_HeadCol() As Collection
        Get
            Return m_HeadColValue
        End Get
        Set(ByVal Value As Collection)
            m_HeadColValue = Value
        End Set
    End Property

    ''' <summary>
    ''' `Run` fills this from the transaction's `FHeadTable` column only when it is empty.
    ''' `UnCheckBill` queries this table to reread the status after an uncheck.
    ''' </summary>
    Public Overloads Property m_TableName() As String
        Get
            Return GB.m_TableName
        End Get
        Set(ByVal Value As String)
            GB.m_TableName = Value
        End Set
    End Property


    ''' <summary>
    ''' This and the following `Overloads` properties hold no state here. Each one forwards both get
    ''' and set to the same-named member of GB, so setting them before or after `Run` reaches GB
    ''' directly.
    ''' </summary>
    Public Overloads Property m_CmbDataSet() As DataSet
        Get
            Return GB.m_CmbDataSet
        End Get
        Set(ByVal Value As DataSet)
            GB.m_CmbDataSet = Value
        End Set
    End Property
    Public Overloads Property m_FNo() As String
        Get
            Return GB.m_FNo
        End Get
        Set(ByVal Value As String)
            GB.m_FNo = Value
        End Set
    End Property
    Public Overloads Property m_FID() As Integer
        Get
            Return GB.m_FID
        End Get
        Set(ByVal Value As Integer)
            GB.m_FID = Value
        End Set
    End Property

    Public Overloads Property m_ParentID() As Integer
        Get
            Return GB.m_ParentID
        End Get
        Set(ByVal Value As Integer)
            GB.m_ParentID = Value
        End Set
    End Property
    Public Overloads Property m_ParentFNo() As String
        Get
            Return GB.m_ParentFNo
        End Get
        Set(ByVal Value As String)
            GB.m_ParentFNo = Value
        End Set
    End Property
    Public Overloads Property m_ParCol() As Hashtable
        Get
            Return GB.m_ParCol
        End Get
        Set(ByVal Value As Hashtable)
            GB.m_ParCol = Value
        End Set
    End Property


    ''' <summary>
    ''' The Save button rebuilds this from scratch for transactions whose `FType` is -9, so a value
    ''' set by a caller is discarded in that case.
    ''' </summary>
    Public Overloads Property m_SaveSqlBefore() As String
        Get
            Return GB.m_SaveSqlBefore
        End Get
        Set(ByVal Value As String)
            GB.m_SaveSqlBefore = Value
        End Set
    End Property

    Public Overloads Property m_SaveSqlAfter() As String
        Get
            Return GB.m_SaveSqlAfter
        End Get
        Set(ByVal Value As String)
            GB.m_SaveSqlAfter = Value
        End Set
    End Property

    ''' <summary>
    ''' `Run` sets this to True when `m_FID` is 0 and to False when a row is loaded; a successful
    ''' `Save` also sets it to False. Printing, checking and `CreateBill` refuse to run while it is
    ''' True.
    ''' </summary>
    Public Overloads Property m_IsNewRecord() As Boolean
        Get
            Return GB.m_IsNewRecord
        End Get
        Set(ByVal Value As Boolean)
            GB.m_IsNewRecord = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before saving a transaction with `FType` -9: the `FID` of its first row becomes
    ''' the `FType` column of the `tgroup` row written on save.
    ''' </summary>
    Public m_ParentBsTransactionDs As DataSet
    ''' <summary>
    ''' Refreshed from `GB.m_Ds` after each successful save and set by `Run` when an existing record
    ''' is loaded. `Run` reads its first row for the row-level edit-right check.
    ''' </summary>
    Public m_Ds As DataSet
    ''' <summary>
    ''' Cached by `CreateBill` on first use, so rows added to `BsSelBills` after that are not seen
    ''' by this form instance.
    ''' </summary>
    Public m_BsSelBillsDs As DataSet
    ''' <summary>
    ''' Passed to `ExecEventFunction` on header text-box double-click. `ExecEventFunctionEx` uses
    ''' `m_Trans.m_EventDt` instead.
    ''' </summary>
    Public m_EventDt As DataTable

    ''' <summary>
    ''' `Run` sets this from the `FTaoDa` column. `PrintFile` refuses to print while it is empty and
    ''' resolves it to a file through `ModPub.GetPrintFile`.
    ''' </summary>
    Private m_FTaoDaFileNameValue As String
    Public Property m_FTaoDaFileName() As String
        Get
            Return m_FTaoDaFileNameValue
        End Get
        Set(ByVal Value As String)
            m_FTaoDaFileNameValue = Value

        End Set
    End Property


    Public Overloads Property m_LockBill() As Boolean
        Get
            Return GB.m_LockBill
        End Get
        Set(ByVal Value As Boolean)
            GB.m_LockBill = Value
        End Set
    End Property

    ''' <summary>
    ''' Makes the one-time block in `Run` execute once. It is set only after `GB.Run` finishes, so
    ''' an exception earlier in that block leaves it False and the next `Run` retries the whole
    ''' setup.
    ''' </summary>
    Private m_InitCtl As Boolean = False
    ''' <summary>
    ''' Receives every toolbar and header event and can cancel them. `Run` binds it to this form,
    ''' and `Load` may hand it to an externally loaded class.
    ''' </summary>
    Private m_Trans As New BaseTextEvent
    Private m_bFormat As Boolean
    Private m_bEnter As Boolean
    ''' <summary>
    ''' The Word print object is kept after printing so that `Timer1` can quit Word later. A preview
    ''' leaves it alive until the next print quits it.
    ''' </summary>
    Private m_PrintObj As Object  '打印类对象
    ''' <summary>
    ''' The base caption captured by `Run`. Hint handlers append text to it and restore it, so the
    ''' attachment count set in `Run` survives the hints.
    ''' </summary>
    Private m_FDescription As String
    ''' <summary>
    ''' Set True after every successful save and never cleared in this class.
    ''' </summary>
    Public m_HadUpdateData As Boolean
    ''' <summary>
    ''' Forwards an action to GB and turns any exception into a critical message box instead of
    ''' letting it escape the event.
    ''' </summary>
    Public Sub DoAction(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.GB.DoAction(sender, e)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Clears `m_bEnter` on activation; `Load` sets it back to True at its end.
    ''' </summary>
    Private Sub TextEdit_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            Me.m_bEnter = False
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Central toolbar dispatcher. It first resets and looks up the before/after SQL for the
    ''' clicked button, commits the pending text edit, and lets `m_Trans.ButtonClick` veto the
    ''' click. Several `Select` blocks then run in sequence on the same button name. Exits and a
    ''' login timeout return early, and the `lll` label lets a locked Save skip the middle block.
    ''' </summary>
    Private Sub BaseText_AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles Me.AEVTsItemClicked

        Me.m_SaveSqlAfter1 = ""    '在按钮事件中使用
        Me.m_SaveSqlBefore1 = ""   '在按钮事件中使用
        ' `GetBeforeAfterSQL` returns the before SQL and fills the after SQL through its last
        ' argument. `checkbill` and `UnCheckBill` wrap their update in this pair after
        ' substituting `#FID#`.
        m_SaveSqlBefore1 = ModPub.GetBeforeAfterSQL(Me.m_BsButtonDs.Tables(0), m_TempID, e.ClickedItem.Name, Me.m_SaveSqlAfter1)
        Me.GB.SetTextControlLeave()

        Me.m_Trans.ButtonClick(sender, e, bCancel)
        If bCancel = True Then Exit Sub
        Select Case e.ClickedItem.Name
            Case "Exits"
                Dim m_Result As MsgBoxResult
                ' When the bill is dirty the user chooses Yes, No or Cancel. On Yes, a
                ' `ToolStripButton` named "Save" is created and this handler is called
                ' recursively, so the save goes through the same lock check, before-save hook and
                ' `Save`. The form closes only if that save cleared `m_ValueChanged`. Cancel
                ' leaves the form open.
                If m_ValueChanged Then
                    m_Result = BaseFunction.ShowMsgBox("数据已修改，是否需要保存", MsgBoxStyle.YesNoCancel)
                    If m_Result = MsgBoxResult.Yes Then
                        Dim m_Temp As System.Windows.Forms.ToolStripItem
                        m_Temp = New System.Windows.Forms.ToolStripButton
                        m_Temp.Name = "Save"
                        Dim m_e As New System.Windows.Forms.ToolStripItemClickedEventArgs(m_Temp)
                        ' The recursive call repeats the button-SQL lookup for "Save", the
                        ' `m_Trans` veto and the login-timeout check before saving.
                        BaseText_AEVTsItemClicked(m_Temp, m_e, bCancel)
                        If m_ValueChanged Then
                            Exit Sub
                        Else
                            Me.Close()
                        End If

                    ElseIf m_Result = MsgBoxResult.No Then
                        Me.Close()
                    End If
                Else
                    Me.Close()
                End If
                Exit Sub
            Case Else

                ' Every button other than Exits checks the login timeout when `g_LeaveTime` is
                ' positive. Example: the last update is 10:00, `g_LeaveTime` is 30 and
                ' `g_SystemTime` is 10:31. Then 10:30 is earlier than 10:31, so this station's
                ' `bsdenglu` row is deleted and the action is blocked. At 10:29 the check passes
                ' and the stamp moves to 10:29.
                If g_LeaveTime > 0 Then

                    If Date.Compare(g_DengLuUpdateTime.AddMinutes(g_LeaveTime), g_SystemTime) < 0 Then
                        BaseFunction.ExecNoReturn(" delete from bsdenglu where fid=" & g_ZhanDianID)
                        BaseFunction.ShowMsgBox("您当前不在线，不能进行操作" & "时间" & g_DengLuUpdateTime.ToString & "时长" & g_LeaveTime.ToString, MsgBoxStyle.OkOnly)

                        Exit Sub
                    Else
                        g_DengLuUpdateTime = g_SystemTime
                    End If
                End If
        End Select


        Dim m_ht As Hashtable
        Dim m_ClsPub As ClsPub
        Select Case e.ClickedItem.Name
            Case "Save"
                ' A locked bill jumps to `lll`, which skips the save, add and print block. The
                ' later blocks match no case for "Save", so the only effect is the message.
                If m_LockBill Then
                    BaseFunction.ShowMsgBox("不能进行操作", MsgBoxStyle.OkOnly)
                    GoTo lll
                End If

                ' Commits text and combo-box edits before numbering and saving, so `SetFNo` and
                ' `Save` see the current control values.
                Me.GB.SetTextControlLeave()
                Me.GB.setComboBoxLeave()

                SetFNo()

                m_FID = GB.m_FID
                m_FNo = GB.m_FNo
                ' Uses the form's wrapper, which restores `m_ValueChanged`, so stamping the biller
                ' does not by itself mark the bill dirty.
                SetHeadCtlText("FBiller", BaseFunction.GetUserName)
                '增加组
                If Me.m_BsTransactionDs.Tables(0).Rows(0).Item("FType") = -9 Then
                    Me.m_SaveSqlBefore = ""
                    Me.m_SaveSqlBefore = Me.m_SaveSqlBefore & vbCrLf & "delete from tgroup where fid=" & Me.m_FID
                    Me.m_SaveSqlBefore = Me.m_SaveSqlBefore & vbCrLf & "insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(" & Me.m_FID & ",'" & Replace(Me.m_FNo, "'", "''") & "','" & Replace(Me.GB.Controls("FHName").Text, "'", "''") & "'," & Me.m_ParentBsTransactionDs.Tables(0).Rows(0).Item("FID") & "," & Me.m_ParentID & ",1)"
                End If
                ' The before-save hook can set the same `ByRef` `bCancel`. When it does, `Save` is
                ' skipped and `m_ValueChanged` stays True, which is what the Exits and `AddNew`
                ' prompts test.
                Me.m_Trans.SaveBefor(sender, e, bCancel)
                If Not bCancel Then
                    Me.Save()
                End If

            Case "Add"
                Me.AddNew()

            ' Delete and Setup have no action in this handler.
            Case "Delete"

            Case "Setup"
            Case "PrintPreView"
                ' 1 means preview and 0 means print. After a print, `Timer1` fires in 5 seconds to
                ' quit Word. It starts even when `PrintFile` returned early or used Excel, in
                ' which case the tick finds no Word object and does nothing.
                PrintFile(1)
            Case "Print"
                PrintFile(0)
                Timer1.Interval = 5000
                Timer1.Start()
            Case Else
        End Select



' Reached both by falling through and by the locked-Save jump. Copy, Create and attachments are
' not blocked by the lock.
lll:    Select Case e.ClickedItem.Name
            Case "FuJian"
                ShowFuJian()
            Case "Copy"
                CopyBill()
            Case "Create"
                CreateBill()
        End Select
        Select Case e.ClickedItem.Name
            Case "Check"
                ' Check and uncheck each require their own right code, tested against the
                ' right-list and grant datasets before any work.
                If Not CheckRightEx(Me.m_CheckBillRight, Me.m_RightListDs, m_RightGrandDs) Then
                    Exit Sub
                End If
                checkbill()
            Case "UnCheck"
                If Not CheckRightEx(Me.m_UnCheckBillRight, Me.m_RightListDs, m_RightGrandDs) Then
                    Exit Sub
                End If
                UnCheckBill()
            ' Opens the "<form name>Edit" form with a copy of the transaction dataset whose
            ' first-row `FType` is set to -2. Because it is a copy, this form's own dataset keeps
            ' its `FType`. The template dataset is shared, not copied.
            Case "Import"
                m_ClsPub = New ClsPub
                m_ht = New Hashtable
                m_ht("BsTransactionDs") = Me.m_BsTransactionDs.Copy
                m_ht("BsTemplateDs") = Me.m_BsTemplateDs
                m_ht("BsTransactionDs").Tables(0).Rows(0)("FType") = -2
                m_ClsPub.ShowEdit(Me.Name & "Edit", Me.m_TempID, 0, m_ht)
        End Select
    End Sub

    Private Sub BaseText_AutoSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AutoSizeChanged

    End Sub

    ''' <summary>
    ''' Notifies `m_Trans` after the form has closed.
    ''' </summary>
    Private Sub TextEdit_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.m_Trans.BillClosed(sender, e)
    End Sub

    Private Sub frmBaseBill_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' If the transaction names an assembly file (`FTransPosEdit`), it is loaded from the
    ''' application path. The type named in `FTransNameEdit` is instantiated and unwrapped, and
    ''' `init` is called late-bound with `m_Trans`, which `Option Strict Off` permits.
    ''' `m_ValueChanged` is cleared afterwards, so change events fired while the controls are filled
    ''' do not make a freshly opened bill dirty.
    ''' </summary>
    Private Sub frmBaseBill_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim m_Class As Object
            Dim m_ds As DataSet
            m_ds = Me.m_BsTransactionDs
            If Not m_ds Is Nothing Then
                If m_ds.Tables(0).Rows.Count > 0 Then
                    If m_ds.Tables(0).Rows(0).Item("FTransPosEdit") <> "" Then
                        Dim Item As System.Runtime.Remoting.ObjectHandle
                        Item = Activator.CreateInstanceFrom(GetAppPath() & "\" & m_ds.Tables(0).Rows(0).Item("FTransPosEdit"), m_ds.Tables(0).Rows(0).Item("FTransNameEdit"))
                        m_Class = Item.Unwrap()
                        m_Class.init(m_Trans)
                    End If
                End If
            End If
            Me.m_Trans.FormLoadEnd()
            m_ValueChanged = False
            Me.m_bEnter = True
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Case-insensitive linear search of GB's controls by `Name`. It returns the first match's
    ''' position or -1; for example, "fno" finds a control named "FNo".
    ''' </summary>
    Public Function GetHeadCtlIndex(ByVal FName As String) As Integer
        Dim i As Integer
        For i = 0 To GB.Controls.Count - 1
            If GB.Controls(i).Name.ToLower = FName.ToLower Then
                Return i
            End If
        Next
        Return -1

    End Function

    Public Function GetHeadText(ByVal FName As String) As String
        GetHeadText = Me.GB.GetHeadText(FName)
    End Function

    Public Function GetLabelText(ByVal FName As String) As String
        GetLabelText = Me.GB.GetLabelText(FName)
    End Function



    Public Sub SetFNo()
        Me.GB.SetFNo()
    End Sub

    ''' <summary>
    ''' Same prompt pattern as Exits. On Yes, a synthesized Save click is sent, and a new record
    ''' starts only if it was not cancelled and it cleared the dirty flag. No discards the edits,
    ''' and Cancel does nothing. Each new record is followed by `m_Trans.NewBillEnd`.
    ''' </summary>
    Public Sub AddNew()
        Dim m_Result As MsgBoxResult

        If m_ValueChanged Then
            Dim m_cancel As Boolean
            m_Result = BaseFunction.ShowMsgBox("数据已修改，是否需要保存", MsgBoxStyle.YesNoCancel)
            If m_Result = MsgBoxResult.Yes Then
                Dim m_Temp As System.Windows.Forms.ToolStripItem
                m_Temp = New System.Windows.Forms.ToolStripButton
                m_Temp.Name = "Save"
                Dim m_e As New System.Windows.Forms.ToolStripItemClickedEventArgs(m_Temp)
                BaseText_AEVTsItemClicked(m_Temp, m_e, m_cancel)
                If m_cancel Then Exit Sub

                If Not m_ValueChanged Then
                    GB.AddNew()
                    Me.m_Trans.NewBillEnd()
                End If

            ElseIf m_Result = MsgBoxResult.No Then
                GB.AddNew()
                m_Trans.NewBillEnd()
            End If
        Else
            GB.AddNew()
            m_Trans.NewBillEnd()
        End If

    End Sub

    Public Sub lockbill(ByVal bLock As Boolean)
        Me.GB.lockbill(bLock)
    End Sub
    ''' <summary>
    ''' The local variable shadows the field and snapshots the dirty flag before GB writes the
    ''' value. The `Finally` block restores the flag, so programmatic writes never mark the bill
    ''' dirty even if a change handler fires. Exceptions from GB are swallowed.
    ''' </summary>
    Public Sub SetHeadCtlText(ByVal Fkey As String, ByVal FText As String)
        Dim m_ValueChanged As Boolean = Me.m_ValueChanged
        Try
            Me.GB.SetHeadCtlText(Fkey, FText)
        Catch ex As Exception
        Finally
            Me.m_ValueChanged = m_ValueChanged
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Reads the template's `bsbutton` rows ordered by `fid`. With 8 or more rows, rows 0–3 are
    ''' shown or hidden by `FHInEdit` (0 hides), and rows from index 8 on are added as new buttons
    ''' when `FHInEdit` is 1. Rows 4–7 are untouched; for example, with 10 rows, rows 0–3 are
    ''' toggled and rows 8 and 9 are candidates.
    ''' </summary>
    Private Sub AddDataBaseButton()
        Try
            Dim m_SQLStr As String
            Dim m_ds As DataSet
            Dim i As Integer
            Dim m_Count As Integer
            m_Count = 8
            '修改为将所有按钮均显示，将不可见的加入List中，操作时，如果能找到，则执行动作，否则不执行
            m_SQLStr = "select * from bsbutton where fhtype=" & GB.m_TempID & " order by fid"
            m_ds = BaseFunction.GetDataSet(m_SQLStr, "DefaultTable")

            If Not m_ds Is Nothing Then
                If m_ds.Tables(0).Rows.Count > m_Count - 1 Then
                    For i = 0 To 3
                        If GetDsValue(m_ds, i, "FHInEdit") = 0 Then
                            Me.SetButtonVisible(CStr(GetDsValue(m_ds, i, "FHName")), False)
                        Else
                            Me.SetButtonVisible(CStr(GetDsValue(m_ds, i, "FHName")), True)
                        End If

                    Next
                End If
                If m_ds.Tables(0).Rows.Count > m_Count Then
                    For i = m_Count To m_ds.Tables(0).Rows.Count - 1
                        If GetDsValue(m_ds, i, "FHInEdit") = 1 Then
                            Me.AddButton(GetDsValue(m_ds, i, "FHName"), GetDsValue(m_ds, i, "FHKey"))
                        End If

                    Next
                End If
            End If

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when `GB.Save` returns True. Then the record is no longer new, the dirty flag
    ''' clears, GB's dataset is adopted, and `SaveEnd` runs with an empty `Hashtable`. On False
    ''' nothing changes, so callers that test `m_ValueChanged` treat the save as failed.
    ''' </summary>
    Public Sub Save()
        Try
            If Me.GB.Save Then
                m_HadUpdateData = True
                m_IsNewRecord = False
                m_ValueChanged = False
                Dim m_ht As New Hashtable
                Me.m_Ds = Me.GB.m_Ds
                Me.m_Trans.SaveEnd(m_ht)
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try


    End Sub

    ''' <summary>
    ''' Guards run in this order: print right, template name set, GB has data, record already saved.
    ''' An empty resolved file name ends quietly.
    ''' </summary>
    Private Sub PrintFile(ByVal FType As Integer)
        If Not BaseFunction.CheckRightEx(Me.m_PrintRight, Me.m_RightListDs, m_RightGrandDs) Then
            Exit Sub
        End If


        If Me.m_FTaoDaFileName = "" Then
            BaseFunction.ShowMsgBox("还没有指定套打模板，请先指定模板", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        If Me.GB.m_Ds Is Nothing Then
            BaseFunction.ShowMsgBox("请保存数据后再打印", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        If m_IsNewRecord Then
            BaseFunction.ShowMsgBox("请保存数据后再打印", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        Dim SQL As String
        Dim m_FileName As String
        m_FileName = ModPub.GetPrintFile(m_FTaoDaFileName)
        If m_FileName.Trim = "" Then
            Exit Sub
        End If

        ' Any file whose lower-cased name lacks ".doc" goes to Excel. For example, "Bill.XLS" goes
        ' to Excel, while "Bill.DOCX" becomes "bill.docx", contains ".doc" and goes to Word.
        If m_FileName.ToLower.IndexOf(".doc") = -1 Then
            '按Excel处理
            PrintTaoDaExcel(m_FileName, FType, m_FID)
            Exit Sub
        End If

        ' While a print waits for Timer1 to quit Word, further Word prints return silently. The
        ' object a preview leaves (preview does not start the timer) is quit here instead.
        If Not m_PrintObj Is Nothing AndAlso Timer1.Enabled Then Exit Sub
        If Not m_PrintObj Is Nothing Then m_PrintObj.QuitWord()


        ' `m_SqlBefore` starts as the column name "FHBeforeSQL" and is passed to
        ' `ExecReturnNoName`. Afterwards it is used as the query for the header description. The
        ' Word path looks up the Print button row with `FHInQuery=2`; the Excel path uses 1.
        Dim m_SqlBefore As String = "FHBeforeSQL"
        SQL = BaseFunction.ExecReturnNoName("select * from bsbutton where fhtype=" & Me.m_TempID & " and FHKey='Print' and FHInQuery=2", "FHAfterSql", m_SqlBefore)   '处理套打问题
        ' A new Word object is created for every print. The document is opened in preview mode
        ' when `FType` is 1.
        m_PrintObj = New Pelbenor.PingTai.SelvaBex.TaoDaWord
        m_PrintObj.m_TemLateName = m_FileName
        m_PrintObj.OpenWord()
        If FType = 1 Then
            m_PrintObj.OpenDoc(True)
        Else
            m_PrintObj.OpenDoc(False)
        End If


        ' With no custom SQL, fills from GB's dataset and this form's `m_HeadCol`. Otherwise
        ' global parameters and `#FID#` are substituted first; for example, with `m_FID` = 7,
        ' "…where fid=#FID#" becomes "…where fid=7".
        If SQL.Trim = "" Then
            m_PrintObj.FillDate(Me.GB.m_Ds, Me.m_HeadCol)
        Else
            SQL = ReplaceglobalPar(SQL, Me.m_TempID)  '例如"select * from vcontact where fid=#FID#"用单据主表的一个表头字段
            SQL = Replace(SQL, "#FID#", Me.m_FID)
            m_PrintObj.FillDate(BaseFunction.GetDataSet(SQL, "DefaultTable"), BaseFunction.PackageHeadTextEx(BaseFunction.GetDataSet(m_SqlBefore, "DefaultTable")))
        End If


        If FType = 1 Then
            m_PrintObj.PrintPreview()
        Else
            m_PrintObj.PrintDoc()
        End If

    End Sub

    ''' <summary>
    ''' Same custom-SQL rule as the Word path, but with `FHInQuery=1`, and the default header comes
    ''' from `GB.m_HeadCol` rather than the form's. `PrintRows` and `BeginRow` are both 0. Excel is
    ''' disposed in `Finally` even if printing throws, and the exception then leaves this method.
    ''' </summary>
    Private Sub PrintTaoDaExcel(ByVal PrintFileName As String, ByVal FType As Integer, ByVal FID As Integer)
        Dim m_ds As DataSet
        Dim m_HeadCol As Collection

        Dim m_Param As New Hashtable    '增加打印参数控制

        Dim SQL As String
        Dim m_SqlBefore As String = "FHBeforeSQL"
        SQL = BaseFunction.ExecReturnNoName("select * from bsbutton where fhtype=" & Me.m_TempID & " and FHKey='Print' and FHInQuery=1", "FHAfterSql", m_SqlBefore)   '处理套打问题


        If SQL.Trim = "" Then
            m_ds = Me.GB.m_Ds
            m_HeadCol = Me.GB.m_HeadCol
        Else
            SQL = ReplaceglobalPar(SQL, Me.m_TempID)  '例如"select * from vcontact where fid=#FID#"用单据主表的一个表头字段
            SQL = Replace(SQL, "#FID#", Me.m_FID)
            m_ds = BaseFunction.GetDataSet(SQL, "DefaultTable")
            m_HeadCol = BaseFunction.PackageHeadTextEx(BaseFunction.GetDataSet(m_SqlBefore, "DefaultTable"))
        End If

        Dim m_ClsTaoDaExcel As New TaoDaExcel
        m_ClsTaoDaExcel.m_TempFileName = PrintFileName
        m_Param("PrintRows") = 0
        m_Param("BeginRow") = 0  '从第一行开始打印
        Try
            m_ClsTaoDaExcel.PrintByExcelEx(m_ds, Nothing, m_HeadCol, Nothing, m_Param, "")
            If FType = 0 Then
                m_ClsTaoDaExcel.Print()
            Else
                m_ClsTaoDaExcel.PrintPreview()
            End If
        Finally
            m_ClsTaoDaExcel.DisposeExcel()
        End Try

    End Sub
    ''' <summary>
    ''' Call after setting `m_TempID`, `m_FID` and optional preset datasets. `m_BillLoading` stays
    ''' True while the form is filled and is reset at the end or on error.
    ''' </summary>
    Public Sub Run()
        Try
            Dim m_BsSelBillsSQL As String
            Dim m_ds As DataSet
            Dim i As Integer

            InitRun()
            Me.m_BillLoading = True
            ' One-time setup. Buttons come from `m_BsButtonDs` (`FHInQuery=2`, ordered by
            ' `FHIndex`), falling back to `g_ButtonDs_112` when the query returns no rows. The
            ' template, transaction and header collection are fetched only if the caller did not
            ' preset them.
            If Not m_InitCtl Then
                '第一次运行，初始化按钮，单据类初始化
                If m_BsButtonDs Is Nothing Then
                    m_BsButtonDs = BaseFunction.GetDataSet("select * from bsbutton where FHInQuery=2 and fhtype=" & m_TempID & "  order by FHIndex ", "DefaultTable")
                End If
                If m_BsButtonDs.Tables(0).Rows.Count = 0 Then
                    Me.AddButton(g_ButtonDs_112)
                Else
                    Me.AddButton(m_BsButtonDs)
                End If
                m_Trans.m_Bill = Me
                Me.m_Trans.m_EventDt = GetEventDatable(Me.m_TempID)

                '取得表头信息集

                If m_BsTemplateDs Is Nothing Then
                    m_BsTemplateDs = BaseFunction.GetBsTemplate(Me.GB.m_TempID)
                End If

                If m_BsTransactionDs Is Nothing Then
                    m_BsTransactionDs = BaseFunction.GetBsTransaction(Me.GB.m_TempID)
                End If

                If m_HeadCol Is Nothing Then
                    m_HeadCol = BaseFunction.PackageHeadTextEx(m_BsTemplateDs, 0, 1)
                End If

                GB.m_RightDataRow = m_RightDataRow


                '初始化数据
                m_ds = m_BsTransactionDs
                Dim m_Str As String
                ' The caption is the form name, "|", the attachment count and the attachment
                ' label. For example, "Order" with 3 attachments gives "Order|3" followed by the
                ' label. The count uses `m_FID` as it is at the first `Run` and is not refreshed
                ' later.
                m_Str = ExecReturnName("select count(*) A from BsFuJianGuanLi where FHTempID=" & m_TempID & " and FHBillID=" & m_FID, "A")
                Me.Text = m_ds.Tables(0).Rows(0).Item("FFormName") & "|" & m_Str & "附件"
                m_FDescription = Me.Text
                If m_TableName.Length = 0 Then
                    m_TableName = m_ds.Tables(0).Rows(0).Item("FHeadTable")
                End If
                m_FTaoDaFileName = m_ds.Tables(0).Rows(0).Item("FTaoDa")

                ' A positive stored height resizes the form to the stored height and width. A
                ' value of 0 keeps the designer size.
                If m_ds.Tables(0).Rows(0).Item("FFormHeight") > 0 Then
                    Me.m_bFormat = True
                    Me.Height = CInt(m_ds.Tables(0).Rows(0).Item("FFormHeight"))
                    Me.Width = CInt(m_ds.Tables(0).Rows(0).Item("FFormWidth"))
                End If
                ' The template ID is appended to the section once, because this runs only inside
                ' the one-time block; for example, "X" with ID 12 becomes "X12".
                Me.m_Section = Me.m_Section & Me.m_TempID.ToString

                ' GB must receive the datasets, IDs and parameters before `GB.Run`, which reads
                ' them.
                Me.GB.m_BsTransactionDs = Me.m_BsTransactionDs
                Me.GB.m_BsTemplateDs = Me.m_BsTemplateDs
                Me.GB.m_TempID = Me.GB.m_TempID
                Me.GB.m_FID = Me.m_FID
                Me.GB.m_ParCol = m_ParCol
                GB.Run()
                m_InitCtl = True
            End If


            ' The select SQL is built from the template only when the caller gave none, and is
            ' handed to GB on every `Run`.
            If m_SQL = "" Then
                Dim m_Ht As Hashtable
                m_Ht = New Hashtable
                m_Ht("BsTransactionDs") = Me.m_BsTransactionDs
                m_Ht("BsTemplateDs") = Me.m_BsTemplateDs
                m_SQL = BaseFunction.GetSelectSQLByTemplateIDEx(Me.GB.m_TempID, 0, m_Ht)
            End If
            Me.GB.m_SQL = m_SQL
            If m_FID = 0 Then
                Me.m_IsNewRecord = True
            Else
                ' " and a.fid=" is appended, so `m_SQL` must already contain a `WHERE` clause and
                ' alias the head table as `a`.
                m_ds = BaseFunction.GetDataSet(m_SQL & " and a.fid=" & m_FID, m_TableName)
                Me.m_Ds = m_ds
                If Not m_ds Is Nothing Then
                    If m_ds.Tables(0).Rows.Count > 0 Then
                        Me.m_IsNewRecord = False
                        ' The status, void and closed checks run in sequence. Each applies only if
                        ' the header has that field, and the later ones are skipped once the bill
                        ' is locked. "51" is the status value `checkbill` writes after a
                        ' successful check, so checked bills open locked.
                        If BaseFunction.GetCtlIndex(m_HeadCol, "FHStatus_FHStatusID") <> -1 Then
                            If BaseFunction.GetDsValue(m_ds, 0, "FHStatus_FHStatusID").ToString = "51" Then
                                lockbill(True)
                            End If
                        End If
                        If Not m_LockBill Then
                            If BaseFunction.GetCtlIndex(m_HeadCol, "FHZuoFei_FHZuoFeiID") <> -1 Then
                                If BaseFunction.GetDsValue(m_ds, 0, "FHZuoFei_FHZuoFeiID") = "57" Then
                                    lockbill(True)
                                End If
                            End If
                        End If

                        If Not m_LockBill Then
                            If BaseFunction.GetCtlIndex(m_HeadCol, "FHClosed_FHClosedID") <> -1 Then
                                If BaseFunction.GetDsValue(m_ds, 0, "FHClosed_FHClosedID") = "55" Then
                                    lockbill(True)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' `And` evaluates both sides. The parent ID is written through the wrapper, so it does
            ' not mark the bill dirty.
            If Me.m_ParentID <> 0 And BaseFunction.GetCtlIndex(m_HeadCol, "FParentID") >= 0 Then
                Me.GB.m_ParentID = Me.m_ParentID
                Me.SetHeadCtlText("FParentID", Me.m_ParentID.ToString)
            End If

            Me.GB.m_ParentFNo = Me.m_ParentFNo

            '有生成
            m_BsSelBillsSQL = "select * from BsSelBills where FHSourType=" & m_TempID & " and FHSelected=1"
            If BaseFunction.ExecReturnRowCount(m_BsSelBillsSQL) > 0 Then
                Me.SetButtonVisible("Create", True)
            End If
            m_BillLoading = False

            ' An existing record is locked when the user lacks the modify right or when the
            ' row-level edit check on the loaded row fails.
            If Not Me.m_IsNewRecord Then
                If Not BaseFunction.CheckRightEx(Me.m_ModifyRight, Me.m_RightListDs, m_RightGrandDs, False) Then
                    lockbill(True)
                End If
                If Not BaseFunction.CheckRightRowEdit(m_Ds.Tables(0).Rows(0), Me.m_TempID, Me.m_BsTemplateDs, Me.m_RightDataRow, Nothing) Then
                    lockbill(True)
                End If

            End If
            ' For `FType` -6, a user without the add-new right loses the Add button, and a new
            ' record is locked as well.
            If Me.m_BsTransactionDs.Tables(0).Rows(0).Item("FType") = -6 Then
                If Not BaseFunction.CheckRightEx(Me.m_AddNewRightNo, Me.m_RightListDs, m_RightGrandDs, False) Then
                    Me.SetButtonVisible("Add", False)
                    If m_IsNewRecord Then
                        lockbill(True)
                    End If

                End If
            End If
            ' The header collection is 1-based. Check and uncheck appear only when `FHChecker1` is
            ' present and visible.
            For i = 1 To Me.GB.m_Headcol.Count
                If Me.GB.m_Headcol.Item(i)("MapName") = "FHChecker1" And Me.GB.m_Headcol.Item(i)("Visible") = 1 Then
                    Me.SetButtonVisible("check", True)
                    Me.SetButtonVisible("uncheck", True)
                End If
            Next

        Catch ex As Exception
            ' Resets the loading flag on failure so that later events are not treated as part of
            ' loading.
            Me.m_BillLoading = False
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SetHeadCtlEnable(ByVal Fkey As String, ByVal FEnable As Boolean)
        Me.GB.SetHeadCtlEnable(Fkey, FEnable)
    End Sub


    ''' <summary>
    ''' Quits Word, drops the print object and stops the timer. If the object is already `Nothing`,
    ''' the timer keeps ticking every 5 seconds and each tick does nothing.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try

            If Not m_PrintObj Is Nothing Then
                m_PrintObj.QuitWord()
                m_PrintObj = Nothing
                Timer1.Stop()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Requires a saved bill. The delete right is built as "&lt;template ID&gt;_004" and the
    ''' attachment form as "FuJianGuanLi&lt;template ID&gt;"; for example, template 12 gives
    ''' "12_004" and "FuJianGuanLi12".
    ''' </summary>
    Private Sub ShowFuJian()
        Try
            If m_FID = 0 Then
                BaseFunction.ShowMsgBox("必须先保存单据", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim ClsPub As New ClsPub
            Dim m_ht As New Hashtable
            m_ht("FHTempID") = GB.m_TempID
            m_ht("FHBillID") = Me.m_FID
            m_ht("m_ModifyRight") = Me.m_ModifyRight
            m_ht("m_DeleteRight") = CStr(GB.m_TempID) & "_004"
            m_ht("m_RightListDs") = Me.m_RightListDs
            m_ht("m_RightGrandDs") = Me.m_RightGrandDs
            m_ht("FHBillNo") = Me.m_FNo
            ClsPub.ShowFrom(Nothing, True, "FuJianGuanLi" & CStr(GB.m_TempID), -117, m_ht)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Every GB header handler below forwards to the matching `m_Trans` method with the same
    ''' `bCancel`. The change handlers set `m_ValueChanged` before forwarding, so the flag is set
    ''' even if `m_Trans` cancels.
    ''' </summary>
    Private Sub GB_AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles GB.AEvCMenuItemClicked
        Me.m_Trans.HeadCMenuItemClicked(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadButtonClick
        Me.m_Trans.HeadButtonClick(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadCheckBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadCheckBoxClick
        Me.m_Trans.HeadCheckBoxClick(sender, e, bCancel)
    End Sub


    Private Sub GB_AEvHeadCheckedChange(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadCheckedChange
        Me.m_ValueChanged = True
        Me.m_Trans.CheckedChange(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadComboboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadComboboxClick
        Me.m_Trans.HeadComboboxClick(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadComboboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadComboboxLeave
        Me.m_Trans.HeadComboboxLeave(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadComboboxSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadComboboxSelectedIndexChanged
        Me.m_ValueChanged = True
        Me.m_Trans.SelectedIndexChanged(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadDateTimePickGotFocus(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadDateTimePickGotFocus
    End Sub

    Private Sub GB_AEvHeadDateTimePickLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadDateTimePickLeave
        Me.m_Trans.HeadDateTimePickLeave(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadDateTimePickValueChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadDateTimePickValueChanged
        Me.m_ValueChanged = True
    End Sub

    Private Sub GB_AEvHeadLabelClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadLabelClick
        Me.m_Trans.HeadLabelClick(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' The picture hint is appended to the base caption only when `m_Trans` did not cancel.
    ''' </summary>
    Private Sub GB_AEvHeadPictureBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadPictureBoxClick
        Me.m_Trans.HeadPictureBoxClick(sender, e, bCancel)
        If bCancel Then Exit Sub
        Me.Text = Me.m_FDescription & "  鼠标右键添加图片，双击放大图片"
    End Sub

    Private Sub GB_AEvHeadPictureBoxDbClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadPictureBoxDbClick
        Me.m_Trans.HeadPictureBoxdbClick(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTeaxtboxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTeaxtboxkeypress
        Me.m_Trans.HeadTextboxkeypress(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' `m_Trans` runs first, then the caption hint is chosen from the header entry whose name
    ''' matches the clicked control. A non-empty `SelItemCls` shows a selection hint, with the
    ''' pinyin variant when `FUsedPinYin` is 1; otherwise the base caption is restored. Errors are
    ''' ignored.
    ''' </summary>
    Private Sub GB_AEvheadTextboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvheadTextboxClick
        Me.m_Trans.headTextboxClick(sender, e, bCancel)
        Dim i As Integer
        Try
            i = GetCtlIndex(Me.GB.m_Headcol, CStr(sender.name))
            If i <> -1 Then
                If Me.GB.m_Headcol.Item(i)("SelItemCls") <> "" Then
                    If Me.GB.m_Headcol.Item(i)("FUsedPinYin") = 1 Then
                        Me.Text = Me.m_FDescription & "   双击 或 F7 或 输入名称拼音首字母选择基础资料"
                    Else
                        Me.Text = Me.m_FDescription & "   双击 或 F7 选择基础资料"
                    End If
                ElseIf Me.Text <> Me.m_FDescription Then
                    Me.Text = Me.m_FDescription
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub GB_AEvheadTextboxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvheadTextboxDoubleClick
        ' The configured event function runs before `m_Trans`, and `m_Trans` is called whatever
        ' `bCancel` became.
        ExecEventFunction("AEvheadTextboxDoubleClick", Me.m_EventDt, sender, e, Me, Nothing, bCancel)
        Me.m_Trans.headTextboxDoubleClick(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextboxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxKeyDown
        Me.m_Trans.HeadTextboxKeyDown(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxLeave
        Me.m_Trans.HeadTextboxLeave(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextboxLeaveEnd
        Me.m_Trans.HeadTextboxLeaveEnd(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextChanged
        If Me.m_ValueChanged = False Then
            Me.m_ValueChanged = True
        End If
        Me.m_Trans.HeadTextChanged(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles GB.AEvHeadTextEnter
        Me.m_Trans.HeadTextEnter(sender, e, bCancel)
    End Sub

    Private Sub GB_AEvHeadTextSelectItemBefore(ByVal Sender As Object, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles GB.AEvHeadTextSelectItemBefore
        Me.m_Trans.HeadTextSelectItemBefore(Sender, Ht, bCancel)
    End Sub

    ''' <summary>
    ''' Turns the shown bill into a new unsaved one that keeps the other header values: number and
    ''' ID are cleared, the biller is stamped, and any lock is lifted. The closed, check and void
    ''' fields that exist are reset, with their ID fields set to 54, 50 and 56. `FNo` and `FBiller`
    ''' are written through GB directly, not through the wrapper that preserves `m_ValueChanged`.
    ''' </summary>
    Public Sub CopyBill()
        Try
            Me.m_FNo = ""
            Me.m_FID = 0
            Me.GB.SetHeadCtlText("FNo", "")
            m_IsNewRecord = True
            Me.GB.SetHeadCtlText("FBiller", BaseFunction.GetUserName)
            '关闭，作废，审核，
            If m_LockBill Then
                ' The property clears GB's lock flag, and `lockbill(False)` then releases the
                ' controls.
                m_LockBill = False
                lockbill(False)
            End If
            '关闭
            If GetCtlIndex(m_HeadCol, "FHClosed") <> -1 Then
                SetHeadCtlText("FHClosed", "")
                SetHeadCtlText("FHClosed_FHClosedID", "54")
                SetHeadCtlText("FHClosed_FName", "")
            End If
            '链里审核
            If GetCtlIndex(m_HeadCol, "FHChecker1") <> -1 Then
                SetHeadCtlText("FHChecker1", "")
                SetHeadCtlText("FHStatus", "")
                SetHeadCtlText("FHStatus_FName", "")
                SetHeadCtlText("FHStatus_FHStatusID", "50")
            End If
            If GetCtlIndex(m_HeadCol, "FHChecker2") <> -1 Then
                SetHeadCtlText("FHChecker2", "")
            End If
            If GetCtlIndex(m_HeadCol, "FHChecker3") <> -1 Then
                SetHeadCtlText("FHChecker3", "")
            End If

            If GetCtlIndex(m_HeadCol, "FHZuoFei") <> -1 Then
                SetHeadCtlText("FHZuoFei", "")
                SetHeadCtlText("FHZuoFei_FHZuoFeiID", "56")
                SetHeadCtlText("FHZuoFei_FName", "")
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Requires a saved bill. The selection rows join `BsSelBills` with `bstransaction` twice, to
    ''' get the destination and source types, filtered to this template as source and selected rows.
    ''' The bill is then created from this `FID` with an empty selection table.
    ''' </summary>
    Private Sub CreateBill()
        Try
            Dim m_SelItems As Hashtable
            m_SelItems = New Hashtable
            Dim m_col As New Collection
            If Me.m_IsNewRecord Then
                BaseFunction.ShowMsgBox("单据已修改未保存，请先保存单据再生成", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If Me.m_BsSelBillsDs Is Nothing Then
                Dim SQL As String
                SQL = "select a.*,b.FType FDestBillType,b.FDescription,c.FType FSourBillType from BsSelBills a,bstransaction b,bstransaction c where a.FHDestType=b.fid " & _
                        " and a.FHSourType=c.fid" & _
                        " and a.FHSourType=" & Me.m_TempID & " and a.FHSelected=1"
                Me.m_BsSelBillsDs = BaseFunction.GetDataSet(SQL, "DefaultTable")
            End If
            ModPub.CreateBillByOneRow(Me.m_FID, 0, Me.m_TempID, Me.m_BsSelBillsDs, m_SelItems)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Requires a saved bill. `CheckBill` fills `m_Ht` with `UpDateSQL`, `FLevel` and `FieldName`;
    ''' an empty `UpDateSQL` exits silently. Otherwise the button's before SQL, the update and the
    ''' after SQL run as one batch. The message type is -31, -32 or -33 for levels 0–2 and stays 0
    ''' for any other level. The header is stamped and locked only if the bill was not already
    ''' locked.
    ''' </summary>
    Public Sub checkbill()
        Try
            Dim m_Ht As Hashtable
            Dim m_CheckFunction As New CheckFunction
            '1生成sql语句
            If Me.m_FID = 0 Or Me.m_IsNewRecord Then
                BaseFunction.ShowMsgBox("请先保存再审核", MsgBoxStyle.Critical)
                Exit Sub
            End If

            Dim m_fType As Integer

            m_Ht = New Hashtable
            m_Ht("FieldName") = ""
            m_Ht("BsTransaction") = Me.m_BsTransactionDs
            m_Ht("BsTemplate") = Me.m_BsTemplateDs
            m_CheckFunction.CheckBill(m_TempID, Me.m_FID, m_Ht)

            '函数执行成功后，Sql语句会存放在Updatesql变量中，变量会根据审核的不同而不一样。应程序要求添加字段FieldName，显示更新的字段
            If m_Ht("UpDateSQL") <> "" Then
                Dim m_SaveSqlBefore As String
                Dim m_SaveSqlAfter As String
                m_SaveSqlBefore = ReplaceParaWithValue(Me.m_SaveSqlBefore1)
                m_SaveSqlAfter = ReplaceParaWithValue(Me.m_SaveSqlAfter1)
                BaseFunction.ExecNoReturn(m_SaveSqlBefore & vbCrLf & m_Ht("UpDateSQL") & vbCrLf & vbCrLf & m_SaveSqlAfter)

                Dim m_Msg As New Msg
                If m_Ht("FLevel") = 0 Then
                    m_fType = -31
                ElseIf m_Ht("FLevel") = 1 Then
                    m_fType = -32
                ElseIf m_Ht("FLevel") = 2 Then
                    m_fType = -33
                End If
                m_Msg.SaveMsg(Me.m_FID, m_TempID, m_fType, Me.m_FNo, Me.m_FDescription, m_Ht)
            Else
                Exit Sub
            End If


            BaseFunction.ShowMsgBox("审核成功", MsgBoxStyle.OkOnly)
            If Not Me.m_LockBill Then
                Me.GB.SetHeadCtlText(CStr(m_Ht("FieldName")), BaseFunction.GetUserName)
                lockbill(True)
                Me.GB.SetHeadCtlText("FHStatus", ModPub.Get_Check_Close_ZuoFei_FNo(51))
                Me.GB.SetHeadCtlText("FHStatus_FName", ModPub.Get_Check_Close_ZuoFei_FName(51))
                Me.GB.SetHeadCtlText("FHStatus_FHStatusID", "51")

                Me.m_ValueChanged = False
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Checks only `m_FID`, not `m_IsNewRecord`, and then runs the same batch as `checkbill`.
    ''' Afterwards the status is reread from the head table. The form unlocks and resets the fields
    ''' to 50 only if the status is no longer "51"; if it is still "51", the form stays locked.
    ''' </summary>
    Private Sub UnCheckBill()
        Try
            Dim m_Ht As Hashtable
            Dim m_CheckFunction As New CheckFunction
            '1生成sql语句
            If Me.m_FID = 0 Then
                BaseFunction.ShowMsgBox("请先保存再反审核", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            Dim m_fType As Integer

            m_Ht = New Hashtable
            m_Ht("FieldName") = ""
            m_Ht("BsTransaction") = Me.m_BsTransactionDs
            m_Ht("BsTemplate") = Me.m_BsTemplateDs
            m_CheckFunction.UnCheckBill(Me.m_TempID, Me.m_FID, m_Ht)

            '函数执行成功后，Sql语句会存放在Updatesql变量中，变量会根据审核的不同而不一样。应程序要求添加字段FieldName，显示更新的字段
            If m_Ht("UpDateSQL") <> "" Then
                Dim m_SaveSqlBefore As String
                Dim m_SaveSqlAfter As String
                m_SaveSqlBefore = ReplaceParaWithValue(Me.m_SaveSqlBefore1)
                m_SaveSqlAfter = ReplaceParaWithValue(Me.m_SaveSqlAfter1)
                BaseFunction.ExecNoReturn(m_SaveSqlBefore & vbCrLf & m_Ht("UpDateSQL") & vbCrLf & vbCrLf & m_SaveSqlAfter)

                Dim m_Msg As New Msg
                If m_Ht("FLevel") = 0 Then
                    m_fType = -31
                ElseIf m_Ht("FLevel") = 1 Then
                    m_fType = -32
                ElseIf m_Ht("FLevel") = 2 Then
                    m_fType = -33
                End If
                m_Msg.SaveMsg(Me.m_FID, m_TempID, m_fType, Me.m_FNo, Me.m_FDescription, m_Ht)
            Else
                Exit Sub
            End If


            BaseFunction.ShowMsgBox("反审核成功", MsgBoxStyle.OkOnly)
            Dim m_str As String
            m_str = "select * from " & Me.m_TableName & " where fid=" & Me.m_FID
            If BaseFunction.ExecReturnName(m_str, "FHStatusID") <> "51" Then

                lockbill(False)
                Me.GB.SetHeadCtlText(CStr(m_Ht("FieldName")), "")
                Me.GB.SetHeadCtlText("FHStatus", "")
                Me.GB.SetHeadCtlText("FHStatus_FName", "")
                Me.GB.SetHeadCtlText("FHStatus_FHStatusID", "50")

                Me.m_ValueChanged = False
            End If

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces every `#FID#` with the current `m_FID`; for example, "…where fid=#FID#" with ID 42
    ''' becomes "…where fid=42". Any exception returns the input unchanged.
    ''' </summary>
    Private Function ReplaceParaWithValue(ByVal SQL As String) As String
        Try
            SQL = Replace(SQL, "#FID#", Me.m_FID)
            ReplaceParaWithValue = SQL
        Catch ex As Exception
            ReplaceParaWithValue = SQL
        End Try
    End Function

    ''' <summary>
    ''' Runs the configured event function for `EventName` against the event table that `Run` loaded
    ''' into `m_Trans`, passing this form as the bill.
    ''' </summary>
    Public Sub ExecEventFunctionEx(ByVal EventName As String, ByVal Sender As Object, ByVal e As Object, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        ModPub.ExecEventFunction(EventName, Me.m_Trans.m_EventDt, Sender, e, Me, Nothing, bCancel)
    End Sub


End Class
