' Members of GalriFen that its pieces (GalriFen.vb, .2-.8) and its callers (007 BaseTextDG/BaseDGFilter,
' 003 BillEdit) use but no piece defines: the 14 event delegate types, the entry SQL builders, the own
' drop-down list / tooltip / remark box helpers and the row helpers. Written from the calls and the
' sibling code in CSGroupBox.7 (list and tooltip items) and GalriFen.6 (entry SQL).
Partial Public Class GalriFen
    Inherits PelbeNorDataGridView

#Region "event delegates"
    Public Delegate Sub AEvDGCellValidatedBeforeEventHandler(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGCellValidatedEndEventHandler(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGCellEnterEventHandler(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGCellValueChangedBeginEventHandler(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGCellValueChangedEndEventHandler(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGRowEnterEventHandler(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGSelectItemBeforeEventHandler(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGSelectItemEndEventHandler(ByVal sender As Object, ByVal e As EventArgs, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGSumColumnDataEventHandler(ByVal MapName As String, ByVal Formula As String, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGTextBoxKeyDownEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGTextBoxkeypressEventHandler(ByVal sender As Object, ByVal e As KeyPressEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGTextDoubleClickEventHandler(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGTextEnterEventHandler(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvDGTextChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean)
#End Region

    Private Sub DG_RowEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Me.RowEnter
        Dim bCancel As Boolean
        If m_BillLoading Then Exit Sub
        RaiseEvent AEvDGRowEnter(sender, e, bCancel)
    End Sub

#Region "entry SQL"
    ''' <summary>
    ''' One column list of the NeedSave fields and the value text of row I, in the form
    ''' GetEntrySqlForHeadTextFromBaseItem writes them.
    ''' </summary>
    Private Sub GetRowSqlParts(ByVal I As Integer, ByRef ListInsert As String, ByRef ListValue As String, ByRef ListUpdate As String)
        Dim J As Integer
        Dim FieldName, ValChar, FValue As String
        ListInsert = ""
        ListValue = ""
        ListUpdate = ""
        For J = 1 To m_HeadCol.Count
            If m_HeadCol(J)("NeedSave") = 1 Then
                If m_HeadCol(J)("SelFieldName").ToString <> "" Then
                    FieldName = GetTextName(m_HeadCol(J)("MapName"), "_")
                Else
                    FieldName = m_HeadCol(J)("MapName")
                End If
                ValChar = GetDataTyepStr(m_HeadCol, J)
                If m_HeadCol(J)("ColType") = PelbeNorEnum.ColumnType.ESM_EComboDate Then
                    If Trim(GetGridCellValue(I, m_HeadCol(J)("MapName").ToString)) = "" Then
                        FValue = "null"
                    Else
                        FValue = "'" & Format(CDate(GetGridCellValue(I, m_HeadCol(J)("MapName").ToString)), "yyyy-MM-dd") & "'"
                    End If
                ElseIf m_HeadCol(J)("ColType") = PelbeNorEnum.ColumnType.CheckBox Then
                    FValue = IIf(GetGridCellValue(I, m_HeadCol(J)("MapName").ToString) = "True" OrElse Val(GetGridCellValue(I, m_HeadCol(J)("MapName").ToString)) <> 0, "1", "0")
                ElseIf ValChar = "" Then
                    FValue = Val(GetGridCellValue(I, m_HeadCol(J)("MapName").ToString)).ToString(Globalization.CultureInfo.InvariantCulture)
                Else
                    FValue = ValChar & Trim(GetGridCellValue(I, m_HeadCol(J)("MapName").ToString)).Replace("'", "''") & ValChar
                End If
                If ListInsert <> "" Then
                    ListInsert &= ","
                    ListValue &= ","
                    ListUpdate &= ","
                End If
                ListInsert &= FieldName
                ListValue &= FValue
                ListUpdate &= FieldName & "=" & FValue
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rows 0 to FLastRow of a record grid (BaseDGFilter, SelItemData, Formula), by the rule of
    ''' BaseFunction.GetSharedUpdateSql: a row with FInDb = 0 (not stored yet) is inserted, a stored
    ''' one is updated by its FID. A grid without FInDb and FID columns inserts every row.
    ''' </summary>
    Private Function GetUpdateSql(ByVal FTableName As String, ByVal FLastRow As Integer) As String
        Dim Sql As String = ""
        Dim ListInsert As String = "", ListValue As String = "", ListUpdate As String = ""
        Dim CanUpdate As Boolean = GetCtlIndex(m_HeadCol, "FInDb") <> -1 AndAlso GetCtlIndex(m_HeadCol, "FID") <> -1
        For I As Integer = 0 To FLastRow
            ' A row to insert takes the defaults (DValue) of the cells left empty.
            If Not (CanUpdate AndAlso Val(GetGridCellValue(I, "FInDb")) <> 0) Then SetDValue(I, True)
            GetRowSqlParts(I, ListInsert, ListValue, ListUpdate)
            If ListInsert = "" Then Continue For
            If CanUpdate AndAlso Val(GetGridCellValue(I, "FInDb")) <> 0 Then
                Sql &= "update " & FTableName & " set " & ListUpdate & " where FID=" & CLng(Val(GetGridCellValue(I, "FID"))) & vbCrLf
            Else
                Sql &= "insert into " & FTableName & "(" & ListInsert & ")" & vbCrLf & " Values(" & ListValue & ")" & vbCrLf
            End If
        Next
        Return Sql
    End Function

    ''' <summary>
    ''' Inserts for the entry rows 0 to FLastRow of a bill into m_TableName (the FEntryTable).
    ''' </summary>
    Private Function GetEntrySql(ByVal FLastRow As Integer) As String
        Dim Sql As String = ""
        Dim ListInsert As String = "", ListValue As String = "", ListUpdate As String = ""
        If m_TableName = "" Then
            ShowMsgBox("没有表名", MsgBoxStyle.OkOnly)
            Return ""
        End If
        For I As Integer = 0 To FLastRow
            GetRowSqlParts(I, ListInsert, ListValue, ListUpdate)
            If ListInsert = "" Then Continue For
            Sql &= "insert into " & m_TableName & "(" & ListInsert & ")" & vbCrLf & " Values(" & ListValue & ")" & vbCrLf
        Next
        Return Sql & CreateTextBoxRemarkSQL()
    End Function
#End Region

#Region "own drop-down list and tooltips (FHProperty FHListTextItem^ / FHToolTipText^)"
    Private Sub Initm_CalsaVan_ListItem()
        Dim MyItmStr As String
        Dim MyHt As Hashtable
        m_CalsaVan_ListItem = New Collection
        m_HaveFHListTextItem = False
        For Hv2 As Integer = 1 To m_HeadCol.Count
            If m_HeadCol(Hv2)("FHProperty").ToString.IndexOf("FHListTextItem^") <> -1 Then
                MyItmStr = ""
                For Each Part As String In m_HeadCol(Hv2)("FHProperty").ToString.Split("|"c)
                    If Part.IndexOf("FHListTextItem^") <> -1 Then
                        MyItmStr = Part.Replace("FHListTextItem^", "")
                        Exit For
                    End If
                Next
                If MyItmStr <> "" Then
                    MyHt = New Hashtable
                    MyHt("MapName") = m_HeadCol(Hv2)("MapName")
                    MyHt("ListItem") = MyItmStr
                    m_CalsaVan_ListItem.Add(MyHt)
                    m_HaveFHListTextItem = True
                End If
            End If
        Next
        m_SelftSoft_ListBox.Visible = False
        m_SelftSoft_ListBox.BorderStyle = BorderStyle.FixedSingle
        m_SelftSoft_ListBox.Parent = Me
    End Sub

    Private Sub Initm_CalsaVan_ToolTipControls()
        Dim MyHt As Hashtable
        m_CalsaVan_ToolTipControls = New Collection
        For Hv2 As Integer = 1 To m_HeadCol.Count
            If m_HeadCol(Hv2)("FHProperty").ToString.IndexOf("FHToolTipText^") <> -1 Then
                For Each Part As String In m_HeadCol(Hv2)("FHProperty").ToString.Split("|"c)
                    If Part.IndexOf("FHToolTipText^") <> -1 Then
                        MyHt = New Hashtable
                        MyHt("MapName") = m_HeadCol(Hv2)("MapName")
                        MyHt("ToolTipText") = Part.Replace("FHToolTipText^", "")
                        m_CalsaVan_ToolTipControls.Add(MyHt)
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows the column's own item list under the current cell (on entering its text editor).
    ''' </summary>
    Private Sub Showm_SelftSoft_ListBox()
        If Not m_HaveFHListTextItem OrElse Me.CurrentCell Is Nothing Then Exit Sub
        Dim MapName As String = Me.Columns(Me.CurrentCell.ColumnIndex).Name
        For I As Integer = 1 To m_CalsaVan_ListItem.Count
            If m_CalsaVan_ListItem(I)("MapName") = MapName Then
                Dim R As Rectangle = Me.GetCellDisplayRectangle(Me.CurrentCell.ColumnIndex, Me.CurrentCell.RowIndex, False)
                m_SelftSoft_ListBox.Items.Clear()
                m_SelftSoft_ListBox.Items.AddRange(m_CalsaVan_ListItem(I)("ListItem").ToString.Split(","c))
                m_SelftSoft_ListBox.Location = New Point(R.Left, R.Bottom)
                m_SelftSoft_ListBox.Width = Math.Max(R.Width, 100)
                m_SelftSoft_ListBox.Visible = True
                m_SelftSoft_ListBox.BringToFront()
                Exit Sub
            End If
        Next
        m_SelftSoft_ListBox.Visible = False
    End Sub

    Private Sub m_SelftSoft_ListBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_SelftSoft_ListBox.Click
        If m_SelftSoft_ListBox.SelectedIndex = -1 OrElse Me.CurrentCell Is Nothing Then Exit Sub
        Dim FText As String = m_SelftSoft_ListBox.SelectedItem.ToString
        If Me.EditingControl IsNot Nothing Then Me.EditingControl.Text = FText
        Me.CurrentCell.Value = FText
        m_SelftSoft_ListBox.Visible = False
    End Sub
#End Region

#Region "remark box of a cell (m_SelftSoft_TextBoxRemark)"
    ' Remarks typed into the multi-line box for one cell: items of m_CalsaVan_TextBoxItem with Row,
    ' MapName and Text. Nothing in the code (template field, property marker or caller) says which
    ' cells take remarks or sets m_GridCellRemark, so the box stays unused and these helpers only
    ' keep the calls of the pieces and of 007 (FillTextBoxRemarkData/CellColor) working.
    Private Sub Initm_CalsaVan_TextItem()
        m_CalsaVan_TextBoxItem = New Collection
    End Sub

    Private Function FindTextBoxItem(ByVal FRow As Integer, ByVal MapName As String) As Hashtable
        For Each Ht As Hashtable In m_CalsaVan_TextBoxItem
            If Ht("Row") = FRow AndAlso Ht("MapName") = MapName Then Return Ht
        Next
        Return Nothing
    End Function

    Private Sub Showm_SelftSoft_TextBox()
        If Not m_GridCellRemark OrElse Me.CurrentCell Is Nothing Then Exit Sub
        m_GridCellRemark_FCurRow = Me.CurrentCell.RowIndex
        m_GridCellRemark_MapName = Me.Columns(Me.CurrentCell.ColumnIndex).Name
        Dim Ht As Hashtable = FindTextBoxItem(m_GridCellRemark_FCurRow, m_GridCellRemark_MapName)
        Dim R As Rectangle = Me.GetCellDisplayRectangle(Me.CurrentCell.ColumnIndex, Me.CurrentCell.RowIndex, False)
        m_SelftSoft_TextBoxRemark.Text = If(Ht Is Nothing, "", CStr(Ht("Text")))
        m_SelftSoft_TextBoxRemark.Location = New Point(R.Left, R.Bottom)
        m_SelftSoft_TextBoxRemark.Visible = True
        m_SelftSoft_TextBoxRemark.BringToFront()
    End Sub

    Private Sub Save_CalsaVan_TextBoxItem()
        If m_GridCellRemark_MapName = "" Then Exit Sub
        Dim Ht As Hashtable = FindTextBoxItem(m_GridCellRemark_FCurRow, m_GridCellRemark_MapName)
        If Ht Is Nothing Then
            Ht = New Hashtable
            Ht("Row") = m_GridCellRemark_FCurRow
            Ht("MapName") = m_GridCellRemark_MapName
            m_CalsaVan_TextBoxItem.Add(Ht)
        End If
        Ht("Text") = m_SelftSoft_TextBoxRemark.Text
        FillTextBoxRemarkCellColor()
    End Sub

    ''' <summary>
    ''' Remarks of loaded entries: the column m_GridCellRemark_QtyMapName of the entry rows holds the
    ''' remark of the cell m_GridCellRemark_MapName of the same row.
    ''' </summary>
    Public Sub FillTextBoxRemarkData(ByVal Dt As DataTable)
        m_CalsaVan_TextBoxItem = New Collection
        If Not m_GridCellRemark OrElse Dt Is Nothing Then Exit Sub
        If m_GridCellRemark_QtyMapName = "" OrElse Not Dt.Columns.Contains(m_GridCellRemark_QtyMapName) Then Exit Sub
        For I As Integer = 0 To Dt.Rows.Count - 1
            If Dt.Rows(I)(m_GridCellRemark_QtyMapName).ToString <> "" Then
                Dim Ht As New Hashtable
                Ht("Row") = I
                Ht("MapName") = m_GridCellRemark_MapName
                Ht("Text") = Dt.Rows(I)(m_GridCellRemark_QtyMapName).ToString
                m_CalsaVan_TextBoxItem.Add(Ht)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cells that carry a remark are shown in another colour.
    ''' </summary>
    Public Sub FillTextBoxRemarkCellColor()
        For Each Ht As Hashtable In m_CalsaVan_TextBoxItem
            If Ht("Row") < Me.Rows.Count AndAlso Me.Columns.Contains(CStr(Ht("MapName"))) Then
                Me.Rows(Ht("Row")).Cells(CStr(Ht("MapName"))).Style.BackColor = If(CStr(Ht("Text")) = "", Color.Empty, Color.LightYellow)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the remarks back into the entry rows (column m_GridCellRemark_QtyMapName, keyed by
    ''' FEID and FEIndex as saved).
    ''' </summary>
    Private Function CreateTextBoxRemarkSQL() As String
        Dim Sql As String = ""
        If Not m_GridCellRemark OrElse m_GridCellRemark_QtyMapName = "" Then Return ""
        For Each Ht As Hashtable In m_CalsaVan_TextBoxItem
            If Ht("Row") < Me.Rows.Count Then
                Sql &= vbCrLf & "update " & m_TableName & " set " & m_GridCellRemark_QtyMapName & "='" & CStr(Ht("Text")).Replace("'", "''") & "' where FEID=" & CLng(Val(GetGridCellValue(Ht("Row"), "FEID"))) & " and FEIndex=" & CLng(Val(GetGridCellValue(Ht("Row"), "FEIndex")))
            End If
        Next
        Return Sql
    End Function
#End Region

#Region "rows"
    ''' <summary>
    ''' Inserts an empty entry row above the current row (at the end when there is none).
    ''' </summary>
    Public Sub AddNewRow()
        EndDGEdit()
        If Me.CurrentCell Is Nothing OrElse Me.CurrentCell.RowIndex >= Me.Rows.Count - 1 Then
            AddNewRowAtLast()
        Else
            Me.Rows.Insert(Me.CurrentCell.RowIndex, 1)
        End If
    End Sub

    ''' <summary>
    ''' Adds a row at the end, so the row before the last (RowCount - 2) is a new empty entry row and
    ''' the grid keeps its empty last row.
    ''' </summary>
    Public Sub AddNewRowAtLast()
        EndDGEdit()
        Me.Rows.Add()
    End Sub

    ''' <summary>
    ''' Columns whose default is "billerupdate" take the user who saves, on every save.
    ''' </summary>
    Public Sub SetDefaultValueForUpdate()
        For HIndex As Integer = 1 To m_HeadCol.Count
            If m_HeadCol(HIndex)("DValue").ToString.ToLower = "billerupdate" Then
                For FRow As Integer = 0 To Me.Rows.Count - 2
                    SetGridCellText(FRow, m_HeadCol(HIndex)("MapName").ToString, GetUserName)
                Next
            End If
        Next
    End Sub
#End Region

End Class
