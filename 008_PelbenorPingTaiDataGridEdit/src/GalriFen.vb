' Binds a bill's entry lines to a grid whose columns, header text and mode are set from a
' transaction record and its template rows, both found by m_TempID. InitRun must run after
' m_TempID, m_FPage and any preset datasets, table name or m_HeadCol are assigned. Depending on
' the transaction type and ReadOnly, it picks one of three modes and builds m_HeadCol, which later
' calls use to check whether a column exists. The numbering helpers write key, order and flag
' columns into the rows before GetInsertSQL or GetInsertUpdateSQL turns the rows into SQL text.
#Region "Import namespace"
Imports System.Windows.Forms
Imports System.Data
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.ElsaNix
#End Region

Partial Public Class GalriFen
    Inherits PelbeNorDataGridView

#Region "   define member"
    Private m_DT As DataTable
    Private m_F3Selecting As Boolean
    Private m_DoActionColIndexStr As String
    Private m_DoActioning As Boolean
    Private m_KeyCtrlDown As Boolean
    ''' <summary>
    ''' Only the editable branch of InitRun sets its interval, to one second.
    ''' </summary>
    Private WithEvents Timer1 As New Timer
    Private m_CellValueChanged As Boolean
    ''' <summary>
    ''' This is the ftype used both to fetch the transaction record and to filter BsTemplate rows,
    ''' so it must be set before InitRun.
    ''' </summary>
    Public m_TempID As Int32
    ''' <summary>
    ''' A value of -1 drops the fpage filter from the template query; any other value restricts the
    ''' template to that page.
    ''' </summary>
    Public m_FPage As Int32
    ''' <summary>
    ''' When this is left blank, editable mode fills it from FEntryTable; SetFIDRollUp, SetFNoRollUp
    ''' and GetInsertUpdateSQL all read it.
    ''' </summary>
    Public m_TableName As String = ""
    Public m_RowKey As String = ""
    ''' <summary>
    ''' This is copied from the transaction record's FType; -5 selects report mode in InitRun.
    ''' </summary>
    Public m_TranType As Int32
    ''' <summary>
    ''' A caller may preset this and m_BsTemplateDs to skip the database reads in InitRun; a dataset
    ''' that is fetched here is also stored for reuse.
    ''' </summary>
    Public m_BsTransactionDs As DataSet
    Public m_BsTemplateDs As DataSet

    '用于控制如果存在公式函数字段时，使cell_value_changed事件页面不重新设置D系列字段的值，
    '在show列表数据时，查询出的数据行已存在D系列字段，所以不用重新读取并设置
    Public m_DisableSetDValue As Boolean

    Public m_PreCellValue As String
    Public m_TimerSelecting As Boolean

    '用于记录当前dataggrid_edit中各字段的公式函数定义表
    Public m_FormulaDt As DataTable
    Public m_FormulaMapName As String = ""

#End Region

#Region "define event"
    Public Event AEvDGCellValidatedBefore As AEvDGCellValidatedBeforeEventHandler
    Public Event AEvDGCellValidatedEnd As AEvDGCellValidatedEndEventHandler

    Public Event AEvDGCellEnter As AEvDGCellEnterEventHandler

    Public Event AEvDGSelectItemBefore As AEvDGSelectItemBeforeEventHandler
    Public Event AEvDGSelectItemEnd As AEvDGSelectItemEndEventHandler


    Public Event AEvDGTextBoxKeyDown As AEvDGTextBoxKeyDownEventHandler
    Public Event AEvDGTextBoxkeypress As AEvDGTextBoxkeypressEventHandler

    Public Event AEvDGTextEnter As AEvDGTextEnterEventHandler
    Public Event AEvDGTextDoubleClick As AEvDGTextDoubleClickEventHandler
    Public Event AEvDGTextChanged As AEvDGTextChangedEventHandler

    Public Event AEvDGSumColumnData As AEvDGSumColumnDataEventHandler

    Public Event AEvDGCellValueChangedBegin As AEvDGCellValueChangedBeginEventHandler
    Public Event AEvDGCellValueChangedEnd As AEvDGCellValueChangedEndEventHandler

    Public Event AEvDGRowEnter As AEvDGRowEnterEventHandler

