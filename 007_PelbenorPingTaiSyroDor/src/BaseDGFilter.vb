' A grid editing form loads its template, transaction and button definitions by template id,
' builds the DG grid's columns from them and, when m_FID is set, loads that record into the grid.
' Each toolbar click goes first to the m_Trans event relay, which can cancel it. It then passes an
' idle-login check before being sent to save, add, setup, delete, import or SQL defined in the
' database for that button. Save builds one SQL batch from the grid's insert and update SQL, wraps
' it in before and after SQL, and runs it. Grid and menu events go straight on to m_Trans. The
' Load handler looks for a plugin in m_BsTransactionDs, so it finds one only if Run has already
' filled that dataset.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.DormeZo
Imports PelbeNor.PingTai.ListGrid
Imports Pelbenor.PingTai.ElsaNix
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.FormConfig


Public Class BaseDG
    Inherits BaseForm
    ''' <summary>
    ''' Backing field for m_Ds; read back by GetDsValue when the status columns are checked.
    ''' </summary>
    Private m_DataSet As DataSet
    Public m_FPage As Integer = 0
    Public m_PrimaryKeyIsIdentity As Integer = 0
    ''' <summary>
    ''' Hub for plugin code: Run sets its m_Bill to this form, and each handler hands it the event
    ''' with a ByRef cancel flag so plugin code can stop the default action.
    ''' </summary>
    Private m_Trans As New BaseDGEvent
    Private m_bEnter As Boolean
    ''' <summary>
    ''' Holds the grid's active text box editing control, or Nothing when focus enters any other
    ''' control type.
    ''' </summary>
    Private m_DgGridTextObject As Object

    ''' <summary>
    ''' Setting the dataset binds its first table to the grid and may lock the grid. Read-only is
    ''' set when the first row has FHStatus 51, FHZuoFei 57 or FHClosed 55, each checked only if
    ''' that column is in m_HeadCol and the grid is still editable. The setter never clears
    ''' ReadOnly, so a grid locked earlier stays locked.
    ''' </summary>
    Public Property m_Ds() As DataSet
        Get
            Return m_DataSet
        End Get
        Set(ByVal value As DataSet)
            m_DataSet = value
            DG.m_DataTable = value.Tables(0)
            Dim CtlIndex As Integer
            CtlIndex = GetCtlIndex(DG.m_HeadCol, "FHStatus_FHStatusID")
            If CtlIndex <> -1 Then
                If GetDsValue(m_DataSet, 0, "FHStatus_FHStatusID").ToString = "51" Then
                    DG.ReadOnly = True
                End If
            End If

            If Not DG.ReadOnly Then
                CtlIndex = GetCtlIndex(DG.m_HeadCol, "FHZuoFei_FHZuoFeiID")
                If CtlIndex <> -1 Then
                    If GetDsValue(m_DataSet, 0, "FHZuoFei_FHZuoFeiID") = "57" Then
                        DG.ReadOnly = True
                    End If
                End If
            End If

            If Not DG.ReadOnly Then
                CtlIndex = GetCtlIndex(DG.m_HeadCol, "FHClosed_FHClosedID")
                If CtlIndex <> -1 Then
                    If GetDsValue(m_DataSet, 0, "FHClosed_FHClosedID") = "55" Then
                        DG.ReadOnly = True
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' -1 means the setting has not been read yet; CheckFNameUnique loads it once from system item
    ''' "01" and caches it, and 0 turns the check off.
    ''' </summary>
    Private m_CheckFNameUnique As Integer = -1
    Private Sub BaseEdit_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

    End Sub
    ''' <summary>
    ''' Order matters: the plugin may cancel first, and Exits closes the form before the login check
    ''' runs, so closing is never blocked by the timeout.
    ''' </summary>
    Private Sub BaseDG_AEVTsItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles MyBase.AEVTsItemClicked
        m_Trans.ButtonClick(sender, e, bCancel)
        If bCancel Then Exit Sub
        If e.ClickedItem.Name = "Exits" Then
            Me.Close()
            Exit Sub
        End If
        ' Idle timeout: with g_LeaveTime 30 and the last update at minute 0, a click at minute 31
        ' deletes this station's bsdenglu row and is refused. An earlier click renews
        ' g_DengLuUpdateTime from g_SystemTime.
        If g_LeaveTime > 0 Then
            If g_DengLuUpdateTime.AddMinutes(g_LeaveTime) < Now() Then
                ExecNoReturn(" delete from bsdenglu where fid=" & g_ZhanDianID)
                ShowMsgBox("您当前不在线，不能进行操作时间" & g_DengLuUpdateTime.ToString() & "时长" & g_LeaveTime.ToString(), MsgBoxStyle.OkOnly)
                Exit Sub
            Else
                g_DengLuUpdateTime = g_SystemTime
            End If
        End If
        ' The before and after SQL for this template and button name are worked out on every
        ' click, because both save and ExecDataBaseSQL read m_SaveSqlBefore1 and m_SaveSqlAfter1.
        m_SaveSqlBefore1 = GetBeforeAfterSQL(m_BsButtonDs.Tables(0), m_TempID, e.ClickedItem.Name, m_SaveSqlAfter1)
        Select Case e.ClickedItem.Name
            Case "Save"
                If DG.ReadOnly = True Then
                    ShowMsgBox("只读状态不能保存", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                ' Ends the grid edit so a value still being typed is committed before numbers are
                ' rolled up and SQL is generated.
                DG.EndDGEdit()
                DG.SetFNoRollUp(m_ParentFNo)
                ' Checks run in order: modify right, then the name-uniqueness prompts, then the
                ' plugin's SaveBefor, and any of them can stop the save.
                If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                If CheckFNameUnique() = False Then Exit Sub
                m_Trans.SaveBefor(sender, e, bCancel)
                If bCancel = False Then Call save()
            Case "Add"
                If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                ' Add clears the grid and makes it editable, so a record locked by the status
                ' checks can be replaced with a blank one.
                DG.ReadOnly = False
                DG.m_DataTable = Nothing
            Case "Setup"
                ' Column setup is stored under form name plus template id, the same key Run uses
                ' to restore column order, visibility and width.
                FormSetUp(Me.Name & m_TempID, DG.m_HeadCol)
                DG.SetGDColIndex(Me.Name & m_TempID)
                DG.SetDGColVisible(Me.Name & m_TempID)
            Case "Delete"
                ' Delete and Import do nothing, without a message, on a read-only grid.
                If DG.ReadOnly Then Exit Sub
                If CheckRightEx(m_DeleteRight, m_RightListDs, m_RightGrandDs) = False Then Exit Sub
                Call delete()
            Case "Import"
                If DG.ReadOnly Then Exit Sub
                Call ImportsDataFromExcel()
            Case Else
                ' Any other button runs the SQL defined for it in the database.
                Call ExecDataBaseSQL(m_TempID, e.ClickedItem.Name)
        End Select
    End Sub
    Private Sub BaseEdit_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Saves widths under the key that SetColWidth in Run reads back.
        DG.SaveColWidth(Me.Name & m_TempID.ToString(), "ColWidth")
    End Sub

    Private Sub frmBaseQueryEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '运行用户自定义的代码
            Dim bsTransactionDs As DataSet
            bsTransactionDs = m_BsTransactionDs

            ' AndAlso stops at the first false test, so an empty transaction table is never
            ' indexed at row 0.
            If bsTransactionDs IsNot Nothing AndAlso _
               bsTransactionDs.Tables(0).Rows.Count > 0 AndAlso _
               bsTransactionDs.Tables(0).Rows(0).Item("FTransPosEdit") <> "" Then

                ' The plugin assembly path is relative to the application folder, and
                ' FTransNameEdit names the type to create from it.
                Dim TransPosStr As String = Pelbenor.PingTai.BaseFunction.GetAppPath() & "\" & bsTransactionDs.Tables(0).Rows(0).Item("FTransPosEdit")
                Dim ObjectHandle As System.Runtime.Remoting.ObjectHandle = _
                Activator.CreateInstanceFrom(TransPosStr, bsTransactionDs.Tables(0).Rows(0).Item("FTransNameEdit"))
                Dim bo As Object = ObjectHandle.Unwrap()
                ' The plugin object is late-bound, and init hands it m_Trans so it can handle this
                ' form's events.
                bo.init(m_Trans)
            End If

            m_Trans.FormLoadEnd()
            m_bEnter = False
            ' Centres the form on the primary monitor only where it fits: with a 1920-wide screen
            ' and an 800-wide form, Left becomes 560, while a wider form keeps its position.
            If (System.Windows.Forms.SystemInformation.PrimaryMonitorSize.Width - Me.Width) / 2 > 0 Then
                Me.Left = CInt((System.Windows.Forms.SystemInformation.PrimaryMonitorSize.Width - Me.Width) / 2)
            End If
            If (System.Windows.Forms.SystemInformation.PrimaryMonitorSize.Height - Me.Height) / 2 > 0 Then
                Me.Top = CInt((System.Windows.Forms.SystemInformation.PrimaryMonitorSize.Height - Me.Height) / 2)
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the form up. m_BillLoading stays True until Finally resets it, even on error. Any
    ''' exception silently skips the remaining setup steps.
    ''' </summary>
    Public Sub Run()
        Try
            InitRun()
            m_BillLoading = True
            m_Trans.m_Bill = Me
            m_Trans.m_EventDt = ModPub.GetEventDatable(m_TempID)

            DG.m_TempID = m_TempID
            If m_BsTransactionDs Is Nothing Then
                DG.m_TableName = GetBsTransaction(m_TempID).Tables(0).Rows(0).Item("FHeadTable")
            Else
                DG.m_TableName = m_BsTransactionDs.Tables(0).Rows(0).Item("FHeadTable")
            End If

            ' A preset template is kept. Otherwise, if the template takes its head text from a
            ' base item (id not 0), it is replaced by the template derived from that item.
            If m_BsTemplateDs Is Nothing Then
                m_BsTemplateDs = GetBsTemplate(m_TempID)
                m_FHHeadTextFromBaseItemTempID = ModPub.FHHeadTextFromBaseItem(m_BsTemplateDs.Tables(0), m_FHHeadTextFromBaseItemMapName)
                If m_FHHeadTextFromBaseItemTempID <> 0 Then
                    m_BsTemplateDs = SetDataRight(ModPub.GetFHHeadTextFromBaseItem(m_TempID, m_FHHeadTextFromBaseItemTempID, m_FHHeadTextFromBaseItemMapName, 0))
                End If
            End If

            If m_BsTransactionDs Is Nothing Then
                m_BsTransactionDs = GetBsTransaction(m_TempID)
            End If
            If m_BsButtonDs Is Nothing Then
                m_BsButtonDs = GetDataSet("select * from bsbutton where FHInQuery=2 and fhtype=" & m_TempID, "DefaultTable")
            End If

            ' With no bsbutton rows for this template in the FHInQuery=2 set, the shared default
            ' button set g_ButtonDs_114 is used.
            If m_BsButtonDs.Tables(0).Rows.Count = 0 Then
                AddButton(g_ButtonDs_114)
            Else
                AddButton(m_BsButtonDs)
            End If

            ' The grid needs both datasets and its head columns before DG.InitRun, and the saved
            ' layout is applied only after that.
            DG.m_BsTemplateDs = m_BsTemplateDs
            DG.m_BsTransactionDs = m_BsTransactionDs

            DG.m_HeadCol = PackageHeadTextEx(m_BsTemplateDs)

            DG.InitRun()

            DG.SetGDColIndex(Me.Name & DG.m_TempID)
            DG.SetDGColVisible(Me.Name & DG.m_TempID)
            DG.SetColWidth(Me.Name & DG.m_TempID, "ColWidth")

            ' The template's select SQL gets " and a.fid=" appended, so it must end inside a WHERE
            ' clause that uses alias a. Assigning m_Ds also applies the read-only status checks.
            If m_FID > 0 Then
                Dim sql As String
                Dim bsh As New Hashtable
                bsh("BsTransactionDs") = m_BsTransactionDs
                bsh("BsTemplateDs") = m_BsTemplateDs
                sql = GetSelectSQLByTemplateIDEx(m_TempID, 0, bsh) & " and a.fid=" & m_FID
                m_Ds = GetDataSet(sql, "DefaultTable")
                DG.m_DataTable = m_Ds.Tables(0)
            End If

            Me.Text = m_BsTransactionDs.Tables(0).Rows(0).Item("FFormName")
            ' The import button is shown only when the transaction names an import template.
            If m_BsTransactionDs.Tables(0).Rows(0).Item("FHDaoRuTempID") <> 0 Then
                SetButtonVisible("导入", True)
            End If
        Catch ex As Exception
            Exit Sub
        Finally
            m_BillLoading = False
        End Try
    End Sub

    Public m_ParentFNo As String
    ''' <summary>
    ''' When not 0, save writes this id into every table row whose fparentid is still 0.
    ''' </summary>
    Public m_ParentID As Integer
    ''' <summary>
    ''' Caller-supplied SQL that save places outermost, around all other statements.
    ''' </summary>
    Public m_SaveSqlBefore As String = ""
    Public m_SaveSqlAfter As String = ""
    ''' <summary>
    ''' When not 0, save generates no grid SQL and therefore saves nothing.
    ''' </summary>
    Public m_FHHeadTextFromBaseItemTempID As Integer
    Public m_FHHeadTextFromBaseItemMapName As String
    Public m_FHBillTypeID As Integer
    ''' <summary>
    ''' Set True after a successful save.
    ''' </summary>
    Public m_HadUpdateData As Boolean

    Private Sub delete()
        Try
            ' Any failure in the grid delete becomes a plain message box.
            DG.DeleteRow(-1)
        Catch ex As Exception
            ShowMsgBox("删除数据出错", MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Final batch order: m_SaveSqlBefore, the button's before SQL, grid insert/update SQL, the
    ''' parent-id update, the pinyin updates, the button's after SQL, then m_SaveSqlAfter. All of it
    ''' runs in one ExecNoReturn call.
    ''' </summary>
    Private Sub save()
        Dim SQL As String
        Dim Row As Integer
        Dim SQLBase As String
        Dim bsh As Hashtable
        Try
            SQL = ""
            If m_FHHeadTextFromBaseItemTempID = 0 Then
                ' New rows (FID 0) take their ids from bsmaxid before the SQL is built.
                If GetCtlIndex(DG.m_HeadCol, "FID") <> -1 Then DG.SetFIDRollUp()
                SQL = DG.GetInsertUpdateSQL()
            End If
            ' With no grid changes the save stops here quietly, so none of the before or after SQL
            ' runs.
            If SQL = "" Then Exit Sub

            If m_ParentID <> 0 Then
                SQL = SQL & vbCrLf & "update " & DG.m_TableName & " set fparentid=" & m_ParentID & " where fparentid=0"
            End If

            ' For FType -1 the pinyin column is refreshed for each saved row. The loop ends at
            ' Rows.Count - 2 to skip the grid's trailing new row, so with 4 grid rows, rows 0 to 2
            ' are updated.
            If m_BsTransactionDs.Tables(0).Rows(0).Item("FType") = -1 Then
                For Row = 0 To DG.Rows.Count - 2
                    SQL = SQL & vbCrLf & "update " & DG.m_TableName & " set FHNamePingYin=dbo.f_GetPy(FHName) where fid=" & Val(DG.GetGridCellValue(Row, "FID"))
                Next
            End If

            '解决在调试情况下，业务流程图保存时，流程图“保存“ 前，”保存“后，按钮不执行SQL，流程图” 保存“前按钮有效、保存后，按钮无效的问题！
            m_SaveSqlBefore1 = SetSysEventData(m_SaveSqlBefore1)
            m_SaveSqlAfter1 = SetSysEventData(m_SaveSqlAfter1)
            ' "-1" or empty means no SQL. #FID# takes the form's m_FID, not a per-row id, and
            ' SetSysEventData has already expanded the all-id token.
            If m_SaveSqlBefore1 <> "-1" And m_SaveSqlBefore1 <> "" Then
                SQLBase = Replace(m_SaveSqlBefore1, "#FID#", m_FID)
                SQL = SQLBase & vbCrLf & SQL
            End If
            If m_SaveSqlAfter1 <> "-1" And m_SaveSqlAfter1 <> "" Then
                SQLBase = Replace(m_SaveSqlAfter1, "#FID#", m_FID)
                SQL = SQL & vbCrLf & SQLBase
            End If

            ' Caller SQL wraps everything, including the button SQL.
            If m_SaveSqlBefore <> "" Then
                SQL = m_SaveSqlBefore & vbCrLf & SQL
            End If
            If m_SaveSqlAfter <> "" Then
                SQL = SQL & vbCrLf & m_SaveSqlAfter
            End If

            bsh = New Hashtable
            If SQL <> "" Then
                ' After success the plugin gets SaveEnd with OK True. The grid then marks its rows
                ' as stored, and if that fails the form closes because the grid no longer matches
                ' the database.
                ExecNoReturn(SQL)
                m_HadUpdateData = True
                ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
                bsh("OK") = True
                m_Trans.SaveEnd(bsh)
                If DG.SetFInDB() = -1 Then
                    ShowMsgBox("数据已经保存，但是程序遇到意外错误需要关闭", MsgBoxStyle.OkOnly)
                    Me.Close()
                    Exit Sub
                End If
            Else
                ShowMsgBox("没有数据需要保存", MsgBoxStyle.OkOnly)
                bsh("OK") = False
                m_Trans.SaveEnd(bsh)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub DG_AEvCMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles DG.AEvCMenuItemClicked
        ' Passes the context menu click to the plugin unchanged, and bCancel flows back through
        ' ByRef.
        m_Trans.CMenuItemClicked(sender, e, bCancel)
    End Sub

    Private Sub DG_AEvDGCellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGCellEnter
        If DG.m_DisableSetDValue Then
        Else
        End If
    End Sub

    Private Sub DG_AEvDGCellValidatedBefore(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGCellValidatedBefore
        m_Trans.DGCellValidatedBefore(sender, e, bCancel)
    End Sub

    Private Sub DG_AEvDGCellValidatedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGCellValidatedEnd
        m_Trans.DGCellValidatedEnd(sender, e, bCancel)
    End Sub

    ''' <summary>
    ''' RowEnter is a standard grid event with no cancel, so the plugin's cancel flag is discarded.
    ''' </summary>
    Private Sub DG_AEvDGRowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DG.RowEnter
        Dim bCancel As Boolean
        m_Trans.DGRowEnter(sender, e, bCancel)
    End Sub
    Private Sub DG_AEvDGSelectItemBefore(ByVal Sender As Object, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles DG.AEvDGSelectItemBefore
        m_Trans.DGSelectItemBefore(Sender, Ht, bCancel)
    End Sub

    Private Sub DG_AEvDGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextBoxKeyDown
        m_Trans.DGTextBoxKeyDown(sender, e, bCancel)
    End Sub

    Private Sub DG_AEvDGTextBoxkeypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextBoxkeypress
        m_Trans.DGTextBoxkeypress(sender, e, bCancel)
    End Sub
    Private Sub DG_AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextDoubleClick
        m_Trans.DGTextDoubleClick(sender, e, bCancel)
    End Sub

    Private Sub DG_AEvDGTextEnter(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextEnter
        ' The type is compared by full name, so only the standard DataGridView text box editor is
        ' kept.
        If sender.GetType().ToString() <> "System.Windows.Forms.DataGridViewTextBoxEditingControl" Then
            m_DgGridTextObject = Nothing
        Else
            m_DgGridTextObject = sender
        End If
        If m_bEnter = False Then
            m_bEnter = True
        End If
    End Sub

    '添加数据库中定义的按钮
    Private Sub AddDataBaseButton()
        Dim ds As DataSet
        Dim row As Integer
        Dim ss As String
        Dim InitButtonCount As Integer
        Try
            InitButtonCount = 8
            ss = "select * from bsbutton where fhtype=" & m_TempID & " order by fid"
            ds = GetDataSet(ss, "DefaultTable")
            If ds Is Nothing Then Exit Sub
            If ds.Tables(0).Rows.Count > InitButtonCount - 1 Then
                For row = 0 To 3
                    If GetDsValue(ds, row, "FHInEdit") = 0 Then
                        SetButtonVisible(GetDsValue(ds, row, "FHName"), False)
                    Else
                        SetButtonVisible(GetDsValue(ds, row, "FHName"), True)
                    End If
                Next
            End If
            If ds.Tables(0).Rows.Count > InitButtonCount Then
                For row = InitButtonCount To ds.Tables(0).Rows.Count - 1
                    If GetDsValue(ds, row, "FHInEdit") = 1 Then
                        Me.AddButton(GetDsValue(ds, row, "FHName"), GetDsValue(ds, row, "FHKey"))
                    End If
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '执行位于数据中bsbutton中的按钮
    Private Sub ExecDataBaseSQL(ByVal FType As Integer, ByVal FKey As String)
        Try
            Dim sql As String
            Dim sqlAfter As String
            Dim ButtonType As Integer
            sql = ""
            sql = m_SaveSqlBefore1
            sqlAfter = m_SaveSqlAfter1
            If sql = "-1" Then sql = ""
            If sqlAfter = "-1" Then sqlAfter = ""
            If sql = "" And sqlAfter = "" Then Exit Sub
            sql = sql & vbCrLf & sqlAfter
            If sql <> "" Then
                sql = Replace(sql, "#FID", Val(DG.GetGridCurrentRowCellValue("FID")))
                If (sql.IndexOf("#FEINDEX") > 0) Then
                    sql = Replace(sql, "#FEINDEX", Val(DG.GetGridCurrentRowCellValue("FEIndex")))
                End If
                ButtonType = Val(GetDsRowIndexValue(m_BsButtonDs.Tables(0), "FHKey", FKey, "FHFillData"))
                If ButtonType = 1 Then
                    DG.m_DataTable = GetDataSet(sql, "DefaultTable").Tables(0)
                Else
                    ExecNoReturn(sql)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '检查数据的FNAME必须唯一
    Private Function CheckFNameUnique() As Boolean
        Dim tsql As String
        Dim FName As String
        Dim row As Integer
        Dim srow As Integer
        Try
            ' Uniqueness applies only to FType -1 transactions, with the system setting on and an
            ' FHName column present; otherwise the save goes ahead.
            If m_BsTransactionDs.Tables(0).Rows(0).Item("FType") <> -1 Then Return True
            If m_CheckFNameUnique = -1 Then
                m_CheckFNameUnique = Val(GetSysItem("01", 0))
            End If
            If m_CheckFNameUnique = 0 Then Return True
            If GetCtlIndex(DG.m_HeadCol, "FHName") = -1 Then Return True
            '检查网格里面是否有重复
            For row = 0 To DG.RowCount - 2
                ' Compares each pair of rows, leaving out the grid's trailing new row, and ignores
                ' surrounding spaces. The rows shown are zero-based, so duplicates in the first
                ' and third rows are reported as 0 and 2. Answering No at any prompt cancels the
                ' save.
                FName = DG.GetGridCellValue(row, "FHName").Trim
                For srow = row + 1 To DG.RowCount - 2
                    If FName = DG.GetGridCellValue(srow, "FHName").Trim Then
                        If ShowMsgBox("第" & row.ToString & "行和第" & srow.ToString & "行的名称重复,是否继续", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return False
                    End If
                Next
            Next
            '检查是否与数据库中记录重复
            For row = 0 To DG.RowCount - 2
                ' Excludes the row's own FID so a saved record does not match itself, and doubles
                ' single quotes in the name before building the SQL.
                tsql = "select * from " & DG.m_TableName & " where fhname='" & DG.GetGridCellValue(row, "FHName").Trim.Replace("'", "''") & "' and fid<>" & Val(DG.GetGridCellValue(row, "FID"))
                If ExecReturnRowCount(tsql) > 0 Then
                    If ShowMsgBox("第" & row.ToString & "行的名称与数据库中的记录重复,是否继续", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return False
                End If
            Next
            Return True
        Catch ex As Exception
            ' Any error during the check blocks the save.
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Private Sub ImportsDataFromExcel()
        Dim a_IsStop As Boolean
        Try
            Dim m_ImportFromExcel As New ImportFromExcel
            Dim ds As DataSet
            ' The import starts from an empty dataset shaped like the grid's head columns. Excel
            ' rows are read through the import template's head text, then their values are matched
            ' to the grid's columns.
            ds = GetEmptyDataset(m_Trans.m_Bill.DG.m_HeadCol, "")
            ds = m_ImportFromExcel.ImportFromExcel(PackageHeadTextEx(m_BsTransactionDs.Tables(0).Rows(0).Item("FHDaoRuTempID")), ds, "")
            ds = m_ImportFromExcel.SetDataSetValues(m_Trans.m_Bill.DG.m_HeadCol, ds)
            ' The plugin can inspect or replace the imported data and stop the import before the
            ' grid changes.
            m_Trans.ImportDataEnd(ds, a_IsStop)
            If a_IsStop Then Exit Sub
            ' The grid is made read-only while its table is swapped, then editable again.
            m_Trans.m_Bill.DG.ReadOnly = True
            If ds Is Nothing Then
                m_Trans.m_Bill.DG.m_DataTable = Nothing
            Else
                m_Trans.m_Bill.DG.m_DataTable = ds.Tables(0)
            End If
            m_Trans.m_Bill.DG.ReadOnly = False
            m_ImportFromExcel = Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the all-id token with every grid FID as a list that starts with 0, so it is never
    ''' empty: FIDs 12, blank and 15 give "(0,12,15)". Blank SQL or any error returns "", which
    ''' callers treat as no SQL.
    ''' </summary>
    Public Function SetSysEventData(ByVal SQL As String) As String
        Try
            Dim lCollection As Collection
            Dim row As Integer
            Dim ss As String
            If SQL.Trim = "" Then Return ""
            If SQL.IndexOf("#PelbeNor.PingTai.GetAllID#") <> -1 Then
                lCollection = DG.GetOneColumnData("FID")
                ss = "(0"
                For row = 1 To lCollection.Count
                    ' The collection is 1-based, and blank FIDs such as the new row's are skipped.
                    If lCollection(row)("FID").ToString.Trim <> "" Then
                        ss = ss & "," & Val(lCollection(row)("FID").ToString)
                    End If
                Next
                ss = ss & ")"
                SQL = SQL.Replace("#PelbeNor.PingTai.GetAllID#", ss)
            End If
            Return SQL
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Sub DG_AEvDGSelectItemEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles DG.AEvDGSelectItemEnd
        ' Passes the grid's item-selection result to the plugin, and the hashtable and cancel flag
        ' come back ByRef.
        m_Trans.DGSelectItemEnd(sender, e, Ht, bCancel)
    End Sub
End Class
