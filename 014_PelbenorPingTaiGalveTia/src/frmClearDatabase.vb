''' <summary>
''' Clear database (menu plug-in FHKey ClearDatabase, user Admin only, Pubcls.ManuClick): empties
''' the data tables of the configured forms, i.e. the head and entry tables (FHeadTable,
''' FEntryTable) that BsTransaction rows with FID above 0 name. The configuration itself
''' (templates, menus, users, rights, settings) is kept. Admin ticks the tables to clear.
''' </summary>
Public Class frmClearDatabase
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As Label
    ''' <summary>
    ''' Filled only by LoadTables with distinct names that pass IsTableName; BtnClear_Click passes
    ''' its checked items to ClearTables as strings.
    ''' </summary>
    Friend WithEvents LstTable As CheckedListBox
    Friend WithEvents BtnAll As Button
    Friend WithEvents BtnClear As Button
    Friend WithEvents BtnExit As Button

    Public Sub New()
        Label1 = New Label : LstTable = New CheckedListBox
        BtnAll = New Button : BtnClear = New Button : BtnExit = New Button
        Me.SuspendLayout()
        Label1.SetBounds(10, 10, 420, 20) : Label1.Text = "选择要清空数据的表（单据的表头表和明细表）" : Label1.Name = "Label1"
        LstTable.SetBounds(10, 35, 420, 280) : LstTable.Name = "LstTable"
        ' One click toggles a tick; without CheckOnClick the first click on a row only selects it.
        LstTable.CheckOnClick = True
        LstTable.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        BtnAll.SetBounds(10, 325, 80, 25) : BtnAll.Text = "全选" : BtnAll.Name = "BtnAll"
        BtnClear.SetBounds(260, 325, 80, 25) : BtnClear.Text = "清空" : BtnClear.Name = "BtnClear"
        BtnExit.SetBounds(350, 325, 80, 25) : BtnExit.Text = "退出" : BtnExit.Name = "BtnExit"
        BtnAll.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        BtnClear.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        BtnExit.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        ' With CancelButton, Esc closes the form; BtnExit_Click also calls Close for when the form
        ' is shown without ShowDialog.
        BtnExit.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {Label1, LstTable, BtnAll, BtnClear, BtnExit})
        Me.CancelButton = BtnExit
        Me.ClientSize = New Size(440, 360)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "清空数据"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>A table name as BsTransaction holds it: letters, digits, underscore.</summary>
    Public Shared Function IsTableName(ByVal Name As String) As Boolean
        ' The first character must be a letter or underscore, and any further ones letters, digits
        ' or underscores. "t_Head1" passes, while "1Head", "dbo.T", "a b" and "" fail; a Nothing
        ' argument makes Regex.IsMatch throw.
        Return System.Text.RegularExpressions.Regex.IsMatch(Name, "^[A-Za-z_][A-Za-z0-9_]*$")
    End Function

    Private Sub frmClearDatabase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadTables()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Sub LoadTables()
        LstTable.Items.Clear()
        ' UNION drops names shared by several transactions or used as both head and entry table,
        ' and sorts by the alias FTable; NULL names fail the <>'' test and are left out.
        Dim Dt As DataTable = GetDataTableParam("select FHeadTable FTable from BsTransaction where FID>0 and FHeadTable<>'' " & _
            "union select FEntryTable from BsTransaction where FID>0 and FEntryTable<>'' order by FTable")
        For Each r As DataRow In Dt.Rows
            ' Appending "" turns DBNull into an empty string. Trimming can make two union rows
            ' equal, such as "T" and " T", and the Contains test then keeps only one item.
            Dim t As String = (r("FTable") & "").Trim
            If IsTableName(t) AndAlso Not LstTable.Items.Contains(t) Then LstTable.Items.Add(t)
        Next
    End Sub

    ''' <summary>Deletes every row of the given tables; names that are no existing user table are skipped. Returns the tables cleared.</summary>
    Public Function ClearTables(ByVal Tables As IEnumerable(Of String)) As Integer
        Dim n As Integer = 0
        For Each t As String In Tables
            ' Checked again because the method is public and the name is spliced into the delete
            ' statement below.
            If Not IsTableName(t) Then Continue For
            ' The parameterised probe returns a row only when object_id finds an object of that
            ' name. Otherwise the name is skipped and not counted, so {"A","Gone"} with no Gone
            ' table returns 1.
            If GetDataTableParam("select 1 where object_id(@T) is not null", "@T", t).Rows.Count = 0 Then Continue For
            ' The regex keeps "]" and spaces out of the name, so the brackets hold it as one
            ' identifier. An exception here leaves the loop, and later tables are not reached.
            ExecParam("delete from [" & t & "]")
            n += 1
        Next
        Return n
    End Function

    Private Sub BtnAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAll.Click
        For i As Integer = 0 To LstTable.Items.Count - 1
            LstTable.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub BtnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnClear.Click
        Try
            ' With nothing ticked, no statement runs.
            If LstTable.CheckedItems.Count = 0 Then ShowMsgBox("请选择要清空的表", MsgBoxStyle.OkOnly) : Exit Sub
            If ShowMsgBox("清空后数据不能恢复，建议先备份数据库。是否清空选中的 " & LstTable.CheckedItems.Count & " 个表？", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
            Dim Tables As New List(Of String)
            For Each o As Object In LstTable.CheckedItems
                Tables.Add(CStr(o))
            Next
            ' n can be below the ticked count when a listed table has since been dropped.
            Dim n As Integer = ClearTables(Tables)
            ShowMsgBox("已清空 " & n & " 个表", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub BtnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

End Class