#End Region

#Region "    variables used for calsavan"
    Private m_HaveFHListTextItem As Boolean

    Private WithEvents m_SelftSoft_ListBox As New ListBox
    Private m_CalsaVan_ListItem As New Collection

    Private m_GridCellRemark As Boolean
    Private m_GridCellRemark_FCurRow As Int32
    Private m_GridCellRemark_MapName As String
    Private m_GridCellRemark_QtyMapName As String

    ''' <summary>
    ''' InitRun makes this a bordered, multiline box three times its default height, parents it to
    ''' the grid and hides it.
    ''' </summary>
    Public WithEvents m_SelftSoft_TextBoxRemark As New TextBox
    Public m_CalsaVan_TextBoxItem As New Collection
    Public m_SaveZeroRowData As Boolean = False

    Private m_CalsaVan_ToolTip As New ToolTip
    Private m_CalsaVan_ToolTipControls As New Collection

    Private WithEvents m_frmSelectItem As New frmSelectItem
    Private m_MaxColumnIndex As Integer = -1

#End Region

    Public Sub New()
    End Sub

#Region "    InitRun"

    Public Sub InitRun()
        Try
            Me.RowTemplate.Height = 20
            m_SelftSoft_ListBox.BorderStyle = BorderStyle.FixedSingle
            m_SelftSoft_TextBoxRemark.BorderStyle = BorderStyle.FixedSingle
            m_SelftSoft_TextBoxRemark.Multiline = True
            m_SelftSoft_TextBoxRemark.Height = m_SelftSoft_TextBoxRemark.Height * 3
            m_SelftSoft_TextBoxRemark.Parent = Me
            m_SelftSoft_TextBoxRemark.Visible = False

            m_Alignment = g_DataAlignment

            Dim DsTz As DataSet
            ' The transaction record is fetched only when none was supplied.
            If m_BsTransactionDs Is Nothing Then
                DsTz = GetBsTransaction(m_TempID)
                m_BsTransactionDs = DsTz
            Else
                DsTz = m_BsTransactionDs
            End If


            ' The ID and page are joined as numbers into the SQL; visible template rows sort
            ' first, then by FIndex, fpage and FID.
            If m_BsTemplateDs Is Nothing Then
                If m_FPage = -1 Then
                    m_BsTemplateDs = GetDataSet("select * from BsTemplate where ftype=" & m_TempID & " order by  Visible desc, FIndex,fpage,FID", "DefaultTable")
                Else
                    m_BsTemplateDs = GetDataSet("select * from BsTemplate where ftype=" & m_TempID & " and fpage=" & m_FPage & " order by  Visible desc, FIndex,fpage,FID", "DefaultTable")
                End If
            End If

            ' Only the first row of the first table is read, so an empty transaction result throws
            ' and ends up in the message box below.
            m_TranType = DsTz.Tables(0).Rows(0).Item("FType")
            If m_TranType = -5 Then
                ' Full-row selection is applied only when MultiSelect is already on; the
                ' MultiSelect setting itself is left unchanged.
                If Me.MultiSelect Then
                    Me.MultiSelect = True
                    Me.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                End If

                Me.ReadOnly = True
                ' A header collection the caller assigned beforehand is kept, so the template is
                ' not used to rebuild it.
                If m_HeadCol Is Nothing Then
                    m_HeadCol = PackageHeadTextForRpt(m_BsTemplateDs)
                End If

                SetGridHeadTextForReadOnly()
            ElseIf Not Me.ReadOnly Then
                If m_TableName = "" Then
                    m_TableName = DsTz.Tables(0).Rows(0).Item("FEntryTable")
                End If

                ' For -1 (all pages), PackageHeadTextEx is passed page 0.
                If m_FPage = -1 Then
                    If m_HeadCol Is Nothing Then
                        m_HeadCol = PackageHeadTextEx(m_BsTemplateDs, 0, 0)
                    End If
                Else
                    If m_HeadCol Is Nothing Then
                        m_HeadCol = PackageHeadTextEx(m_BsTemplateDs, m_FPage, 0)
                    End If
                End If


                SetAlternateChoicesUsingDataSource()
                SetGridHeadText()

                Timer1.Interval = 1000
            Else
                If Me.MultiSelect Then
                    Me.MultiSelect = True
                    Me.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                End If

                If m_FPage = -1 Then
                    If m_HeadCol Is Nothing Then
                        m_HeadCol = PackageHeadTextEx(m_BsTemplateDs)
                    End If

                Else
                    If m_HeadCol Is Nothing Then
                        m_HeadCol = PackageHeadTextEx(m_BsTemplateDs, m_FPage, 0)
                    End If

                End If

                SetGridHeadTextForReadOnly()


            End If

            ' Row banding applies only when both conditions hold: colour mode 1 and the report
            ' transaction type.
            If m_ColorRow = 1 And m_TranType = -5 Then
                Me.RowsDefaultCellStyle.BackColor = System.Drawing.Color.PaleTurquoise
                Me.AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.WhiteSmoke
            End If

            Me.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' These three initialisers run after the headers are set.
            Initm_CalsaVan_ListItem()
            Initm_CalsaVan_TextItem()
            Initm_CalsaVan_ToolTipControls()
            ' A right click shows the menu of AddContextMenu, as the base grid's InitRun attaches it.
            Me.ContextMenuStrip = m_CMenu
        Catch ex As Exception
            ' Any setup failure is shown as full exception text, and the grid stays only partly
            ' configured.
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

