' Supports a dialog that adds a user-defined field to a bill template. It checks or derives the
' new column name, builds ALTER TABLE and BsTemplate INSERT scripts, and switches option controls
' as the chosen data type changes. m_FPage selects the target throughout: 0 means the header table
' and FH-prefixed names, and any other value means the entry table and FE-prefixed names. Load
' resolves m_TableName and m_TableNameEntry from the row that GetBsTransaction returns for
' m_FTempID, so Load has to run before AddCloumnForSelBill. Neither script builder executes its
' ALTER or INSERT statements: AddCloumn hands its script back through PSQL and AddCloumnForSelBill
' returns it, which leaves execution to the caller.
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.FlowCtl
Imports Pelbenor.PingTai.BaseFunction
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Partial Public Class frmSelfDefAdd
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Table that the header-side branches of AddCloumnForSelBill alter. Load sets it to FHeadTable
    ''' when m_FPage is 0 and to FEntryTable otherwise.
    ''' </summary>
    Public m_TableName As String
    ''' <summary>
    ''' Load fills this from FEntryTable on both pages. AddCloumnForSelBill adds the FE source
    ''' columns here for the material-selection form types.
    ''' </summary>
    Public m_TableNameEntry As String
    ''' <summary>
    ''' Set to True once the form has been activated; nothing in this file clears it.
    ''' </summary>
    Private m_Active As Boolean
    ''' <summary>
    ''' Set to True each time the save toolbar button runs, after Save or UpdateData returns. It is
    ''' never reset here.
    ''' </summary>
    Public m_OK As Boolean

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Enabled only while the data-type combo is at index 2. On any other index it is reset to its
    ''' first entry and disabled.
    ''' </summary>
    Friend WithEvents CmbDataFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    ''' <summary>
    ''' Offered only for data type index 3; any other index disables and unchecks it.
    ''' </summary>
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Disabled at the start of Load and again for a new record (m_FID = 0). The data-type handler
    ''' enables it for indexes 0 to 3 and disables it for 4 to 6.
    ''' </summary>
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Offered only for data type index 2; any other index disables and unchecks it.
    ''' </summary>
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Offered for data type indexes 0 to 3; it is disabled and unchecked otherwise, including when
    ''' nothing is selected.
    ''' </summary>
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Offered for data type indexes 0, 1 and 3 only.
    ''' </summary>
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Its column widths are saved under this form's name when the form closes.
    ''' </summary>
    Friend WithEvents DDG As GalriFen
    ''' <summary>
    ''' Its checked state is written to SelfDefAdd.ini when the form closes.
    ''' </summary>
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox

    ''' <returns>返回加列返回的列名</returns>
    Private Function AddCloumn(ByVal FTableName As String, _
                               ByVal ColType As Long, _
                                ByRef PSQL As String, _
                                Optional ByVal FType As Integer = 0) As String
        ' Validates the name in TxtColName, generating one when only the bare prefix is given, and
        ' returns the final column name. The ALTER TABLE text goes back through PSQL rather than
        ' being run. An empty return means the name was rejected or an error occurred, and in that
        ' case PSQL is left untouched because it is assigned only at the end.
        Dim ds As DataSet
        Dim StrSQL As String = ""
        Dim strColName As String = ""
        Dim strNameEng As String
        AddCloumn = ""
        Try
            If FTableName = "" Then
                Return ""
            End If
            ' The prefix test runs before name generation, so a blank name already fails here:
            ' Left of an empty string is empty, not FH. The generation step below is therefore
            ' reached only with the bare prefix, that is, exactly FH on page 0 or FE on page 1.
            If m_FPage = 0 Then
                If Microsoft.VisualBasic.Left(TxtColName.Text.Trim, 2) <> "FH" Then
                    ShowMsgBox("字段名字必须以FH开头", vbOKOnly)
                    Return ""
                End If
            Else
                If Microsoft.VisualBasic.Left(TxtColName.Text.Trim, 2) <> "FE" Then
                    ShowMsgBox("字段名字必须以FE开头", vbOKOnly)
                    Return ""
                End If
            End If
            If TxtColName.Text.Trim = "" Or TxtColName.Text.Trim = "FH" Or TxtColName.Text.Trim = "FE" Then
                ' Derives the name from the header caption through the database function
                ' dbo.f_GetPy, doubling single quotes so the caption cannot close the SQL literal.
                ' The FH or FE prefix is then chosen by page.
                strNameEng = "select dbo.f_GetPy('" & Replace(TxtHeadText.Text.Trim, "'", "''") & "') FName"
                If m_FPage = 0 Then
                    strColName = "FH" & ExecReturnName(strNameEng, "FName")
                Else
                    strColName = "FE" & ExecReturnName(strNameEng, "FName")
                End If
                ' If the generated name already exists in the target table, the next BsTemplate id
                ' is appended. For example, an existing FHAbc with max(fid) 41 becomes FHAbc42.
                ' The duplicate test below still checks the suffixed result.
                strNameEng = "Select c.Name from syscolumns c,sysobjects o where c.Id=o.Id and c.name='" & Replace(strColName, "'", "''") & "' and o.name='" & Replace(FTableName, "'", "''") & "'"
                If ExecReturnRowCount(strNameEng) > 0 Then
                    strNameEng = "select max(fid)+1 FName from bstemplate"
                    TxtColName.Text = strColName & ExecReturnName(strNameEng, "FName")
                Else
                    TxtColName.Text = strColName
                End If
            End If
            ' Catches a generation that produced an empty string, which leaves just the bare
            ' prefix in the box.
            If TxtColName.Text.Trim = "" Or TxtColName.Text.Trim = "FH" Or TxtColName.Text.Trim = "FE" Then
                ShowMsgBox("必须输入字段名", vbOKOnly)
                Return ""
            End If
            strColName = TxtColName.Text.Trim
            ' Final duplicate check against the target table's columns through syscolumns and
            ' sysobjects. It applies to typed and generated names alike.
            StrSQL = "Select c.Name from syscolumns c,sysobjects o where c.Id=o.Id and c.name='" & Replace(strColName, "'", "''") & "' and o.name='" & Replace(FTableName, "'", "''") & "'"
            ds = GetDataSet(StrSQL, "DefaultTable")
            If ds.Tables(0).Rows.Count > 0 Then
                ShowMsgBox("字段名字重复", vbOKOnly)
                Return ""
            End If


            ' A looked-up name that is to be saved (需要保存) gets its own column beside the ID column.
            If FType = 0 Or CheckBoxSave.Checked Then
                ' The column name is bracketed with any ] doubled; the table name is concatenated
                ' as given. ColType chooses the type: 1 or 13 give varchar sized by TextBox4, 2
                ' gives decimal(28,14), 6 gives datetime with no default, and 7 gives int. Any
                ' other ColType adds no type clause.
                StrSQL = "Alter Table " + FTableName + " Add  [" + Replace(strColName, "]", "]]") + "]"
                If ColType = 1 Or ColType = 13 Then
                    ' Integer.Parse throws on an empty or non-numeric TextBox4; the Catch below
                    ' then returns an empty name.
                    StrSQL = StrSQL + " varchar(" + Integer.Parse(TextBox4.Text.Trim).ToString + ") not null default('')"
                ElseIf ColType = 2 Then
                    StrSQL = StrSQL + " decimal(28,14) not null default(0)"
                ElseIf ColType = 6 Then
                    StrSQL = StrSQL + " datetime "
                ElseIf ColType = 7 Then
                    StrSQL = StrSQL + " int not null default(0)"
                End If

            Else
                ' An FType other than 0 with CheckBoxSave unchecked adds no value column at all.
                StrSQL = ""
            End If
            ' FType 1 also adds an int column named after the field with ID appended. Example:
            ' FType 1, name FHDept and CheckBoxSave unchecked give only Alter Table T Add
            ' [FHDeptID] int not null default(0). The names FHZuoFei and FHClosed take defaults 56
            ' and 54 instead of 0.
            If FType = 1 Then
                StrSQL = StrSQL + vbCrLf + "Alter Table " + FTableName + " Add  [" + Replace(strColName, "]", "]]") + "ID]" + vbCrLf
                If strColName = "FHZuoFei" Then
                    StrSQL = StrSQL + " int not null default(56)" + vbCrLf
                ElseIf strColName = "FHClosed" Then
                    StrSQL = StrSQL + " int not null default(54)" + vbCrLf
                Else
                    StrSQL = StrSQL + " int not null default(0)" + vbCrLf

                End If
            End If

            ' Only when the name is FHChecker1 and TxtColName is read-only is an extra FHStatusID
            ' int column with default 50 appended.
            If strColName = "FHChecker1" And TxtColName.ReadOnly Then
                StrSQL = StrSQL + "Alter Table " + FTableName + " Add  FHStatusID" + vbCrLf
                StrSQL = StrSQL + " int not null default(50)" + vbCrLf
            End If

            PSQL = StrSQL + vbCrLf
            AddCloumn = strColName
        Catch ex As Exception
            ' Any exception, including a failed Integer.Parse or query, shows the full exception
            ' text and returns the empty failure value.
            MsgBox("不能添加字段到数据库" + ex.ToString)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Builds, without executing, the script that adds source-bill link columns and registers them
    ''' as BsTemplate rows for template m_FTempID. The header branch without an index applies when
    ''' the user answers Yes, which is never asked for BillCard. SelMaterial and SelMaterial2 target
    ''' m_TableNameEntry with FE names and FPage 1. Every other case targets m_TableName with FH
    ''' names and an index column.
    ''' </summary>
    Private Function AddCloumnForSelBill() As String
        Dim SB As String
        ' Stays 0 unless the prompt is answered Yes, so BillCard and a No answer fall through to
        ' the later branches.
        Dim nIsHead As Integer
        Try
            If m_FType <> PelbeNorPublicEnum.FromType.BillCard Then

                If BaseFunction.ShowMsgBox("选单数据只对应表头则选YES", vbYesNo) = MsgBoxResult.Yes Then
                    nIsHead = 1
                End If
            End If
            If nIsHead = 1 Then
                SB = "Select c.Name from syscolumns c,sysobjects o where c.Id=o.Id and c.name='FHSourTypeID' and o.name='" & Replace(m_TableName, "'", "''") & "'"
                ' The ALTER statements are added only when FHSourTypeID is absent from the table;
                ' that one column stands for the whole set. The BsTemplate inserts are appended
                ' either way.
                If BaseFunction.ExecReturnRowCount(SB) = 0 Then
                    SB = "Alter Table " + m_TableName + " Add  FHSourTypeID" + vbCrLf
                    SB = SB + " int not null default(0)" + vbCrLf
                    SB = SB + "Alter Table " + m_TableName + " Add  FHSourID" + vbCrLf
                    SB = SB + " int not null default(0)" + vbCrLf
                    SB = SB + "Alter Table " + m_TableName + " Add  FHSourNo" + vbCrLf
                    SB = SB + " varchar(50) not null default('')" + vbCrLf
                End If

                ' Adds four rows for FPage 0, with values following the column list in order. For
                ' example, the FHSourID row stores FReadOnly 1, ColType 2, Visible 0, NeedSave 1,
                ' FEditType 1 and FVisibleEdit 0. This branch adds neither an FHSourIndex column
                ' nor a row for it.
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",0,'FHSourTypeName_FHSourTypeID','源单类型ID',1,2,0,1,'FID','',1,0)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" + vbCrLf
                ' The visible source-type row carries SelFieldName FDescription and SelItemCls
                ' -101 with NeedSave 0. The hidden row above maps FHSourTypeName_FHSourTypeID with
                ' SelFieldName FID and NeedSave 1.
                SB = SB + "values(" + m_FTempID.ToString + ",0,'FHSourTypeName','源单类型',1,1,1,0,'FDescription','-101',0,1)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",0,'FHSourID','源单ID',1,2,0,1,1,0)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",0,'FHSourNo','源单编号',1,1,1,1,0,1)" + vbCrLf




            ElseIf m_FType = PelbeNorPublicEnum.FromType.SelMaterial2 Or _
                              m_FType = PelbeNorPublicEnum.FromType.SelMaterial Then
                ' Entry-table variant of the same pattern, keyed on FESourTypeID. It adds an extra
                ' FESourIndex column, and every BsTemplate row is written with FPage 1.
                SB = "Select c.Name from syscolumns c,sysobjects o where c.Id=o.Id and c.name='FESourTypeID' and o.name='" & Replace(m_TableNameEntry, "'", "''") & "'"
                If BaseFunction.ExecReturnRowCount(SB) = 0 Then
                    SB = "Alter Table " + m_TableNameEntry + " Add  FESourTypeID" + vbCrLf
                    SB = SB + " int not null default(0)" + vbCrLf
                    SB = SB + "Alter Table " + m_TableNameEntry + " Add  FESourID" + vbCrLf
                    SB = SB + " int not null default(0)" + vbCrLf
                    SB = SB + "Alter Table " + m_TableNameEntry + " Add  FESourIndex" + vbCrLf
                    SB = SB + " int not null default(0)" + vbCrLf
                    SB = SB + "Alter Table " + m_TableNameEntry + " Add  FESourNo" + vbCrLf
                    SB = SB + " varchar(50) not null default('')" + vbCrLf
                End If

                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",1,'FESourTypeName_FESourTypeID','源单类型ID',1,2,0,1,'FID','',1,0)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",1,'FESourTypeName','源单类型',1,1,1,0,'FDescription','-101',0,1)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",1,'FESourID','源单ID',1,2,0,1,1,0)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,FEditType,FVisibleEdit)" + vbCrLf
                ' The index row is visible (Visible 1) but read-only and stored as ColType 2.
                SB = SB + "values(" + m_FTempID.ToString + ",1,'FESourIndex','源单序号',1,2,1,1,1,0)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",1,'FESourNo','源单编号',1,1,1,1,0,1)" + vbCrLf
            Else
                ' Header-table variant for all remaining form types, including BillCard. Unlike
                ' the Yes branch, it also adds FHSourIndex and its row.
                SB = "Select c.Name from syscolumns c,sysobjects o where c.Id=o.Id and c.name='FHSourTypeID' and o.name='" & Replace(m_TableName, "'", "''") & "'"
                If BaseFunction.ExecReturnRowCount(SB) = 0 Then
                    SB = "Alter Table " + m_TableName + " Add  FHSourTypeID" + vbCrLf
                    SB = SB + " int not null default(0)" + vbCrLf
                    SB = SB + "Alter Table " + m_TableName + " Add  FHSourID" + vbCrLf
                    SB = SB + " int not null default(0)" + vbCrLf
                    SB = SB + "Alter Table " + m_TableName + " Add  FHSourIndex" + vbCrLf
                    SB = SB + " int not null default(0)" + vbCrLf
                    SB = SB + "Alter Table " + m_TableName + " Add  FHSourNo" + vbCrLf
                    SB = SB + " varchar(50) not null default('')" + vbCrLf
                End If

                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",0,'FHSourTypeName_FHSourTypeID','源单类型ID',1,2,0,1,'FID','',1,0)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",0,'FHSourTypeName','源单类型',1,1,1,0,'FDescription','-101',0,1)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",0,'FHSourID','源单ID',1,2,0,1,1,0)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",0,'FHSourIndex','源单序号',1,2,1,1,1,0)" + vbCrLf
                SB = SB + "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,"
                SB = SB + "NeedSave,FEditType,FVisibleEdit)" + vbCrLf
                SB = SB + "values(" + m_FTempID.ToString + ",0,'FHSourNo','源单编号',1,1,1,1,0,1)" + vbCrLf
            End If
            Return SB
        Catch ex As Exception
            BaseFunction.ShowMsgBox("不能添加字段到分录表", vbOKOnly)
            ' Returns -1 rather than an empty string to mark failure, since every successful
            ' branch returns non-empty script text.
            Return "-1"
        End Try
    End Function

    Private Sub frmSelfDefAdd_Activated(ByVal sender As Object, ByVal e As System.EventArgs)
        m_Active = True
    End Sub

    ''' <summary>
    ''' Saves the grid's column widths under this form's name. It also stores the CheckBox3 state as
    ''' the text True or False in section SelfDefAdd of SelfDefAdd.ini in the application folder.
    ''' </summary>
    Private Sub frmSelfDefAdd_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        DDG.SaveColWidth(Me.Name, "ColWidth")
        SaveSettingIniFile(BaseFunction.GetAppPath() + "\SelfDefAdd.ini", "SelfDefAdd", "CheckBox3", IIf(Me.CheckBox3.Checked = True, "True", "False"))
    End Sub
    Private Sub frmSelfDefAdd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Stays True for the whole of Load and is cleared only at its end.
        Me.m_Loading = True
        Me.Text = "自定义"
        Me.CheckBox8.Checked = False
        Me.CheckBox8.Enabled = False
        ' Only the first row of the transaction set for m_FTempID is read; if no row is returned,
        ' Rows(0) raises an exception.
        m_BsTransaction = BaseFunction.GetBsTransaction(m_FTempID)
        m_FType = m_BsTransaction.Tables(0).Rows(0).Item("FType")
        ' Addnew and InitCombo run before the table names are resolved below.
        Call Addnew()
        Call InitCombo()

        ' On the entry page both names resolve to FEntryTable, so the header-side branch of
        ' AddCloumnForSelBill then alters the entry table as well.
        If m_FPage = 0 Then
            m_TableName = m_BsTransaction.Tables(0).Rows(0).Item("FHeadTable").ToString.Trim
            m_TableNameEntry = m_BsTransaction.Tables(0).Rows(0).Item("FEntryTable").ToString.Trim
        Else
            m_TableName = m_BsTransaction.Tables(0).Rows(0).Item("FEntryTable").ToString.Trim
            m_TableNameEntry = m_BsTransaction.Tables(0).Rows(0).Item("FEntryTable").ToString.Trim

        End If
        ' Setting the index raises SelectedIndexChanged when the index actually changes, which
        ' runs ComboBox3SelectedIndexChanged. The visibility and enable settings that follow
        ' therefore override what that handler set.
        Me.ComboColDataType.SelectedIndex = 0
        Me.CmbDataFormat.Enabled = False

        If m_FType = PelbeNorPublicEnum.FromType.SelMaterial _
            Or m_FType = PelbeNorPublicEnum.FromType.BillCard _
            Or m_FType = PelbeNorPublicEnum.FromType.SelMaterial2 _
            Or m_FType = PelbeNorPublicEnum.FromType.BillList _
            Or m_FType = PelbeNorPublicEnum.FromType.BillSelect Then
            Me.ComboFieldType.Visible = True
            Me.Label14.Visible = True
        Else
            Me.ComboFieldType.Visible = False
            Me.Label14.Visible = False
        End If


        ' A new record keeps CheckBox8 disabled even if the handler above enabled it, and hides
        ' CheckBox10.
        If m_FID = 0 Then
            Me.CheckBox8.Enabled = False
            Me.CheckBox10.Visible = False
        End If

        Call InitGrid()
        FillData()

        Call InitDDg()
        ' Grid form types lose the GroupBox3, CheckBoxSave and CheckBox2 options here, after the
        ' handler ran. A later data-type change re-enables them, because the handler's grid branch
        ' enables all three for indexes 0 to 3.
        If m_FType = PelbeNorPublicEnum.FromType.Grid_EditDataset Or m_FType = PelbeNorPublicEnum.FromType.GridModul Then

            GroupBox3.Enabled = False
            Me.CheckBoxSave.Enabled = False
            Me.CheckBox2.Enabled = False
        End If
        ' AddHandlerCtl runs after all controls are filled and configured, and m_Loading is
        ' cleared only after it.
        Call AddHandlerCtl()
        Me.m_Loading = False

    End Sub

    ''' <summary>
    ''' Dispatches on the button caption, so the captions 新增, 保存 and 退出 must match the toolbar text
    ''' exactly.
    ''' </summary>
    Private Sub TB_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim FBtn_Name As String

        FBtn_Name = e.Button.Text
        Select Case FBtn_Name
            Case "新增"
                ' Clearing m_FID sends the next save to Save instead of UpdateData. The data-type
                ' handler is then rerun to reapply control states for the reset form.
                m_FID = 0
                Call Addnew()
                ComboBox3SelectedIndexChanged()
            Case "保存"

                ' If the caption box still has focus, its leave processing is run here so that it
                ' completes before PackageDataddg runs.
                If TxtHeadText.Focused Then Call TxtHeadTextLeave()
                Call PackageDataddg()
                If m_FID = 0 Then
                    Call Save()
                Else
                    Call UpdateData()
                End If
                m_OK = True
            Case "退出"
                Me.Close()
        End Select
    End Sub


    ''' <summary>
    ''' TextBox3 is editable only for data type index 1. Its keystrokes pass through
    ''' BaseFunction.TextKeyPress with arguments 2 and 0.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        BaseFunction.TextKeyPress(2, 0, TextBox3, e)
    End Sub

    ''' <summary>
    ''' TextBox4 holds the varchar length that AddCloumn reads with Integer.Parse. It is editable
    ''' only for data type index 0, and its keystrokes are filtered with arguments 4 and 0.
    ''' </summary>
    Private Sub TextBox4_KeyPress1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        BaseFunction.TextKeyPress(4, 0, TextBox4, e)
    End Sub


    Private Sub TextBox2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

    End Sub

    ''' <summary>
    ''' Recomputes which option controls are available for the data type selected in
    ''' ComboColDataType. The blocks run in sequence and later assignments overwrite earlier ones.
    ''' For indexes 0 to 3, in every form type, TextBox2, CheckBox2, CheckVisible, CheckBoxSave,
    ''' CheckVisibleEdit, CheckBox8, CheckBox10, GroupBox2 and GroupBox3 end enabled and the
    ''' field-type combo ends visible; indexes 4 to 6 then disable and hide them near the end.
    ''' </summary>
    Private Sub ComboBox3SelectedIndexChanged()
        ' Handles non-grid form types; the outer Else handles Grid_EditDataset and GridModul with
        ' a single block.
        If m_FType <> PelbeNorPublicEnum.FromType.Grid_EditDataset And m_FType <> PelbeNorPublicEnum.FromType.GridModul Then
            If Me.ComboColDataType.SelectedIndex = 1 Or Me.ComboColDataType.SelectedIndex = 3 Then
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox1.Enabled = True
                Me.GroupBox2.Enabled = True
            Else
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
            End If

            If Me.ComboColDataType.SelectedIndex = 1 Or Me.ComboColDataType.SelectedIndex = 3 Then
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
            Else
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = False
                Me.GroupBox2.Enabled = True
            End If


            If Me.ComboColDataType.SelectedIndex = 1 Or Me.ComboColDataType.SelectedIndex = 3 Then
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
            ElseIf Me.ComboColDataType.SelectedIndex = 0 Then
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True

            Else
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
            End If

            If Me.ComboColDataType.SelectedIndex = 3 Then
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
            Else
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True

            End If

            ' For any index other than 0, this sets the field-type combo's index to 0, disables
            ' RadioSelBill and unchecks CheckBox10. The block after the entry-page list shows the
            ' combo and enables CheckBox10 again, so only those three effects last.
            If Me.ComboColDataType.SelectedIndex = 0 Then
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
                Me.ComboFieldType.Visible = True
                Me.Label14.Visible = True
                Me.RadioSelBill.Enabled = True
                Me.RadioSelBill.Enabled = True

                Me.CheckBox10.Enabled = True
            Else
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
                Me.ComboFieldType.Visible = False
                Me.Label14.Visible = False
                Me.ComboFieldType.SelectedIndex = 0
                Me.RadioSelBill.Enabled = False
                Me.RadioSelBill.Enabled = False
                Me.CheckBox10.Enabled = False
                Me.CheckBox10.Checked = False
            End If
            ' On the entry page the field-type list is rebuilt with an empty first item. Index 0
            ' offers batch number, warehouse and material, and index 1 offers quantity, amount and
            ' linked quantity; other indexes keep the current list.
            If Me.m_FPage = 1 Then
                If Me.ComboColDataType.SelectedIndex = 0 Then
                    Me.ComboFieldType.Items.Clear()
                    Me.ComboFieldType.Items.Add("")
                    Me.ComboFieldType.Items.Add("批号")
                    Me.ComboFieldType.Items.Add("仓库")
                    Me.ComboFieldType.Items.Add("物料")
                ElseIf Me.ComboColDataType.SelectedIndex = 1 Then
                    Me.ComboFieldType.Items.Clear()
                    Me.ComboFieldType.Items.Add("")
                    Me.ComboFieldType.Items.Add("数量")
                    Me.ComboFieldType.Items.Add("金额")
                    Me.ComboFieldType.Items.Add("关联数量")
                    Me.ComboFieldType.Visible = True
                End If
            End If
            If Me.ComboColDataType.SelectedIndex = 0 Then
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
            Else
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
            End If


            If m_FTempID <> PelbeNorPublicEnum.FromType.Grid_EditDataset And m_FType <> PelbeNorPublicEnum.FromType.GridModul Then
                If Me.ComboColDataType.SelectedIndex = 2 Then
                    Me.TextBox2.Enabled = True
                    Me.CheckBox2.Enabled = True
                    Me.CheckVisible.Enabled = True
                    Me.CheckBoxSave.Enabled = True
                    Me.CheckVisibleEdit.Enabled = True
                    Me.CheckBox8.Enabled = True
                    Me.CheckBox10.Enabled = True
                    Me.Label14.Visible = True
                    Me.ComboFieldType.Visible = True
                    Me.GroupBox3.Enabled = True
                    Me.GroupBox2.Enabled = True
                Else
                    Me.TextBox2.Enabled = True
                    Me.CheckBox2.Enabled = True
                    Me.CheckVisible.Enabled = True
                    Me.CheckBoxSave.Enabled = True
                    Me.CheckVisibleEdit.Enabled = True
                    Me.CheckBox8.Enabled = True
                    Me.CheckBox10.Enabled = True
                    Me.Label14.Visible = True
                    Me.ComboFieldType.Visible = True
                    Me.GroupBox3.Enabled = True
                    Me.GroupBox2.Enabled = True
                End If
            End If

        Else
            If Me.ComboColDataType.SelectedIndex = 1 Or Me.ComboColDataType.SelectedIndex = 3 Then
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
            ElseIf Me.ComboColDataType.SelectedIndex = 0 Then
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True

            Else
                Me.TextBox2.Enabled = True
                Me.CheckBox2.Enabled = True
                Me.CheckVisible.Enabled = True
                Me.CheckBoxSave.Enabled = True
                Me.CheckVisibleEdit.Enabled = True
                Me.CheckBox8.Enabled = True
                Me.CheckBox10.Enabled = True
                Me.Label14.Visible = True
                Me.ComboFieldType.Visible = True
                Me.GroupBox3.Enabled = True
                Me.GroupBox2.Enabled = True
            End If

        End If
        ' Index 4 forces the value to be saved, and 5 or 6 force it unsaved and hidden. The block
        ' below then disables both check boxes, so these choices hold until the index changes.
        If Me.ComboColDataType.SelectedIndex = 4 Then
            Me.CheckBoxSave.Checked = True

        ElseIf Me.ComboColDataType.SelectedIndex = 5 Or Me.ComboColDataType.SelectedIndex = 6 Then
            Me.CheckBoxSave.Checked = False
            Me.CheckVisible.Checked = False
        End If
        ' Types 4 to 6 clear TxtSelItemCls and turn off every option that the blocks above
        ' enabled.
        If Me.ComboColDataType.SelectedIndex = 4 Or Me.ComboColDataType.SelectedIndex = 5 Or Me.ComboColDataType.SelectedIndex = 6 Then
            Me.TxtSelItemCls.Text = ""
            Me.TextBox2.Enabled = False
            Me.CheckBox2.Enabled = False
            Me.CheckVisible.Enabled = False
            Me.CheckBoxSave.Enabled = False
            Me.CheckVisibleEdit.Enabled = False
            Me.CheckBox8.Enabled = False
            Me.CheckBox10.Enabled = False
            Me.Label14.Visible = False
            Me.ComboFieldType.Visible = False
            Me.GroupBox3.Enabled = False
            Me.GroupBox2.Enabled = False
        End If
        ' TextBox4, the varchar length read by AddCloumn, can be edited only for index 0.
        If Me.ComboColDataType.SelectedIndex = 0 Then
            Me.TextBox4.ReadOnly = False
        Else
            Me.TextBox4.ReadOnly = True
        End If

        '数字
        If Me.ComboColDataType.SelectedIndex = 1 Then
            Me.TextBox3.ReadOnly = False
        Else
            Me.TextBox3.ReadOnly = True
        End If
        '金额
        If Me.ComboColDataType.SelectedIndex = 2 Then
            Me.CmbDataFormat.Enabled = True
            Me.CheckBox6.Enabled = True
        Else
            ' Leaving index 2 unchecks CheckBox6 and resets the format to its first entry, so no
            ' earlier format choice survives a type change.
            Me.CheckBox6.Enabled = False
            Me.CheckBox6.Checked = False
            Me.CmbDataFormat.SelectedIndex = 0
            Me.CmbDataFormat.Enabled = False
        End If

        '日期
        If Me.ComboColDataType.SelectedIndex = 3 Then
            Me.CheckBox9.Enabled = True
        Else
            ' Leaving index 3 unchecks CheckBox9 as well as disabling it.
            Me.CheckBox9.Enabled = False
            Me.CheckBox9.Checked = False
        End If

        ' With no selection (index -1) or index 4 to 6, CheckBox5 is disabled and cleared.
        ' CheckBox1 below follows the same pattern but is kept only for 0, 1 and 3.
        If Me.ComboColDataType.SelectedIndex >= 0 And Me.ComboColDataType.SelectedIndex <= 3 Then
            Me.CheckBox5.Enabled = True
        Else
            Me.CheckBox5.Enabled = False
            Me.CheckBox5.Checked = False
        End If
        If Me.ComboColDataType.SelectedIndex = 0 Or Me.ComboColDataType.SelectedIndex = 1 Or Me.ComboColDataType.SelectedIndex = 3 Then
            Me.CheckBox1.Enabled = True
        Else
            Me.CheckBox1.Enabled = False
            Me.CheckBox1.Checked = False
        End If
    End Sub


    ''' <summary>
    ''' Wired to ComboColDataType through Handles. The same routine is also called directly after
    ''' 新增, and it runs during Load when the index is set.
    ''' </summary>
    Private Sub ComboBox3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboColDataType.SelectedIndexChanged
        ComboBox3SelectedIndexChanged()
    End Sub
End Class
