' Lets the user choose source templates in DGS, lists their template columns in DGF and the combo
' boxes, and saves a report definition under m_TempID. On load, FRun configures both grids, then
' InitData replays any saved BsRptProfile row through FillDataToGrid and FillDataToCombobox.
' FillDataToGrid also recreates a database view PelbeNorView<n> for each chosen template, and the
' grouped queries built by CreateSQLForSingleTable read from those views. Button1 runs Save, which
' rewrites the BsTemplate, bssql and BsFilter rows for m_TempID. Only if every batch in Save
' succeeds does it then run SaveProfileToDb. m_TempID must be set before the form loads, because
' every query keys on it.
Imports Pelbenor.PingTai.BaseFunction
Public Class FrmSelData
    ''' <summary>
    ''' Report template ID whose BsTemplate, bssql, BsFilter and BsRptProfile rows this form reads,
    ''' deletes and re-inserts.
    ''' </summary>
    Public m_TempID As Int32
    ''' <summary>
    ''' Holds the query text produced by CreateSQL during the last Save.
    ''' </summary>
    Public m_SQL As String
    ''' <summary>
    ''' Set False at the start of Save and True only after all three SQL batches run; Button1 checks
    ''' it before writing the profile.
    ''' </summary>
    Private m_Saved As Boolean

    ''' <summary>
    ''' Defines the columns of both grids through PackageHeadText and clears SelItemCls on each
    ''' definition; the DGF keys (FUseRpt, ColType, MapName, FID) are the ones Save,
    ''' CreateSQLForSingleTable and InitData read back by name.
    ''' </summary>
    Private Sub FRun()
        Try
            Dim HeadCol As New Collection
            HeadCol.Add(PackageHeadText("FNo", "编号", False, 1, True, Nothing, 4, 1, ""))
            ' Collection indexes are 1-based, so HeadCol(1) is the definition just added.
            HeadCol(1)("SelItemCls") = ""
            HeadCol.Add(PackageHeadText("FDescription", "名称", True, 1, True, Nothing, 4, 1, ""))
            HeadCol(2)("SelItemCls") = ""
            DGS.m_HeadCol = HeadCol
            DGS.InitRun()

            HeadCol = New Collection
            HeadCol.Add(PackageHeadText("FType", "模板ID", True, 1, True, Nothing, 4, 1, ""))
            HeadCol(1)("SelItemCls") = ""
            HeadCol.Add(PackageHeadText("HeadText", "名称", True, 1, True, Nothing, 4, 1, ""))
            HeadCol(2)("SelItemCls") = ""
            HeadCol.Add(PackageHeadText("FUseRpt", "显示", False, 5, True, Nothing, 4, 1, ""))
            HeadCol(3)("SelItemCls") = ""
            HeadCol.Add(PackageHeadText("FInFilter", "用于过滤", False, 5, True, 1, 4, 1, ""))
            HeadCol(4)("SelItemCls") = ""

            ' ColType, MapName and FID get FVisibleEdit 0, but they must stay defined because the
            ' date checks, generated SQL and profile matching read them from the grid.
            HeadCol.Add(PackageHeadText("ColType", "列类型", False, 1, True, Nothing, 4, 1, ""))
            HeadCol(5)("SelItemCls") = ""
            HeadCol(5)("FVisibleEdit") = 0

            HeadCol.Add(PackageHeadText("MapName", "列名", True, 1, False, Nothing, 4, 1, ""))
            HeadCol(6)("SelItemCls") = ""
            HeadCol(6)("FVisibleEdit") = 0

            HeadCol.Add(PackageHeadText("FID", "内码", False, 1, False, Nothing, 4, 1, ""))
            HeadCol(7)("SelItemCls") = ""
            HeadCol(7)("FVisibleEdit") = 0

            DGF.m_HeadCol = HeadCol
            DGF.InitRun()
            ' Detail mode is the default until InitData restores a saved FHSumType.
            RadioButton1.Checked = True
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub FrmSelData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Grids must be configured before InitData assigns their data tables.
        FRun()
        InitData()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Rebuilds DGF and all combo lists from whatever template numbers are currently typed in
        ' DGS.
        FillDataToGrid()
        FillDataToCombobox()
    End Sub

    ''' <summary>
    ''' Joins nonblank FNo values into an IN list; rows 12 and 15 give "select * from bstemplate
    ''' where ftype in (12,15) order by ftype". If no row has a number, DGF keeps its previous
    ''' table.
    ''' </summary>
    Private Sub FillDataToGrid()
        Try
            Dim sql As String
            Dim i As Int32
            sql = ""
            For i = 0 To DGS.RowCount - 1
                If DGS.GetGridCellValue(i, "FNo") <> "" Then
                    If sql <> "" Then
                        ' CInt(Val()) keeps the list numeric: Val reads the leading digits, so
                        ' "12abc" becomes 12.
                        sql &= "," & CInt(Val(DGS.GetGridCellValue(i, "FNo")))
                    Else
                        sql = "(" & CInt(Val(DGS.GetGridCellValue(i, "FNo")))
                    End If
                    ' Rebuilds that template's view each time the grid is filled, including on
                    ' load through InitData.
                    CreateView(Val(DGS.GetGridCellValue(i, "FNo")))
                End If

            Next
            If sql <> "" Then
                sql = "select * from bstemplate where ftype in " & sql & ") order by ftype"
                Dim ds As DataSet
                ds = GetDataSet(sql, "DefaultTable")
                DGF.m_DataTable = ds.Tables(0)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Both source lists get identical "FNo FDescription" entries; the selection handlers pass this
    ''' text to GetTextNo with a space separator, so that text format must be kept.
    ''' </summary>
    Private Sub FillDataToCombobox()
        Dim i As Int32
        Try
            Me.ComboBox1.Items.Clear()
            Me.ComboBox3.Items.Clear()
            For i = 0 To DGS.RowCount - 1
                If DGS.GetGridCellValue(i, "FNo") <> "" Then
                    Me.ComboBox1.Items.Add(DGS.GetGridCellValue(i, "FNo") & " " & DGS.GetGridCellValue(i, "FDescription"))
                    Me.ComboBox3.Items.Add(DGS.GetGridCellValue(i, "FNo") & " " & DGS.GetGridCellValue(i, "FDescription"))
                End If
            Next
            ' Uses row 0's number directly, not the first nonblank row, to fill the first group of
            ' column lists.
            FillFillToCombobox1(DGS.GetGridCellValue(0, "FNo"))
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            ' Exceptions are ignored here without a message, unlike the other handlers.
            FillFillToCombobox1(GetTextNo(Me.ComboBox1.Text, " "))
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ComboBox3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox3.SelectedIndexChanged
        Try
            FillFillToCombobox2(GetTextNo(Me.ComboBox3.Text, " "))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Refills ComboBox4, 6, 8, 10 and 12 with the HeadText of DGF rows whose FType, compared as
    ''' text, equals the given number. For example, "12" matches rows whose FType prints as 12.
    ''' Returns with the lists empty when no template data is loaded.
    ''' </summary>
    Private Sub FillFillToCombobox1(ByVal FType As String)
        Dim i As Int32
        Try
            ComboBox4.Items.Clear()
            ComboBox6.Items.Clear()
            ComboBox8.Items.Clear()
            ComboBox10.Items.Clear()
            ComboBox12.Items.Clear()
            If DGF.m_DataTable Is Nothing Then Exit Sub
            For i = 0 To DGF.m_DataTable.Rows.Count - 1
                If FType = DGF.m_DataTable.Rows(i)("FType").ToString Then
                    ComboBox4.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))
                    ComboBox6.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))
                    ComboBox8.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))
                    ComboBox10.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))
                    ComboBox12.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Same as FillFillToCombobox1, but fills ComboBox5, 7, 9, 11 and 13 from the ComboBox3
    ''' selection.
    ''' </summary>
    Private Sub FillFillToCombobox2(ByVal FType As String)
        Dim i As Int32
        Try
            ComboBox5.Items.Clear()
            ComboBox7.Items.Clear()
            ComboBox9.Items.Clear()
            ComboBox11.Items.Clear()
            ComboBox13.Items.Clear()

            For i = 0 To DGF.m_DataTable.Rows.Count - 1
                If FType = DGF.m_DataTable.Rows(i)("FType").ToString Then
                    ComboBox5.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))
                    ComboBox7.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))
                    ComboBox9.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))
                    ComboBox11.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))
                    ComboBox13.Items.Add(DGF.m_DataTable.Rows(i)("HeadText"))

                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Save()
        ' Save shows its own failure message, so this only stops when m_Saved is still False.
        If Not m_Saved Then Exit Sub
        SaveProfileToDb()
        ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
    End Sub

    ''' <summary>
    ''' Validates the checked DGF rows, then runs three batches for m_TempID: template rows, stored
    ''' query, filter rows. m_Saved becomes True only if it reaches the end.
    ''' </summary>
    Private Sub Save()
        Dim i As Int32
        Dim sqlHead As String
        Dim sqlRow As String
        Dim strHead As String
        m_Saved = False
        Try
            sqlHead = ""
            sqlRow = ""
            Dim DateCount As Int32
            Dim DateField As String
            DateField = ""
            For i = 0 To DGF.RowCount - 1
                ' Each checked row adds its FID to the IN list. In the grouped modes, ColType 6 or
                ' 9 rows are counted as dates, and the last one's MapName becomes DateField.
                If DGF.GetGridCellValue(i, "FUseRpt") = 1 Then
                    If sqlHead <> "" Then
                        sqlHead &= "," & DGF.GetGridCellValue(i, "FID")
                    Else
                        sqlHead = "(" & DGF.GetGridCellValue(i, "FID")
                    End If

                    If RadioButton2.Checked Or RadioButton3.Checked Then
                        If DGF.GetGridCellValue(i, "ColType") = 6 Or DGF.GetGridCellValue(i, "ColType") = 9 Then
                            DateCount = DateCount + 1
                            DateField = DGF.GetGridCellValue(i, "MapName")
                        End If
                        ' Checked inside the loop, so a second date column aborts at once, before
                        ' any SQL runs.
                        If DateCount >= 2 Then
                            ShowMsgBox("汇总报表有且只能有一个日期,保存失败", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                    End If
                End If
            Next
            ' Grouped modes need exactly one date column: two fail in the loop above, and none
            ' fails here.
            If (RadioButton2.Checked Or RadioButton3.Checked) AndAlso DateCount = 0 Then
                ShowMsgBox("汇总报表必须有一个日期,保存失败", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If sqlHead = "" Then
                ShowMsgBox("必须至少选择一列", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            sqlHead &= ")"
            ' Batch 1 deletes all template rows for m_TempID and copies the checked source rows in
            ' with FType = m_TempID and FPage 0. It strips underscores from MapName ("F_Qty"
            ' becomes "FQty") and clears the selection fields.
            strHead = "delete from BsTemplate where ftype=" & m_TempID & vbCrLf
            sqlRow = strHead
            sqlRow &= "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbCrLf
            sqlRow &= "select " & m_TempID & ",0,FIndex,replace(MapName,'_',''),HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,'' SelFieldName,'' SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,0 SelParentID" & vbCrLf
            sqlRow &= "from BsTemplate where fid in " & vbCrLf & sqlHead & vbCrLf
            ' Year-month mode removes the copied date columns and any old FHYear/FHMonth rows. It
            ' then inserts two fixed rows, FHYear and FHMonth, matching the aliases
            ' CreateSQLForSingleTable emits; they differ only in FVisibleEdit (0 and 1).
            If RadioButton2.Checked Then
                sqlRow &= "delete from BsTemplate where ftype=" & m_TempID & " and (coltype=" & 6 & " or coltype=" & 9 & ")" & vbCrLf
                sqlRow &= "delete from BsTemplate where ftype=" & m_TempID & " and (mapname='FHYear' or mapname='FHMonth')" & vbCrLf
                sqlRow &= "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbCrLf
                sqlRow &= "values(" & m_TempID & ",0,0,'FHYear','年份',0,1,1,'',0,0,'','',0,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,0,'',0)" & vbCrLf
                sqlRow &= "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbCrLf
                sqlRow &= "values(" & m_TempID & ",0,0,'FHMonth','月份',0,1,1,'',0,0,'','',0,0,'','',0,0,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0.00,0,0,1,'',0)" & vbCrLf
            End If
            ' Every row of the new template ends with NeedSave = 1, including the inserted year
            ' and month rows.
            sqlRow &= "update bstemplate set needsave=1 where ftype=" & m_TempID
            ' The whole batch goes out as one command text, with statements separated by line
            ' breaks.
            ExecNoReturn(sqlRow)
            ' DateField stays empty in detail mode, where the generated query does not use it.
            m_SQL = CreateSQL(DateField)
            sqlRow = "delete from bssql where fid=" & m_TempID & vbCrLf
            ' Single quotes are doubled so the query text survives being embedded in a string
            ' literal.
            sqlRow &= "insert into bssql(FID,FSQL) values(" & m_TempID & ",'" & Replace(m_SQL, "'", "''") & "')"
            ExecNoReturn(sqlRow)
            ' Batch 3 rebuilds one filter row per template row, with FRe set to 'a.'+MapName to
            ' match the outer alias "a" of the generated query. FHYear and FHMonth then become
            ' required filters.
            sqlRow = "delete from BsFilter where fid=" & m_TempID & vbCrLf
            sqlRow &= "insert into BsFilter(FID,MapName,FRe,FInside,FMustInput,SelItemCls,SelFieldName,SelParentID,FHeadText,ColType)" & vbCrLf
            sqlRow &= "select FType,MapName,'a.'+MapName,0,0,'','',0,HeadText,ColType from bstemplate where ftype=" & m_TempID & vbCrLf
            sqlRow &= "update BsFilter set FMustInput=1 where MapName in ('FHYear','FHMonth') and fid=" & m_TempID
            ExecNoReturn(sqlRow)
            m_Saved = True
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Function CreateSQL(ByVal FildName As String) As String
        ' Produces a query only when DGS has exactly two rows; any other count returns Nothing.
        If DGS.RowCount = 2 Then
            Return CreateSQLForSingleTable(FildName)
        End If
        Return Nothing
    End Function

    Private Function CreateSQLForSingleTable(ByVal FildName As String) As String
        Dim i As Int32
        Try
            Dim sql As String
            Dim GroupBy As String

            ' Detail mode wraps the first numbered template's own select as derived table "a"; the
            ' trailing "where 1=1" lets filter conditions be appended with "and".
            If RadioButton1.Checked Then
                For i = 0 To DGS.RowCount - 1
                    If DGS.GetGridCellValue(i, "FNo") <> "" Then
                        sql = "select * from (" & GetSelectSQLByTemplateIDEx(Val(DGS.GetGridCellValue(i, "FNo")), 0, Nothing) & ") a where 1=1"
                        Return sql
                    End If
                Next
            End If
            ' Reads from the view built by CreateView for DGS row 0's template, so FillDataToGrid
            ' must have run for that number first.
            If RadioButton2.Checked Then
                ' Worked example: with date field FDate and columns FCust and FQty (ColType 2),
                ' the inner query is "select year(FDate) FHYear,month(FDate)
                ' FHMonth,FCust,sum(FQty)FQty from PelbeNorView12 Group by year(FDate)
                ' ,month(FDate),FCust". The FHYear and FHMonth names match the two template rows
                ' Save inserts.
                GroupBy = " Group by year(" & FildName & ") ,month(" & FildName & ")"
                sql = "select year(" & FildName & ") FHYear,month(" & FildName & ") FHMonth"
                ' ColType 4 and 2 columns are summed under their own name; every other checked
                ' non-date column is both selected and grouped.
                For i = 0 To DGF.RowCount - 2
                    If DGF.GetGridCellValue(i, "FUseRpt") = 1 AndAlso (Val(DGF.GetGridCellValue(i, "ColType")) <> 6 And Val(DGF.GetGridCellValue(i, "ColType")) <> 9) Then
                        If (Val(DGF.GetGridCellValue(i, "ColType")) = 4) Or (Val(DGF.GetGridCellValue(i, "ColType")) = 2) Then
                            sql &= ",sum(" & DGF.GetGridCellValue(i, "MapName") & ")" & DGF.GetGridCellValue(i, "MapName")
                        Else
                            sql &= "," & DGF.GetGridCellValue(i, "MapName")
                            GroupBy &= "," & DGF.GetGridCellValue(i, "MapName")
                        End If
                    End If
                Next
                sql = "select * from (" & sql & " from PelbeNorView" & CInt(Val(DGS.GetGridCellValue(0, "FNo"))) & GroupBy & " ) a  where 1=1 "
                Return sql
            End If
            ' Date mode groups by the raw date column instead of year and month. With FDate, FCust
            ' and FQty (ColType 2), the inner query is "select FDate,FCust,sum(FQty)FQty from
            ' PelbeNorView12 Group by FDate,FCust".
            If RadioButton3.Checked Then
                GroupBy = " Group by " & FildName
                sql = "select " & FildName
                For i = 0 To DGF.RowCount - 2
                    If DGF.GetGridCellValue(i, "FUseRpt") = 1 AndAlso (Val(DGF.GetGridCellValue(i, "ColType")) <> 6 And Val(DGF.GetGridCellValue(i, "ColType")) <> 9) Then
                        If (Val(DGF.GetGridCellValue(i, "ColType")) = 4) Or (Val(DGF.GetGridCellValue(i, "ColType")) = 2) Then
                            sql &= ",sum(" & DGF.GetGridCellValue(i, "MapName") & ")" & DGF.GetGridCellValue(i, "MapName")
                        Else
                            sql &= "," & DGF.GetGridCellValue(i, "MapName")
                            GroupBy &= "," & DGF.GetGridCellValue(i, "MapName")
                        End If
                    End If
                Next
                sql = "select * from (" & sql & " from PelbeNorView" & CInt(Val(DGS.GetGridCellValue(0, "FNo"))) & GroupBy & " ) a  where 1=1 "
                Return sql
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
        ' Reached when no mode branch returned or after an exception was shown.
        Return Nothing
    End Function

    ''' <summary>
    ''' Drops the view PelbeNorView&lt;FID&gt; if sysobjects lists it as a view, then recreates it
    ''' from the template's select. FID 12 gives PelbeNorView12.
    ''' </summary>
    Private Sub CreateView(ByVal FID As Int32)
        Try
            Dim sql As String
            sql = "if exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[PelbeNorView" + FID.ToString + "]') and OBJECTPROPERTY(id, N'IsView') = 1)" + vbCrLf
            sql = sql + "drop view PelbeNorView" + FID.ToString
            ExecNoReturn(sql)
            sql = GetSelectSQLByTemplateIDEx(FID, 0, Nothing)
            ' Replace compares binary by default, so only the exact lowercase text "top 10000" is
            ' removed.
            sql = "create view  PelbeNorView" + FID.ToString + " as " + vbCrLf + Replace(sql, "top 10000", "")
            ExecNoReturn(sql)
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' 保存所选择的数据到SelData里面
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveProfileToDb()
        ' Stores DGS numbers comma-joined as FHDataSource, checked DGF FIDs as FHField, the chosen
        ' radio as FHSumType 1–4, and CheckBox1 as FHRptType. Templates 12 and 15 with FIDs 301
        ' and 305 give '12,15' and '301,305'.
        Try
            Dim FHDataSource As String
            Dim FHField As String
            Dim FHSumType As String
            Dim sql As String
            Dim i As Int32
            FHDataSource = ""
            FHField = ""
            FHSumType = ""
            sql = ""
            For i = 0 To DGS.RowCount - 1
                If DGS.GetGridCellValue(i, "FNo") <> "" Then
                    If FHDataSource = "" Then
                        FHDataSource = DGS.GetGridCellValue(i, "FNo")
                    Else
                        FHDataSource = FHDataSource & "," & DGS.GetGridCellValue(i, "FNo")
                    End If
                End If
            Next
            For i = 0 To DGF.RowCount - 1
                If DGF.GetGridCellValue(i, "FUseRpt") = 1 Then
                    If FHField <> "" Then
                        FHField &= "," & DGF.GetGridCellValue(i, "FID")
                    Else
                        FHField = DGF.GetGridCellValue(i, "FID")
                    End If
                End If
            Next
            If RadioButton1.Checked Then
                FHSumType = "1"
            ElseIf RadioButton2.Checked Then
                FHSumType = "2"
            ElseIf RadioButton3.Checked Then
                FHSumType = "3"
            ElseIf RadioButton4.Checked Then
                FHSumType = "4"
            End If
            ' Delete then insert keeps a single profile row per m_TempID.
            sql = "delete from BsRptProfile where fid=" & m_TempID & vbCrLf
            sql &= "insert into BsRptProfile(FID,FHDataSource,FHField,FHSumType,FHRptType) values(" & m_TempID & ",'" & Replace(FHDataSource, "'", "''") & "','" & Replace(FHField, "'", "''") & "'," & FHSumType & "," & IIf(Me.CheckBox1.Checked, 1, 0) & ")"
            ExecNoReturn(sql)
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' 读取并显示所选的数据
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitData()
        ' Returns quietly when no profile exists. Otherwise it loads the saved templates into DGS,
        ' refills DGF and the lists (recreating views), re-checks the saved columns, and restores
        ' the mode radio and CheckBox1.
        Try
            Dim sql As String
            Dim sqlIn As String
            sqlIn = ""
            Dim FDataSource, FField As String
            sql = "select  * from BsRptProfile where FID=" & m_TempID
            Dim ds, ds2 As DataSet
            Dim arr() As String
            Dim i As Int32
            Dim j As Int32
            ds = GetDataSet(sql, "DefaultTable")
            If ds Is Nothing Then Exit Sub
            If ds.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If
            FDataSource = ds.Tables(0).Rows(0)("FHDataSource")
            ' "12,15" becomes "(12,15)"; a non-numeric entry becomes 0 through Val.
            arr = FDataSource.Split(",")
            For i = 0 To arr.Length - 1
                If sqlIn = "" Then
                    sqlIn = "(" & CInt(Val(arr(i)))
                Else
                    sqlIn = sqlIn & "," & CInt(Val(arr(i)))
                End If
            Next
            sqlIn = sqlIn & ")"
            sql = "SELECT * FROM BSTRANSACTION where fid in " & sqlIn
            ds2 = GetDataSet(sql, "DefaultTable")
            DGS.m_DataTable = ds2.Tables(0)
            ' Must follow the DGS assignment, because both fill methods read template numbers from
            ' DGS.
            FillDataToGrid()
            FillDataToCombobox()
            FField = ds.Tables(0).Rows(0)("FHField")
            arr = FField.Split(",")
            For i = 0 To arr.Length - 1
                For j = 0 To Me.DGF.RowCount - 1

                    ' Matches each saved FID against every DGF row and sets FUseRpt to "1" on the
                    ' matches.
                    If Me.DGF.GetGridCellValue(j, "FID") = arr(i) Then
                        Me.DGF.SetGridCellText(j, "FUseRpt", "1")
                    End If
                Next
            Next
            If ds.Tables(0).Rows(0)("FHSumType") = 1 Then
                RadioButton1.Checked = True
            ElseIf ds.Tables(0).Rows(0)("FHSumType") = 2 Then
                RadioButton2.Checked = True
            ElseIf ds.Tables(0).Rows(0)("FHSumType") = 3 Then
                RadioButton3.Checked = True
            ElseIf ds.Tables(0).Rows(0)("FHSumType") = 4 Then
                RadioButton4.Checked = True
            End If
            If ds.Tables(0).Rows(0)("FHRptType") = 1 Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Attached to the DGS text editor in DGS_EditingControlShowing rather than through Handles. It
    ''' opens frmSelItemCls, then writes the chosen template number and description into the current
    ''' row, or clears both on cancel.
    ''' </summary>
    Private Sub DGS_AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim frm As frmSelItemCls
            frm = New frmSelItemCls
            frm.m_FType = 1
            frm.m_SelType = 1
            frm.m_FTempID = m_TempID
            frm.ShowDialog()
            If frm.m_OK Then
                ' sender is late-bound; setting its text keeps the open editor in step with the
                ' cell values set next.
                sender.text = frm.m_SelTempID
                DGS.SetGridCurrentRowCellText("FNo", frm.m_SelTempID.ToString)
                DGS.SetGridCurrentRowCellText("FDescription", frm.m_SelFDescription)
            Else
                sender.text = ""
                DGS.SetGridCurrentRowCellText("FNo", "")
                DGS.SetGridCurrentRowCellText("FDescription", "")
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub DGS_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DGS.EditingControlShowing

        If DGS.ReadOnly Then Exit Sub

        ' The editing control is reused between edits, so removing the handler before adding it
        ' keeps exactly one DoubleClick subscription.
        If e.Control.GetType().ToString() = "System.Windows.Forms.DataGridViewTextBoxEditingControl" Then
            Dim dataGridView_TextBox As DataGridViewTextBoxEditingControl = e.Control
            RemoveHandler dataGridView_TextBox.DoubleClick, AddressOf DGS_AEvDGTextDoubleClick
            AddHandler dataGridView_TextBox.DoubleClick, AddressOf DGS_AEvDGTextDoubleClick
        End If
    End Sub
End Class
