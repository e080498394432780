Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Data
Imports System.Math
Imports System.Data.SqlClient
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.PelbeNorPublicEnum
''' <summary>
''' 字典下拉窗体
''' </summary>
''' <remarks></remarks>
Public Class ItemSelect
    ''' <summary>
    ''' 返回选中的数据行
    ''' </summary>
    ''' <remarks></remarks>
    Public m_SelDataRow As DataRow

    ''' <summary>
    ''' 返回1选中，返回0是关闭
    ''' </summary>
    ''' <remarks></remarks>
    Public m_Selected As Integer

    ''' <summary>
    ''' 是否窗体置前
    ''' </summary>
    ''' <remarks></remarks>
    Public m_TopMost As Boolean


    ''' <summary>
    ''' 属性集合
    ''' </summary>
    ''' <remarks></remarks>
    Public m_Ht As New Collections.Hashtable

    ''' <summary>
    ''' Base query for every requery. The m_Filter setter and FilterByText append a condition
    ''' directly after it and wrap the result as a subquery, so it must end where " and ..." can
    ''' continue its WHERE clause.
    ''' </summary>
    Public m_SQL As String
    ''' <summary>
    ''' 固定排头栏数量
    ''' </summary>
    ''' <remarks></remarks>
    Public m_FowIndex As Integer

    ''' <summary>
    ''' 拼音码或名称匹配的字段
    ''' </summary>
    ''' <remarks></remarks>
    Public m_FilterMapName As String = ""

    ''' <summary>
    ''' Setting this stores the collection and calls Run immediately, so DG is reconfigured on every
    ''' assignment rather than at load.
    ''' </summary>
    Public Property m_HeadCol() As Collection
        Get
            Return m_HeadColP
        End Get
        Set(ByVal value As Collection)
            m_HeadColP = value
            Run()
        End Set
    End Property
    Private m_HeadColP As Collection

    Public Property m_Ds() As Data.DataSet
        Get
            Return m_DsP
        End Get
        Set(ByVal value As Data.DataSet)
            m_DsP = value
            ' The first table feeds DG. The first row is preselected only when the table has rows,
            ' which MoveNext, MovePrew and SelectOneRowData start from.
            Me.DG.m_DataTable = m_DsP.Tables(0)
            If m_DsP.Tables(0).Rows.Count > 0 Then
                Me.DG.Rows(0).Selected = True
            End If
        End Set
    End Property
    Private m_DsP As System.Data.DataSet


    Public Property m_Filter() As String
        Get
            Return m_FilterP
        End Get
        Set(ByVal value As String)
            m_FilterP = value
            ' Caps the requery at 100 rows. With m_SQL "select * from T a where 1=1" and a filter
            ' " and a.X like '%ab%'", the query sent is "select top 100 * from ( select * from T a
            ' where 1=1 and a.X like '%ab%') a".
            m_DsP = GetDataSet("select top 100  * from ( " & m_SQL & m_FilterP & ") a", "DefaultTable")
            Me.DG.m_DataTable = m_DsP.Tables(0)
            If m_DsP.Tables(0).Rows.Count > 0 Then
                Me.DG.Rows(0).Selected = True
            End If
        End Set
    End Property
    Private m_FilterP As String

    ''' <summary>
    ''' Dispatches on caption text, so renaming a button disables its branch. Exit records 0, while
    ''' select sets 1 inside SelectOneRowData before closing.
    ''' </summary>
    Private Sub TB_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TB.ButtonClick
        Dim m_StrButtonText As String
        m_StrButtonText = e.Button.Text
        Select Case m_StrButtonText
            Case "退出"
                m_Selected = 0
                Me.Close()
            Case "选择"
                SelectOneRowData()
                Me.Close()
        End Select
    End Sub


    ''' <summary>
    ''' Fixes DG to read-only, single, full-row selection, which SelectOneRowData relies on by
    ''' reading only the first selected row. Failures are shown in a message box.
    ''' </summary>
    Public Sub Run()
        Try
            DG.m_HeadCol = m_HeadColP
            DG.ReadOnly = True
            DG.m_MsgTitle = GetCustName()
            DG.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            DG.MultiSelect = False
            DG.InitRun()

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    Private Sub ItemSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.TopMost = m_TopMost
            If m_Ht.Contains("Location") Then
                ' Places the form beside the caller. If the caller's right edge lies left of two
                ' thirds of the primary working width, the form opens to its right, otherwise to
                ' its left. With a width of 1920 the limit is 1280, and X 800 plus width 200 gives
                ' 1000, so the form opens at X 1000.
                If m_Ht("Location").X + Me.m_Ht("SenderWidth") < (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 2 / 3) Then
                    Dim m_Ht1 As New Collections.Hashtable
                    Me.Location = New Point(m_Ht("Location").X + Me.m_Ht("SenderWidth"), CInt(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2 - 249))
                Else
                    Dim m_Ht1 As New Collections.Hashtable
                    Me.Location = New Point(m_Ht("Location").X - Me.Width, CInt(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2 - 249))
                End If
            Else
                Me.StartPosition = FormStartPosition.CenterScreen
            End If
            If m_Ht.Contains("PingYinChar") Then
                ' Seeds the filter box and puts the caret at the end so typing appends. Assigning
                ' Text raises no KeyPress, so no requery happens here. Load errors are swallowed.
                Me.txtFilter.Text = m_Ht("PingYinChar")
                Me.txtFilter.SelectionStart = Me.txtFilter.Text.Length
            End If
        Catch ex As Exception
        End Try
    End Sub


    Public Sub MoveNext()
        Try
            ' With nothing selected, the first row is chosen. On an empty grid the indexing throws
            ' and the error is swallowed.
            If DG.SelectedRows.Count = 0 Then
                DG.Rows(0).Selected = True
            End If
            ' Stops on the last row instead of wrapping.
            If DG.SelectedRows(0).Index = DG.Rows.Count - 1 Then
                Exit Sub
            End If
            DG.Rows(DG.SelectedRows(0).Index + 1).Selected = True
        Catch ex As Exception
        End Try
    End Sub


    Public Sub MovePrew()
        Try
            If DG.SelectedRows.Count = 0 Then
                DG.Rows(0).Selected = True
            End If
            ' Stops on the first row instead of wrapping.
            If DG.SelectedRows(0).Index = 0 Then
                Exit Sub
            End If
            DG.Rows(DG.SelectedRows(0).Index - 1).Selected = True
        Catch ex As Exception
        End Try
    End Sub


    Public Sub SelectOneRowData()
        Try
            ' Set before any checks, so a caller seeing 1 must still test m_SelDataRow for
            ' Nothing.
            m_Selected = 1
            If m_Ds Is Nothing Then
                m_SelDataRow = Nothing
                Exit Sub
            End If
            If DG.SelectedRows.Count > 0 Then
                ' Maps the selection back by its header text read as a 1-based number, so header
                ' "3" gives index 2. A failure is swallowed and leaves the previous m_SelDataRow.
                m_SelDataRow = m_Ds.Tables(0).Rows(Val(DG.SelectedRows(0).HeaderCell.Value) - 1)
            Else
                m_SelDataRow = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DG_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG.DoubleClick
        SelectOneRowData()
        Me.Close()
    End Sub

    Private Sub DG_AEvDGKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DG.KeyDown
        If e.KeyCode = Keys.Enter Then
            SelectOneRowData()
            Me.Close()
        End If

    End Sub


    ''' <summary>
    ''' Up and Down move the selection while focus stays in the box. Escape closes without touching
    ''' m_Selected, which keeps its prior value.
    ''' </summary>
    Private Sub txtFilter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFilter.KeyDown
        If e.KeyCode = Keys.Down Then
            MoveNext()
        End If
        If e.KeyCode = Keys.Up Then
            MovePrew()
        End If
        If e.KeyCode = Keys.Enter Then
            SelectOneRowData()
            Me.Close()
        End If

        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub txtFilter_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFilter.KeyPress
        Try
            ' Deferred with BeginInvoke so FilterByText runs after the key is applied and reads
            ' the updated text.
            Me.BeginInvoke(New MethodInvoker(AddressOf FilterByText))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub FilterByText()
        Try
            ' An empty box keeps the previous rows instead of reloading the unfiltered query.
            If txtFilter.Text.Length < 1 Then
                Exit Sub
            End If
            If m_FilterMapName = "" Then
                ' Matches the trimmed text anywhere in the default field, or in m_FilterMapName
                ' when set. Single quotes are doubled, so o'k becomes o''k.
                m_FilterP = " and a.FHNamePingYIn like '%" & Replace(txtFilter.Text.Trim, "'", "''") & "%'"
            Else
                m_FilterP = " and " & m_FilterMapName & " like '%" & Replace(txtFilter.Text.Trim, "'", "''") & "%'"
            End If
            ' Same wrapped 100-row query as the m_Filter setter. Assigning m_DsP directly bypasses
            ' the m_Ds setter.
            m_DsP = GetDataSet("select top 100  * from ( " & m_SQL & m_FilterP & " )  a ", "DefaultTable")
            DG.m_DataTable = m_DsP.Tables(0)
            If m_DsP.Tables(0).Rows.Count > 0 Then
                DG.Rows(0).Selected = True
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

End Class
