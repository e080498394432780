Imports System.Data.SqlClient

''' <summary>
''' Backup and restore (menu -22, right 010301) of the current account's database with SQL Server's
''' own statements. The backup file is named on the database server's disk:
'''   BACKUP DATABASE @DbName TO DISK = @FileName WITH INIT           (on the program's connection)
'''   RESTORE DATABASE @DbName FROM DISK = @FileName WITH REPLACE     (on the same server, database master)
''' </summary>
Public Class frmDataBackUp
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabDb As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtFile As TextBox
    Friend WithEvents BtnBrowse As Button
    Friend WithEvents BtnBackUp As Button
    Friend WithEvents BtnRestore As Button
    Friend WithEvents BtnExit As Button

    Public Sub New()
        LabDb = New Label : Label1 = New Label : TxtFile = New TextBox
        BtnBrowse = New Button : BtnBackUp = New Button : BtnRestore = New Button : BtnExit = New Button
        Me.SuspendLayout()
        LabDb.SetBounds(20, 15, 420, 20) : LabDb.Name = "LabDb"
        Label1.SetBounds(20, 48, 70, 20) : Label1.Text = "备份文件" : Label1.Name = "Label1"
        TxtFile.SetBounds(95, 45, 300, 21) : TxtFile.Name = "TxtFile"
        BtnBrowse.SetBounds(400, 44, 40, 23) : BtnBrowse.Text = "..." : BtnBrowse.Name = "BtnBrowse"
        BtnBackUp.SetBounds(180, 90, 80, 25) : BtnBackUp.Text = "备份" : BtnBackUp.Name = "BtnBackUp"
        BtnRestore.SetBounds(270, 90, 80, 25) : BtnRestore.Text = "还原" : BtnRestore.Name = "BtnRestore"
        BtnExit.SetBounds(360, 90, 80, 25) : BtnExit.Text = "退出" : BtnExit.Name = "BtnExit"
        ' With CancelButton, Esc closes the dialog; the Click handler also closes it when it is
        ' shown modelessly.
        BtnExit.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {LabDb, Label1, TxtFile, BtnBrowse, BtnBackUp, BtnRestore, BtnExit})
        Me.CancelButton = BtnExit
        Me.ClientSize = New Size(460, 130)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "数据备份与还原"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The current account's database: g_DataBaseName, else the connection string's catalog.</summary>
    Public Shared Function DataBaseName() As String
        ' A blank or whitespace g_DataBaseName falls through to the catalog of g_ConnString. A
        ' connection string without a catalog gives an empty name, and a malformed one makes the
        ' builder throw.
        If Not g_DataBaseName Is Nothing AndAlso g_DataBaseName.Trim <> "" Then Return g_DataBaseName.Trim
        Return New SqlConnectionStringBuilder(g_ConnString).InitialCatalog
    End Function

    Private Sub frmDataBackUp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LabDb.Text = "数据库：" & DataBaseName()
            ' The default file is the program folder, the database name and a 14-digit timestamp,
            ' so backups a second apart get different names. SQL Server resolves the path on its
            ' own machine, so this client folder only works where the server sees the same path.
            ' Appending "" keeps Nothing away from Path.Combine.
            TxtFile.Text = System.IO.Path.Combine(GetAppPath() & "", DataBaseName() & "_" & Format(Now, "yyyyMMddHHmmss") & ".bak")
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Sub BackUp(ByVal FileName As String)
        ' Both names go as parameters, so quotes in them need no escaping. WITH INIT overwrites
        ' any backup sets already in the file instead of appending, so the file holds only this
        ' backup.
        ExecParamOn(g_ConnString, 3600, "BACKUP DATABASE @DbName TO DISK = @FileName WITH INIT", _
                  "@DbName", DataBaseName(), "@FileName", FileName)
    End Sub

    ''' <summary>
    ''' Restores over the current database. The program's pooled connections to it are released first;
    ''' the statement runs from master, as SQL Server will not restore a database in use.
    ''' </summary>
    Public Sub Restore(ByVal FileName As String)
        Dim Db As String = DataBaseName()
        Dim Cs As New SqlConnectionStringBuilder(g_ConnString)
        ' Pooling is off for this connection, so it is really closed after the restore and does
        ' not stay open in a pool.
        Cs.InitialCatalog = "master"
        Cs.Pooling = False
        ' Clears idle pooled connections of this process to every database, including the one
        ' being restored. Sessions of other programs or machines are outside these pools; while
        ' any is open, SQL Server refuses the restore and the exception reaches the caller.
        SqlConnection.ClearAllPools()
        ' WITH REPLACE lets the restore overwrite the existing database even when the backup set
        ' comes from a database with another name.
        ExecParamOn(Cs.ConnectionString, 3600, "RESTORE DATABASE @DbName FROM DISK = @FileName WITH REPLACE", _
                  "@DbName", Db, "@FileName", FileName)
    End Sub

    Private Sub BtnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnBrowse.Click
        Using Dlg As New OpenFileDialog
            Dlg.Filter = "备份文件(*.bak)|*.bak|所有文件(*.*)|*.*"
            ' Off so that a new file name can be typed for a backup; the dialog browses this
            ' machine, not the server.
            Dlg.CheckFileExists = False
            Dlg.FileName = TxtFile.Text
            If Dlg.ShowDialog(Me) = DialogResult.OK Then TxtFile.Text = Dlg.FileName
        End Using
    End Sub

    Private Sub BtnBackUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnBackUp.Click
        Try
            ' Only the trimmed path is checked and used; whether the file exists is left to SQL
            ' Server.
            If TxtFile.Text.Trim = "" Then ShowMsgBox("请输入备份文件", MsgBoxStyle.OkOnly) : Exit Sub
            Me.Cursor = Cursors.WaitCursor
            BackUp(TxtFile.Text.Trim)
            Me.Cursor = Cursors.Default
            ShowMsgBox("备份成功", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            ' The cursor is reset on both paths, and only ex.Message is shown.
            Me.Cursor = Cursors.Default
            ShowMsgBox("备份失败" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub BtnRestore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnRestore.Click
        Try
            If TxtFile.Text.Trim = "" Then ShowMsgBox("请输入备份文件", MsgBoxStyle.OkOnly) : Exit Sub
            ' Restore asks for confirmation; backup does not.
            If ShowMsgBox("还原将覆盖数据库 " & DataBaseName() & " 的全部数据，是否继续？", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            Restore(TxtFile.Text.Trim)
            Me.Cursor = Cursors.Default
            ShowMsgBox("还原成功", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ShowMsgBox("还原失败" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub BtnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

End Class
