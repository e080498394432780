' Runs the quick-find box, the filter dialog, Ctrl shortcut keys and printing for the grid
' control, all sharing the template and transaction datasets, the current query m_SQL and its
' result m_Ds. A quick-find Enter turns the typed text into a collection of condition hashtables,
' has a SQL builder turn it into a query, reloads m_Ds and refills the grid. The m_QuitFind fields
' must be set before the key handler runs, because they decide which column is searched and how.
' The print routines read m_Ds or run their own query, then hand the rows to an Excel, report or
' Word printer.
Imports System.Data
Imports PelbeNor.PingTai.ListGrid
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.FormConfig
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Partial Public Class DgViewCtl
    Inherits UserControl
#Region "字段定义"
    ''' <summary>
    ''' Column searched by quick find; the value "#FullTextSearch" makes the handler search every
    ''' text, combo and date column instead, and an empty value stops the search with an error
    ''' message.
    ''' </summary>
    Public m_QuitFindMapName As String    '过滤下列表时字段对应的数据表字段名称
    Public m_QuitFindColType As String    '过滤字段类型
    Public m_QuitFindLuoJi As String      '逻辑性质
    Public m_QuitFindSelFieldName As String   '当字段类型为5时的，选择表字段名称
    ''' <summary>
    ''' Reset to 0 at the start of each PrintFile call.
    ''' </summary>
    Dim m_BeginRow As Integer
    ''' <summary>
    ''' Scanned by FormKeyDown, which finds toolbar buttons by name to run keyboard shortcuts.
    ''' </summary>
    Public WithEvents TS As System.Windows.Forms.ToolStrip
#End Region
#Region "命令开始"
    ''' <summary>
    ''' Runs on every key in the quick-find box: the transaction hook sees each key first, but a
    ''' filter is built only on Enter.
    ''' </summary>
    Private Sub QuitFindItem_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            Dim cancel As Boolean, Type, FindText, LuoJi, HeadText As String, i, j, SelParentID, k As Integer, SelFieldName As String
            Dim _QuitFindKeyEventArgs As PelbeNorEnum.QuitFindKeyEventArgs

            ' The trimmed button caption travels to the hook and, when m_FType is -5, is matched
            ' against filter rows to pick the column to filter on.
            HeadText = GetButtonText("QuitFindText").Trim
            _QuitFindKeyEventArgs.HeadText = HeadText
            _QuitFindKeyEventArgs.QuitFindColType = m_QuitFindColType
            _QuitFindKeyEventArgs.QuitFindLuoJi = m_QuitFindLuoJi
            _QuitFindKeyEventArgs.QuitFindMapName = m_QuitFindMapName
            _QuitFindKeyEventArgs.QuitFindSelFieldName = m_QuitFindSelFieldName

            ' If cancel comes back True the hook has handled the key and nothing more is done.
            m_Trans.QuickFindTextBoxKeyDown(sender, _QuitFindKeyEventArgs, cancel)
            If cancel = True Then
                Exit Sub
            End If
            If e.KeyCode = Keys.Enter Then   '回车表是过虑
                If sender.Text.Trim() = "" Then
                    ShowMsgBox("必须录入过虑条件")
                    Exit Sub
                End If
                If m_QuitFindMapName = "" Then
                    ShowMsgBox("过虑条件设置有误")
                    Exit Sub
                End If
                Dim hashTemp As New Hashtable, FilterCol As Collection, SonHt As Hashtable
                FilterCol = New Collection
                If m_QuitFindMapName = "#FullTextSearch" Then
                    ' Splits on single spaces only, so two spaces in a row leave empty words,
                    ' which the loop skips.
                    Dim findtexts() As String = sender.text.trim.ToString().Split(Chr(32))
                    Dim IsExistsFilter As Boolean, iFindText As Integer

                    For iFindText = 0 To findtexts.Length - 1
                        IsExistsFilter = False

                        If findtexts(iFindText).Trim() = "" Then Continue For

                        ' Counts the non-empty words.
                        k = k + 1
                        ' Every word is tried against every template column; each column type
                        ' below that accepts the word adds conditions for it.
                        For j = 0 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                            With m_BsTemplateDs.Tables(0)
                                ' Text, Chinese-text and combo columns use the configured operator
                                ' m_QuitFindLuoJi. The first column that matches a word opens a
                                ' "(" joined with and, and later columns join with or, so each
                                ' word is intended to become an and-ed group of or-ed columns.
                                If .Rows(j)("ColType") = PelbeNorEnum.ColumnType.FCombo Or .Rows(j)("ColType") = PelbeNorEnum.ColumnType.FChieseText Or .Rows(j)("ColType") = PelbeNorEnum.ColumnType.FText Then
                                    If IsExistsFilter Then
                                        SonHt = PackageFilter(.Rows(j)("HeadText"), m_QuitFindLuoJi, findtexts(iFindText).Trim(), .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), " or ", "", "")
                                        FilterCol.Add(SonHt)
                                    Else
                                        IsExistsFilter = True
                                        SonHt = PackageFilter(.Rows(j)("HeadText"), m_QuitFindLuoJi, findtexts(iFindText).Trim(), .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), " and ", "(", "")
                                        FilterCol.Add(SonHt)
                                    End If
                                ElseIf .Rows(j)("ColType") = PelbeNorEnum.ColumnType.FDateTime Then

                                    ' Date columns accept only a word shaped like a date, year or
                                    ' year-month; any other word adds no condition for them.
                                    Type = findtexts(iFindText).Trim()
                                    If Type.Length = 8 Or Type.Length = 10 Then
                                        If Type.Length = 8 Then
                                            ' Inserting at 6 before 4 keeps index 4 valid:
                                            ' "20240315" becomes "202403-15", then "2024-03-15".
                                            Type = Type.Insert(6, "-").Insert(4, "-")
                                        End If
                                        If IsDate(Type) Then
                                            If IsExistsFilter Then
                                                ' A full date is matched with "=", not with the
                                                ' configured operator.
                                                SonHt = PackageFilter(.Rows(j)("HeadText"), "=", Type, .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), " Or ", "", "")
                                                FilterCol.Add(SonHt)
                                            Else
                                                IsExistsFilter = True
                                                SonHt = PackageFilter(.Rows(j)("HeadText"), "=", Type, .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), " And ", "", "")
                                                FilterCol.Add(SonHt)
                                            End If
                                        End If
                                    ElseIf Type.Length = 4 Then

                                        ' Years from 1981 to 2099 only; 1980 and 2100 are
                                        ' rejected, and a non-numeric word gives Val 0 and is
                                        ' rejected too.
                                        If Val(Type) > 1980 And Val(Type) < 2100 Then
                                            Type = Val(Type) & "-01-01"
                                            If IsExistsFilter Then
                                                SonHt = PackageFilter(.Rows(j)("HeadText"), ">=", Type, .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), " Or ", "(", "")
                                                FilterCol.Add(SonHt)
                                            Else
                                                IsExistsFilter = True
                                                ' The first condition opens two brackets, one for
                                                ' the word's group and one for this year range; the
                                                ' "<=" condition below closes the range.
                                                SonHt = PackageFilter(.Rows(j)("HeadText"), ">=", Type, .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), "", "((", "")
                                                FilterCol.Add(SonHt)
                                            End If
                                            ' "2023" gives the range 2023-01-01 to 2023-12-31.
                                            Type = Val(findtexts(iFindText).Trim()) & "-12-31"
                                            SonHt = PackageFilter(.Rows(j)("HeadText"), "<=", Type, .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), " and ", "", ")")
                                            FilterCol.Add(SonHt)
                                        End If
                                    Else
                                        ' Dashes are removed so "2024-2" and "2024-02" both reduce
                                        ' to year plus one or two month digits.
                                        Type = Type.Replace("-", "")
                                        If Type.Length <= 6 And Type.Length >= 5 Then
                                            Dim Year, Month As String
                                            Year = Type.Substring(0, 4)
                                            If Val(Year) > 1980 And Val(Year) < 2100 Then
                                                Month = Type.Substring(4, Type.Length - 4)
                                                ' Month digits must give 1 to 12; "202413" is
                                                ' dropped.
                                                If Val(Month) <= 12 And Val(Month) >= 1 Then
                                                    Type = Year & "-" & Month & "-01"
                                                    If IsExistsFilter Then
                                                        SonHt = PackageFilter(.Rows(j)("HeadText"), ">=", Type, .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), " Or ", "(", "")
                                                        FilterCol.Add(SonHt)
                                                    Else
                                                        IsExistsFilter = True
                                                        SonHt = PackageFilter(.Rows(j)("HeadText"), ">=", Type, .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), "", "((", "")
                                                        FilterCol.Add(SonHt)
                                                    End If
                                                    ' The last day of the month: "2024-2-01" plus one
                                                    ' month minus one day is 2024-02-29.
                                                    Type = Format(CDate(Type).AddMonths(1).AddDays(-1), "yyyy-MM-dd")
                                                    SonHt = PackageFilter(.Rows(j)("HeadText"), "<=", Type, .Rows(j)("MapName"), .Rows(j)("ColType"), "", .Rows(j)("SelParentID"), .Rows(j)("SelFieldName"), " and ", "", ")")
                                                    FilterCol.Add(SonHt)
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            End With
                        Next

                        ' The last condition added for this word gets one more ")" in its
                        ' FFanKuoHao entry, closing the bracket opened by the word's first text
                        ' condition; a word that matched no column leaves SonHt as Nothing and
                        ' adds no bracket.
                        If Not SonHt Is Nothing Then SonHt.Item("FFanKuoHao") = SonHt.Item("FFanKuoHao") & ")"

                        ' Cleared so a word that matches nothing cannot append a bracket to the
                        ' previous word's condition.
                        SonHt = Nothing
                    Next
                Else
                    ' Single-column mode: one condition with the configured column, type and
                    ' operator, and SelParentID fixed at 0.
                    SonHt = PackageFilter(HeadText, m_QuitFindLuoJi, sender.text.Trim(), m_QuitFindMapName, m_QuitFindColType, "", 0, m_QuitFindSelFieldName, " And ", "", "")
                    FilterCol.Add(SonHt)
                End If

                ' The SQL builders read the conditions and both datasets from these three keys.
                hashTemp("Filter") = FilterCol
                hashTemp("BsTransactionDs") = m_BsTransactionDs
                hashTemp("BsTemplateDs") = m_BsTemplateDs

                ' Template type -5 builds its query through GetSQL and the filter dataset; every
                ' other type uses the template-based builder.
                If Not (m_FType = -5) Then
                    m_SQL = GetSelectSQLByTemplateIDEx(m_TempID, 0, hashTemp)
                    m_Ds = GetDataSet(m_SQL, "DefaultTable")
                    If m_FHHeadTextFromBaseItemTempID <> 0 Then
                        ' When a base-item template is set, header text columns are filled in from
                        ' it before the grid sees the data.
                        m_Ds = FillDataSQLFHHeadTextFromBaseItem(m_Ds, m_FHHeadTextFromBaseItemMapName)
                    End If
                    FillDataToGrid(m_Ds)
                Else
                    ' Both lookups are loaded once and kept for later searches.
                    If m_TextTempDs Is Nothing Then
                        m_TextTempDs = GetBsTemplate(m_BsTransactionDs.Tables(0).Rows(0)("FHFilterTempID"))
                    End If
                    If m_BsFilterDs Is Nothing Then
                        GetFilterDs()
                    End If

                    ' cancel is reused as a found flag: True only when a filter row's HeadText
                    ' equals the button caption.
                    cancel = False
                    For i = 0 To m_BsFilterDs.Tables(0).Rows.Count - 1
                        If HeadText = GetDsValue(m_BsFilterDs, i, "HeadText") Then
                            ' Points the single-column condition at the filter row's MapName; in
                            ' full-text mode SonHt is Nothing here and nothing is changed.
                            If Not SonHt Is Nothing Then SonHt("MapName") = GetDsValue(m_BsFilterDs, i, "MapName")
                            cancel = True
                            Exit For
                        End If
                    Next
                    m_SQL = GetSQL(hashTemp)
                    m_Ds = GetDataSet(m_SQL, "DefaultTable")
                    If m_FHHeadTextFromBaseItemTempID <> 0 Then
                        m_Ds = FillDataSQLFHHeadTextFromBaseItem(m_Ds, m_FHHeadTextFromBaseItemMapName)
                    End If
                    ' The query still runs, but the grid is refilled only when a matching filter
                    ' row was found.
                    If cancel = True Then
                        FillDataToGrid(m_Ds)
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#Region "获取过虑集合"
    ''' <summary>
    ''' Returns a hashtable with "Filter" and "Order" collections from a Filter object, or Nothing
    ''' after showing the error.
    ''' </summary>
    Public Function PackageInitFileFilter() As Hashtable
        Try
            If m_objFilter Is Nothing Then
                ' The Filter is set up and Run only when none exists; it shares this control's
                ' datasets, and its section key is the control name followed by the template ID.
                m_objFilter = New Filter
                If m_BsFilterDs Is Nothing Then
                    GetFilterDs()
                End If
                m_objFilter.m_BsFilterDs = m_BsFilterDs
                m_objFilter.m_TempID = m_TempID
                m_objFilter.m_Section = Me.Name & m_TempID
                m_objFilter.m_BsTemplateDs = m_BsTemplateDs
                m_objFilter.m_BsTransactionDs = m_BsTransactionDs
                m_objFilter.m_RightDataRow = m_RightDataRow
                m_objFilter.Run()
            End If
            m_objFilter.PackageData()
            ' Copied before Close, since the Filter is dropped straight after.
            m_ShowpartData = m_objFilter.m_ShowpartData
            Dim Per As New Hashtable
            Per("Filter") = m_objFilter.m_FilterCol
            Per("Order") = m_objFilter.m_OrderCol
            m_objFilter.Close()
            ' Clearing the field means the next call builds and runs a new Filter.
            m_objFilter = Nothing
            Return Per
        Catch ex As Exception
            If Not m_objFilter Is Nothing Then
                Dim tmpFilter As Filter = m_objFilter
                ' The field is cleared before Close so a failing Close cannot leave a stale Filter
                ' behind.
                m_objFilter = Nothing
                tmpFilter.Close()
            End If
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
        Return Nothing
    End Function
#End Region
#Region "表单热键"
    '表单键盘事件
    Public Sub FormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            '保存
            If e.Control And e.KeyCode = Keys.S Then
                Dim tsitm As ToolStripItem
                For Each tsitm In TS.Items
                    If tsitm.Name.ToLower = "save" And tsitm.Visible And tsitm.Enabled Then
                        Dim itmClick As New ToolStripItemClickedEventArgs(tsitm)
                        TsItemClicked(TS, itmClick)
                        Exit Sub
                    End If
                Next
            End If
            '删除
            If e.Control And e.KeyCode = Keys.D Then
                Dim tsitm As ToolStripItem
                For Each tsitm In TS.Items
                    If tsitm.Name.ToLower = "delete" And tsitm.Visible And tsitm.Enabled Then
                        Dim itmClick As New ToolStripItemClickedEventArgs(tsitm)
                        TsItemClicked(TS, itmClick)
                        Exit Sub
                    End If
                Next
            End If
            '新增
            If e.Control And e.KeyCode = Keys.A Then
                Dim tsitm As ToolStripItem
                For Each tsitm In TS.Items
                    If tsitm.Name.ToLower = "add" And tsitm.Visible And tsitm.Enabled Then
                        Dim itmClick As New ToolStripItemClickedEventArgs(tsitm)
                        TsItemClicked(TS, itmClick)
                        Exit Sub
                    End If
                Next
            End If
            '修改
            If e.Control And e.KeyCode = Keys.E Then
                Dim tsitm As ToolStripItem
                For Each tsitm In TS.Items
                    If tsitm.Name.ToLower = "edit" And tsitm.Visible And tsitm.Enabled Then
                        Dim itmClick As New ToolStripItemClickedEventArgs(tsitm)
                        TsItemClicked(TS, itmClick)
                        Exit Sub
                    End If
                Next
            End If
            '离开
            If e.Control And e.KeyCode = Keys.Q Then
                Dim tsitm As ToolStripItem
                For Each tsitm In TS.Items
                    ' The button name must be exactly "exits" in lower case for Ctrl+Q to work.
                    If tsitm.Name.ToLower = "exits" And tsitm.Visible And tsitm.Enabled Then
                        Dim itmClick As New ToolStripItemClickedEventArgs(tsitm)

                        TsItemClicked(TS, itmClick)
                        Exit Sub
                    End If
                Next
            End If
            '刷新
            If e.Control And e.KeyCode = Keys.R Then
                Dim tsitm As ToolStripItem

                For Each tsitm In TS.Items
                    ' Ctrl+R looks for the name "reflesh", spelled this way.
                    If tsitm.Name.ToLower = "reflesh" And tsitm.Visible And tsitm.Enabled Then
                        Dim itmClick As New ToolStripItemClickedEventArgs(tsitm)
                        TsItemClicked(TS, itmClick)
                        Exit Sub
                    End If
                Next
            End If
            '过虑
            If e.Control And e.KeyCode = Keys.F Then
                Dim tsitm As ToolStripItem

                For Each tsitm In TS.Items
                    If tsitm.Name.ToLower = "filter" And tsitm.Visible And tsitm.Enabled Then
                        Dim itmClick As New ToolStripItemClickedEventArgs(tsitm)
                        TsItemClicked(TS, itmClick)
                        Exit Sub
                    End If
                Next
            End If
            ' F1 is checked without Ctrl and runs after any Ctrl check that found no usable
            ' button.
            If e.KeyCode = Keys.F1 Then
                PublicFunction.ShowSystemHelp(m_TempID, 0, "0", Nothing)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#Region "打印，预览"
    '打印文件
    Public Sub PrintFile(ByVal FType As Integer)
        Try
            m_BeginRow = 0
            Dim HeadText, HeadText1 As Collection, Excel As TaoDaExcelEx
            ' A non-empty FTaoDaQuery on the transaction row selects Excel template printing;
            ' otherwise the report printer is used.
            If m_BsTransactionDs.Tables(0).Rows(0)("FTaoDaQuery") <> "" Then
                Dim tmpFilename As String = GetPrintFile(m_BsTransactionDs.Tables(0).Rows(0)("FTaoDaQuery"))

                ' An empty file name from GetPrintFile ends printing with no message.
                If tmpFilename = "" Then Exit Sub

                Excel = New TaoDaExcelEx
                HeadText = PackageHeadTextEx(m_BsTemplateDs, 0, 0)
                ' The second header collection comes from the base-item template when one is set,
                ' otherwise from the main template.
                If m_FHHeadTextFromBaseItemTempID > 0 Then
                    HeadText1 = PackageHeadTextEx(m_FHHeadTextFromBaseItemTemplateDs, 1, 0)
                Else
                    HeadText1 = PackageHeadTextEx(m_BsTemplateDs, 1, 0)

                End If
                ' The template is looked up in the application folder first, then in its
                ' PrintFileTemplate subfolder; FType 0 passes False as the last argument and any
                ' other value passes True.
                If System.IO.File.Exists(GetAppPath() & "\" & tmpFilename) Then
                    Excel.PrintByExcel(m_Ds.Tables(0), m_Ds.Tables(0), HeadText, HeadText1, GetAppPath() & "\" & tmpFilename, IIf(FType = 0, False, True))
                Else
                    Excel.PrintByExcel(m_Ds.Tables(0), m_Ds.Tables(0), HeadText, HeadText1, GetAppPath() & "\PrintFileTemplate\" & tmpFilename, IIf(FType = 0, False, True))
                End If

            Else
                Dim Report As New CReport, File As String, TitleRows, PrintRows As Integer
                File = GetSysItem("QueryPrintFile", m_TempID)
                ' Val turns a blank or missing setting into 0.
                TitleRows = Val(GetSysItem("QueryPrintTitle", m_TempID))
                PrintRows = Val(GetSysItem("QueryPrintRows", m_TempID))
                Try
                    ' FType 0 prints and any other value previews; the custom template file is
                    ' applied only when printing.
                    If FType = 0 Then
                        If File.Trim() <> "" Then
                            Report.m_TempFileName = File
                        End If
                        ' A title row count of 0 uses the plain overload; otherwise the title and
                        ' page row counts are passed on.
                        If TitleRows = 0 Then
                            Report.PrintDoc(m_Ds, GetHeadColVisible(DG.m_HeadCol, DG))
                        Else
                            Report.PrintDoc(m_Ds, GetHeadColVisible(DG.m_HeadCol, DG), TitleRows, PrintRows, Nothing)
                        End If
                    Else
                        Report.PrintPreviewDoc(m_Ds, GetHeadColVisible(DG.m_HeadCol, DG))
                    End If
                Finally
                    ' Runs even when printing throws, so the report's Excel resources are released
                    ' on every path.
                    Report.DisposeExcel()
                End Try
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    '打印一行或多行资料
    Private Sub PrintTaoDaWord(ByVal PrintFileName As String, ByVal FType As Integer, ByVal FID As Integer)
        ' The local m_SQL and m_Ds hide the class fields, so printing one row leaves the grid's
        ' query and data untouched.
        Dim m_SQL As String, Word As TaoDaWord, m_Ds As DataTable
        ' A blank template name returns before Word is opened.
        If PrintFileName.Trim() = "" Then
            Exit Sub
        End If
        Word = New TaoDaWord
        Dim FHBeforeSQL As String = "FHBeforeSQL", SQL As String

        Word.m_TemLateName = PrintFileName
        Word.OpenWord()
        ' FType 1 opens the document with True and later previews; any other value opens with
        ' False and prints.
        If FType = 1 Then
            Word.OpenDoc(True)
        Else
            Word.OpenDoc(False)
        End If

        ' Looks up the Print button for this template marked FHInQuery=1; FHBeforeSQL goes in
        ' holding a column name and is later run as the header query.
        SQL = ExecReturnNoName("select * from bsbutton where fhtype=" & m_TempID & " and FHKey='Print' and FHInQuery=1", "FHAfterSql", FHBeforeSQL)
        If SQL.Trim = "" Then
            ' With no custom SQL, the row is fetched by adding an and-condition on a.fid, so
            ' m_SQLOrg must already end in a WHERE clause over alias a.
            m_Ds = GetDataTable(m_SQLOrg & " and a.fid=" & FID, "DefaultTable")
            Word.FillDate(m_Ds, DG.m_HeadCol)
        Else
            ' Global parameters are substituted before the row placeholder.
            SQL = ReplaceglobalPar(SQL, m_TempID)
            ' #FID# takes FID, the requested row's number.
            SQL = Replace(SQL, "#FID#", FID)

            Word.FillDate(GetDataTable(SQL, "DefaultTable"), PackageHeadTextEx(GetDataSet(FHBeforeSQL, "DefaultTable")))
        End If

        If FType = 1 Then
            Word.PrintPreview()
        Else
            Word.PrintDoc()
        End If
        ' Word is closed only after a plain print with FType 0; preview and any other FType leave
        ' it open.
        If FType = 0 Then
            Word.QuitWord()
        End If
    End Sub
#End Region
End Class
