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
    Public m_ReturnType As Integer = 0
    Public m_OK As Boolean
    Private Sub TB_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TB.ButtonClick
        Dim strTag As String = e.Button.Text
        ' Buttons are matched by caption, so renaming a caption breaks this check.
        If strTag = "退出" Then
            m_OK = False
            Me.Close()
        ElseIf strTag = "选择" Then
            SelectItem()
            Me.Close()
        End If
    End Sub

    Private Sub frmSelectItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetGridHead(DG, m_HeadCol, True)
        AddMappingEvent()
        FillData()
        If m_FSettingName <> "" Then
            SetColWidth(DG, m_FSettingName, "ColWidth")
            ' Every caller shares one width key. A missing value or one of 300 or less keeps the
            ' designer width.
            Dim FormWith As Long = CLng(Val(GetIniFileInfo(Application.StartupPath & "\SelectItemColWidth.ini", "FormWith", "FormWith")))
            If FormWith > 300 Then
                Me.Width = CInt(FormWith)
            End If
        End If
    End Sub

    Private Sub FillData()
        If m_Ds Is Nothing Then
            m_Ds = GetDataSet(m_SQL, "DefaultTable")
        End If
        ' A data set passed in must name its first table DefaultTable, or the column styles are
        ' not applied.
        DG.TableStyles(0).MappingName = "DefaultTable"
        DG.DataSource = m_Ds.Tables(0)
        DG.ReadOnly = True
        DG.AllowSorting = True

    End Sub

    Private Sub DG_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.DoubleClick
        SelectItem()
    End Sub

    Private Sub SelectItem()
        m_SelDataRow = Nothing
        m_SelCol = Nothing
        If m_Ds IsNot Nothing Then
            If m_Ds.Tables(0).Rows.Count > 0 Then
                ' Rows are read through the CurrencyManager because sorting changes the display
                ' order, so a grid row number only matches the bound view, not the table.
                Dim cm As CurrencyManager = CType(DG.BindingContext(DG.DataSource, DG.DataMember), CurrencyManager)
                ' Mode 0 returns the current row in m_SelDataRow. Any other value returns one
                ' Hashtable per selected row, with FEID and FEIndex, so the table must have both
                ' columns.
                If m_ReturnType = 0 Then
                    m_SelDataRow = CType(cm.List(DG.CurrentCell.RowNumber), DataRowView).Row
                Else
                    m_SelCol = New Collection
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
        ' m_OK is True even when nothing was picked. The caller gets Nothing for an empty table,
        ' or an empty collection.
        m_OK = True
        Me.Close()
    End Sub

    Private Sub AddMappingEvent()
        For Each grdColumn As DataGridColumnStyle In DG.TableStyles(0).GridColumnStyles
            If grdColumn.GetType.ToString = "System.Windows.Forms.DataGridTextBoxColumn" Then
                Dim grdBoundColumn As DataGridTextBoxColumn = CType(grdColumn, DataGridTextBoxColumn)
                ' The cell text box takes double-clicks and keys away from the grid, so selection
                ' is hooked here too.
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
        If m_FSettingName <> "" Then
            SaveColWidth(DG, m_FSettingName)
            SaveSettingIniFile(Application.StartupPath & "\SelectItemColWidth.ini", "FormWith", "FormWith", Me.Width.ToString)
        End If
    End Sub
End Class
