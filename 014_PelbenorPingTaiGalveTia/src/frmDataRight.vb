''' <summary>
''' Data rights of a user or role for one template (bstransaction FID = BsTemplate.FType), opened
''' from frmRight's toolbar.
''' m_FType 0, field rights (read by SetDataRight): one row per template field; FHViewRight 0 hides
''' the field, FHEditRight 0 makes it read-only. Tables BsDataRight / BsDataRightJiaoSe.
''' m_FType 1, row rights (read by GetRightRowData, CheckRightRowEdit, CheckRightRowFilter): FHMapName
''' "FBiller" or a pick-list field (SelFieldName FID, name before "_"), FHValue the item FID;
''' a restricted view or edit is stored as 0, no restriction as 3 (GetRightRowData's value for
''' a missing row). Tables BsDataRightrow / BsDataRightrowJiaoSe.
''' FHUserID is bsuser.FID (g_UserFID) or bsjiaose.FID (g_JiaoSeID).
''' </summary>
Public Class frmDataRight
    Inherits System.Windows.Forms.Form

    ''' <summary>0 field rights, 1 row rights.</summary>
    Public m_FType As Integer

    Friend WithEvents RbUser As RadioButton
    Friend WithEvents RbJiaoSe As RadioButton
    Friend WithEvents CbUser As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents CbTemp As ComboBox
    Friend WithEvents DG As DataGridView
    Friend WithEvents BtnSave As Button
    Friend WithEvents BtnExit As Button
    ''' <summary>
    ''' Grid source built by LoadRights and read by SaveRights; it stays Nothing until a user or
    ''' role and a template have both been chosen.
    ''' </summary>
    Private m_Dt As DataTable

    Public Sub New()
        RbUser = New RadioButton : RbJiaoSe = New RadioButton : CbUser = New ComboBox
        Label1 = New Label : CbTemp = New ComboBox : DG = New DataGridView
        BtnSave = New Button : BtnExit = New Button
        Me.SuspendLayout()
        ' RbUser starts checked, which raises CheckedChanged before the handle exists; the
        ' IsHandleCreated guard in the handler ignores that call.
        RbUser.SetBounds(10, 12, 55, 20) : RbUser.Text = "用户" : RbUser.Checked = True : RbUser.Name = "RbUser"
        RbJiaoSe.SetBounds(65, 12, 55, 20) : RbJiaoSe.Text = "角色" : RbJiaoSe.Name = "RbJiaoSe"
        CbUser.SetBounds(125, 10, 170, 21) : CbUser.DropDownStyle = ComboBoxStyle.DropDownList : CbUser.Name = "CbUser"
        Label1.SetBounds(310, 13, 40, 20) : Label1.Text = "单据" : Label1.Name = "Label1"
        CbTemp.SetBounds(350, 10, 230, 21) : CbTemp.DropDownStyle = ComboBoxStyle.DropDownList : CbTemp.Name = "CbTemp"
        DG.SetBounds(10, 40, 570, 330) : DG.Name = "DG"
        DG.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        DG.RowHeadersVisible = False
        DG.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        BtnSave.SetBounds(410, 380, 80, 25) : BtnSave.Text = "保存" : BtnSave.Name = "BtnSave"
        BtnExit.SetBounds(500, 380, 80, 25) : BtnExit.Text = "退出" : BtnExit.Name = "BtnExit"
        BtnSave.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        BtnExit.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        BtnExit.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {RbUser, RbJiaoSe, CbUser, Label1, CbTemp, DG, BtnSave, BtnExit})
        Me.CancelButton = BtnExit
        Me.ClientSize = New Size(590, 415)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The table this form writes, by rights type and user/role.</summary>
    Public Function RightTableName() As String
        ' Any m_FType other than 1 counts as field rights. A role with m_FType 1 gives
        ' "BsDataRightrowJiaoSe", and a user with m_FType 0 gives "BsDataRight".
        Dim t As String = If(m_FType = 1, "BsDataRightrow", "BsDataRight")
        If RbJiaoSe.Checked Then t = t & "JiaoSe"
        Return t
    End Function

    Private Sub frmDataRight_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The caption is set at load, so m_FType must be assigned before the form is shown.
            Me.Text = If(m_FType = 1, "行授权", "列授权")
            CbTemp.DisplayMember = "FName"
            CbTemp.ValueMember = "FID"
            ' DisplayMember and ValueMember are set first so that SelectedValue is the FID. The
            ' cast makes + a string concatenation, so FID 12 shows as "12 " followed by its
            ' description. Only transactions that have template rows appear.
            CbTemp.DataSource = GetDataTableParam("select FID,cast(FID as varchar(20))+' '+FDescription FName from BsTransaction where FID in (select FType from BsTemplate) order by FID")
            LoadUsers()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>Users as frmRight lists them (Admin left out), or roles.</summary>
    Private Sub LoadUsers()
        ' Dropping the old source first lets the list switch between users and roles without the
        ' old table staying bound.
        CbUser.DataSource = Nothing
        CbUser.DisplayMember = "FName"
        CbUser.ValueMember = "FID"
        If RbJiaoSe.Checked Then
            CbUser.DataSource = GetDataTableParam("select FID,FNo+'('+FName+')' FName from BsJiaoSe where FDeleted=-150 order by FNo")
        Else
            ' Only rows with FDeleted -150 are offered, and Admin is never listed as a user.
            CbUser.DataSource = GetDataTableParam("select FID,FNo+'('+FName+')' FName from BsUser where FName<>'Admin' and FDeleted=-150 order by FNo")
        End If
        ' Called directly so the grid follows the new list even if binding raises no index change;
        ' if the event also fires, it only rebuilds the same grid.
        LoadRights()
    End Sub

    Private Function SelectedID(ByVal Cb As ComboBox) As Integer
        ' While a binding is being set up, SelectedValue can be the whole DataRowView. That case
        ' and no selection both return 0, which LoadRights and SaveRights read as nothing chosen.
        If Cb.SelectedIndex < 0 OrElse Cb.SelectedValue Is Nothing OrElse TypeOf Cb.SelectedValue Is DataRowView Then Return 0
        Return CInt(Cb.SelectedValue)
    End Function

    ''' <summary>Fills the grid with the stored rights of the selected user/role and template.</summary>
    Public Sub LoadRights()
        Dim UserID As Integer = SelectedID(CbUser)
        Dim TempID As Integer = SelectedID(CbTemp)
        DG.DataSource = Nothing
        DG.Columns.Clear()
        If UserID = 0 Or TempID = 0 Then Exit Sub
        ' Only the table name is spliced, and RightTableName yields one of four fixed names; the
        ' ids go as parameters.
        Dim Stored As DataTable = GetDataTableParam("select * from " & RightTableName() & " where FHTempID=@TempID and FHUserID=@UserID", "@TempID", TempID, "@UserID", UserID)
        m_Dt = New DataTable("Right")
        If m_FType = 1 Then
            m_Dt.Columns.Add("FHMapName", GetType(String))
            m_Dt.Columns.Add("FHValue", GetType(Integer))
            m_Dt.Columns.Add("FNoView", GetType(Boolean))
            m_Dt.Columns.Add("FNoEdit", GetType(Boolean))
            ' These defaults make a row added in the grid start with value 0 and no restriction.
            m_Dt.Columns("FHValue").DefaultValue = 0
            m_Dt.Columns("FNoView").DefaultValue = False
            m_Dt.Columns("FNoEdit").DefaultValue = False
            For Each r As DataRow In Stored.Rows
                Dim v As Integer = Val(r("FHViewRight") & "")
                Dim ed As Integer = Val(r("FHEditRight") & "")
                ' Stored numbers become tick boxes. FNoView is ticked for 0 or
                ' RightRestrict.只看制单人, and FNoEdit for 0 or RightRestrict.编辑; any other value,
                ' such as 3, leaves the box clear. A NULL reads as Val("") = 0 and so counts as
                ' restricted.
                m_Dt.Rows.Add(r("FHMapName") & "", Val(r("FHValue") & ""), v = 0 Or v = RightRestrict.只看制单人, ed = 0 Or ed = RightRestrict.编辑)
            Next
            ' Loaded rows become Unchanged, so a grid row deleted later is left in Deleted state,
            ' while one added and then deleted disappears altogether.
            m_Dt.AcceptChanges()
            Dim ColMap As New DataGridViewComboBoxColumn
            ColMap.Name = "FHMapName"
            ColMap.DataPropertyName = "FHMapName"
            ColMap.HeaderText = "字段"
            ColMap.Items.Add("FBiller")
            Dim Fields As DataTable = GetDataTableParam("select MapName from BsTemplate where FType=@TempID and SelFieldName='FID' order by FIndex", "@TempID", TempID)
            For Each f As DataRow In Fields.Rows
                Dim n As String = GetTextNo(f("MapName") & "", "_")
                ' Fields sharing the part before "_" would otherwise add the same item twice.
                If Not ColMap.Items.Contains(n) Then ColMap.Items.Add(n)
            Next
            For Each r As DataRow In m_Dt.Rows
                ' A combo cell whose value is not in Items raises DataError, so stored names no
                ' longer in the template are added to keep old rows visible.
                If Not ColMap.Items.Contains(r("FHMapName")) Then ColMap.Items.Add(r("FHMapName"))
            Next
            ' Must be off before DataSource is set, or the grid would add its own column for every
            ' table column besides these.
            DG.AutoGenerateColumns = False
            DG.Columns.Add(ColMap)
            AddCol(New DataGridViewTextBoxColumn, "FHValue", "值(FID)")
            AddCol(New DataGridViewCheckBoxColumn, "FNoView", "限制查看")
            AddCol(New DataGridViewCheckBoxColumn, "FNoEdit", "限制修改")
            DG.AllowUserToAddRows = True
            DG.AllowUserToDeleteRows = True
        Else
            m_Dt.Columns.Add("FHMapName", GetType(String))
            m_Dt.Columns.Add("HeadText", GetType(String))
            m_Dt.Columns.Add("FView", GetType(Boolean))
            m_Dt.Columns.Add("FEdit", GetType(Boolean))
            Dim Fields As DataTable = GetDataTableParam("select MapName,HeadText from BsTemplate where FType=@TempID order by FPage,FIndex", "@TempID", TempID)
            For Each f As DataRow In Fields.Rows
                Dim View As Boolean = True
                Dim Edit As Boolean = True
                For Each r As DataRow In Stored.Rows
                    ' Every stored row is checked, so with duplicates the last match wins; a field
                    ' with no stored row keeps both rights.
                    If (r("FHMapName") & "") = (f("MapName") & "") Then
                        View = Val(r("FHViewRight") & "") <> 0
                        ' Any nonzero value allows. Stored view 0 and edit 1 give FView False and
                        ' FEdit True.
                        Edit = Val(r("FHEditRight") & "") <> 0
                    End If
                Next
                m_Dt.Rows.Add(f("MapName") & "", f("HeadText") & "", View, Edit)
            Next
            m_Dt.AcceptChanges()
            DG.AutoGenerateColumns = False
            ' Field rows come from the template, so only the two tick columns are editable, and
            ' rows cannot be added or deleted.
            AddCol(New DataGridViewTextBoxColumn, "FHMapName", "字段").ReadOnly = True
            AddCol(New DataGridViewTextBoxColumn, "HeadText", "名称").ReadOnly = True
            AddCol(New DataGridViewCheckBoxColumn, "FView", "可查看")
            AddCol(New DataGridViewCheckBoxColumn, "FEdit", "可修改")
            DG.AllowUserToAddRows = False
            DG.AllowUserToDeleteRows = False
        End If
        ' Bound last, after the columns exist, so each column picks up its DataPropertyName.
        DG.DataSource = m_Dt
    End Sub

    Private Function AddCol(ByVal Col As DataGridViewColumn, ByVal Name As String, ByVal Text As String) As DataGridViewColumn
        Col.Name = Name
        Col.DataPropertyName = Name
        Col.HeaderText = Text
        DG.Columns.Add(Col)
        Return Col
    End Function

    ''' <summary>
    ''' Replaces the stored rights of the selected user/role and template with the grid: field rights
    ''' keep a row only for a field that is hidden or read-only; row rights keep every row with a field.
    ''' </summary>
    Public Sub SaveRights()
        Dim UserID As Integer = SelectedID(CbUser)
        Dim TempID As Integer = SelectedID(CbTemp)
        If UserID = 0 Or TempID = 0 Or m_Dt Is Nothing Then Exit Sub
        ' Both commits push a tick still being edited, such as the last box clicked before Save,
        ' into m_Dt; otherwise it would be missing from the rows read below.
        DG.EndEdit()
        Me.BindingContext(m_Dt).EndCurrentEdit()
        Dim Table As String = RightTableName()
        ' Delete-then-insert replaces the stored set. An exception during the inserts leaves the
        ' loop, and the rows after it are not written.
        ExecParam("delete from " & Table & " where FHTempID=@TempID and FHUserID=@UserID", "@TempID", TempID, "@UserID", UserID)
        For Each r As DataRow In m_Dt.Rows
            ' Reading a field of a Deleted row throws, and these rows are meant to drop out
            ' anyway.
            If r.RowState = DataRowState.Deleted Then Continue For
            If m_FType = 1 Then
                ' Skips rows whose field was left empty, such as a new grid row with no field
                ' picked.
                If (r("FHMapName") & "").Trim = "" Then Continue For
                ' A tick stores 0, and no tick or NULL stores 3, so a row loaded from
                ' RightRestrict.只看制单人 is written back as 0. A non-numeric value becomes 0 through
                ' Val.
                ExecParam("insert into " & Table & "(FHTempID,FHUserID,FHMapName,FHValue,FHViewRight,FHEditRight) values(@TempID,@UserID,@MapName,@Value,@View,@Edit)", _
                        "@TempID", TempID, "@UserID", UserID, "@MapName", (r("FHMapName") & "").Trim, "@Value", CInt(Val(r("FHValue") & "")), _
                        "@View", If(r("FNoView") Is DBNull.Value OrElse Not CBool(r("FNoView")), 3, 0), _
                        "@Edit", If(r("FNoEdit") Is DBNull.Value OrElse Not CBool(r("FNoEdit")), 3, 0))
            Else
                Dim View As Boolean = CBool(r("FView"))
                Dim Edit As Boolean = CBool(r("FEdit"))
                ' A field with full rights gets no row, which LoadRights reads as full rights;
                ' otherwise 1 allows and 0 denies.
                If View And Edit Then Continue For
                ExecParam("insert into " & Table & "(FHTempID,FHUserID,FHMapName,FHViewRight,FHEditRight) values(@TempID,@UserID,@MapName,@View,@Edit)", _
                        "@TempID", TempID, "@UserID", UserID, "@MapName", r("FHMapName") & "", "@View", If(View, 1, 0), "@Edit", If(Edit, 1, 0))
            End If
        Next
        ' Drops deleted rows and marks the rest Unchanged, so saving again writes the same set.
        m_Dt.AcceptChanges()
    End Sub

    ''' <summary>
    ''' The two radio buttons share a container and form one group, so this event also fires when
    ''' RbJiaoSe is picked, and one handler covers both directions.
    ''' </summary>
    Private Sub RbUser_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RbUser.CheckedChanged
        Try
            If Me.IsHandleCreated Then LoadUsers()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Cb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CbUser.SelectedIndexChanged, CbTemp.SelectedIndexChanged
        Try
            If Me.IsHandleCreated Then LoadRights()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        Try
            ' Save stops here without writing when CheckRight returns False; the grid keeps its
            ' edits.
            If CheckRight("010203", True) = False Then Exit Sub
            SaveRights()
            ShowMsgSaveSuccess()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub BtnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

    Private Sub DG_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles DG.DataError
        ' Text typed into the integer value column, or a combo value outside Items, would
        ' otherwise make the grid show its own error dialog.
        e.ThrowException = False
    End Sub

End Class
