''' <summary>
''' The field editor's "数据关联": the select-bill SQL of field m_FFieldName of template m_FTypeID,
''' kept in BsSQL (FID = template, FFieldName = field, FSQL). Placeholders the select-bill picker
''' replaces: #@@g_UserID@@#, #@@m_TempID@@#, #@MapName@#.
''' </summary>
Public Class SelBillSql
    Inherits System.Windows.Forms.Form

    Public m_FTypeID As Integer
    Public m_FFieldName As String = ""
    Friend WithEvents TxtSQL As New TextBox
    Friend WithEvents ButtonSave As New Button
    Friend WithEvents ButtonExit As New Button

    Public Sub New()
        Me.Text = "数据关联"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(600, 360)
        Dim Pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
        ButtonExit.Text = "退出" : ButtonSave.Text = "保存"
        Pnl.Controls.Add(ButtonExit) : Pnl.Controls.Add(ButtonSave)
        TxtSQL.Multiline = True : TxtSQL.ScrollBars = ScrollBars.Both : TxtSQL.Dock = DockStyle.Fill
        TxtSQL.WordWrap = False
        Me.Controls.Add(TxtSQL) : Me.Controls.Add(Pnl)
    End Sub

    Private Sub SelBillSql_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Text = "数据关联 " & m_FTypeID & " " & m_FFieldName
            Dim Dt As DataTable = GetDataTableParam("select FSQL from BsSQL where FID=@p0 and FFieldName=@p1", "@p0", m_FTypeID, "@p1", m_FFieldName)
            If Dt.Rows.Count > 0 Then TxtSQL.Text = Dt.Rows(0)("FSQL").ToString
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub ButtonSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        Try
            ExecParam("delete from BsSQL where FID=@p0 and FFieldName=@p1" & vbCrLf & _
                      "insert into BsSQL(FID,FKey,FFieldName,FSQL) values(@p0,'',@p1,@p2)", "@p0", m_FTypeID, "@p1", m_FFieldName, "@p2", TxtSQL.Text)
            ShowMsgSaveSuccess()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub ButtonExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonExit.Click
        Me.Close()
    End Sub
End Class
