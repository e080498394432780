' Saves one custom field definition from this form into BsTemplate. Save first validates the
' entered names and type and maps the chosen data type to a ColType code. It then settles the
' column name NameField, either straight from TxtColName or from AddCloumn. Next it builds a
' single SQL text of delete, insert and update statements and runs it with one ExecNoReturn call.
' The follow-up updates match rows by ftype = m_FTempID and mapname, so they must come after the
' inserts in the same text. On success the form is reset through Addnew and
' ComboBox3SelectedIndexChanged.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.FlowCtl
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.RalteZa
Imports Pelbenor.PingTai.ElsaNix

Partial Public Class frmSelfDefAdd
    Inherits Form

#Region "方法"

    ''' <summary>
    ''' Every early Exit Sub before the final ExecNoReturn leaves the BsTemplate statements built
    ''' here unexecuted, because they exist only as text until then.
    ''' </summary>
    Private Sub Save()
        Dim ColType As Long
        Dim NameField As String = ""
        Dim SelFieldName As String = ""
        Dim SelItemCls As String = ""
        Dim OldColName As String = ""
        Dim SelFieldNameID As Integer = 0
        Dim CheckSql As String
        Dim SelBillExtandSql As String

        Try
            ' Trims the header text in place, so the duplicate check and the stored HeadText both
            ' use the trimmed value.
            TxtHeadText.Text = TxtHeadText.Text.Trim
