' Handles the events of one bill form and changes its behaviour by template ID: -103 edits
' transaction definitions, -118 edits display columns (per the code's comments), and 2 is the
' message register. Init stores the event source. The load, new-bill, combobox and text handlers
' read the type code into m_FType and enable or fill head controls. Before a save, Save checks the
' table names and builds a SQL batch (CREATE TABLE, the bsmaxid seed and BsTemplate rows), which
' it passes on through m_SaveSqlBefore. Save_118 and the message-register button handler write
' their rows themselves and cancel the normal save. m_FType must be read from FHType_FType before
' Save, SetTableName or the head-text handler use it.
Imports Pelbenor.PingTai
Imports System.Text

Public Class TextEditTrans
    ''' <summary>
    ''' Event source for every Handles clause below. It stays Nothing until Init runs, so no handler
    ''' fires before then. Every handler reaches the form through its m_Bill.
    ''' </summary>
    Private WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseTextEvent
    ''' <summary>
    ''' Type code read from FHType_FType. It is set on form load for new records, on new bill and on
    ''' combobox change. Save, SetTableName, SetControl and the head-text handler read it. It stays
    ''' 0 until one of those runs.
    ''' </summary>
    Private m_FType As Integer '交易分类
    ''' <summary>
    ''' Started with a one-second interval only when a template 2 form loads; each tick refreshes
    ''' FHCDate.
    ''' </summary>
    Private WithEvents m_Timers As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Help rows cached by the first ShowHelpCont call that reaches the query. Later calls reuse
    ''' them, whatever IDs they pass.
    ''' </summary>
    Private m_HelpDs As DataSet

    ''' <summary>
    ''' Takes the event source as Object and relies on late conversion on assignment, so an object
    ''' of another type throws here.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        m_Trans = obj
    End Sub
    ''' <summary>
    ''' Runs before saving a -103 record, and only new records are processed. Interface codes only
    ''' fill head IDs, plus two template rows for -7. Other codes check the head and entry table
    ''' names and then build one SQL batch. bCancel is set True on any failed check or exception.
    ''' The batch goes to the bill through m_SaveSqlBefore and is not run here.
    ''' </summary>
    Private Sub Save(ByRef bCancel As Boolean)
        Try
            Dim FOldID As Integer
            Dim FOldTable As String
            Dim FTempType As Integer
            Dim FTemp As String
            ' Existing records keep their tables and template rows, so nothing is rebuilt or
            ' checked on edit.
            If Not m_Trans.m_Bill.m_IsNewRecord Then Exit Sub
            ' A -7 record with a blank head table gets 'View' plus its FID, e.g. FID 42 gives
            ' View42.
            If m_FType = -7 And m_Trans.m_Bill.GetHeadText("FHeadTable").Trim = "" Then
                m_Trans.m_Bill.SetHeadCtlText("FHeadTable", "View" & m_Trans.m_Bill.GetHeadText("FID"))
            End If
            ' These codes create no tables. FType, FID, FGroupType and FNo are filled from m_FType
            ' and FID, and the method returns before any name check. FID must convert to Integer,
            ' or the Catch cancels the save.
            If m_FType = -5 Or m_FType = -7 Or m_FType = -8 Or m_FType = -10 Or m_FType = -11 Or m_FType = -12 Or m_FType = -14 Then '界面业务单据
                FOldID = m_Trans.m_Bill.GetHeadText("FID")
                FTempType = m_FType
                m_Trans.m_Bill.SetHeadCtlText("FType", FTempType.ToString)
                m_Trans.m_Bill.SetHeadCtlText("FID", FOldID.ToString)
                m_Trans.m_Bill.SetHeadCtlText("FGroupType", FOldID.ToString)
                m_Trans.m_Bill.SetHeadCtlText("FNo", FOldID.ToString)
                ' For -7 only, the FID and FNo template rows are queued. Their FType column
                ' carries the record's FID, not m_FType.
                If m_FType = -7 Then
                    FTemp = "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
                    FTemp = FTemp & "values(" & FOldID & ",0,'FID','内码',0,2,0,0,0,1,'','',1,0)" & vbNewLine
                    FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
                    FTemp = FTemp & "values(" & FOldID & ",0,'FNo','编号',0,1,1,'',4,1,'','',0,1)" & vbNewLine
                    m_Trans.m_Bill.m_SaveSqlBefore = FTemp
                End If
                Exit Sub
            End If
            ' Head table checks, in order: all-numeric, numeric first character, bracket or quote,
            ' then an existing user table. For example, '123' fails the first, '1abc' the second
            ' and 'a[b' the third. An empty name passes here; it is rejected later, only for codes
            ' that need the table.
            FOldTable = m_Trans.m_Bill.GetHeadText("FHeadTable").Trim
            If IsNumeric(FOldTable) Then
                ShowMsgBox("不允许用数字作为表名", MsgBoxStyle.OkOnly)
                bCancel = True
                Exit Sub
            End If
            If FOldTable <> "" Then
                If IsNumeric(FOldTable.Substring(0, 1)) Then
                    ShowMsgBox("表名字第一个字母不允许用数字", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
            End If
            ' Brackets and quotes are refused because the name is pasted between [ ] and ' ' in
            ' the SQL built below.
            If FOldTable.IndexOfAny("[]'".ToCharArray) >= 0 Then
                ShowMsgBox("表名不允许包含特殊字符", MsgBoxStyle.OkOnly)
                bCancel = True
                Exit Sub
            End If

            If FOldTable <> "" Then
                ' Looks the name up as a dbo user table. Any returned row means the table already
                ' exists, and the save is cancelled.
                FTemp = "select * from sysobjects where id = object_id(N'[dbo].[" & FOldTable & "]') and OBJECTPROPERTY(id, N'IsUserTable') = 1"
                If ExecReturnRowCount(FTemp) > 0 Then
                    ShowMsgBox("已存在此主表，请重新输入,保存失败", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
            End If

            ' The entry table goes through the same four checks; only the message for an existing
            ' table differs.
            FOldTable = m_Trans.m_Bill.GetHeadText("FEntryTable").Trim
            If IsNumeric(FOldTable) Then
                ShowMsgBox("不允许全用数字作为表名", MsgBoxStyle.OkOnly)
                bCancel = True
                Exit Sub
            End If
            If FOldTable <> "" Then
                If IsNumeric(FOldTable.Substring(0, 1)) Then
                    ShowMsgBox("表名字第一个字母不允许用数字", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
            End If
            If FOldTable.IndexOfAny("[]'".ToCharArray) >= 0 Then
                ShowMsgBox("表名不允许包含特殊字符", MsgBoxStyle.OkOnly)
                bCancel = True
                Exit Sub
            End If

            If FOldTable <> "" Then
                FTemp = "select * from sysobjects where id = object_id(N'[dbo].[" & FOldTable & "]') and OBJECTPROPERTY(id, N'IsUserTable') = 1"
                If ExecReturnRowCount(FTemp) > 0 Then
                    ShowMsgBox("已存在此细表，请重新输入,保存失败", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
            End If

            ' FTemp is reset so the batch holds only this method's statements. A code that matches
            ' none of the branches below gets no CREATE TABLE, only the common template rows.
            FTemp = ""
            FOldID = m_Trans.m_Bill.GetHeadText("FID")
            ' Multi-row codes need two distinct, non-empty names: the head table keyed on FID and
            ' the entry table keyed on FEID plus FEIndex.
            If m_FType = -3 Or m_FType = -4 Then '多行
                If m_Trans.m_Bill.GetHeadText("FHeadTable").Trim = m_Trans.m_Bill.GetHeadText("FEntryTable").Trim Then
                    ShowMsgBox("主表和细表名称不能相同", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
                FOldTable = m_Trans.m_Bill.GetHeadText("FHeadTable").Trim
                If FOldTable = "" Then
                    ShowMsgBox("需要录入主表名", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
                ' Head table with an FID primary key and a unique FNo. The bsmaxid row for the
                ' table is seeded with 1 only when it is missing, so a repeated batch does not
                ' duplicate it.
                FTemp = "CREATE TABLE [dbo].[" & FOldTable & "] (" & vbNewLine
                FTemp = FTemp & "[FID] [int] not null ," & vbNewLine
                FTemp = FTemp & "[FNo] varchar(100) not null default('') UNIQUE NONCLUSTERED," & vbNewLine
                FTemp = FTemp & "[FBiller] varchar(50) not null default('') ," & vbNewLine
                FTemp = FTemp & "[FParentID] int NOT NULL Default(0)," & vbNewLine
                FTemp = FTemp & "[FHBranchID] int NOT NULL Default(0)," & vbNewLine
                FTemp = FTemp & "[FHCDate] datetime not null default(getdate())," & vbNewLine
                FTemp = FTemp & "CONSTRAINT [PK_" & FOldTable & "] PRIMARY KEY  NONCLUSTERED " & vbNewLine
                FTemp = FTemp & "(" & vbNewLine
                FTemp = FTemp & "[FID]" & vbNewLine
                FTemp = FTemp & ")  ON [PRIMARY]" & vbNewLine
                FTemp = FTemp & ") ON [PRIMARY]" & vbNewLine
                FTemp = FTemp & "if not exists(select * from bsmaxid where ftable='" & FOldTable & "')"
                FTemp = FTemp & "Insert into bsmaxid(ftable,fid) values('" & FOldTable & "',1)"

                FOldTable = m_Trans.m_Bill.GetHeadText("FEntryTable").Trim
                If FOldTable = "" Then
                    ShowMsgBox("需要录入细表名", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
                ' The composite key lets each FEID have many entry rows, one per FEIndex.
                FTemp = FTemp & "CREATE TABLE [dbo].[" & FOldTable & "] (" & vbNewLine
                FTemp = FTemp & "[FEID] [int]  not null ," & vbNewLine
                FTemp = FTemp & "[FEIndex] [int]  not null," & vbNewLine
                FTemp = FTemp & "CONSTRAINT [PK_" & FOldTable & "] PRIMARY KEY  NONCLUSTERED " & vbNewLine
                FTemp = FTemp & "(" & vbNewLine
                FTemp = FTemp & "[FEID],[FEIndex]" & vbNewLine
                FTemp = FTemp & ")  ON [PRIMARY]" & vbNewLine
                FTemp = FTemp & ") ON [PRIMARY]" & vbNewLine
            ElseIf m_FType = -1 Or m_FType = -6 Or m_FType = -9 Then
                FOldTable = m_Trans.m_Bill.GetHeadText("FHeadTable").Trim
                If FOldTable = "" Then
                    ShowMsgBox("需要录入主表名", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
                FTemp = "CREATE TABLE [dbo].[" & FOldTable & "] (" & vbNewLine
                FTemp = FTemp & "[FID] [int] ," & vbNewLine
                FTemp = FTemp & "[FNo] varchar(100) not null default('') UNIQUE NONCLUSTERED," & vbNewLine
                FTemp = FTemp & "[FHName] varchar(100) not null default('') ," & vbNewLine
                FTemp = FTemp & "[FBiller] varchar(50) not null default('') ," & vbNewLine
                FTemp = FTemp & "[FHBranchID] int NOT NULL Default(0)," & vbNewLine
                FTemp = FTemp & "[FParentID] int NOT NULL Default(0)," & vbNewLine
                FTemp = FTemp & "[FDeleted] int NOT NULL Default(-150)," & vbNewLine
                FTemp = FTemp & "[FHCDate] datetime not null default(getdate())," & vbNewLine
                FTemp = FTemp & "[FHNamePingYin] varchar(100) not null default('') ," & vbNewLine
                FTemp = FTemp & "CONSTRAINT [PK_" & FOldTable & "] PRIMARY KEY  NONCLUSTERED " & vbNewLine
                FTemp = FTemp & "(" & vbNewLine
                FTemp = FTemp & "[FID]" & vbNewLine
                FTemp = FTemp & ")  ON [PRIMARY]" & vbNewLine
                FTemp = FTemp & ") ON [PRIMARY]" & vbNewLine
                FTemp = FTemp & "if not exists(select * from bsmaxid where ftable='" & FOldTable & "')"
                FTemp = FTemp & "Insert into bsmaxid(ftable,fid) values('" & FOldTable & "',1)"
            ElseIf m_FType = -2 Then '单行的不想要name
                FOldTable = m_Trans.m_Bill.GetHeadText("FHeadTable").Trim
                If FOldTable = "" Then
                    ShowMsgBox("需要录入主表名", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
                FTemp = "CREATE TABLE [dbo].[" & FOldTable & "] (" & vbNewLine
                FTemp = FTemp & "[FID] [int] ," & vbNewLine
                FTemp = FTemp & "[FBiller] varchar(50) not null default('') ," & vbNewLine
                FTemp = FTemp & "[FParentID] int NOT NULL Default(0)," & vbNewLine
                FTemp = FTemp & "[FHBranchID] int NOT NULL Default(0)," & vbNewLine
                FTemp = FTemp & "[FHCDate] datetime not null default(getdate())," & vbNewLine
                FTemp = FTemp & "CONSTRAINT [PK_" & FOldTable & "] PRIMARY KEY  NONCLUSTERED " & vbNewLine
                FTemp = FTemp & "(" & vbNewLine
                FTemp = FTemp & "[FID]" & vbNewLine
                FTemp = FTemp & ")  ON [PRIMARY]" & vbNewLine
                FTemp = FTemp & ") ON [PRIMARY]" & vbNewLine
                FTemp = FTemp & "if not exists(select * from bsmaxid where ftable='" & FOldTable & "')"
                FTemp = FTemp & "Insert into bsmaxid(ftable,fid) values('" & FOldTable & "',1)"
            End If

            ' Head fields are written back only after every check has passed; FNo is set last,
            ' just before the batch is handed over.
            FTempType = m_FType
            m_Trans.m_Bill.SetHeadCtlText("FType", FTempType.ToString)
            m_Trans.m_Bill.SetHeadCtlText("FID", FOldID.ToString)
            m_Trans.m_Bill.SetHeadCtlText("FGroupType", FOldID.ToString)

            ' Template rows follow, and each row's FType column is the record's FID. FID, FBiller
            ' and FParentID rows go to every code that reaches here, and FNo to all but -2. FPage
            ' 1 is used only for the FEID and FEIndex rows of the entry table.
            FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
            FTemp = FTemp & "values(" & FOldID & ",0,'FID','内码',0,2,0,0,0,1,'','',1,0)" & vbNewLine

            If m_FType <> -2 Then '单行的不想要编号
                FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,'FNo','编号',0,1,1,'',4,1,'','',0,1)" & vbNewLine
            End If
            FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
            FTemp = FTemp & "values(" & FOldID & ",0,'FBiller','制单人',1,1,0,'Biller',4,1,'','',0,1)" & vbNewLine
            FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
            FTemp = FTemp & "values(" & FOldID & ",0,'FParentID','组别ID',1,2,0,0,0,1,'','',1,0)" & vbNewLine

            ' Only multi-row codes get rows for the entry key columns. -1, -2 and -6 get an FInDb
            ' row with NeedSave 0 instead.
            If m_FType = -3 Or m_FType = -4 Then '多行
                FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",1,'FEID','内码',1,2,0,0,0,1,'','',1,0)" & vbNewLine
                FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",1,'FEIndex','序号',1,2,0,0,0,1,'','',1,0)" & vbNewLine
            ElseIf m_FType = -1 Or m_FType = -2 Or m_FType = -6 Then
                FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,'FInDb','保存标志',1,2,0,0,0,0,'','',1,0)" & vbNewLine
            End If
            ' -1 and -3 get the FParent group: the FNo lookup row, plus the FParent_FParentID and
            ' FParent_FHParentIDName rows, which read FID and FName.
            If m_FType = -1 Or m_FType = -3 Then
                FTemp = FTemp & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,0,'FParent','组别编号',0,1,0,'',0,0,'FNo','-115',0,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',0)" & vbNewLine

                FTemp = FTemp & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,0,'FParent_FParentID','组别内码',0,2,0,'',0,0,'FID','',1,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',0)" & vbNewLine

                FTemp = FTemp & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,0,'FParent_FHParentIDName','组别名称',1,1,0,'',0,0,'FName','',0,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',0)" & vbNewLine
            End If

            ' -1 also gets FHName and the FHUse group. Its FHUse_FDeleted row defaults to -150,
            ' the same value as the FDeleted column default in its head table.
            If m_FType = -1 Then '单行
                FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,'FHName','名称',0,1,1,'',4,1,'','',0,1)" & vbNewLine

                FTemp = FTemp & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,0,'FHUse','使用编号',0,1,0,'',0,0,'FNo','-105',1,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',-1000121)" & vbNewLine

                FTemp = FTemp & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,0,'FHUse_FDeleted','使用内码',0,2,0,'-150',0,0,'FID','',1,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',0)" & vbNewLine

                FTemp = FTemp & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,0,'FHUse_FDeletedName','使用',1,1,0,'',0,0,'FName','',0,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',0)" & vbNewLine
            End If
            ' -6 and -9 get an FHName row whose fvisibleedit is 0, where the -1 row has 1.
            If m_FType = -6 Or m_FType = -9 Then
                FTemp = FTemp & "insert into BsTemplate(FType,FPage,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,fvisibleedit)" & vbNewLine
                FTemp = FTemp & "values(" & FOldID & ",0,'FHName','名称',0,1,1,'',4,1,'','',0,0)" & vbNewLine
            End If

            ' Every path that reaches here ends with the FHBranch group. Its FHBranch_FHBranchID
            ' row maps to the FHBranchID column that every created head table has.
            FTemp = FTemp & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
            FTemp = FTemp & "values(" & FOldID & ",0,0,'FHBranch','分支编号',0,1,0,'',0,0,'FNo','-115',0,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',9)" & vbNewLine

            FTemp = FTemp & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
            FTemp = FTemp & "values(" & FOldID & ",0,0,'FHBranch_FHBranchID','分支内码',0,2,0,'',0,1,'FID','',1,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',0)" & vbNewLine

            FTemp = FTemp & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
            FTemp = FTemp & "values(" & FOldID & ",0,0,'FHBranch_FHBranchName','分支名称',1,1,0,'',0,0,'FName','',0,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',0)" & vbNewLine

            m_Trans.m_Bill.SetHeadCtlText("FNo", FOldID.ToString)
            m_Trans.m_Bill.m_SaveSqlBefore = FTemp
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            bCancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form after load. For -103, new records read the type and apply SetControl,
    ''' while existing records lock the table and type fields instead.
    ''' </summary>
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        If m_Trans.m_Bill.m_TempID = -103 Then
            If m_Trans.m_Bill.m_IsNewRecord Then
                m_FType = Val(m_Trans.m_Bill.GetHeadText("FHType_FType"))
                SetControl(m_FType)
            End If

            If Not m_Trans.m_Bill.m_IsNewRecord Then
                m_Trans.m_Bill.SetHeadCtlEnable("FEntryTable", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHeadTable", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHType_FName", False)
            End If
            ' The FHXSGJGNXX flag stored by the checkbox handler picks the form width: 870 when
            ' the ini value is exactly 'True', otherwise 410.
            If GetIniFileInfo(GetAppPath() & "\SelfDefAdd.ini", "SelfDefAdd", "FHXSGJGNXX") = "True" Then
                m_Trans.m_Bill.SetHeadCtlText("FHXSGJGNXX", "1")
                m_Trans.m_Bill.Width = 870
            Else
                m_Trans.m_Bill.Width = 410
                m_Trans.m_Bill.SetHeadCtlText("FHXSGJGNXX", "0")
            End If
            ' Cleared after the field sets above, so the form starts unmodified.
            m_Trans.m_Bill.m_ValueChanged = False
        End If
        If m_Trans.m_Bill.m_TempID = -118 Then '显示列管理
            ' The -118 form takes FType from m_ParCol. MapName is locked on existing rows because
            ' Save_118 deletes and reinserts by FType plus MapName.
            m_Trans.m_Bill.SetHeadCtlText("FType", m_Trans.m_Bill.m_ParCol("FType"))
            If Not m_Trans.m_Bill.m_IsNewRecord Then
                m_Trans.m_Bill.SetHeadCtlEnable("MapName", False)
            End If
        End If
        If m_Trans.m_Bill.m_TempID = 2 Then '消息登记簿
            ' Template 2 starts the one-second timer that refreshes FHCDate and locks existing
            ' entries.
            m_Timers.Interval = 1000
            m_Timers.Start()
            m_Trans.m_Bill.SetHeadCtlText("", Format(g_SystemTime, "yyyy-MM-dd hh:mm:ss"))
            If Not m_Trans.m_Bill.m_IsNewRecord Then
                m_Trans.m_Bill.lockbill(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only for -103. For -3, -4, -5 and -14, editing FHeadTable rewrites FEntryTable as the head
    ''' name plus 'Entry', e.g. 'SaleOrder' gives 'SaleOrderEntry'. FDescription is copied into
    ''' FFormName and FTreeText.
    ''' </summary>
    Private Sub m_Trans_AEvHeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextChanged
        If m_Trans.m_Bill.m_TempID = -103 Then
            If m_FType = -3 Or m_FType = -4 Or m_FType = -5 Or m_FType = -14 Then
                If sender.NAME = "FHeadTable" Then
                    m_Trans.m_Bill.SetHeadCtlText("FEntryTable", m_Trans.m_Bill.GetHeadText("FHeadTable").Trim & "Entry")
                End If
            End If
            If sender.NAME = "FDescription" Then
                m_Trans.m_Bill.SetHeadCtlText("FFormName", m_Trans.m_Bill.GetHeadText("FDescription").Trim)
                m_Trans.m_Bill.SetHeadCtlText("FTreeText", m_Trans.m_Bill.GetHeadText("FDescription").Trim)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends each template to its own save step: Save may set bCancel for -103, and Save_118 always
    ''' does for -118. An exception that escapes is shown here and leaves bCancel as it is.
    ''' </summary>
    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        Try
            If m_Trans.m_Bill.m_TempID = -103 Then
                Save(bCancel)
            End If
            If m_Trans.m_Bill.m_TempID = -118 Then '显示列管理
                Save_118(bCancel)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' After a -103 save, existing records lock the table and type fields, as they do on load.
    ''' </summary>
    Private Sub m_Trans_AEvSaveEnd(ByVal Ht As System.Collections.Hashtable) Handles m_Trans.AEvSaveEnd
        If m_Trans.m_Bill.m_TempID = -103 Then
            If Not m_Trans.m_Bill.m_IsNewRecord Then
                m_Trans.m_Bill.SetHeadCtlEnable("FEntryTable", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHeadTable", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHType_FName", False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' For template 2, this replaces the normal save of a new entry. bCancel stops the bill's own
    ''' save; the handler then inserts into bsmsg itself and marks the record as saved.
    ''' </summary>
    Private Sub m_Trans_AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Select Case m_Trans.m_Bill.m_TempID
            Case -103
                Select Case e.ClickedItem.Name
                    Case "Add"


                End Select

        End Select
        If m_Trans.m_Bill.m_TempID = 2 Then  '消息登记簿
            '保存
            If e.ClickedItem.Name.ToLower = "save" And m_Trans.m_Bill.m_IsNewRecord Then
                bCancel = True
                '发消息 
                Dim FTempID As String = GetID("BsMsg")
                m_Trans.m_Bill.SetHeadCtlText("FNo", FTempID)
                Dim FTemp As String = "insert into bsmsg(FNo,FBiller,FParentID,FHSender,FHMsg,FHAccManID,FHDate,FHBillID,FHTempID,FHTiXingID)"
                ' Text values have their single quotes doubled, so it's becomes it''s.
                ' FHAccMan_FHAccManID goes through Val, so a blank gives 0. FHDate must parse with
                ' CDate, or the conversion throws.
                FTemp = FTemp & vbNewLine & "values('" & FTempID & "','" & Replace(GetUserName(), "'", "''") & "',0,'','" & Replace(m_Trans.m_Bill.GetHeadText("FHMsg"), "'", "''") & "'," & Val(m_Trans.m_Bill.GetHeadText("FHAccMan_FHAccManID")) & ",'" & Format(CDate(m_Trans.m_Bill.GetHeadText("FHDate")), "yyyy-MM-dd") & "',0,2,0)"
                ExecNoReturn(FTemp)
                ShowMsgSaveSuccess()
                ' Both flags are updated so the form treats the entry as saved and unmodified.
                m_Trans.m_Bill.m_IsNewRecord = False
                m_Trans.m_Bill.m_ValueChanged = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' For -103, reloads m_FType and applies SetControl, then clears the table names the new type
    ''' does not use: the entry table for single-table codes and both for interface codes.
    ''' SetControl disables FDescription, so the enable below must come after it; type 0 keeps
    ''' FDescription disabled. The type name chooses the preview picture.
    ''' </summary>
    Private Sub m_Trans_AEvHeadComboboxSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadComboboxSelectedIndexChanged
        Try
            If m_Trans.m_Bill.m_TempID = -103 Then
                m_FType = Val(m_Trans.m_Bill.GetHeadText("FHType_FType"))
                SetControl(m_FType)
                If m_FType = -1 Or m_FType = -2 Or m_FType = -6 Or m_FType = -7 Or m_FType = -9 Then
                    m_Trans.m_Bill.SetHeadCtlText("FEntryTable", "")
                ElseIf m_FType = -5 Or m_FType = -8 Or m_FType = -10 Or m_FType = -11 Or m_FType = -12 Or m_FType = -14 Then
                    m_Trans.m_Bill.SetHeadCtlText("FHeadTable", "")
                    m_Trans.m_Bill.SetHeadCtlText("FEntryTable", "")
                End If
                If m_FType <> 0 Then '9000功能组(0)
                    m_Trans.m_Bill.SetHeadCtlEnable("FDescription", True)
                Else
                    m_Trans.m_Bill.SetHeadCtlEnable("FDescription", False)
                End If
                ShowPictrue(m_Trans.m_Bill.GetHeadText("FHType_FName"))
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Sets which table-name fields are editable for a type. A code listed in two groups takes the
    ''' first, so -7 gets an editable head table. Codes in no group leave the table fields as they
    ''' were.
    ''' </summary>
    Private Sub SetControl(ByVal FType As Integer)
        Try
            ' FDescription is disabled on every call; callers that want it editable must enable it
            ' afterwards.
            m_Trans.m_Bill.SetHeadCtlEnable("FDescription", False)
            If FType = -1 Or FType = -2 Or FType = -6 Or FType = -7 Or FType = -9 Then '单行|单行新增|基础档案|视图自定义|查询(单)
                m_Trans.m_Bill.SetHeadCtlEnable("FEntryTable", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHeadTable", True)

            ElseIf FType = -5 Or FType = -7 Or FType = -8 Or FType = -10 Or m_FType = -11 Or m_FType = -12 Or m_FType = -14 Then '界面业务单据
                m_Trans.m_Bill.SetHeadCtlEnable("FEntryTable", False)
                m_Trans.m_Bill.SetHeadCtlEnable("FHeadTable", False)
            ElseIf FType = -3 Or FType = -4 Then '多行
                m_Trans.m_Bill.SetHeadCtlEnable("FEntryTable", True)
                m_Trans.m_Bill.SetHeadCtlEnable("FHeadTable", True)
            End If

            '审核时是否允许修改
            If FType = -4 Or FType = -5 Or FType = -8 Or FType = -10 Or m_FType = -11 Or m_FType = -12 Or m_FType = -14 Then '界面业务单据
                m_Trans.m_Bill.SetHeadCtlEnable("FAutoClosed", True)
            End If
            ' FHBillType_FName is disabled for every code except -1. For -1 it is also disabled on
            ' an existing record whose FTransNameEdit is filled. Nothing here enables it.
            If FType <> -1 Then
                m_Trans.m_Bill.SetHeadCtlEnable("FHBillType_FName", False)
            End If
            '编辑状态下 如果有分类名 则分类名不能编辑了
            If Not m_Trans.m_Bill.m_IsNewRecord Then
                If m_Trans.m_Bill.GetHeadText("FTransNameEdit").Trim <> "" Then
                    m_Trans.m_Bill.SetHeadCtlEnable("FHBillType_FName", False)
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' After a new bill, re-enables the type combobox that load and save lock on existing records.
    ''' It reloads m_FType and sets the table fields directly, without SetControl. For -118 it
    ''' copies FType from m_ParCol and unlocks MapName for the new row.
    ''' </summary>
    Private Sub m_Trans_AEvNewBillEnd() Handles m_Trans.AEvNewBillEnd
        Try
            m_Trans.m_Bill.SetHeadCtlEnable("FHType_FName", True)
            m_FType = Val(m_Trans.m_Bill.GetHeadText("FHType_FType"))
            If m_Trans.m_Bill.m_TempID = -103 Then
                If m_FType = -1 Or m_FType = -2 Or m_FType = -6 Or m_FType = -7 Or m_FType = -9 Then '单行|单行新增|基础档案|视图自定义|查询(单)
                    m_Trans.m_Bill.SetHeadCtlEnable("FHeadTable", True)
                    m_Trans.m_Bill.SetHeadCtlEnable("FEntryTable", False)
                ElseIf m_FType = -5 Or m_FType = -10 Or m_FType = -11 Or m_FType = -12 Or m_FType = -14 Then '界面业务单据
                    m_Trans.m_Bill.SetHeadCtlEnable("FEntryTable", False)
                    m_Trans.m_Bill.SetHeadCtlEnable("FHeadTable", False)
                ElseIf m_FType = -3 Or m_FType = -4 Then '多行
                    m_Trans.m_Bill.SetHeadCtlEnable("FEntryTable", True)
                    m_Trans.m_Bill.SetHeadCtlEnable("FHeadTable", True)
                End If
            End If
            If m_Trans.m_Bill.m_TempID = -118 Then '显示列管理
                m_Trans.m_Bill.SetHeadCtlText("FType", m_Trans.m_Bill.m_ParCol("FType"))
                m_Trans.m_Bill.SetHeadCtlEnable("MapName", True)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one display-column row directly: one batch deletes any BsTemplate row with the same
    ''' FType and MapName, then inserts the form's values. bCancel is set first and never cleared,
    ''' so the bill's own save never runs for -118, even when this fails.
    ''' </summary>
    Private Sub Save_118(ByRef bCancel As Boolean)
        Try
            bCancel = True
            Dim FTemp As String
            ' Numbers go through Val, so blanks become 0; text has its single quotes doubled.
            FTemp = "delete from bstemplate where ftype=" & Val(m_Trans.m_Bill.GetHeadText("FType")) & " and MapName='" & Replace(m_Trans.m_Bill.GetHeadText("MapName"), "'", "''") & "'"
            FTemp = FTemp & vbNewLine & "insert into bstemplate(FType,FPage,MapName,HeadText,SelItemCls,SelFieldName,Visible,ColType,FVisibleEdit) values("
            FTemp = FTemp & vbNewLine & Val(m_Trans.m_Bill.GetHeadText("FType")) & "," & Val(m_Trans.m_Bill.GetHeadText("FPage")) & ",'" & Replace(m_Trans.m_Bill.GetHeadText("MapName"), "'", "''") & "','" & Replace(m_Trans.m_Bill.GetHeadText("HeadText"), "'", "''") & "','" & Replace(m_Trans.m_Bill.GetHeadText("SelItemCls"), "'", "''") & "','" & Replace(m_Trans.m_Bill.GetHeadText("SelFieldName"), "'", "''") & "'," & Val(m_Trans.m_Bill.GetHeadText("Visible")) & "," & Val(m_Trans.m_Bill.GetHeadText("ColType")) & "," & Val(m_Trans.m_Bill.GetHeadText("FVisibleEdit")) & ")"
            ExecNoReturn(FTemp)
            ' MapName is locked after saving because it is half of the delete key.
            m_Trans.m_Bill.SetHeadCtlEnable("MapName", False)
            m_Trans.m_Bill.m_ValueChanged = False
            ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Each second, a new template 2 entry gets FHCDate from g_SystemTime in 24-hour format;
    ''' existing entries are left alone.
    ''' </summary>
    Private Sub m_Timers_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Timers.Tick
        If m_Trans.m_Bill.m_TempID = 2 Then '消息登记簿
            If m_Trans.m_Bill.m_IsNewRecord Then
                m_Trans.m_Bill.SetHeadCtlText("FHCDate", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the FHXSGJGNXX value in SelfDefAdd.ini in the application folder and resizes the
    ''' form; FormLoadEnd reads the value back. Any exception is dropped without a message.
    ''' </summary>
    Private Sub m_Trans_AEvHeadCheckedChange(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadCheckedChange
        Try
            If m_Trans.m_Bill.m_TempID = -103 Then
                If m_Trans.m_Bill.GetHeadText("FHXSGJGNXX") = "1" Then
                    SaveSettingIniFile(GetAppPath() & "\SelfDefAdd.ini", "SelfDefAdd", "FHXSGJGNXX", "True")
                    m_Trans.m_Bill.Width = 870
                Else
                    m_Trans.m_Bill.Width = 410
                    SaveSettingIniFile(GetAppPath() & "\SelfDefAdd.ini", "SelfDefAdd", "FHXSGJGNXX", "False")
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Proposes a head table name from FDescription. It acts only on new records whose head table
    ''' is still blank, and only for the codes that create tables.
    ''' </summary>
    Private Sub SetTableName()
        Try
            If Not m_Trans.m_Bill.m_IsNewRecord Then Exit Sub
            If m_Trans.m_Bill.GetHeadText("FHeadTable").Trim <> "" Then Exit Sub

            If m_FType = -1 Or m_FType = -2 Or m_FType = -6 Or m_FType = -9 Then '单行|单行新增|基础档案|查询(单)
            ElseIf m_FType = -3 Or m_FType = -4 Then '多行
            Else
                Exit Sub
            End If
            Dim FTemp As String
            Dim FTableName As String
            ' The prefix depends on the login type: "PT" for PingTai, and "SS" for PelbeNorSys and
            ' all others. Other login types also put the customer name before the description.
            If g_LoginType = "PingTai" Then
                ' The escaped description goes to dbo.f_GetPy and its result gets the prefix; e.g.
                ' if it returns XSD, the name is PTXSD.
                FTableName = "PT" & ExecReturnName("select dbo.f_GetPy('" & Replace(m_Trans.m_Bill.GetHeadText("FDescription").Trim, "'", "''") & "') FName", "FName")
            ElseIf g_LoginType = "PelbeNorSys" Then
                FTableName = "SS" & ExecReturnName("select dbo.f_GetPy('" & Replace(m_Trans.m_Bill.GetHeadText("FDescription").Trim, "'", "''") & "') FName", "FName")
            Else
                Dim FCustShortName As String
                ' Only the first four characters of g_CustName are used, trimmed after cutting:
                ' 'ABCDEF' gives 'ABCD'. The short name goes in front of the description before
                ' the lookup.
                If g_CustName.Length > 4 Then
                    FCustShortName = g_CustName.Substring(0, 4).Trim
                Else
                    FCustShortName = g_CustName.Trim
                End If
                FTableName = "SS" & ExecReturnName("select dbo.f_GetPy('" & Replace(FCustShortName & m_Trans.m_Bill.GetHeadText("FDescription").Trim, "'", "''") & "') FName", "FName")
            End If

            ' On a clash, the current max fid of bstransaction is appended, e.g. PTXSD with max 57
            ' becomes PTXSD57. If that name also exists, the field stays blank and the user is
            ' asked for a name. Save repeats all name checks in any case.
            FTemp = "select * from sysobjects where id = object_id(N'[dbo].[" & FTableName & "]') and OBJECTPROPERTY(id, N'IsUserTable') = 1"
            If ExecReturnRowCount(FTemp) > 0 Then
                FTableName = FTableName & ExecReturnName("select max(fid) fid from bstransaction", "fid")
                FTemp = "select * from sysobjects where id = object_id(N'[dbo].[" & FTableName & "]') and OBJECTPROPERTY(id, N'IsUserTable') = 1"
                If ExecReturnRowCount(FTemp) > 0 Then
                    ShowMsgBox("已存在此主表，请重新输入", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                m_Trans.m_Bill.SetHeadCtlText("FHeadTable", FTableName)
                Exit Sub
            End If

            m_Trans.m_Bill.SetHeadCtlText("FHeadTable", FTableName)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    '文本框输入完毕时的事件,当为-103 交易设置的描述框时,为表名进行赋值，
    Private Sub m_Trans_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextboxLeaveEnd
        ' Runs only when leaving FDescription on -103. SetTableName itself skips non-new records
        ' and filled head tables.
        Try
            If m_Trans.m_Bill.m_TempID = -103 Then
                If sender.name = "FDescription" Then
                    SetTableName()
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Shows help for a control in FHBZSM; FHBZSM itself is skipped, so clicking it does not
    ''' replace its text. Help rows for the given template and group load on the first call and are
    ''' reused on every later call, whatever IDs are passed.
    ''' </summary>
    Public Function ShowHelpCont(ByVal FHTempID As Integer, ByVal FHMapName As String, ByVal FHGroupID As Integer) As Integer
        Try
            If FHMapName = "FHBZSM" Then Exit Function
            If m_HelpDs Is Nothing Then
                Dim FTemp As String
                FTemp = "select * from PelbeNorHelp where FHTempID=" & FHTempID & " and FHGroupID=" & FHGroupID
                m_HelpDs = GetDataSet(FTemp, "DefaultTable")
            End If
            ' With no help rows there is nothing to show.
            If m_HelpDs.Tables(0).Rows.Count = 0 Then Exit Function

            Dim FIndex As Integer
            Dim FRow As DataRow
            Dim bTempBuffer() As Byte
            Dim tem As String
            ' GetDsRowIndex gives -1 when no row has this map name, and FHBZSM then keeps its old
            ' text.
            FIndex = GetDsRowIndex(m_HelpDs, "FHMapName", FHMapName)
            If FIndex <> -1 Then
                FRow = m_HelpDs.Tables(0).Rows(FIndex)
                ' FHText holds RTF bytes. They are decoded with the system default code page and
                ' loaded into a temporary RichTextBox, and its plain Text is what goes into
                ' FHBZSM.
                bTempBuffer = FRow.Item("FHText")
                tem = Encoding.Default.GetString(bTempBuffer, 0, bTempBuffer.Length)
                Using uRTB As New RichTextBox
                    uRTB.Rtf = tem
                    m_Trans.m_Bill.SetHeadCtlText("FHBZSM", uRTB.Text)
                End Using
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Each click handler passes the clicked control's name as the help map name, with template
    ''' -103 and group 0; errors are ignored.
    ''' </summary>
    Private Sub m_Trans_AEvheadTextboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvheadTextboxClick
        Try
            If m_Trans.m_Bill.m_TempID = -103 Then
                ShowHelpCont(-103, sender.name, 0)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same help lookup for comboboxes.
    ''' </summary>
    Private Sub m_Trans_AEvHeadComboboxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadComboboxClick
        Try
            If m_Trans.m_Bill.m_TempID = -103 Then
                ShowHelpCont(-103, sender.name, 0)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same help lookup for checkboxes.
    ''' </summary>
    Private Sub m_Trans_AEvHeadCheckBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadCheckBoxClick
        Try
            If m_Trans.m_Bill.m_TempID = -103 Then
                ShowHelpCont(-103, sender.name, 0)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same help lookup for picture boxes.
    ''' </summary>
    Private Sub m_Trans_AEvHeadPictureBoxClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadPictureBoxClick
        Try
            If m_Trans.m_Bill.m_TempID = -103 Then
                ShowHelpCont(-103, sender.name, 0)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Shows Pic\&lt;name&gt;.JPG from the application folder in the FHYSTP box, or clears the box
    ''' when that file does not exist.
    ''' </summary>
    Private Sub ShowPictrue(ByVal FFileName As String)
        Try
            Dim FpcbBox As PictureBox
            FpcbBox = m_Trans.m_Bill.GB.Controls("FHYSTP")
            ' A blank name clears the picture before the file check.
            If FFileName = "" Then
                If FpcbBox.Image IsNot Nothing Then
                    FpcbBox.Image.Dispose()
                    FpcbBox.Image = Nothing
                End If
            End If

            If IO.File.Exists(GetAppPath() & "\Pic\" & FFileName & ".JPG") Then
                ' The old image is disposed only after the new one is assigned, so the box never
                ' holds a disposed image.
                Dim FOldImage As Image = FpcbBox.Image
                FpcbBox.Image = Image.FromFile(GetAppPath() & "\Pic\" & FFileName & ".JPG")
                If FOldImage IsNot Nothing Then FOldImage.Dispose()
            Else
                If FpcbBox.Image IsNot Nothing Then
                    FpcbBox.Image.Dispose()
                    FpcbBox.Image = Nothing
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
