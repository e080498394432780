' A pick-list dialog: the caller sets the public fields, shows the form, then reads m_OK and one
' result field. On load the grid header comes from m_HeadCol or the template, and each text
' column's edit box is hooked. The data comes from m_Ds or from running m_SQL, and saved column
' widths and form width are restored. The select button, a double-click or Space runs SelectItem,
' which fills m_SelDataRow, m_SelDataCol or m_SelCol according to the mode and closes the form. On
' close the widths are written back when m_FSettingName is set.
Imports Pelbenor.PingTai.PelbeNorDataView.BaseFunction
Public Class frmSelectItem

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

    Public m_SQL As String
    Public m_SelDataRow As DataRow
    Public m_SelCol As Collection
    Public m_HeadCol As Collection
    Public m_Ds As DataSet
    Public m_FSettingName As String = ""
    ''' <summary>
    ''' Used only when m_MutiSelect is not 1: 0 returns the current row in m_SelDataRow; any other
    ''' value returns one Hashtable of FEID and FEIndex per selected row in m_SelCol.
    ''' </summary>
    Public m_ReturnType As Integer = 0
    ''' <summary>
    ''' Set to True by SelectItem and to False by the 退出 button; closing the form any other way
    ''' leaves whatever value it held.
    ''' </summary>
    Public m_OK As Boolean
    Public m_MutiSelect As Integer           '1: several rows are picked; they come back in m_SelDataCol
    Public m_SelDataCol As Collection        'DataRows picked when m_MutiSelect = 1
    Public m_TempID As Integer               'template whose head columns and list SQL are used when none are given
    Public m_LockSelect As Boolean           'rows whose m_LockSelectFieldName holds m_LockSelectValue cannot be picked
    Public m_LockSelectFieldName As String = ""
    Public m_LockSelectValue As String = ""
    ''' <summary>
    ''' Buttons are told apart by their caption text; captions other than these two do nothing.
    ''' </summary>
    Private Sub TB_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TB.ButtonClick
        Dim strTag As String = e.Button.Text
        If strTag = "退出" Then
            m_OK = False
            Me.Close()
        ElseIf strTag = "选择" Then
            SelectItem()
            Me.Close()
        End If
    End Sub

    Private Sub frmSelectItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The template supplies the head columns only when the caller gave none and a template id
        ' is set.
        If m_HeadCol Is Nothing AndAlso m_TempID <> 0 Then m_HeadCol = PackageHeadTextEx(m_TempID, 0, 0)
        SetGridHead(DG, m_HeadCol, True)
        AddMappingEvent()
        FillData()
        If m_FSettingName <> "" Then
            SetColWidth(DG, m_FSettingName, "ColWidth")
            ' Val turns a missing or unreadable entry into 0, so the designer width is kept unless
            ' the stored width is above 300.
            Dim FormWith As Long = CLng(Val(GetIniFileInfo(Application.StartupPath & "\SelectItemColWidth.ini", "FormWith", "FormWith")))
            If FormWith > 300 Then
                Me.Width = CInt(FormWith)
            End If
        End If
    End Sub

    Private Sub FillData()
        If m_Ds Is Nothing Then
            ' A dataset given by the caller skips the query; the SQL is built from the template
            ' only when the caller left it empty.
            If m_SQL = "" AndAlso m_TempID <> 0 Then m_SQL = GetSelectSQLByTemplateIDEx(m_TempID, 0, Nothing)
            m_Ds = GetDataSet(m_SQL, "DefaultTable")
        End If
        ' The table style applies only when its mapping name matches the bound table's name.
        DG.TableStyles(0).MappingName = "DefaultTable"
        DG.DataSource = m_Ds.Tables(0)
        DG.ReadOnly = True
        DG.AllowSorting = True
        ' In multi-select mode the rows whose selection column (FHSelected or #Selected) holds 1
        ' start selected.
        If m_MutiSelect = 1 AndAlso GetSelectedColName() <> "" Then
            ' The CurrencyManager lists rows in grid order, so position i here is the same row
            ' index that DG.Select(i) uses.
            Dim cm As CurrencyManager = CType(DG.BindingContext(DG.DataSource, DG.DataMember), CurrencyManager)
            For i As Integer = 0 To cm.Count - 1
                If Val(CType(cm.List(i), DataRowView).Row(GetSelectedColName()).ToString) = 1 Then DG.Select(i)
            Next
        End If
    End Sub

    Private Function GetSelectedColName() As String
        ' FHSelected is checked first, so when both columns exist it is the one used.
        For Each FName As String In New String() {"FHSelected", "#Selected"}
            If m_Ds.Tables(0).Columns.Contains(FName) Then Return FName
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The rows selected in the grid (the current row when none is), without locked rows. The
    ''' selection column, where the data has one, is set to 1 on picked rows and 0 on the others.
    ''' </summary>
    Private Function GetMutiSelectedRows(ByVal cm As CurrencyManager) As Collection
        Dim Col As New Collection, FSelCol As String = GetSelectedColName(), bAny As Boolean
        ' The first pass only finds out whether anything is selected. With 3 rows, none selected
        ' and the current cell on row 1, only row 1 is taken.
        For i As Integer = 0 To cm.Count - 1
            If DG.IsSelected(i) Then bAny = True
        Next
        For i As Integer = 0 To cm.Count - 1
            Dim selRow As DataRow = CType(cm.List(i), DataRowView).Row
            Dim bPick As Boolean = IIf(bAny, DG.IsSelected(i), i = DG.CurrentCell.RowNumber)
            If bPick AndAlso m_LockSelect AndAlso m_LockSelectFieldName <> "" Then
                ' Only the field value is trimmed: a field holding "Y " matches a lock value of
                ' "Y", but a lock value of " Y" never matches.
                If selRow.Table.Columns.Contains(m_LockSelectFieldName) AndAlso selRow(m_LockSelectFieldName).ToString.Trim = m_LockSelectValue Then bPick = False
            End If
            ' This writes into the bound DataRow, so the mark stays in the dataset after the
            ' dialog closes.
            If FSelCol <> "" Then selRow(FSelCol) = IIf(bPick, 1, 0)
            If bPick Then Col.Add(selRow)
        Next
        Return Col
    End Function

    Private Sub DG_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.DoubleClick
        SelectItem()
    End Sub

    Private Sub SelectItem()
        ' All three results are cleared first so only the current mode's field is filled; with no
        ' rows every one stays Nothing while m_OK still becomes True.
        m_SelDataRow = Nothing
        m_SelCol = Nothing
        m_SelDataCol = Nothing
        If m_Ds IsNot Nothing Then
            If m_Ds.Tables(0).Rows.Count > 0 Then
                Dim cm As CurrencyManager = CType(DG.BindingContext(DG.DataSource, DG.DataMember), CurrencyManager)
                If m_MutiSelect = 1 Then
                    m_SelDataCol = GetMutiSelectedRows(cm)
                ElseIf m_ReturnType = 0 Then
                    m_SelDataRow = CType(cm.List(DG.CurrentCell.RowNumber), DataRowView).Row
                Else
                    m_SelCol = New Collection
                    ' Rows are walked by table count but read by grid position, and each selected
                    ' row needs FEID and FEIndex columns.
                    For i As Integer = 0 To m_Ds.Tables(0).Rows.Count - 1
                        If DG.IsSelected(i) Then
                            Dim selRow As DataRow = CType(cm.List(i), DataRowView).Row
                            Dim htable As New Hashtable
                            htable("FEID") = selRow.Item("FEID")
                            htable("FEIndex") = selRow.Item("FEIndex")
                            m_SelCol.Add(htable)
                        End If
                    Next
                End If
            End If
        End If
        m_OK = True
        Me.Close()
    End Sub

    Private Sub AddMappingEvent()
        For Each grdColumn As DataGridColumnStyle In DG.TableStyles(0).GridColumnStyles
            ' The exact type name is compared, so a column of a derived type gets no handlers.
            If grdColumn.GetType.ToString = "System.Windows.Forms.DataGridTextBoxColumn" Then
                Dim grdBoundColumn As DataGridTextBoxColumn = CType(grdColumn, DataGridTextBoxColumn)
                ' The handlers go on each column's editing text box, so a double-click or Space
                ' inside a cell also picks.
                AddHandler grdBoundColumn.TextBox.DoubleClick, AddressOf DGDoubleClick
                AddHandler grdBoundColumn.TextBox.KeyDown, AddressOf txtDG_KeyDown
            End If
        Next
    End Sub

    Private Sub txtDG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Space Then
            SelectItem()
        End If
    End Sub

    Private Sub DGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        SelectItem()
    End Sub

    Private Sub frmSelectItem_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    Private Sub frmSelectItem_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' This saves to the same ini file and key that the load step reads, so the sizes are kept
        ' only for dialogs that have a settings name.
        If m_FSettingName <> "" Then
            SaveColWidth(DG, m_FSettingName)
            SaveSettingIniFile(Application.StartupPath & "\SelectItemColWidth.ini", "FormWith", "FormWith", Me.Width.ToString)
        End If
    End Sub
End Class
