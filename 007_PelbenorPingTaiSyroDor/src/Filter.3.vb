' Filter form logic that lets the user pick a template field by its heading, choose a value for
' it, and save, delete or step through results. F3Select, DGKeyDown and DG_AEvDGCellValidatedEnd
' each load the field list into m_FillDs on first use from bstemplate or bsfilter, then copy the
' chosen row's MapName, ColType, SelFieldName, SelItemCls and SelParentID into the current DG row.
' After a pick, m_F3Selecting blocks further picks until the next Timer1 tick clears it. Button3
' and Button4 either move through m_DsFindItem when ShowType is 1, or save or delete the user's
' stored filter profile.
Imports Pelbenor.PingTai.SyroDor.BaseFunction
Imports Pelbenor.PingTai.SyroDor.PelbeNorItemCls
Imports Pelbenor.PingTai.SyroDor.PelbeNorPageCtrl
Imports Pelbenor.PingTai.SyroDor.PelbeNorPublicCls
Imports Pelbenor.PingTai.DataGridEdit
Imports System.Windows.Forms

Partial Public Class Filter
    Inherits System.Windows.Forms.Form

    Friend WithEvents Button1 As System.Windows.Forms.Button
    ''' <summary>
    ''' Timer1 is started in Filter_Load, and each tick clears m_F3Selecting, which ends the short
    ''' window in which key and double-click events are ignored after a pick.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Public WithEvents Button3 As System.Windows.Forms.Button
    Public WithEvents Button4 As System.Windows.Forms.Button

#Region " 全局变量定义 "

    ''' <summary>
    ''' Only compared with -4 in Filter_Load, where it decides whether CheckBox1 is shown.
    ''' </summary>
    Public m_FType As Integer

    ''' <summary>
    ''' Cache of the selectable field rows, filled on first use by any of the three methods that
    ''' need it. Nothing here sets it back to Nothing, so later calls reuse the first query's
    ''' result.
    ''' </summary>
    Private m_FillDs As DataSet

#End Region

    ''' <summary>
    ''' Handles F3 or a double-click. On the HeadText column it opens a two-column picker (名称/字段)
    ''' over m_FillDs and copies the chosen field's metadata into the current row. On the FValue
    ''' column it hands off to DGKeyDown to choose a value. The two column checks exclude each
    ''' other, so only one branch runs per call.
    ''' </summary>
    Private Sub F3Select(ByVal sender As Object, ByRef bCancel As Boolean)
        Try
            Dim dr As DataRow
            ' Set after every pick and cleared only by Timer1_Tick, so a second event that arrives
            ' before the tick does nothing.
            If m_F3Selecting Then
                Exit Sub
            End If

            If DG.Columns(DG.CurrentCell.ColumnIndex).Name = "HeadText" Then '显示列表
                Dim sSql As String

                ' Reported back to the event raiser through the ByRef parameter, and only for the
                ' HeadText column.
                bCancel = True

                Dim tCollection As New Collection

                tCollection.Add(PackageHeadText("HeadText", "名称", True, 1, True, Nothing, 4, 1, ""))
                tCollection.Add(PackageHeadText("MapName", "字段", True, 1, False, Nothing, 4, 1, ""))

                If m_FillDs Is Nothing Then
                    If m_FilterInDb = False Then
                        ' Query mode lists every template row for m_TempID. Other modes keep only
                        ' rows with fedittype=0 and Visible=1. When m_FilterInDb is True, the list
                        ' comes from bsfilter instead, with FHeadText aliased to HeadText so the
                        ' picker's HeadText column still resolves.
                        If m_CreateFilteType = CreateFilterTypeEnum.Select_Type_Query Then
                            sSql = "select  SelParentID, case when len(SelFieldName)>2 then  HeadText else HeadText end HeadText" _
                        & ",'' FValue,MapName,ColType,SelFieldName,SelItemCls from bstemplate" _
                        & " where  ftype=" & m_TempID & " order by fpage,findex ,fid"


                        Else
                            sSql = "select  SelParentID, case when len(SelFieldName)>2 then  HeadText else HeadText end HeadText" _
                        & ",'' FValue,MapName,ColType,SelFieldName,SelItemCls from bstemplate" _
                        & " where fedittype=0 and ftype=" & m_TempID & " and Visible=1 order by fpage,findex ,fid"

                        End If
                    Else
                        sSql = "select b.*,b.FHeadText HeadText from  bsfilter b " _
                            & " where b.fid=" & m_TempID
                    End If
                    m_FillDs = GetDataSet(sSql, "DefaultTable")
                End If

                ' A Nothing result is treated as "no field chosen" and clears the row's field
                ' metadata below.
                dr = Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelectItem(tCollection, m_FillDs, "", 1)


                ' Set after the picker closes so the event that closed it cannot reopen a picker
                ' before Timer1 ticks.
                m_F3Selecting = True

                If dr Is Nothing Then
                    sender.text = ""
                    DG.SetGridCurrentRowCellText("MapName", "")
                    DG.SetGridCurrentRowCellText("HeadText", "")
                    DG.SetGridCurrentRowCellText("ColType", "")
                    DG.SetGridCurrentRowCellText("SelFieldName", "")
                    DG.SetGridCurrentRowCellText("SelItemCls", "")
                    DG.SetGridCurrentRowCellText("SelParentID", "")
                Else
                    sender.text = dr("HeadText")

                    DG.SetGridCurrentRowCellText("HeadText", dr("HeadText").ToString.Trim)
                    DG.SetGridCurrentRowCellText("MapName", dr("MapName").ToString.Trim)
                    DG.SetGridCurrentRowCellText("ColType", dr("ColType"))

                    DG.SetGridCurrentRowCellText("SelFieldName", dr("SelFieldName").ToString.Trim)
                    DG.SetGridCurrentRowCellText("SelParentID", dr("SelParentID").ToString.Trim)

                    ' A non-empty SelFieldName means the value must be picked from a list, so
                    ' FValue is tinted PowderBlue as a cue for F3.
                    If dr("SelFieldName").ToString.Trim <> "" Then
                        DG.CurrentRow.Cells("FValue").Style.BackColor = Color.PowderBlue
                        If (dr("SelItemCls").ToString.Trim <> "") Then
                            DG.SetGridCurrentRowCellText("SelItemCls", dr("SelItemCls"))
                        Else
                            ' When the row carries no SelItemCls, it is looked up from bstemplate
                            ' by the part of MapName that GetTextNo returns for "_". Single quotes
                            ' are doubled so a quote in the name stays inside the SQL literal.
                            sSql = "select * from bstemplate" _
                              & " where ftype=" & m_TempID _
                              & " and mapname='" _
                              & GetTextNo(dr("MapName"), "_").Replace("'", "''") & "'"

                            DG.SetGridCurrentRowCellText("SelItemCls", ExecReturnName(sSql, "SelItemCls"))
                        End If
                    Else
                        ' Year-month columns are also tinted, even without a SelFieldName. Every
                        ' other plain column resets to White, so a tint left by a previous field
                        ' does not remain.
                        If dr("ColType") = CreateFilterColTypeEnum.IsYear_Month_Col Then
                            DG.CurrentRow.Cells("FValue").Style.BackColor = Color.PowderBlue
                        Else
                            DG.CurrentRow.Cells("FValue").Style.BackColor = Color.White
                        End If
                    End If

                    ' The operator defaults to 等于 only when FRe is empty, so an operator the user
                    ' already chose is kept.
                    If DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FRe") = "" Then
                        DG.SetGridCurrentRowCellText("FRe", "等于")
                    End If
                End If
            End If
            If DG.Columns(DG.CurrentCell.ColumnIndex).Name = "FValue" Then
                DGKeyDown(sender)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Column widths are stored under the form name plus the template ID, so each template keeps
    ''' its own layout. For example, Name "Filter" with m_TempID 12 gives the key "Filter12".
    ''' </summary>
    Private Sub Filter_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        DG.SaveColWidth(Me.Name & m_TempID.ToString, "ColWidth")
    End Sub
    ''' <summary>
    ''' Adjusts visible controls from the mode fields and from the first row of m_BsTransactionDs
    ''' table 0, so that dataset must have at least one row before the form loads.
    ''' </summary>
    Private Sub Filter_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_FType = -4 Then
            CheckBox1.Visible = True
        Else
            CheckBox1.Visible = False
        End If

        ' With ShowType 0, Button3 and Button4 act as save and delete for the filter profile (see
        ' their Click handlers).
        If ShowType = 0 Then
            Button4.Text = "删除方案"
            Button3.Text = "保存方案"
        End If
        If m_CreateFilteType = CreateFilterTypeEnum.Select_Type_Query Then
            Button1.Visible = False
        End If
        ' A non-zero FHFilterTempID swaps DG for CsFilter.
        If m_BsTransactionDs.Tables(0).Rows(0).Item("FHFilterTempID") <> 0 Then
            CsFilter.Visible = True
            DG.Visible = False
        End If
        '如果是批量录入单据 增加应用按钮
        If m_BsTransactionDs.Tables(0).Rows(0).Item("FHBillTypeID") = -143 Then
            Button5.Visible = True
        Else
            Button5.Visible = False
        End If
        ' Starting the timer here ensures m_F3Selecting gets cleared regularly for as long as the
        ' form is open.
        Timer1.Start()


    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        m_F3Selecting = False
    End Sub


    ''' <summary>
    ''' Picks a value for the current row's FValue. ColType "2" rows pick from the field list
    ''' itself. Rows with a SelFieldName pick from a partner group or a tree list chosen by
    ''' SelItemCls, and the cell receives the returned row's column named by SelFieldName.
    ''' </summary>
    Private Sub DGKeyDown(ByVal sender As Object)
        Dim dr As DataRow
        Dim selIndex As Integer
        If m_F3Selecting Then
            Exit Sub
        End If

        Dim sSql As String


        Try
            If m_FillDs Is Nothing Then
                If m_FilterInDb = False Then
                    If m_CreateFilteType = CreateFilterTypeEnum.Select_Type_Query Then

                        sSql = "select  SelParentID, case when len(SelFieldName)>2 then  HeadText else HeadText end HeadText" _
                    & ",'' FValue,MapName,ColType,SelFieldName,SelItemCls from bstemplate" _
                    & " where  ftype=" & m_TempID & " order by fpage,findex ,fid"
                    Else

                        sSql = "select  SelParentID, case when len(SelFieldName)>2 then  HeadText else HeadText end HeadText" _
                     & ",'' FValue,MapName,ColType,SelFieldName,SelItemCls from bstemplate" _
                     & " where fedittype=0 and ftype=" & m_TempID & " and Visible=1 order by fpage,findex ,fid"
                    End If

                Else

                    sSql = "select b.*,b.FHeadText HeadText from  bsfilter b " _
                        & " where b.fid=" & m_TempID
                End If

                m_FillDs = GetDataSet(sSql, "DefaultTable")
            End If
            ' ColType is compared as text here. For "2", the user picks another field's heading as
            ' the value.
            If DG.GetGridCellValue(DG.CurrentCell.RowIndex, "ColType") = "2" Then
                If Not m_FillDs Is Nothing Then
                    Dim tSelectDs As DataSet
                    Dim tCollection = New Collection

                    tCollection.Add(PackageHeadText("HeadText", "名称", True, 1, True, Nothing, 4, 1, ""))
                    tCollection.Add(PackageHeadText("MapName", "字段", True, 1, False, Nothing, 4, 1, ""))
                    tSelectDs = New DataSet

                    Dim tTable As DataTable
                    ' A copy is filtered so the cached m_FillDs keeps all its rows for later
                    ' pickers.
                    tTable = m_FillDs.Tables(0).Copy
                    ' Rows whose ColType is 1 are removed. Walking backwards keeps the remaining
                    ' indexes valid while rows are deleted, and AcceptChanges then drops the
                    ' deleted rows from the copy.
                    For erows As Integer = tTable.Rows.Count - 1 To 0 Step -1
                        If tTable.Rows(erows).Item("ColType") <> 2 And tTable.Rows(erows).Item("ColType") = 1 Then
                            tTable.Rows(erows).Delete()
                        End If
                    Next
                    tTable.AcceptChanges()

                    tSelectDs.Tables.Add(tTable)
                    dr = Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelectItem(tCollection, tSelectDs, "", selIndex)


                    m_F3Selecting = True

                    ' A pick counts only when selIndex is 1 after the call. Any other value clears
                    ' FValue.
                    If selIndex = 1 Then
                        sender.text = dr("HeadText").ToString.Trim

                        DG.SetGridCurrentRowCellText("FValue", dr("HeadText").ToString.Trim)

                    Else
                        sender.text = ""
                        DG.SetGridCurrentRowCellText("FValue", "")
                    End If
                End If

            End If

            ' Rows without a SelFieldName have no value list, so there is nothing more to pick.
            If DG.GetGridCellValue(DG.CurrentCell.RowIndex, "SelFieldName") = "" Then Exit Sub

            ' Partner fields use a group picker rooted at SelParentID. Every other class uses a
            ' tree list whose fourth argument joins SelItemCls and the row's FType text, for
            ' example "5" and "3" give "53".
            If Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "SelItemCls")) = SelItemCls.SelItem_Partner Then
                dr = Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelectTGroup(CLng(Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "SelParentID"))), "")

            Else
                dr = Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelItemTreeViewList(CInt(Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "SelItemCls"))), "", selIndex, _
                DG.GetGridCellValue(DG.CurrentCell.RowIndex, "SelItemCls") & DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FType").ToString, CInt(Val(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "SelParentID"))))
                ' selIndex 0 from the tree list ends the call before m_F3Selecting is set, leaving
                ' FValue unchanged. The partner branch has no such check and falls through to the
                ' Nothing test.
                If selIndex = 0 Then
                    Exit Sub
                End If
            End If

            m_F3Selecting = True

            If dr Is Nothing Then
                sender.text = ""
                DG.SetGridCurrentRowCellText("FValue", "")
            Else
                ' SelFieldName names the column to read from the returned row. For example,
                ' SelFieldName "FName" puts dr("FName"), trimmed, into both the editor text and
                ' FValue.
                sender.text = dr(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "SelFieldName")).ToString.Trim
                DG.SetGridCurrentRowCellText("FValue", dr(DG.GetGridCellValue(DG.CurrentCell.RowIndex, "SelFieldName")).ToString.Trim)
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Runs after a HeadText cell is validated, so a heading typed by hand gets the same metadata
    ''' as one picked with F3.
    ''' </summary>
    Private Sub DG_AEvDGCellValidatedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean)
        If DG.Columns(e.ColumnIndex).Name = "HeadText" Then
            If DG.GetGridCurrentRowCellValue("HeadText").Trim <> "" Then
                Dim sSql As String
                If m_FillDs Is Nothing Then

                    If m_FilterInDb = False Then
                        If m_CreateFilteType = CreateFilterTypeEnum.Select_Type_Query Then
                            sSql = "select  SelParentID, case when len(SelFieldName)>2 then  HeadText else HeadText end HeadText" _
            & ",'' FValue,MapName,ColType,SelFieldName,SelItemCls from bstemplate" _
            & " where  ftype=" & m_TempID & " order by fpage,findex ,fid"
                        Else
                            sSql = "select  SelParentID, case when len(SelFieldName)>2 then  HeadText else HeadText end HeadText" _
            & ",'' FValue,MapName,ColType,SelFieldName,SelItemCls from bstemplate" _
            & " where fedittype=0 and ftype=" & m_TempID & " and Visible=1 order by fpage,findex ,fid"
                        End If

                    Else
                        sSql = "select b.*,b.FHeadText HeadText from  bsfilter b " _
                            & " where b.fid=" & m_TempID
                    End If
                    m_FillDs = GetDataSet(sSql, "DefaultTable")
                End If


                Dim rowIndex As Integer

                ' Tries an exact match on HeadText first, then the same text with "*" appended.
                ' For example, "Amount" falls back to "Amount*". A result of -1 means neither was
                ' found.
                rowIndex = CInt(Val(GetDsRowIndex(m_FillDs, "HeadText", DG.GetGridCurrentRowCellValue("HeadText").Trim)))
                If rowIndex = -1 Then
                    rowIndex = CInt(Val(GetDsRowIndex(m_FillDs, "HeadText", DG.GetGridCurrentRowCellValue("HeadText").Trim & "*")))

                End If

                ' An unmatched heading clears the field and its metadata, so a row never keeps
                ' metadata from an earlier field.
                If rowIndex = -1 Then

                    DG.SetGridCurrentRowCellText("MapName", "")
                    DG.SetGridCurrentRowCellText("HeadText", "")
                    DG.SetGridCurrentRowCellText("ColType", "")
                    DG.SetGridCurrentRowCellText("SelFieldName", "")
                    DG.SetGridCurrentRowCellText("SelItemCls", "")
                    DG.SetGridCurrentRowCellText("SelParentID", "")
                Else
                    Dim dr As DataRow
                    dr = m_FillDs.Tables(0).Rows(rowIndex)

                    DG.SetGridCurrentRowCellText("HeadText", dr("HeadText").ToString.Trim)
                    DG.SetGridCurrentRowCellText("MapName", dr("MapName").ToString.Trim)
                    DG.SetGridCurrentRowCellText("ColType", dr("ColType"))

                    DG.SetGridCurrentRowCellText("SelFieldName", dr("SelFieldName").ToString.Trim)
                    DG.SetGridCurrentRowCellText("SelParentID", dr("SelParentID").ToString.Trim)

                    If dr("SelFieldName").ToString.Trim <> "" Then
                        DG.CurrentRow.Cells("FValue").Style.BackColor = Color.PowderBlue
                        If dr("SelItemCls").ToString.Trim <> "" Then
                            DG.SetGridCurrentRowCellText("SelItemCls", dr("SelItemCls"))
                        Else
                            sSql = "select * from bstemplate" _
                                           & " where ftype=" & m_TempID _
                                           & " and mapname='" _
                                           & GetTextNo(dr("MapName"), "_").Replace("'", "''") & "'"

                            DG.SetGridCurrentRowCellText("SelItemCls", ExecReturnName(sSql, "SelItemCls"))
                        End If
                    Else
                        If dr("ColType") = CreateFilterColTypeEnum.IsYear_Month_Col Then
                            DG.CurrentRow.Cells("FValue").Style.BackColor = Color.PowderBlue
                        Else
                            DG.CurrentRow.Cells("FValue").Style.BackColor = Color.White
                        End If
                    End If

                    If DG.GetGridCellValue(DG.CurrentCell.RowIndex, "FRe") = "" Then
                        DG.SetGridCurrentRowCellText("FRe", "等于")
                    End If
                End If
            Else
                ' An emptied heading resets the FValue tint.
                DG.CurrentRow.Cells("FValue").Style.BackColor = Color.White
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only F3 is handled. Every other key passes through untouched.
    ''' </summary>
    Private Sub DG_AEvDGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
        If e.KeyCode = Keys.F3 Then
            F3Select(sender, bCancel)
        End If
    End Sub
    ''' <summary>
    ''' The DG1 handlers route the same triggers to F3Select1 instead.
    ''' </summary>
    Private Sub DG1_AEvDGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
        If e.KeyCode = Keys.F3 Then
            F3Select1(sender, bCancel)
        End If
    End Sub
    Private Sub DG_AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        F3Select(sender, bCancel)
    End Sub
    Private Sub DG1_AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
        F3Select1(sender, bCancel)
    End Sub


    ''' <summary>
    ''' Selects the field query mode and is stored as FHType in the saved profile tables.
    ''' </summary>
    Public m_CreateFilteType As Integer
    ''' <summary>
    ''' With ShowType 1, moves to the next found record and raises AEvFindItem with its FParentID
    ''' and FNo. Otherwise it saves the current filter and sort order as this user's profile.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If ShowType = 1 Then '定位 
                If m_DsFindItem Is Nothing Then
                    ShowMsgBox("没有找到相应的记录", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                If m_DsFindItem.Tables(0).Rows.Count = 0 Then
                    ShowMsgBox("没有找到相应的记录", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                ' Stops at the last row. For example, with 5 rows, index 4 shows 已是最后一条记录.
                If m_FindItemIndex = m_DsFindItem.Tables(0).Rows.Count - 1 Then
                    ShowMsgBox("已是最后一条记录", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                m_FindItemIndex = m_FindItemIndex + 1

                ' The title shows a 1-based position. For example, index 2 of 5 displays
                ' 共找到5条相应的记录,当前第3条.
                Me.Text = "共找到" & m_DsFindItem.Tables(0).Rows.Count.ToString & "条相应的记录,当前第" & m_FindItemIndex + 1 & "条"
                RaiseEvent AEvFindItem(m_DsFindItem.Tables(0).Rows(m_FindItemIndex).Item("FParentID"), m_DsFindItem.Tables(0).Rows(m_FindItemIndex).Item("FNo"))
            Else
                ' Cleared first, because whatever PackageFilter(1) and PackageOrder(1) leave in
                ' m_SaveFilterSQL is placed after the two deletes. The old profile for this type,
                ' user and template is therefore removed in the same batch that writes the new
                ' one. A False from either call aborts before anything runs.
                m_SaveFilterSQL = ""
                If PackageFilter(1) = False Then Exit Sub
                If PackageOrder(1) = False Then Exit Sub
                m_SaveFilterSQL = "delete from YQSFilterProfile where FHType=" & m_CreateFilteType & " and fhuserid=" & g_UserFID & " and FHTempID=" & m_TempID _
                                & " delete from YQSFilterOrderProfile where FHType=" & m_CreateFilteType & " and fhuserid= " & g_UserFID & " and FHTempID=" & m_TempID _
                                & vbCrLf & m_SaveFilterSQL
                ExecNoReturn(m_SaveFilterSQL)
                ShowMsgSaveSuccess()

            End If


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Mirror of Button3_Click. In locate mode it steps back one record, stopping at index 0.
    ''' Otherwise it deletes this user's saved filter and order profile for the current type and
    ''' template.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If ShowType = 1 Then '定位 
                If m_DsFindItem Is Nothing Then
                    ShowMsgBox("没有找到相应的记录", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                If m_DsFindItem.Tables(0).Rows.Count = 0 Then
                    ShowMsgBox("没有找到相应的记录", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                If m_FindItemIndex = 0 Then
                    ShowMsgBox("已是第一条记录", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                m_FindItemIndex = m_FindItemIndex - 1
                Me.Text = "共找到" & m_DsFindItem.Tables(0).Rows.Count.ToString & "条相应的记录,当前第" & m_FindItemIndex + 1 & "条"
                RaiseEvent AEvFindItem(m_DsFindItem.Tables(0).Rows(m_FindItemIndex).Item("FParentID"), m_DsFindItem.Tables(0).Rows(m_FindItemIndex).Item("FNo"))
            Else '删除过滤保存的方案

                ' The order-profile delete is limited to this filter type, user and template.
                m_SaveFilterSQL = "delete from YQSFilterProfile where FHType=" & m_CreateFilteType & " and fhuserid=" & g_UserFID & " and FHTempID=" & m_TempID _
                                 & " delete from YQSFilterOrderProfile where FHType=" & m_CreateFilteType & " and fhuserid= " & g_UserFID & " and FHTempID=" & m_TempID
                ExecNoReturn(m_SaveFilterSQL)


                ShowMsgDeleteSuccess()
            End If


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "检查日期"
    ''' <summary>
    ''' 检查Str能否转换为日期
    ''' </summary>
    ''' <param name="Str">要转换的日期</param>
    ''' <returns>转换成功返回true,否则返回false</returns>
    Private Function CheckIsDate(ByRef Str As String) As Boolean
        ' Eight-character input is read as yyyyMMdd and reformatted with dashes. For example,
        ' "abcdefgh" becomes "abcd-ef-gh". Str is rewritten only when that result parses as a
        ' date. Any other length is checked as given. A Nothing Str throws on Length and the Catch
        ' returns False.
        Try
            If Str.Length <> 8 Then
                Return IsDate(Str)
            End If
            Dim temp As String = Str.Substring(0, 4) & "-" & Str.Substring(4, 2) & "-" & Str.Substring(6, 2)
            If IsDate(temp) Then
                Str = temp
                Return True
            End If
            Return False
        Catch
            Return False
        End Try
    End Function
#End Region

End Class