#End Region


#Region "    SetFID"

    ''' <summary>
    ''' Every row gets this parent ID, the new-row placeholder included; GetInsertSQL calls this
    ''' only for positive IDs.
    ''' </summary>
    Public Sub SetFID(ByVal FID As Int32)
        Dim i As Int32
        For i = 0 To Me.Rows.Count - 1
            Me.Rows(i).Cells("FEID").Value = FID
        Next
    End Sub
    '用在select_top1语句后插入
    Public Sub SetFIndex(ByVal FID As Int32)
        Dim i As Int32
        For i = 0 To Me.Rows.Count - 1
            ' The new-row placeholder is left out: its value would become the next bill's first line.
            If Not Me.Rows(i).IsNewRow AndAlso Val(GetGridCellValue(i, "FEIndex")) = 0 Then
                ' A new number comes from the row index, not from a counter. With FID 5 and only
                ' rows 2 and 3 at zero, they get 7 and 8.
                Me.Rows(i).Cells("FEIndex").Value = FID + i
            End If
        Next
    End Sub

    Public Sub SetFIDRollUp()
        Dim n As Int32
        ' One ID slot is requested per row except the placeholder. A row at index i with FID 0
        ' gets n + i: with n = 100, row 2 gets 102 even if rows 0 and 1 already had IDs.
        n = GetMaxID(m_TableName, Me.Rows.Count - 1)
        Dim i As Int32
        For i = 0 To Me.Rows.Count - 1
            If Val(GetGridCellValue(i, "FID")) = 0 Then
                Me.Rows(i).Cells("FID").Value = n + i
            End If
        Next
    End Sub
#End Region

#Region "    SetGridCellTextOneColumn"
    ''' <summary>
    ''' This does nothing when the column is not in m_HeadCol; Nothing is written as an empty
    ''' string. The loop stops at Rows.Count - 2 to leave out the placeholder row.
    ''' </summary>
    Public Sub SetGridCellTextOneColumn(ByVal FColumnName As String, ByVal FText As String)
        Try
            If GetCtlIndex(m_HeadCol, FColumnName) = -1 Then Exit Sub
            If FText Is Nothing Then FText = ""
            Dim i As Int32
            For i = 0 To Me.Rows.Count - 2
                Me.Rows(i).Cells(FColumnName).Value = FText
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

#End Region

#Region "    SetOrderNo RollUp"
    Public Sub SetOrderNoRollUp(ByVal FieldName As String)
        Dim i As Int32
        Dim n As Int32

        Try
            n = 1
            If GetCtlIndex(m_HeadCol, FieldName) = -1 Then Exit Sub

            ' Numbering is 1-based and overwrites existing values: row 0 gets 1, row 1 gets 2.
            For i = 0 To Me.Rows.Count - 2
                Me.Rows(i).Cells(FieldName).Value = i + 1
            Next

        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub
