Imports System.Windows.Forms
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.PelbeNorDataGridView
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.DormeZo


''' <summary>
''' A TabControl that builds one tab page per entry in m_TabCol. In Dataview mode the pages hold
''' DgViewCtl or CSGroupBox controls. In ListGrid mode they hold DataGridViewList controls, and the
''' class edits a single record: it loads the record by m_FID, fills the grids, locks them according
''' to rights, and saves through a delete-then-insert SQL batch. Callers must set the public fields
''' before calling Run.
''' </summary>
Public Class CSTabCtl
    Inherits TabControl
    ''' <summary>
    ''' A 1-based Collection of Hashtables, one per tab. The keys read are ColType, TempID,
    ''' FVisibleEdit, MapName, FPage, BsTransactionDs, BsTemplateDs and PelbeNorLianChaFillData. The
    ''' two dataset keys are optional; when they are absent the datasets are fetched by TempID.
    ''' </summary>
    Public m_TabCol As Collection               '列集合

    ''' <summary>
    ''' The same Hashtable instance is handed to every child control, so all pages share one
    ''' parameter table.
    ''' </summary>
    Public m_ParCol As Hashtable                '系统参数集合,可添加常量值、传值作运算之用
    ''' <summary>
    ''' Run sets this to True and its Finally block sets it back to False, even when loading throws.
    ''' </summary>
    Public m_Loading As Boolean                 ' 装载过程中
    Public m_FTabCtlType As TabCtlType          '选项卡类型
    ''' <summary>
    ''' A value of 0 means the record has not been saved yet. SetFNo replaces 0 with a newly drawn
    ''' ID, and both AddNew and CopyBill reset it to 0.
    ''' </summary>
    Public m_FID As Integer
    Public m_FNo As String
    ''' <summary>
    ''' Row 0 of table 0 supplies FHeadTable, FType and FDescription throughout the class, so that
    ''' table must hold at least one row.
    ''' </summary>
    Public m_BsTransactionDs As DataSet         '事务ds
    ''' <summary>
    ''' Table 0 holds one row per field. A field's FHIndex is its row number here, and the columns
    ''' read are MapName, FPage, NeedSave, SelFieldName, ColType, FMustInput, FVisibleEdit and
    ''' HeadText.
    ''' </summary>
    Public m_BsTemplateDs As DataSet            '模板ds

    ''' <summary>
    ''' Caches the save-button SQL. "" means it has not been looked up yet, "-1" means it was looked
    ''' up and none exists, and any other value is the SQL text itself.
    ''' </summary>
    Private m_SaveSqlBefore1 As String = ""     '保存前的sql
    ''' <summary>
    ''' Before the lookup this is set to the column name "FHAfterSql" and passed to the same call
    ''' that reads FHBeforeSQL. After the lookup it follows the same ""/"-1" convention as
    ''' m_SaveSqlBefore1.
    ''' </summary>
    Private m_SaveSqlAfter1 As String = ""      '保存后的sql

    ''' <summary>
    ''' Mirrors the last value passed to lockbill. CopyBill reads it to decide whether to unlock.
    ''' </summary>
    Public m_LockBill As Boolean                '锁定单据
    ''' <summary>
    ''' Run appends " and a.fid=&lt;id&gt;" to this query, so it must already end in a condition and
    ''' alias the head table as a. When it is empty, Run builds it from the template.
    ''' </summary>
    Public m_SQL As String                      '单据数据源sql
    ''' <summary>
    ''' Caller-supplied SQL. CreateSaveSQL replaces "#FID" with m_FID and places this text before
    ''' the button SQL, so it runs first of all.
    ''' </summary>
    Public m_SaveSqlBefore As String            '保存前的sql
    Public m_SaveSqlAfter As String             '保存后的sql

    '*****单头
    '**实现录入新单据
    Public m_TempID As Integer                  '单据模板ID(FHTYPE)
    ''' <summary>
    ''' Save reloads this table after a successful write, so it always reflects the last saved row.
    ''' </summary>
    Public m_DT As DataTable                    '单据数据源
    Public m_IsNewRecord As Boolean             '是否新加纪录
    ''' <summary>
    ''' When nonzero, Run writes this value into the FParentID cell. It is also passed to every
    ''' DataGridViewList.
    ''' </summary>
    Public m_ParentID As Integer
    Public m_ParentFNo As String

    ''' <summary>
    ''' Run builds this right key from the template ID. For example, m_TempID 15 gives "15_003".
    ''' </summary>
    Private m_ModifyRight As String
    ''' <summary>
    ''' These three datasets feed CheckRightEx and CheckRightRowEdit in Run.
    ''' </summary>
    Public m_RightListDs As DataSet
    Public m_RightGrandDs As DataSet
    Public m_RightDataRow As DataSet

    ''' <summary>
    ''' Relays toolstrip clicks from DgViewCtl pages. bCancel is ByRef, so a handler that sets it
    ''' passes the value back to the clicking control.
    ''' </summary>
    Public Event AEVTsItemClicked(sender As Object, e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)

    '创建选项卡
    Public Sub Run()
        Try
            m_Loading = True

            ' The right key must be built before the record checks below use it.
            m_ModifyRight = m_TempID.ToString + "_003"

            ' Each TabCtlType value picks one page builder. Any other value leaves the control
            ' with no pages.
            If m_FTabCtlType = TabCtlType.Dataview Then

                AddDgViewCtl()

            ElseIf m_FTabCtlType = TabCtlType.ListGrid Then

                AddDgListCtl()

            End If
            ' Forces a single layout pass once all pages have been added.
            Me.ResumeLayout(False)
            Me.PerformLayout()

            ' The remaining steps apply only to ListGrid. Dataview pages load their own data
            ' inside DgViewCtl.Run.
            If m_FTabCtlType = TabCtlType.ListGrid Then '暂时不处理 DgView
                If m_SQL = "" Then
                    ' Passes the datasets already held here, so the query builder does not need to
                    ' fetch them again.
                    Dim ExtdsHash As New Hashtable
                    ExtdsHash("BsTransactionDs") = m_BsTransactionDs
                    ExtdsHash("BsTemplateDs") = m_BsTemplateDs

                    m_SQL = GetSelectSQLByTemplateIDEx(m_TempID, 0, ExtdsHash)
                End If


                '录入新单据情况
                If m_FID = 0 Then
                    ' For a new record, defaults are applied first and FillDataPre runs after
                    ' them.
                    SetDefaultValue()
                    FillDataPre()
                    m_IsNewRecord = True
                Else
                    ' Loads the single row for m_FID, with FHeadTable given as the second
                    ' argument.
                    m_DT = GetDataTable(m_SQL & " and a.fid=" & m_FID, m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable"))
                    ' If the load returns Nothing, m_IsNewRecord keeps whatever value it had
                    ' before.
                    If Not m_DT Is Nothing Then
                        If m_DT.Rows.Count > 0 Then
                            m_IsNewRecord = False
                        Else
                            ' A nonzero FID with no stored row is treated as new. A later save
                            ' then deletes nothing and inserts under this FID.
                            m_IsNewRecord = True
                        End If
                    End If

                    ' FillData runs whether or not any row was found.
                    FillData(m_DT, 0)

                End If

                ' Because the condition uses And rather than AndAlso, GetCtlIndex is evaluated
                ' even when m_ParentID is 0. The cell is written only if the template contains an
                ' FParentID field.
                If Not m_ParentID = 0 And GetCtlIndex(m_BsTemplateDs, "FParentID") >= 0 Then
                    SetGridCellText("FParentID", m_ParentID.ToString)
                End If

                ' Only stored records whose FType is -1 go through the rights checks.
                If m_IsNewRecord = False And m_BsTransactionDs.Tables(0).Rows(0)("FType") = -1 Then
                    ' Both checks always run, and failing either one locks every grid. For
                    ' example, a user who has the modify right but fails the row check still ends
                    ' up read-only.
                    If CheckRightEx(m_ModifyRight, m_RightListDs, m_RightGrandDs, False) = False Then
                        m_LockBill = True
                        lockbill(True)
                    End If

                    If CheckRightRowEdit(m_DT.Rows(0), m_TempID, m_BsTemplateDs, m_RightDataRow, Nothing) = False Then
                        m_LockBill = True
                        lockbill(True)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any error is reported in a message box. The Finally block still clears m_Loading.
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            m_Loading = False
        End Try
    End Sub

    '带查询条件的视图模板
    Private Sub AddDgViewCtl()
        Dim i As Integer
        Dim DgViewCtl As DgViewCtl
        Dim pCSGroupBox As CSGroupBox
        Dim pTable As TabPage

        Try
            ' Clearing the pages first lets Run rebuild the tabs from scratch on each call.
            Me.TabPages.Clear()

            ' The Collection is 1-based, so i runs from 1 to Count.
            For i = 1 To m_TabCol.Count
                ' An entry with ColType 2 becomes a CSGroupBox page. Any other ColType becomes a
                ' DgViewCtl page.
                If m_TabCol.Item(i)("ColType") = 2 Then

                    pCSGroupBox = New CSGroupBox

                    ' A dataset supplied in the entry takes precedence. Otherwise it is fetched by
                    ' TempID.
                    If CType(m_TabCol.Item(i), Hashtable).Contains("BsTransactionDs") Then
                        pCSGroupBox.m_BsTransactionDs = m_TabCol.Item(i)("BsTransactionDs")
                    Else
                        pCSGroupBox.m_BsTransactionDs = GetBsTransaction(m_TabCol.Item(i)("TempID"))
                    End If

                    pCSGroupBox.m_TempID = m_TabCol.Item(i)("TempID")
                    pCSGroupBox.m_FID = m_FID
                    pCSGroupBox.m_ParCol = m_ParCol  '系统参数集合,可添加常量值、传值作运算之用
                    ' Run is called only after TempID, FID, the dataset and the parameters are
                    ' set, because it reads them.
                    pCSGroupBox.Run()

                    pTable = New TabPage

                    ' Pages are named from the template ID. For example, TempID 37 gives "Tab37",
                    ' so two entries with the same TempID produce pages with the same name.
                    pTable.Name = "Tab" + pCSGroupBox.m_TempID.ToString
                    pTable.Text = pCSGroupBox.m_BsTransactionDs.Tables(0).Rows(0)("FDescription")
                    pCSGroupBox.Dock = DockStyle.Fill
                    pTable.Controls.Add(pCSGroupBox)
                    Me.TabPages.Add(pTable)
                Else

                    DgViewCtl = New DgViewCtl
                    '是否可以编辑
                    If m_TabCol.Item(i)("FVisibleEdit") = 0 Then
                        DgViewCtl.TS.Visible = False
                    End If
                    DgViewCtl.m_TempID = m_TabCol.Item(i)("TempID")
                    DgViewCtl.m_ParCol = m_ParCol  '系统参数集合,可添加常量值、传值作运算之用
                    If CType(m_TabCol.Item(i), Hashtable).Contains("BsTransactionDs") Then
                        DgViewCtl.m_BsTransactionDs = m_TabCol.Item(i)("BsTransactionDs")
                    Else
                        DgViewCtl.m_BsTransactionDs = GetBsTransaction(m_TabCol.Item(i)("TempID"))
                    End If
                    ' The control is named after the entry's MapName, which gives each page's
                    ' control its own name.
                    DgViewCtl.Name = m_TabCol.Item(i)("MapName")
                    DgViewCtl.Dock = DockStyle.Fill
                    ' Run must finish before FillData below can fill the grid.
                    DgViewCtl.Run()

                    ' The whole entry Hashtable is passed to FillData, but only when it carries
                    ' this key.
                    If m_TabCol.Item(i).Contains("PelbeNorLianChaFillData") Then
                        DgViewCtl.FillData(m_TabCol.Item(i))
                    End If

                    ' The Exits button is hidden on every embedded view.
                    DgViewCtl.SetButtonVisible("Exits", False)

                    pTable = New TabPage
                    pTable.Name = "Tab" + DgViewCtl.m_TempID.ToString
                    pTable.Text = DgViewCtl.m_BsTransactionDs.Tables(0).Rows(0)("FDescription")
                    pTable.Controls.Add(DgViewCtl)
                    Me.TabPages.Add(pTable)

                    ' Only DgViewCtl pages are wired to the relay. CSGroupBox pages raise nothing
                    ' through this control.
                    AddHandler DgViewCtl.AEVTsItemClicked, AddressOf ItemClicked
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '增加列表模版
    Private Sub AddDgListCtl()

        Dim i As Integer
        Dim DgViewCtl As DataGridViewList
        Dim pTable As TabPage


        Try
            Me.TabPages.Clear()

            For i = 1 To m_TabCol.Count
                DgViewCtl = New DataGridViewList
                ' Every list control gets m_TempID -120, so every page built here is named
                ' "Tab-120".
                DgViewCtl.m_TempID = -120 '增加一个TEMPID 为  -120

                DgViewCtl.m_ParentID = m_ParentID

                DgViewCtl.m_ParCol = m_ParCol  '系统参数集合,可添加常量值、传值作运算之用

                ' SetGridCellText uses a field's template FPage as a tab index. Entries must
                ' therefore be ordered so that an entry's FPage equals its tab position, counting
                ' from 0.
                DgViewCtl.m_FPage = m_TabCol.Item(i)("FPage")

                If CType(m_TabCol.Item(i), Hashtable).Contains("BsTransactionDs") Then
                    DgViewCtl.m_BsTransactionDs = m_TabCol.Item(i)("BsTransactionDs")
                Else
                    DgViewCtl.m_BsTransactionDs = GetBsTransaction(m_TabCol.Item(i)("TempID"))
                End If

                ' The template dataset follows the same rule as the transaction dataset: the
                ' entry's copy is used if present, otherwise it is fetched by TempID.
                If CType(m_TabCol.Item(i), Hashtable).Contains("BsTemplateDs") Then
                    DgViewCtl.m_BsTemplateDs = m_TabCol.Item(i)("BsTemplateDs")
                Else
                    DgViewCtl.m_BsTemplateDs = GetBsTemplate(m_TabCol.Item(i)("TempID"))
                End If

                DgViewCtl.Name = m_TabCol.Item(i)("MapName")
                DgViewCtl.Dock = DockStyle.Fill
                ' InitRun must come after all the fields above are assigned.
                DgViewCtl.InitRun()

                pTable = New TabPage
                pTable.Name = "Tab" + DgViewCtl.m_TempID.ToString
                pTable.Text = DgViewCtl.m_BsTransactionDs.Tables(0).Rows(0)("FDescription")
                pTable.Controls.Add(DgViewCtl)
                Me.TabPages.Add(pTable)

            Next

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the child's click event unchanged. Because bCancel is ByRef, a cancel set by this
    ''' control's handler reaches the child.
    ''' </summary>
    Private Sub ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
        RaiseEvent AEVTsItemClicked(sender, e, bCancel)
    End Sub

    '取控件对象
    Public Function GetControlCSGridView(ByVal FPage As Integer)
        Dim i As Integer
        Try

            ' An index past the last page returns Nothing. A negative index throws, and the Catch
            ' also returns Nothing.
            If FPage > TabCount - 1 Then
                Return Nothing
            End If
            For i = 0 To TabPages(FPage).Controls.Count - 1
                ' Matches on exact full type names, so a subclass of these controls is not
                ' recognised. The first matching control on the page is returned. If none matches,
                ' the loop ends without a Return and the result is Nothing.
                If TabPages(FPage).Controls(i).GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then
                    Return CType(TabPages(FPage).Controls(i), DgViewCtl)
                ElseIf TabPages(FPage).Controls(i).GetType.ToString = "Pelbenor.PingTai.DataGridEdit.DataGridViewList" Then
                    Return CType(TabPages(FPage).Controls(i), DataGridViewList)
                ElseIf TabPages(FPage).Controls(i).GetType.ToString = "Pelbenor.PingTai.DataGridEdit.CSGroupBox" Then
                    Return TabPages(FPage).Controls(i)
                End If
            Next
        Catch
            Return Nothing
        End Try
    End Function

    Public Function GetAllGriddata() As Collection
        Dim i, J As Integer
        Dim tDataGridView As DgViewCtl
        Dim DGList As DataGridViewList
        Dim tCol, AllCol As Collection
        Try
            AllCol = New Collection
            ' TryCast skips CSGroupBox pages, so only DgViewCtl grids contribute data in Dataview
            ' mode.
            If m_FTabCtlType = TabCtlType.Dataview Then
                For i = 0 To TabPages.Count - 1
                    tDataGridView = TryCast(GetControlCSGridView(i), DgViewCtl)
                    If Not tDataGridView Is Nothing Then
                        tCol = tDataGridView.DG.GetAllGridData
                        ' While the result is still empty, it takes the grid's collection as is.
                        ' Items from later grids are then appended to it in page order.
                        If AllCol.Count = 0 Then
                            AllCol = tCol
                        Else
                            For J = 1 To tCol.Count
                                AllCol.Add(tCol(J))
                            Next
                        End If
                    End If
                Next
            End If
            If m_FTabCtlType = TabCtlType.ListGrid Then
                For i = 0 To TabPages.Count - 1
                    ' The implicit cast to DataGridViewList assumes every page holds one, which is
                    ' true of the pages AddDgListCtl builds.
                    DGList = GetControlCSGridView(i)
                    If Not DGList Is Nothing Then
                        tCol = DGList.GetAllGridData
                        If AllCol.Count = 0 Then
                            AllCol = tCol
                        Else
                            For J = 1 To tCol.Count
                                AllCol.Add(tCol(J))
                            Next
                        End If
                    End If
                Next
            End If
            ' If any step throws, the Catch returns Nothing rather than a partial collection.
            Return AllCol
        Catch
            Return Nothing
        End Try
    End Function
    Public Function GetAllGriddataList() As Hashtable
        Dim i, J As Integer
        Dim DGList As DataGridViewList
        Dim tCol, AllCol As Collection
        Dim Ht As Hashtable
        Try
            AllCol = New Collection
            Ht = New Hashtable

            ' In Dataview mode no grid is read, so the result is an empty Hashtable.
            If m_FTabCtlType = TabCtlType.ListGrid Then
                For i = 0 To TabPages.Count - 1
                    DGList = GetControlCSGridView(i)
                    If Not DGList Is Nothing Then
                        tCol = DGList.GetAllGridData
                        If AllCol.Count = 0 Then
                            AllCol = tCol
                        Else
                            For J = 1 To tCol.Count
                                AllCol.Add(tCol(J))
                            Next
                        End If
                    End If
                Next
            End If
            ' Builds a map from MapName to value. If two items share a MapName, the later one
            ' wins; for example, FNo "A1" followed by FNo "A2" leaves "A2".
            For i = 1 To AllCol.Count
                Ht(AllCol(i)("FHMapName")) = AllCol(i)("FHValue")
            Next
            Return Ht
        Catch
            Return Nothing
        End Try
    End Function

    '增加记录
    Public Sub AddNew()
        Dim i As Integer
        Dim DGList As DataGridViewList
        Try
            If m_FTabCtlType = TabCtlType.ListGrid Then

                ' Resetting the FID makes the next SetFNo draw a fresh ID, so the following save
                ' inserts a new record.
                m_FID = 0

                For i = 0 To TabPages.Count - 1
                    DGList = GetControlCSGridView(i)
                    If Not DGList Is Nothing Then
                        DGList.AddNew()
                    End If
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '设置锁定单据
    Public Sub lockbill(ByVal bLock As Boolean)
        Dim i As Integer
        Dim DWS As DataGridViewList
        Try
            ' The flag is stored in every mode, but only ListGrid grids are made read-only.
            m_LockBill = bLock
            If m_FTabCtlType = TabCtlType.ListGrid Then
                For i = 0 To TabPages.Count - 1
                    DWS = GetControlCSGridView(i)
                    If Not DWS Is Nothing Then
                        DWS.ReadOnly = bLock
                    End If
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SetGridCellText(ByVal MapName As String, ByVal FValue As String)
        Try
            If m_FTabCtlType = TabCtlType.ListGrid Then
                Dim tDataGridView As DataGridViewList
                Dim i As Integer

                ' The first lookup finds the field's template row, whose FPage picks the tab. A
                ' field missing from the template is silently ignored.
                i = GetCtlIndex(m_BsTemplateDs, MapName)
                If i = -1 Then
                    Exit Sub
                End If

                tDataGridView = GetControlCSGridView(m_BsTemplateDs.Tables(0).Rows(i)("FPage"))

                ' The second lookup finds the field's position in that grid's own head data, which
                ' can differ from its template row.
                i = GetCtlIndex(tDataGridView.m_HeadColData, MapName)
                If i = -1 Then
                    Exit Sub
                End If

                ' The value is written at row i-1, column 1. For example, head-data index 5 writes
                ' row 4.
                CType(tDataGridView, PelbeNorDataGridView).SetGridCellText(i - 1, 1, FValue)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Function GetGridListCellText(ByVal MapName As String) As String
        Dim i As Integer
        Dim tDataGridView As DataGridViewList
        Dim RowIndex As Integer
        Try
            ' The first page whose head data contains MapName supplies the value. If no page has
            ' it, the result is "". In Dataview mode no Return is reached, so the result is
            ' Nothing.
            If m_FTabCtlType = TabCtlType.ListGrid Then
                For i = 0 To TabPages.Count - 1
                    tDataGridView = GetControlCSGridView(i)
                    If Not tDataGridView Is Nothing Then
                        RowIndex = GetCtlIndex(tDataGridView.m_HeadColData, MapName)
                        If RowIndex <> -1 Then
                            Return tDataGridView.GetGridListCellText(MapName)
                        End If
                    End If
                Next
                Return ""
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return ""
        End Try
    End Function

    '*******************************************************
    '创建保存数据,返回sql 语句,删除原来的数据,再写入新数据
    '*******************************************************
    Public Function CreateSaveSQL() As String
        Dim tColName, tStr, tColType As String    '列名称、字段名称及字段值
        Dim tIndex As Integer    '列索引
        Dim sHeadSQL, sRowsSQL, tChar As String
        Dim AddComma As Boolean
        Dim ColData As Collection
        Dim i As Integer

        Try
            ' Reads every field of every page as items that carry FHIndex, FHMapName and FHValue.
            ColData = GetAllGriddata()
            ' This message does not stop the method; the checks and SQL building still run.
            If ColData.Count = 0 Then
                ShowMsgBox("没有需要保存的数据", MsgBoxStyle.OkOnly)
            End If

            ' If either check fails, the method returns "", which makes Save skip writing.
            If CheckFNoUsed(ColData) = False Then
                Return ""
            End If

            If CheckMustInput(ColData) = False Then
                Return ""
            End If

            ' The save replaces the stored row completely: the delete runs first, then one insert.
            ' The FID must already be set, which is why Save calls SetFNo first.
            sHeadSQL = "delete from " & m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable") & " where FID=" & m_FID & vbCrLf
            sRowsSQL = "insert into " & m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable") & "("
            tChar = " Values("
            Dim dt As DataTable
            i = 1
            dt = m_BsTemplateDs.Tables(0)
            For i = 1 To ColData.Count

                ' FHIndex is the field's row number in the template table. Fields whose NeedSave
                ' is not 1 are left out of the insert.
                tIndex = ColData.Item(i)("FHIndex")  '有些列的类型不能保存
                If dt.Rows(tIndex)("NeedSave") = 1 Then
                    tStr = dt.Rows(tIndex)("MapName")

                    ' When SelFieldName is set, the column name is derived from MapName by
                    ' GetTextName with "_". Otherwise MapName is the column name.
                    If dt.Rows(tIndex)("SelFieldName") <> "" Then
                        tColName = GetTextName(dt.Rows(tIndex)("MapName"), "_")
                    Else
                        tColName = dt.Rows(tIndex)("MapName")
                    End If

                    ' 取类型
                    tColType = GetDataTyepStr(m_BsTemplateDs.Tables(0), tIndex)

                    ' Values of ColType 6 or 9 are parsed with CDate and written as yyyy-MM-dd
                    ' between the tColType delimiters. A blank value becomes null.
                    If dt.Rows(tIndex)("ColType") = 6 Or dt.Rows(tIndex)("ColType") = 9 Then
                        ' AddComma starts False, so only the first column written has no leading
                        ' comma.
                        If AddComma = False Then
                            sRowsSQL = sRowsSQL & tColName
                            If ColData.Item(i)("FHValue").ToString.Trim = "" Then
                                tChar = tChar & " null "
                            Else
                                tChar = tChar & tColType & Format(CDate(ColData.Item(i)("FHValue")), "yyyy-MM-dd") & tColType
                            End If
                            AddComma = True
                        Else
                            sRowsSQL = sRowsSQL & "," & tColName
                            If ColData.Item(i)("FHValue").ToString.Trim = "" Then
                                tChar = tChar & ",null "
                            Else
                                tChar = tChar & "," & tColType & Format(CDate(ColData.Item(i)("FHValue")), "yyyy-MM-dd") & tColType
                            End If
                        End If
                    Else

                        If AddComma = False Then
                            sRowsSQL = sRowsSQL & tColName
                            ' When the delimiter is a quote, the value is trimmed and each ' is
                            ' doubled, so a'b becomes 'a''b'. Otherwise a non-numeric value is
                            ' written as 0; for example, "abc" gives 0 while "12.5" stays 12.5.
                            tChar = tChar & tColType & IIf(tColType = "'", Replace(Trim(ColData.Item(i)("FHValue")), "'", "''"), IIf(IsNumeric(ColData.Item(i)("FHValue")), ColData.Item(i)("FHValue"), 0)) & tColType
                            AddComma = True
                        Else
                            sRowsSQL = sRowsSQL & "," & tColName
                            tChar = tChar & "," & tColType & IIf(tColType = "'", Replace(Trim(ColData.Item(i)("FHValue")), "'", "''"), IIf(IsNumeric(ColData.Item(i)("FHValue")), ColData.Item(i)("FHValue"), 0)) & tColType
                        End If
                    End If
                End If
            Next
            dt = Nothing

            ' Produces "insert into T(c1,c2)", a line break, then " Values(v1,v2)".
            sRowsSQL = sRowsSQL + ")" & vbCrLf & tChar + ")"

            sRowsSQL = sHeadSQL + sRowsSQL

            ' The button SQL is queried at most once per instance. Afterwards both fields hold
            ' either the SQL text or "-1".
            If m_SaveSqlBefore1 <> "-1" Then  '是否已查找过
                If m_SaveSqlBefore1 = "" Then

                    m_SaveSqlAfter1 = "FHAfterSql" '提取的字段名

                    ' Reads the save-button row of bsbutton for this template.
                    m_SaveSqlBefore1 = ExecReturnNoName("select * from bsbutton where fhtype=" & m_TempID & " and FHKey='save'", "FHBeforeSQL", m_SaveSqlAfter1)

                    If m_SaveSqlBefore1 = "" Then
                        m_SaveSqlBefore1 = "-1"
                    End If

                    If m_SaveSqlAfter1 = "" Then
                        m_SaveSqlAfter1 = "-1"
                    End If
                End If
            End If

            ' Each fragment has #FID replaced by m_FID; for example, "... where fid=#FID" becomes
            ' "... where fid=42". The final order is m_SaveSqlBefore, button before-SQL, delete,
            ' insert, button after-SQL, m_SaveSqlAfter.
            If Not m_SaveSqlBefore1 = "-1" And Not m_SaveSqlBefore1 = "" Then
                tStr = Replace(m_SaveSqlBefore1, "#FID", m_FID)
                sRowsSQL = tStr + vbNewLine + sRowsSQL
            End If

            If Not m_SaveSqlAfter1 = "-1" And Not m_SaveSqlAfter1 = "" Then
                tStr = Replace(m_SaveSqlAfter1, "#FID", m_FID)
                sRowsSQL = sRowsSQL + vbNewLine + tStr
            End If

            If m_SaveSqlBefore <> "" Then
                tStr = Replace(m_SaveSqlBefore, "#FID", m_FID)
                sRowsSQL = tStr + vbNewLine + sRowsSQL
            End If

            If m_SaveSqlAfter <> "" Then
                tStr = Replace(m_SaveSqlAfter, "#FID", m_FID)
                sRowsSQL = sRowsSQL + vbNewLine + tStr
            End If

            Return sRowsSQL

        Catch ex As Exception
            ' After an error no Return is reached, so the function returns Nothing. In VB, Nothing
            ' <> "" is False, so Save writes nothing.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    Private Function CheckFNoUsed(ByVal ColData As Collection) As Boolean
        Dim FNo As String
        Dim tIndex1 As Integer
        ' A template with no FNo field skips all number checks.
        tIndex1 = GetCtlIndex(m_BsTemplateDs, "FNo")
        If tIndex1 < 0 Then Return True

        ' If no FNo item is found, FNo stays Nothing, which VB compares as equal to "".
        For tIndex1 = 1 To ColData.Count
            If ColData(tIndex1)("FHMapName") = "FNo" Then
                FNo = ColData(tIndex1)("FHValue").trim
                Exit For
            End If
        Next

        ' Save runs SetFNo first: it gives a new record its m_FID and sets m_FNo to the typed
        ' number, so the record stored under m_FID tells new from reopened, and its number is the
        ' one to compare with.
        Dim Stored As DataTable = GetDataTableParam("select FNo from " & m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable") & " where FID=@FID", "@FID", m_FID)
        Dim IsNew As Boolean = Stored.Rows.Count = 0
        ' A new record with a number must not reuse a number already in the head table. A nonzero
        ' result from CheckFNo means the number is taken.
        If IsNew And FNo <> "" Then
            If CheckFNo(m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable"), FNo) <> 0 Then
                ShowMsgBox("数据库已存在与此相同编号的记录，请重新录入", MsgBoxStyle.OkOnly)
                Return False
            End If
        End If

        ' A stored record must keep some number.
        If Not IsNew And FNo = "" Then
            ShowMsgBox("必须录入编号", MsgBoxStyle.OkOnly)
            Return False
        End If
        ' AndAlso keeps Rows(0) from being read when there is no stored row. An unchanged number
        ' is not rechecked, so the record never conflicts with itself.
        If Not IsNew AndAlso FNo <> CStr(Stored.Rows(0)("FNo")).Trim Then  '号码改变了
            If CheckFNo(m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable"), FNo) <> 0 Then
                ShowMsgBox("数据库已存在与此相同编号的记录，请重新录入", MsgBoxStyle.OkOnly)
                Return False
            End If
        End If

        Return True
    End Function

    Private Function CheckMustInput(ByVal ColData As Collection, Optional ByVal ShowMsg As Boolean = True) As Boolean
        Dim tColType, tIndex, i As Integer
        Try
            i = 1
            With m_BsTemplateDs.Tables(0)
                For i = 1 To ColData.Count
                    tIndex = ColData(i)("FHIndex")
                    ' Only fields that are both required and editable are checked. The method
                    ' returns False at the first failure, after at most one message.
                    If .Rows(tIndex)("FMustInput") = 1 And .Rows(tIndex)("FVisibleEdit") = 1 Then '非必须录入时，不检测
                        tColType = .Rows(tIndex)("ColType")
                        ' For ColType 3 or 1, the value fails when it is blank after trimming.
                        If tColType = 3 Or tColType = 1 Then
                            If ColData(i)("FHValue").trim = "" Then
                                If ShowMsg = True Then
                                    ShowMsgBox("必须录入:" & .Rows(tIndex)("HeadText"), MsgBoxStyle.OkOnly)
                                End If
                                Return False
                            End If
                        ElseIf tColType = 6 Then
                            '不检测
                        ElseIf tColType = 5 Then
                            '不检测
                        ElseIf tColType = 4 Or tColType = 7 Or tColType = 2 Then
                            ' For ColType 4, 7 or 2, Val must not be 0. For example, "abc", "0"
                            ' and "0.0" all fail, while "3" passes.
                            If Val(ColData(i)("FHValue")) = 0 Then
                                If ShowMsg = True Then
                                    ShowMsgBox("必须录入:" & .Rows(tIndex)("HeadText") & ",不允许为0", MsgBoxStyle.OkOnly)
                                End If
                                Return False
                            End If
                        End If
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Return False
        End Try
    End Function

    '********************************
    '填充数据, frow 为单据行
    '********************************
    Public Sub FillData(ByVal DT As DataTable, ByVal FRow As Integer)
        Dim i As Integer
        Dim DGList As DataGridViewList
        Try
            If m_FTabCtlType = TabCtlType.ListGrid Then
                ' Assumes every page holds a DataGridViewList. A page without one throws, the
                ' error is shown, and the remaining pages are not filled.
                For i = 0 To TabCount - 1
                    DGList = GetControlCSGridView(i)
                    DGList.FillData(DT, FRow)
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    '设置默认值,
    Public Sub SetDefaultValue()
        Dim i As Integer
        Dim DGList As DataGridViewList
        Try
            If m_FTabCtlType = TabCtlType.ListGrid Then

                ' Run calls this before FillDataPre for a new record, so every grid gets its
                ' defaults first.
                For i = 0 To TabCount - 1
                    DGList = GetControlCSGridView(i)

                    DGList.SetDefaultValue()
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    '填充之前
    Public Sub FillDataPre()
        Dim i As Integer
        Dim DGList As DataGridViewList
        Try
            If m_FTabCtlType = TabCtlType.ListGrid Then

                ' Same loop pattern as SetDefaultValue, with the same behaviour on a page that
                ' lacks a list.
                For i = 0 To TabCount - 1
                    DGList = GetControlCSGridView(i)

                    DGList.FillDataPre()
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '保存，如果不提示成功，直接调用CreateSaveSQL函数返回SQL
    Public Sub Save()
        Dim tSQL As String
        Try
            Dim Ht As New Hashtable
            ' Committing pending cell edits first ensures the values just typed are included in
            ' the SQL.
            EndDGEdit()

            ' Assigning the FID and number before building the SQL puts them in the grid cells
            ' that CreateSaveSQL reads.
            SetFNo()

            tSQL = CreateSaveSQL()
            If tSQL <> "" Then

                ' For FType -1 a pinyin column is refreshed from FHName after the insert, within
                ' the same batch.
                If m_BsTransactionDs.Tables(0).Rows(0)("FType") = -1 Then
                    tSQL = tSQL & vbCrLf & "update " & m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable") & " set FHNamePingYin=dbo.f_GetPy(FHName) where fid=" & m_FID
                End If

                ' The whole batch goes to the database in a single call.
                ExecNoReturn(tSQL)

                ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)

                Dim msg As New Msg


                ' The message is reported as new or modified according to the state before this
                ' save; after that the record counts as stored.
                If m_IsNewRecord = True Then

                    msg.SaveMsg(m_FID, m_TempID, ActionType.New1, m_FNo, m_BsTransactionDs.Tables(0).Rows(0)("FDescription"),
                                Ht)
                Else
                    msg.SaveMsg(m_FID, m_TempID, ActionType.Modify, m_FNo, m_BsTransactionDs.Tables(0).Rows(0)("FDescription"),
                                Ht)
                End If
                m_IsNewRecord = False

                ' Reloading the saved row keeps m_DT in step with the database for later checks.
                m_DT = GetDataTable(m_SQL & " and a.fid=" & m_FID, m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable"))
            End If

        Catch ex As Exception

            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)

        End Try
    End Sub

    '设置FNo
    Public Sub SetFNo()
        '*****取编号*******************************************************
        If m_FID = 0 Then ' 新单据
            ' For FType -9 the new ID comes from the tgroup counter; otherwise it comes from the
            ' head table's.
            If m_BsTransactionDs.Tables(0).Rows(0)("FType") = -9 Then
                m_FID = GetMaxID("tgroup", 1)
            Else
                m_FID = GetMaxID(m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable"), 1)
            End If
        End If
        ' Writes the FID cell before the number is read, and writes it again below after the
        ' number is set.
        SetGridCellText("FID", m_FID.ToString)

        '设置编号
        If GetGridListCellText("FNo") = "" Then
            ' An empty number cell gets a generated number, which is both stored in m_FNo and
            ' written back to the grid.
            m_FNo = GetID(m_BsTransactionDs.Tables(0).Rows(0)("FHeadTable"))
            SetGridCellText("FNo", m_FNo)
        Else
            m_FNo = GetGridListCellText("FNo")
        End If

        SetGridCellText("FID", m_FID.ToString)

        '*******************************************************************

    End Sub

    '复制单据
    Public Sub CopyBill()
        Try

            ' Clearing the number and FID while keeping the other cell values turns the open
            ' record into a new one. The next save then draws a new FID and a new number.
            m_FNo = "" '新单据
            m_FID = 0
            SetGridCellText("FNo", "")

            m_IsNewRecord = True

            ' The copy is attributed to the current user.
            SetGridCellText("FBiller", GetUserName)
            ' A locked original is unlocked so that the copy can be edited.
            If m_LockBill = True Then    'lockbill
                m_LockBill = False
                lockbill(False)
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Sub SaveDGColWidth(ByVal FKey As String, Optional ByVal FSection As String = "ColWidth")
        Dim i As Integer
        Dim tDataGridView As Object
        Try
            ' In ListGrid mode each list saves its widths under FKey as given.
            If m_FTabCtlType = TabCtlType.ListGrid Then
                For i = 0 To TabPages.Count - 1
                    tDataGridView = GetControlCSGridView(i)
                    If Not tDataGridView Is Nothing Then
                        tDataGridView.SaveColWidth(FKey, FSection)
                    End If
                Next
            End If
            ' In Dataview mode the template ID is appended to the key; for example, FKey "Bill"
            ' with TempID 37 saves under "Bill37". CSGroupBox pages are skipped.
            If m_FTabCtlType = TabCtlType.Dataview Then
                For i = 0 To TabPages.Count - 1
                    tDataGridView = GetControlCSGridView(i)
                    If Not tDataGridView Is Nothing Then
                        If tDataGridView.GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then
                            tDataGridView.DG.SaveColWidth(FKey & tDataGridView.m_TempID.ToString, FSection)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Sub SetDGColWidth(ByVal FKey As String, Optional ByVal FSection As String = "ColWidth")
        Dim i As Integer
        Dim tDataGridView As Object
        Try
            ' This restores widths with the same keys that SaveDGColWidth uses, so both must be
            ' called with the same FKey and FSection.
            If m_FTabCtlType = TabCtlType.ListGrid Then
                For i = 0 To TabPages.Count - 1
                    tDataGridView = GetControlCSGridView(i)
                    If Not tDataGridView Is Nothing Then
                        tDataGridView.SetColWidth(FKey, FSection)
                    End If
                Next
            End If
            If m_FTabCtlType = TabCtlType.Dataview Then
                For i = 0 To TabPages.Count - 1
                    tDataGridView = GetControlCSGridView(i)
                    If Not tDataGridView Is Nothing Then
                        If tDataGridView.GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then
                            tDataGridView.DG.SetColWidth(FKey & tDataGridView.m_TempID.ToString, FSection)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '结束编辑
    '改变编号的时候调用
    Public Sub EndDGEdit()
        Dim i As Integer
        Dim tDataGridView As Object

        Try
            ' Only ListGrid pages are told to end editing. Dataview pages are left as they are.
            If m_FTabCtlType = TabCtlType.ListGrid Then
                For i = 0 To TabPages.Count - 1
                    tDataGridView = GetControlCSGridView(i)
                    If Not tDataGridView Is Nothing Then
                        tDataGridView.EndDGEdit()
                    End If
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
End Class
