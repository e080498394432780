Partial Public Class ItemSelect
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

    Public m_SelDataRow As System.Data.DataRow
    Public m_Selected As Integer
    Public m_TopMost As Boolean
    ''' <summary>
    ''' Caller-supplied options read at load: "Location" (an object with X) and "SenderWidth" place
    ''' the form beside the calling control, and "PingYinChar" seeds the filter box.
    ''' </summary>
    Public m_Ht As New Hashtable
    Public m_SQL As String
    Public m_FowIndex As Integer
    Public m_FilterMapName As String = ""
    Private m_HeadColP As Collection
    Public Property m_HeadCol() As Collection
        Get
            Return m_HeadColP
        End Get
        Set(ByVal Value As Collection)
            m_HeadColP = Value
            ' Assigning the header collection immediately calls Run, so the grid is configured at
            ' that moment with these headers.
            Run()
        End Set
    End Property
    Private m_DsP As DataSet
    Public Property m_Ds() As DataSet
        Get
            Return m_DsP
        End Get
        Set(ByVal Value As DataSet)
            m_DsP = Value
            ' Unlike m_Filter and typing, this setter takes the given DataSet as is and runs no
            ' query.
            DG.m_DataTable = m_DsP.Tables(0)

            If m_DsP.Tables(0).Rows.Count > 0 Then
                DG.DG.Rows(0).Selected = True
            End If
        End Set
    End Property
    Private m_FilterP As String
    Public Property m_Filter() As String
        Get
            Return m_FilterP
        End Get
        Set(ByVal Value As String)
            m_FilterP = Value


            ' The filter is appended directly to m_SQL, so m_SQL must end where an " and ..."
            ' condition is valid, e.g. after a WHERE clause.
            m_DsP = BaseFunction.GetDataSet(m_SQL & m_FilterP, "DefaultTable")
            DG.m_DataTable = m_DsP.Tables(0)

            If m_DsP.Tables(0).Rows.Count > 0 Then
                DG.DG.Rows(0).Selected = True
            End If
        End Set
    End Property
    Private Sub TB_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TB.ButtonClick
        Dim strName As String = e.Button.Text
        '操作
        Select Case strName
            Case "退出"
                ' 0 marks a cancel; SelectOneRowData sets 1. Closing with Escape changes neither,
                ' so the previous value stays.
                Me.m_Selected = 0
                Me.Close()
            Case "选择"
                Me.SelectOneRowData()
                Me.Close()
        End Select
    End Sub

    Public Sub Run()
        Try
            ' Run reads the backing field, so it must run after m_HeadColP is set, as the
            ' m_HeadCol setter ensures.
            Me.DG.m_HeadCol = Me.m_HeadColP
            Me.DG.m_ReadOnly = True
            Me.DG.m_MsgTitle = BaseFunction.GetCustName
            Me.DG.m_DataGridViewSelectionMode = DataGridViewSelectionMode.FullRowSelect
            Me.DG.DG.MultiSelect = False
            Me.DG.InitRun()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub ItemSelect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' m_TopMost and m_Ht are only read here, so they must be set before the form is shown.
            Me.TopMost = Me.m_TopMost
            If Me.m_Ht.Contains("Location") = True Then
                ' The form opens to the right of the sender when the sender's right edge is left
                ' of two-thirds of the work area, otherwise to its left. E.g. width 1920 gives
                ' 1280; X 500 plus width 200 is 700, so the form's X is 700. Vertically it sits
                ' 249 pixels above the work area's middle.
                If m_Ht("Location").X + m_Ht("SenderWidth") < System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 2 / 3 Then
                    Dim m_Ht2 As New Hashtable
                    Dim aP As Point
                    aP = New Point(CInt(m_Ht("Location").X + m_Ht("SenderWidth")), CInt(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2 - 249))
                    Me.Location = aP
                Else
                    Dim m_Ht2 As New Hashtable
                    Dim aP As Point
                    aP = New Point(CInt(m_Ht("Location").X - Me.Width), CInt(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2 - 249))
                    Me.Location = aP
                End If

            Else
                Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            End If
            '定位

            '参照录入输入的拼音字符
            If Me.m_Ht.Contains("PingYinChar") = True Then
                ' Setting Text raises no KeyPress, so the grid is not refiltered until the user
                ' types.
                Me.txtFilter.Text = m_Ht("PingYinChar")
                Me.txtFilter.SelectionStart = txtFilter.Text.Length
            End If

        Catch ex As Exception

        End Try
    End Sub


    Public Sub MoveNext()
        Try
            ' With no selection, row 0 is selected first; on an empty grid the exception is
            ' swallowed.
            If Me.DG.DG.SelectedRows.Count = 0 Then
                Me.DG.DG.Rows(0).Selected = True
            End If
            If Me.DG.DG.SelectedRows.Item(0).Index = Me.DG.DG.Rows.Count - 1 Then Exit Sub
            Me.DG.DG.Rows(Me.DG.DG.SelectedRows.Item(0).Index + 1).Selected = True
        Catch ex As Exception

        End Try
    End Sub
    Public Sub MovePrew()
        Try
            If Me.DG.DG.SelectedRows.Count = 0 Then
                Me.DG.DG.Rows(0).Selected = True
            End If
            If Me.DG.DG.SelectedRows.Item(0).Index = 0 Then Exit Sub
            Me.DG.DG.Rows(Me.DG.DG.SelectedRows.Item(0).Index - 1).Selected = True
        Catch ex As Exception

        End Try
    End Sub
    Public Sub SelectOneRowData()
        Try
            Me.m_Selected = 1
            If m_Ds Is Nothing Then
                Me.m_SelDataRow = Nothing
                Exit Sub
            End If
            If Me.DG.DG.SelectedRows.Count > 0 Then
                ' The selected grid index is used as an index into the DataSet's first table, so
                ' this relies on grid rows keeping the table's order.
                Me.m_SelDataRow = Me.m_Ds.Tables(0).Rows(Me.DG.DG.SelectedRows.Item(0).Index)
            Else
                Me.m_SelDataRow = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DG_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGDoubleClick
        Me.SelectOneRowData()
        Me.Close()
    End Sub

    Private Sub txtFilter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFilter.KeyDown
        If e.KeyCode = Keys.Down Then

            Me.MoveNext()
        ElseIf e.KeyCode = Keys.Up Then
            Me.MovePrew()
        ElseIf e.KeyCode = Keys.Enter Then
            Me.SelectOneRowData()
            Me.Close()
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub txtFilter_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFilter.KeyPress
        Try
            ' KeyPress fires before the TextBox updates, so the text after this key is rebuilt
            ' here. E.g. "ab" with the caret at 2 and Backspace gives "a"; "ab" fully selected and
            ' typing "c" gives "c".
            Dim s As String = sender.text.ToString
            Dim st As Integer = sender.SelectionStart
            Dim sl As Integer = sender.SelectionLength
            If e.KeyChar = ControlChars.Back Then
                If sl > 0 Then
                    s = s.Remove(st, sl)
                ElseIf st > 0 Then
                    s = s.Remove(st - 1, 1)
                End If
            ElseIf Not Char.IsControl(e.KeyChar) Then
                s = s.Remove(st, sl).Insert(st, e.KeyChar.ToString)
            End If
            ' When the rebuilt text is empty, no query runs and the grid keeps its last results.
            If s.Length >= 1 Then

                If Me.m_FilterMapName = "" Then
                    ' Single quotes are doubled so the typed text stays inside the SQL string
                    ' literal. The match is a substring match on both sides.
                    Me.m_FilterP = " and a.FHNamePingYIn like '%" & Replace(s.Trim, "'", "''") & "%'"
                Else
                    Me.m_FilterP = " and " & Me.m_FilterMapName & " like '%" & Replace(s.Trim, "'", "''") & "%'"
                End If


                ' The filtered query is wrapped as a subquery aliased "a" and limited to 100 rows.
                ' m_DsP is replaced, so m_Ds and SelectOneRowData see the filtered set.
                m_DsP = BaseFunction.GetDataSet("select top 100  * from ( " & m_SQL & m_FilterP & " )  a ", "DefaultTable")
                DG.m_DataTable = m_DsP.Tables(0)

                If m_DsP.Tables(0).Rows.Count > 0 Then
                    DG.DG.Rows(0).Selected = True
                End If
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