#End Region

#Region "    SetFNo RollUp"
    Public Sub SetFNoRollUp(ByVal ParentFNo As String)
        Dim i As Int32
        Dim JField() As String
        Dim n As Int32
        Try
            n = 0
            If GetCtlIndex(m_HeadCol, "FNo") = -1 Then Exit Sub
            If ParentFNo Is Nothing Then ParentFNo = ""
            ' One number is requested per data row. Only rows with a blank FNo use one, in order,
            ' so n stays within the array.
            JField = BaseItemNoAutoCreate(m_TableName, ParentFNo, Me.Rows.Count - 1)

            For i = 0 To Me.Rows.Count - 2
                If GetGridCellValue(i, "FNo").Trim = "" Then
                    Me.Rows(i).Cells("FNo").Value = JField(n)
                    n = n + 1
                End If
            Next

        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub
#End Region

#Region "    Function"

    ''' <summary>
    ''' Any row whose FInDb is 0 or non-numeric is set to 1. The result is 0 on success and -1 on
    ''' error; when the column is absent, Exit Function returns the Int32 default, which is also 0.
    ''' </summary>
    Public Function SetFInDB() As Int32
        Dim i As Int32
        Try
            If GetCtlIndex(m_HeadCol, "FInDb") = -1 Then Exit Function

            For i = 0 To Me.Rows.Count - 2
                If Val(GetGridCellValue(i, "FInDb")) = 0 Then
                    Me.Rows(i).Cells("FInDb").Value = 1
                End If
            Next
            SetFInDB = 0
        Catch ex As Exception
            SetFInDB = -1
        End Try
    End Function

#End Region

#Region "    to save data to datatable"

    Public Function GetInsertUpdateSQL() As String
        Try
            ' The pending cell edit is committed first, so the value being typed is included in
            ' the validation and the SQL.
            EndDGEdit()
            Dim i As Int32
            i = CheckMustInput(True)
            If i = 0 Then
                ' A CheckMustInput result of 0 passes Rows.Count - 1 and a result of 1 passes
                ' Rows.Count - 2. Any other result returns "", and so does an error, after the
                ' exception is shown.
                GetInsertUpdateSQL = GetUpdateSql(m_TableName, Me.Rows.Count - 1)
            ElseIf i = 1 Then
                GetInsertUpdateSQL = GetUpdateSql(m_TableName, Me.Rows.Count - 2)
            Else
                GetInsertUpdateSQL = ""
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
            GetInsertUpdateSQL = ""
        End Try
    End Function

    Public Function GetInsertSQL(ByVal FID As Int32) As String
        Try
            EndDGEdit()
            ' The parent ID is stamped before numbering and validation, so the SQL carries it.
            If FID > 0 Then SetFID(FID)
            ' New lines (FEIndex 0) are numbered after the highest line number already used.
            If GetCtlIndex(m_HeadCol, "FEIndex") <> -1 Then SetFIndex(Enumerable.Range(0, Me.Rows.Count).Max(Function(r) CInt(Val(GetGridCellValue(r, "FEIndex")))) + 1)

            Dim i As Int32
            ' The same mandatory-field check as in GetInsertUpdateSQL is used, and its return
            ' value selects the branch below.
            i = CheckMustInput(True)

            If i = 0 Then

                ' CheckMustInput results 0 and 1 both pass Rows.Count - 2 here, unlike
                ' GetInsertUpdateSQL. Any other result (and an error) yields "-1", which stops the
                ' bill's save; "" is a bill with no lines.
                GetInsertSQL = GetEntrySql(Me.Rows.Count - 2)
            ElseIf i = 1 Then
                GetInsertSQL = GetEntrySql(Me.Rows.Count - 2)
            Else
                GetInsertSQL = "-1"
            End If


        Catch ex As Exception
            GetInsertSQL = "-1"
        End Try
    End Function

#End Region
End Class
