''' <summary>
''' The designer's "按钮": the toolbar rows (bsbutton, FHType = m_FTempID) of one form. Rows are
''' edited in a grid and saved back as a whole (FHItemType 1 button, 2 separator, 3 text box,
''' 4 combo box; FHInQuery 1 list toolbar, 2 editor toolbar).
''' </summary>
Public Class EditButton
    Inherits System.Windows.Forms.Form

    Public m_FTempID As Integer
    Private m_Dt As DataTable
    Friend WithEvents DG As New DataGridView
    Friend WithEvents ButtonSave As New Button
    Friend WithEvents ButtonExit As New Button

    Private Shared ReadOnly m_Cols()() As String = { _
        New String() {"FHIndex", "序号"}, New String() {"FHKey", "命令"}, New String() {"FHName", "名称"}, _
        New String() {"FHItemType", "类型"}, New String() {"FHVisible", "可见"}, New String() {"FHInQuery", "位置"}, _
        New String() {"FHInEdit", "编辑"}, New String() {"FHImageKey", "图标"}, New String() {"FHFillData", "刷新"}, _
        New String() {"FHBeforeSQL", "执行前SQL"}, New String() {"FHAfterSql", "执行后SQL"}}

    Public Sub New()
        Me.Text = "按钮"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(860, 420)
        Dim Pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
        ButtonExit.Text = "退出" : ButtonSave.Text = "保存"
        Pnl.Controls.Add(ButtonExit) : Pnl.Controls.Add(ButtonSave)
        DG.Dock = DockStyle.Fill
        DG.AllowUserToAddRows = True : DG.AllowUserToDeleteRows = True
        Me.Controls.Add(DG) : Me.Controls.Add(Pnl)
    End Sub

    Private Sub EditButton_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Text = "按钮 " & m_FTempID
            m_Dt = GetDataTableParam("select FID,FHIndex,FHKey,FHName,FHItemType,FHVisible,FHInQuery,FHInEdit,FHImageKey,FHFillData,FHBeforeSQL,FHAfterSql from bsbutton where FHType=@p0 order by FHIndex,FID", "@p0", m_FTempID)
            ' Unbound rows: under Mono a grid bound to the table puts what is typed into its new row
            ' into another row and cell, and that row never reaches the table.
            For Each C As DataColumn In m_Dt.Columns
                DG.Columns.Add(C.ColumnName, C.ColumnName)
            Next
            For Each R As DataRow In m_Dt.Rows
                DG.Rows.Add(R.ItemArray)
            Next
            DG.Columns("FID").Visible = False
            For Each Col() As String In m_Cols
                DG.Columns(Col(0)).HeaderText = Col(1)
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub ButtonSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        Try
            DG.EndEdit()
            ExecParam("delete from bsbutton where FHType=@p0", "@p0", m_FTempID)
            For Each GRow As DataGridViewRow In DG.Rows
                If GRow.IsNewRow Then Continue For
                Dim DRow As Func(Of String, String) = Function(Key) Convert.ToString(GRow.Cells(Key).Value)
                If DRow("FHKey").ToString.Trim = "" Then Continue For
                If Val(DRow("FID").ToString) = 0 Then GRow.Cells("FID").Value = GetMaxID("bsbutton", 1)
                ExecParam("insert into bsbutton(FID,FHType,FHIndex,FHKey,FHName,FHItemType,FHVisible,FHInQuery,FHInEdit,FHImageKey,FHFillData,FHBeforeSQL,FHAfterSql) " & _
                          "values(@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12)", _
                          "@p0", CInt(Val(DRow("FID").ToString)), "@p1", m_FTempID, "@p2", CInt(Val(DRow("FHIndex").ToString)), "@p3", DRow("FHKey").ToString.Trim, "@p4", DRow("FHName").ToString, _
                          "@p5", CInt(IIf(DRow("FHItemType").ToString = "", 1, Val(DRow("FHItemType").ToString))), "@p6", CInt(IIf(DRow("FHVisible").ToString = "", 1, Val(DRow("FHVisible").ToString))), _
                          "@p7", CInt(IIf(DRow("FHInQuery").ToString = "", 1, Val(DRow("FHInQuery").ToString))), "@p8", CInt(IIf(DRow("FHInEdit").ToString = "", 1, Val(DRow("FHInEdit").ToString))), _
                          "@p9", DRow("FHImageKey").ToString, "@p10", CInt(Val(DRow("FHFillData").ToString)), "@p11", DRow("FHBeforeSQL").ToString, "@p12", DRow("FHAfterSql").ToString)
            Next
            ShowMsgSaveSuccess()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub ButtonExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonExit.Click
        Me.Close()
    End Sub
End Class
