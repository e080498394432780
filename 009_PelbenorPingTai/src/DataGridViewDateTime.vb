' The date column of the template grids: a DataGridView column whose cells edit through a
' DateTimePicker. Named as its callers use it: Pelbenor.PingTai.DataGridViewDateTime
' (009 PelbeNorDataGridView for ColumnType.Date, 008 GalriFen/CSGroupBox/DataGridViewList).
Namespace DataGridViewDateTime

    ''' <summary>
    ''' Every cell template of this column must be a DataGridViewDateTimeCell, because the grid
    ''' copies the template for each new row; the setter below enforces this.
    ''' </summary>
    Public Class DataGridViewDateTimeColumn
        Inherits DataGridViewColumn

        Public Sub New()
            ' The cell passed to the base constructor becomes the column's CellTemplate.
            MyBase.New(New DataGridViewDateTimeCell())
        End Sub

        Public Overrides Property CellTemplate() As DataGridViewCell
            Get
                Return MyBase.CellTemplate
            End Get
            Set(ByVal value As DataGridViewCell)
                ' Nothing is accepted, so the template can be cleared; any other cell type throws,
                ' and the old template stays.
                If value IsNot Nothing AndAlso Not TypeOf value Is DataGridViewDateTimeCell Then
                    Throw New InvalidCastException("Must be a DataGridViewDateTimeCell")
                End If
                MyBase.CellTemplate = value
            End Set
        End Property
    End Class

    Public Class DataGridViewDateTimeCell
        Inherits DataGridViewTextBoxCell

        ''' <summary>
        ''' Runs when editing of this cell starts, after the grid has created or reused the control
        ''' named by EditType.
        ''' </summary>
        Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
            ' Mono can still hand the previous cell's editor here: the cell is then edited as text.
            Dim ctl As DataGridViewDateTimeEditingControl = TryCast(DataGridView.EditingControl, DataGridViewDateTimeEditingControl)
            If ctl Is Nothing Then Exit Sub
            ' A cell style Format switches the picker to that custom pattern. With no Format, a
            ' reused picker keeps the format it already had.
            If Not String.IsNullOrEmpty(dataGridViewCellStyle.Format) Then
                ctl.Format = DateTimePickerFormat.Custom
                ctl.CustomFormat = dataGridViewCellStyle.Format
            End If
            ' An empty or non-date value opens the picker on the current date and time. This
            ' includes a new row, whose value starts as Nothing.
            If IsDate(Me.Value) Then
                ctl.Value = CDate(Me.Value)
            Else
                ctl.Value = Now
            End If
        End Sub

        Public Overrides ReadOnly Property EditType() As Type
            Get
                Return GetType(DataGridViewDateTimeEditingControl)
            End Get
        End Property

        ''' <summary>
        ''' New rows start empty rather than dated, so a date only appears once the cell has been
        ''' edited.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultNewRowValue() As Object
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Public Class DataGridViewDateTimeEditingControl
        Inherits DateTimePicker
        Implements IDataGridViewEditingControl

        ''' <summary>
        ''' Grid this control edits for. The grid sets it through EditingControlDataGridView, and
        ''' OnValueChanged uses it to mark the current cell dirty.
        ''' </summary>
        Private m_Grid As DataGridView
        ''' <summary>
        ''' Set on every picker change; the grid reads and resets it through
        ''' EditingControlValueChanged.
        ''' </summary>
        Private m_ValueChanged As Boolean
        Private m_RowIndex As Integer

        ''' <summary>
        ''' The setter takes only text that parses as a date; any other value leaves the picker
        ''' unchanged.
        ''' </summary>
        Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                Return FormattedText()
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is String AndAlso IsDate(value) Then
                    Me.Value = CDate(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Text written back to the cell. A non-empty custom format is used when set; otherwise
        ''' yyyy-MM-dd, which drops the time part.
        ''' </summary>
        Private Function FormattedText() As String
            If Me.Format = DateTimePickerFormat.Custom AndAlso Not String.IsNullOrEmpty(Me.CustomFormat) Then
                Return Me.Value.ToString(Me.CustomFormat)
            End If
            Return Me.Value.ToString("yyyy-MM-dd")
        End Function

        Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
            Return FormattedText()
        End Function

        ''' <summary>
        ''' Font comes from the cell style, but ForeColor and BackColor reach only the drop-down
        ''' calendar.
        ''' </summary>
        Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            Me.Font = dataGridViewCellStyle.Font
            Me.CalendarForeColor = dataGridViewCellStyle.ForeColor
            Me.CalendarMonthBackground = dataGridViewCellStyle.BackColor
        End Sub

        Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
            Get
                Return m_RowIndex
            End Get
            Set(ByVal value As Integer)
                m_RowIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Masking with Keys.KeyCode drops modifiers, so Shift+Left is kept as well. Arrow, Home,
        ''' End and page keys always stay in the picker to step date parts instead of moving the
        ''' grid's current cell. Other keys stay here only when the grid does not want them.
        ''' </summary>
        Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
            Select Case key And Keys.KeyCode
                Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp
                    Return True
                Case Else
                    Return Not dataGridViewWantsInputKey
            End Select
        End Function

        ''' <summary>
        ''' Nothing to prepare: the picker has no text selection for selectAll to act on.
        ''' </summary>
        Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        End Sub

        Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
            Get
                Return m_Grid
            End Get
            Set(ByVal value As DataGridView)
                m_Grid = value
            End Set
        End Property

        Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
            Get
                Return m_ValueChanged
            End Get
            Set(ByVal value As Boolean)
                m_ValueChanged = value
            End Set
        End Property

        Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return MyBase.Cursor
            End Get
        End Property

        ''' <summary>
        ''' Marks the editor changed and tells the grid the cell is dirty, so the grid commits the
        ''' picked value when editing ends. Before a grid is attached, only the flag is set.
        ''' </summary>
        Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
            m_ValueChanged = True
            If m_Grid IsNot Nothing Then m_Grid.NotifyCurrentCellDirty(True)
            MyBase.OnValueChanged(eventargs)
        End Sub
    End Class

End Namespace