#Region "判断录入的字段名和栏位名是否有效"
            If Trim(TxtHeadText.Text) = "" Then
                MsgBox("必须录入字段名称 ", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' "FH" and "FE" are rejected only as exact names after trimming; longer names that
            ' start with them pass. The message shown is the same one used for an empty name.
            If Trim(TxtColName.Text) = "FH" Then
                MsgBox("必须录入字段名称 ", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If Trim(TxtColName.Text) = "FE" Then
                MsgBox("必须录入字段名称 ", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' Derived map names are built by joining parts with "_", for example NameField &
            ' "_FName", so an underscore in the column name would blur those joins.
            If Trim(TxtColName.Text).IndexOf("_") >= 0 Then
                MsgBox("不允许有特别符号 _", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If Trim(TxtColName.Text).IndexOf("(") >= 0 Then
                MsgBox("不允许有特别符号 （", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If Trim(TxtColName.Text).IndexOf(")") >= 0 Then
                MsgBox("不允许有特别符号 )", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If Trim(TxtColName.Text).IndexOf("*") >= 0 Then
                MsgBox("不允许有特别符号 *", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If Trim(TxtColName.Text).IndexOf("#") >= 0 Then
                MsgBox("不允许有特别符号 #", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If Trim(TxtColName.Text).IndexOf("$") >= 0 Then
                MsgBox("不允许有特别符号 $", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
#End Region

            '再次判断字段名是否存在
            If m_FType <> -5 Then
                ' Looks for the trimmed header text among rows of template m_FTempID, with quotes
                ' doubled. The check is skipped when m_FType is -5.
                CheckSql = " select * from bstemplate where ftype= " & m_FTempID & "  and HeadText='" & Replace(Trim(TxtHeadText.Text), "'", "''") & "'"
                If ExecReturnRowCount(CheckSql) > 0 Then
                    MsgBox("录入字段名称和已有的重复，请修改后保存", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            End If

            If Trim(ComboColDataType.Text) = "" Then
                MsgBox("必须录入字段类型 ", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            '判断数据库表内是否有该栏位
            If CheckColumnName() = False Then
                ' CheckColumnName returning False blocks the save; the user is told the name is a
                ' reserved system field name.
                MsgBox("不允许使用系统保留字段名:" & TxtColName.Text, MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            If TxtSelItemCls.Text <> "" Then
                If CheckBoxSave.Checked = True Then
                    ' Only asks when the field is picked from other data and saving is ticked;
                    ' answering No clears CheckBoxSave, which later writes NeedSave = 0.
                    If BaseFunction.ShowMsgBox("此字段为从其他资料选择而来,通常不需要保存,<Yes>需要保存,<No>不需要保存", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        CheckBoxSave.Checked = False
                    End If
                End If
            End If

            '获取用户的数据类型
            If ComboColDataType.SelectedIndex = 0 Then
                ColType = 1

            ElseIf ComboColDataType.SelectedIndex = 1 Then
                ColType = 2
            ElseIf ComboColDataType.SelectedIndex = 2 Then
                ColType = 6
            ElseIf ComboColDataType.SelectedIndex = 3 Then
                ColType = 7
            ElseIf ComboColDataType.SelectedIndex = 4 Then
                ColType = 13
            ElseIf ComboColDataType.SelectedIndex = 5 Then
                ColType = 12
            ElseIf ComboColDataType.SelectedIndex = 6 Then
                ColType = 10
            End If
            ' RadioSelBill overrides the mapped type, so ColType is 8 whatever the combo shows.
            If RadioSelBill.Checked Then
                '选择其他资料
                ColType = 8
            End If
            ' The length rule applies only to ColType 1 (index 0). Val of non-numeric text such as
            ' "abc" is 0, so that text is rejected as well.
            If Val(TextBox4.Text) <= 0 And ColType = 1 Then
                MsgBox("长度必须大于0 ", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If RadioSelBill.Checked = True Then
                TxtSelItemCls.Enabled = False
            End If

            SelBillExtandSql = ""
            If TxtSelItemCls.Text.Trim <> "" Then

                '选择其他资料
                If TxtSelItemCls.Text.Trim = "-105 辅助资料" Then
                    SelItemCls = -105
                    SelFieldName = "FNo"
                    SelFieldNameID = CType(ExecReturnName("select * from tgroup where ftype=-105 and fno='" & Replace(GetTextNo(TxtSelFieldName.Text, " "), "'", "''") & "'", "FID"), Integer)
                ElseIf GetTextNo(TxtSelItemCls.Text.Trim(), " ") = "-115" Then
                    SelItemCls = -115
                    SelFieldName = "FNo"
                    SelFieldNameID = CType(ExecReturnName("select * from BsTransaction where fid=" & Val(GetTextNo(TxtSelFieldName.Text, " ")), "FID"), Integer)
                Else
                    '查找资料字段保存到什么字段。比如选择“客户” ，那么保存到FHClient_FName.第一行选择的是资料类别，第二行选择的是选择的资料名称对应的字段
                    SelItemCls = GetTextNo(TxtSelItemCls.Text.Trim(), " ")
                    ' For other sources, SelItemCls is the code before the first space in
                    ' TxtSelItemCls. SelFieldName is the MapName of the template row whose
                    ' HeadText equals TxtSelFieldName within that type.
                    SelFieldName = ExecReturnName("select * from bstemplate where Headtext='" & Replace(TxtSelFieldName.Text, "'", "''") & "' and ftype=" & Val(SelItemCls), "MapName")
                End If

            End If
            ' These form types and RadioSelBill use the typed name directly and clear both
            ' selection values. As a result the insert further down takes its final Else branch.
            If m_FType = -5 Or m_FType = -7 Or RadioSelBill.Checked Then
                '流程表单自定义
                NameField = TxtColName.Text.Trim
                SelItemCls = ""
                SelFieldName = ""
            ElseIf m_FType = -14 Then
                '内置单据
                NameField = TxtColName.Text.Trim
            ElseIf m_FType = -8 Then
                '报表入口
                NameField = TxtColName.Text.Trim
            ElseIf ComboColDataType.SelectedIndex = 5 Or ComboColDataType.SelectedIndex = 6 Then
                '附件暂时不允许复制栏位
                NameField = TxtColName.Text.Trim
            ElseIf SelFieldName <> "" Then
                ' -105 and -115 sources are never treated as duplicates, so they always reach
                ' AddCloumn with last argument 1. For example, a second field picked from the same
                ' "-115 …" source still gets its own column.
                Dim CheckSame As Boolean = (TxtSelItemCls.Text.Trim <> "-105 辅助资料" And GetTextNo(TxtSelItemCls.Text.Trim(), " ") <> "-115") ''这个暂时不检查（20160621）
                ' Finds an existing field on the same template and page that was already picked
                ' from the same source type.
                Dim CheckSelItemSql = "select * from bstemplate where ftype=" & m_FTempID & " and SelItemCls='" & Replace(SelItemCls, "'", "''") & "' and FPage=" & m_FPage  '20160621改为不考虑作废
                If CheckSame And ExecReturnRowCount(CheckSelItemSql) > 0 Then
                    '认为两个资料是由同一个资料选择而来
                    NameField = AddCloumn(m_TableName, ColType, SelBillExtandSql, 0)   '对于同一表单选择来的资料，之类的栏位不允许自动创建一个辅助项目别字段
                    If CheckBoxSave.Checked = False Then
                        SelBillExtandSql = ""
                    End If
                    ' Takes the first matching row's MapName as the prefix for the new map name.
                    ' Clearing SelItemCls afterwards sends the insert into the branch that builds
                    ' OldColName & "_" & NameField.
                    OldColName = ExecReturnName(CheckSelItemSql, "MapName") ''旧的栏位名，取第一个选择的资料
                    SelItemCls = ""
                Else
                    '需要添加关联项目别辅助字段
                    NameField = AddCloumn(m_TableName, ColType, SelBillExtandSql, 1)
                End If
            Else
                '需要添加关联项目别辅助字段
                NameField = AddCloumn(m_TableName, ColType, SelBillExtandSql, 0)
            End If
            ' With no column name there is nothing to insert, so the save stops.
            If NameField = "" Then Exit Sub
            ' Quote-doubled copy of the column name, used wherever NameField goes into a quoted
            ' literal below.
            Dim SqlNameField As String = Replace(NameField, "'", "''")

            ' FType is written into the FIsSum column. It is 0 unless CheckBox1 is ticked; then it
            ' is 3 for the first data type and 2 otherwise, except that form types -5 and -7 with
            ' a picked source always get 2.
            Dim FType As Long
            If CheckBox1.Checked Then
                ' Not applies to both tests, so this is True for every m_FType except -5 and -7.
                ' The Else branch only runs for -5 and -7.
                If Not (m_FType = -5 Or m_FType = -7) Then
                    If ComboColDataType.SelectedIndex = 0 Then
                        FType = 3 ''保存的时候述值改用备注
                    Else
                        FType = 2
                    End If
                Else
                    If TxtSelItemCls.Text <> "" Then
                        FType = 2
                    Else
                        If ComboColDataType.SelectedIndex = 0 Then
                            FType = 3 ''保存的时候述值改用备注
                        Else
                            FType = 2
                        End If
                    End If
                End If
            Else
                FType = 0
            End If

            Dim CtlName As String
            ' When SelItemCls is a numeric code such as "-105", VB compares it numerically with
            ' -105 below, because SelItemCls was assigned from an Integer and holds its text.
            If SelItemCls.ToString <> "" Then
                '说明是：选择其他资料
                '如果SelItemCls<>""保存内码然后保存名称，如果SelItemCls=0，说明就保存名称
                If SelItemCls = -105 Or SelItemCls = -115 Then
                    '辅助资料
                    If SelItemCls = -105 Then
                        ' For -105 the main row is labelled header & "编号". Unticking
                        ' CheckVisibleEdit here makes the later FVisibleEdit update write 0 for
                        ' that row.
                        CtlName = Replace(Trim(TxtHeadText.Text), "'", "''") & "编号"
                        CheckVisibleEdit.Checked = False
                    Else
                        CtlName = Replace(Trim(TxtHeadText.Text), "'", "''")
                    End If

                    SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls,SelParentID,FVisibleEdit)" & vbCrLf
                    ' The main row for -105/-115 records 'FNo' as the selected field and
                    ' SelFieldNameID as SelParentID, with NeedSave 0 and FVisibleEdit 0.
                    SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & SqlNameField & "','" & CtlName & "',0," & ColType & "," & IIf(CheckVisible.Checked, 1, 0) & ",'" & Replace(Trim(TextBox2.Text), "'", "''") & "'," & Val(TextBox3.Text) & ",0," & FType & ",'FNo','" & Val(SelItemCls) & "'," & SelFieldNameID & ",0)" & vbCrLf

                    ' FHZuoFei and FHClosed get a read-only text row named NameField & "_FName"
                    ' with ColType 1. Other names get an editable ColType 3 row, set up below.
                    If NameField = "FHZuoFei" Then
                        SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls)" & vbCrLf    '添加作废栏位为文本
                        ' When m_FID is 0 the companion row is always visible; otherwise it
                        ' follows CheckVisible.
                        SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & NameField & "_FName','" & Replace(Trim(TxtHeadText.Text), "'", "''") & "',1,1," & IIf(m_FID = 0, 1, IIf(CheckVisible.Checked, 1, 0)) & ",'" & Replace(Trim(TextBox2.Text), "'", "''") & "'," & Val(TextBox3.Text) & ",0," & FType & ",'FName','')" & vbCrLf
                    ElseIf NameField = "FHClosed" Then
                        SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls)" & vbCrLf
                        SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & NameField & "_FName','" & Replace(Trim(TxtHeadText.Text), "'", "''") & "',1,1," & IIf(m_FID = 0, 1, IIf(CheckVisible.Checked, 1, 0)) & ",'" & Replace(Trim(TextBox2.Text), "'", "''") & "'," & Val(TextBox3.Text) & ",0," & FType & ",'FName','')" & vbCrLf    '添加关闭栏位为文本
                    Else
                        ' For -105 the name row takes the plain header; for -115 it becomes header
                        ' & "名称". This is the reverse of the main row's labels chosen above.
                        If SelItemCls = -105 Then
                            CtlName = Replace(Trim(TxtHeadText.Text), "'", "''")
                        Else
                            CtlName = Replace(Trim(TxtHeadText.Text), "'", "''") & "名称"
                        End If
                        '资料为文本保存
                        SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls)" & vbCrLf
                        ' With NameField "FHAbc" this adds row "FHAbc_FName", and the hidden row
                        ' below becomes "FHAbc_FHAbcID".
                        SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & SqlNameField & "_FName','" & CtlName & "',0,3," & IIf(m_FID = 0, 1, IIf(CheckVisible.Checked, 1, 0)) & ",'" & Replace(Trim(TextBox2.Text), "'", "''") & "'," & Val(TextBox3.Text) & ",0," & FType & ",'FName','')" & vbCrLf
                    End If

                    '最后添加一个隐藏的内码
                    If NameField = "FHZuoFei" Then
                        ' Adds a hidden, saved ColType 2 row that holds the picked record's FID.
                        ' For FHZuoFei and FHClosed its default value is fixed; for other names it
                        ' is empty.
                        SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" & vbCrLf
                        SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & NameField & "_" & NameField & "ID','" & Replace(Trim(TxtHeadText.Text), "'", "''") & "内码',0,2,0,'56',0,1,0,'FID','',1,0)" & vbCrLf
                    ElseIf NameField = "FHClosed" Then
                        SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" & vbCrLf
                        SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & NameField & "_" & NameField & "ID','" & Replace(Trim(TxtHeadText.Text), "'", "''") & "内码',0,2,0,'54',0,1,0,'FID','',1,0)" & vbCrLf
                    Else
                        SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" & vbCrLf
                        SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & SqlNameField & "_" & SqlNameField & "ID','" & Replace(Trim(TxtHeadText.Text), "'", "''") & "内码',0,2,0,'',0,1,0,'FID','',1,0)" & vbCrLf
                    End If
                Else
                    ' Other sources get a main row that keeps SelFieldName and SelItemCls as
                    ' looked up, plus a hidden ID row named NameField & "_" & NameField & "ID".
                    SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls)" & vbCrLf
                    SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & SqlNameField & "','" & Replace(Trim(TxtHeadText.Text), "'", "''") & "'," & IIf(CheckBox2.Checked, 1, 0) & "," & ColType & "," & IIf(CheckVisible.Checked, 1, 0) & ",'" & Replace(Trim(TextBox2.Text), "'", "''") & "'," & Val(TextBox3.Text) & "," & IIf(CheckBoxSave.Checked, 1, 0) & "," & FType & ",'" & Replace(SelFieldName, "'", "''") & "','" & Replace(SelItemCls, "'", "''") & "')" & vbCrLf
                    '再创建一个内码类型保存 20160221 2654行
                    SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls,FEditType,FVisibleEdit)" & vbCrLf
                    SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & SqlNameField & "_" & SqlNameField & "ID','" & Replace(Trim(TxtHeadText.Text), "'", "''") & "内码',0,2,0,'',0,1,0,'FID','',1,0)" & vbCrLf

                End If
            ElseIf SelItemCls = "" And SelFieldName <> "" Then
                '说明2个资料是从1个资料选择而来。那么创建的时候自动添加一个隐藏的“文本”，这样可以保存资料的名称。
                CheckBox2.Checked = True
                ' The duplicate-source case replaces the row with FID m_FID. The new row's map
                ' name is the first matching field's MapName plus "_" and NameField, and it is
                ' read-only because CheckBox2 was just ticked.
                SelBillExtandSql = SelBillExtandSql & "delete from bstemplate where fid= " & m_FID & vbCrLf
                SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls)" & vbCrLf
                SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & Replace(OldColName, "'", "''") & "_" & SqlNameField & "','" & Replace(Trim(TxtHeadText.Text), "'", "''") & "'," & IIf(CheckBox2.Checked, 1, 0) & "," & ColType & "," & IIf(CheckVisible.Checked, 1, 0) & ",'" & Replace(Trim(TextBox2.Text), "'", "''") & "'," & Val(TextBox3.Text) & "," & IIf(CheckBoxSave.Checked, 1, 0) & "," & FType & ",'" & Replace(SelFieldName, "'", "''") & "','" & Replace(SelItemCls, "'", "''") & "')" & vbCrLf
            Else
                ' Form type -5 skips the lookup further up, so here it restores the -105 source,
                ' its FID and 'FNo' before inserting.
                If m_FType = -5 And TxtSelItemCls.Text.Trim() = "-105 辅助资料" Then
                    SelItemCls = "-105"
                    SelFieldNameID = Val(ExecReturnName("select * from tgroup where ftype=-105 and fno='" & Replace(GetTextNo(TxtSelFieldName.Text, " "), "'", "''") & "'", "FID"))
                    SelFieldName = "FNo"
                End If
                SelBillExtandSql = SelBillExtandSql & "delete from bstemplate where fid= " & m_FID & vbCrLf
                SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,FIsSum,SelFieldName,SelItemCls,FAction,SelParentID)" & vbCrLf
                ' The plain case also stores GetFor() as FAction and SelFieldNameID as
                ' SelParentID; SelFieldNameID stays 0 when no lookup ran.
                SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & "," & m_FPage & ",'" & SqlNameField & "','" & Replace(Trim(TxtHeadText.Text), "'", "''") & "'," & IIf(CheckBox2.Checked, 1, 0) & "," & ColType & "," & IIf(CheckVisible.Checked, 1, 0) & ",'" & Replace(Trim(TextBox2.Text), "'", "''") & "'," & Val(TextBox3.Text) & "," & IIf(CheckBoxSave.Checked, 1, 0) & "," & FType & ",'" & Replace(SelFieldName, "'", "''") & "','" & Replace(SelItemCls, "'", "''") & "','" & GetFor() & "'," & SelFieldNameID & ")" & vbCrLf
            End If
            ' Required, filter and visible-in-edit flags are applied by mapname after the insert,
            ' so they reach the row just added.
            SelBillExtandSql = SelBillExtandSql & "update bstemplate set fmustinput=" & IIf(CheckBox5.Checked, 1, 0) & ",FIsFilter=" & IIf(CheckBox6.Checked, 1, 0) & ",FVisibleEdit=" & IIf(CheckVisibleEdit.Checked, 1, 0) & " where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"

            If RadioSelBill.Checked Then
                '选择其他资料
                SelBillExtandSql = SelBillExtandSql & "update bstemplate set SelItemCls='" & Replace(TextBoxSelbill.Text.Trim, "'", "''") & "'" & " where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"

                '生成选择其他资料的Sql。注意返回为文本
                Dim sSql As String = AddCloumnForSelBill()

                ' "-1" from AddCloumnForSelBill abandons the whole save before anything in
                ' SelBillExtandSql is executed.
                If sSql = "-1" Then
                    Exit Sub
                End If
                SelBillExtandSql = SelBillExtandSql & vbCrLf & sSql & vbCrLf

            End If

            ' Applies only to -105 sources outside RadioSelBill. It overwrites the ColType stored
            ' by the insert with 3 when CheckBox8 is ticked, or 1 when it is not.
            If CheckBox8.Enabled And Not RadioSelBill.Checked And SelItemCls = "-105" Then
                If CheckBox8.Checked Then
                    '设置成浮动
                    SelBillExtandSql = SelBillExtandSql & "update bstemplate set coltype=3 where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"
                Else
                    SelBillExtandSql = SelBillExtandSql & "update bstemplate set coltype=1 where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"
                End If
            End If
            ' ColType 7 (combo index 3) is stored as 5 when CheckBox9 is ticked, otherwise as 2,
            ' replacing the inserted 7.
            If ColType = 7 Then
                '如果是整数
                If CheckBox9.Checked Then
                    '设置成浮动
                    SelBillExtandSql = SelBillExtandSql & "update bstemplate set coltype=5 where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"
                Else
                    SelBillExtandSql = SelBillExtandSql & "update bstemplate set coltype=2 where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"
                End If
            End If
            '保存是否使用拼音简码辅助查询
            If CheckBox11.Checked Then
                ' Always written, so the pinyin flag ends up as 0 or 1 on every save.
                SelBillExtandSql = SelBillExtandSql & "update bstemplate set FUsedPinYin=1 where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"
            Else
                SelBillExtandSql = SelBillExtandSql & "update bstemplate set FUsedPinYin=0 where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"
            End If


            ' A read-only FHChecker1 field also gets three fixed FHStatus rows in template
            ' m_FTempID: a number row, a visible "_FName" row and a hidden "_FHStatusID" row.
            If NameField = "FHChecker1" And TxtColName.ReadOnly Then
                SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID,FGroupBoxName,FUsedPinYin)" & vbCrLf
                SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & ",0,10000,'FHStatus','审核编号',1,1,0,'',0,0,'FNo','-105',0,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',385,'',0)" & vbCrLf
                SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID,FGroupBoxName,FUsedPinYin)" & vbCrLf
                SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & ",0,0,'FHStatus_FName','审核状态',1,1,1,'',0,0,'FName','',0,0,'','',0,0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,1,'',0,'',0)" & vbCrLf
                SelBillExtandSql = SelBillExtandSql & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID,FGroupBoxName,FUsedPinYin)" & vbCrLf
                SelBillExtandSql = SelBillExtandSql & "values(" & m_FTempID & ",0,10000,'FHStatus_FHStatusID','审核内码',0,2,0,'50',0,1,'FID','',1,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',0,'',0)" & vbCrLf
            End If
            ' Writes SelFieldName as FDispName for the full map name. It also writes it for the
            ' name GetTextNo returns from NameField with "_" as the separator.
            If CheckBox10.Checked And RadioButton1.Checked Then
                '设置导入模板的标题
                SelBillExtandSql = SelBillExtandSql & "update bstemplate set FDispName='" & Replace(SelFieldName, "'", "''") & "'" & " where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"
                SelBillExtandSql = SelBillExtandSql & "update bstemplate set FDispName='" & Replace(SelFieldName, "'", "''") & "'" & " where ftype=" & m_FTempID & " and mapname='" & Replace(GetTextNo(NameField, "_"), "'", "''") & "'"
            End If
            If ColType = 6 Then
                '设置日期格式
                Dim NewDateFormat As String
                ' CmbDataFormat index 2 gives "yyyy" and index 1 gives "yyyy-MM". Index 0, or no
                ' selection, gives "yyyy-MM-dd".
                If CmbDataFormat.SelectedIndex = 2 Then
                    NewDateFormat = "yyyy"
                ElseIf CmbDataFormat.SelectedIndex = 1 Then
                    NewDateFormat = "yyyy-MM"
                Else
                    NewDateFormat = "yyyy-MM-dd"
                End If
                SelBillExtandSql = SelBillExtandSql & "update bstemplate set FHFormat='" & NewDateFormat & "'" & " where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"
            End If
            ' FHProperty is written from m_FHProperty on every save, whatever the field type.
            SelBillExtandSql = SelBillExtandSql & "update bstemplate set FHProperty= '" & m_FHProperty & "'" & " where ftype=" & m_FTempID & " and mapname='" & SqlNameField & "'"

            ' The SQL from CreateSelectTemplateSql goes last, so it runs after all the BsTemplate
            ' changes in the same single call.
            SelBillExtandSql = SelBillExtandSql & vbCrLf & CreateSelectTemplateSql()
            ExecNoReturn(SelBillExtandSql)

            MsgBox("保存成功", MsgBoxStyle.OkOnly)
            ' After a successful save, Addnew runs before ComboBox3SelectedIndexChanged.
            Addnew()
            ComboBox3SelectedIndexChanged()

        Catch ex As Exception
            ' Any exception, including one from building or running the SQL, is shown in full and
            ' the method ends.
            MsgBox(ex.ToString)
        End Try
    End Sub

#End Region

End Class
