' Edits one record's RTF help text in a dialog and writes it to the PelbenorECKFCont table. The
' caller sets m_strDoc and m_FID before showing the form, then reads m_OK and m_strDoc after it
' closes. On load the form adds a Save button and shows m_strDoc in Txtbody. A toolbar click runs
' Save, which replaces the stored row for m_FID inside one transaction.
Imports System.Data.SqlClient
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.BaseFunction.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Public Class HelpEdit

    ''' <summary>
    ''' RTF text passed in by the caller. After a save it holds the text that was saved.
    ''' </summary>
    Public m_strDoc As String
    ''' <summary>
    ''' Stays False unless Save reaches the commit, so the caller can tell whether m_strDoc changed.
    ''' </summary>
    Public m_OK As Boolean
    ''' <summary>
    ''' Key of the help record. It is written as the integer FID and also, as text, as FNo.
    ''' </summary>
    Public m_FID As Integer

#Region "窗体事件"

    Private Sub HelpEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TS.ImageList = Me.Ilst
        Me.TS.GripStyle = ToolStripGripStyle.Visible
        AddButton("保存", "Save", PelbeNorEnum.PelbeNorStripButton.主菜单按钮, "", "MessageQueuing.ico", True)
        Me.Txtbody.Rtf = m_strDoc
    End Sub
#End Region

#Region "操作按钮事件"

    ''' <summary>
    ''' Unrecognised button types fall back to a plain ToolStripButton. An empty InsertBefore places
    ''' the item before "Exits", or at the end if there is no "Exits". "-1" always appends, and any
    ''' other value inserts before the item with that name. Errors are shown in a message box, not
    ''' rethrown.
    ''' </summary>
    Public Sub AddButton(ByVal FText As String, ByVal FName As String, ByVal FButtonType As PelbeNorEnum.PelbeNorStripButton, Optional ByVal InsertBefore As String = "", Optional ByVal ImageKey As String = "", Optional ByVal FVisible As Boolean = True)
        Try '创建操作按钮
            Dim FCreateButton As ToolStripItem
            If FButtonType = PelbeNorEnum.PelbeNorStripButton.主菜单按钮 Then
                FCreateButton = New ToolStripButton()
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.复合框 Then
                FCreateButton = New ToolStripComboBox()
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.分隔线 Then
                FCreateButton = New ToolStripSeparator()
            ElseIf FButtonType = PelbeNorEnum.PelbeNorStripButton.文本框 Then
                FCreateButton = New ToolStripTextBox()
            Else
                FCreateButton = New ToolStripButton()
            End If
            FCreateButton.Name = FName
            FCreateButton.Text = FText
            FCreateButton.Visible = FVisible
            If ImageKey <> "" Then
                FCreateButton.ImageKey = ImageKey
            Else
                ' With no key given, the item uses the "Default" image from the ImageList assigned
                ' in Load.
                FCreateButton.ImageKey = "Default"
            End If

            FCreateButton.TextImageRelation = TextImageRelation.ImageAboveText
            If InsertBefore = "" Then '按钮加在“退出”之前
                If TS.Items.IndexOfKey("Exits") = -1 Then
                    TS.Items.Add(FCreateButton)
                Else
                    Me.TS.Items.Insert(Me.TS.Items.IndexOfKey("Exits"), FCreateButton)
                End If

            ElseIf InsertBefore = "-1" Then
                TS.Items.Add(FCreateButton)
            Else
                ' If no item has that name, IndexOfKey returns -1 and Insert throws. The Catch
                ' below reports it.
                TS.Items.Insert(Me.TS.Items.IndexOfKey(InsertBefore), FCreateButton)
            End If


            TS.ResumeLayout(False)
            TS.PerformLayout()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' This runs for every item clicked on the strip, not only Save. Save shows its own errors.
    ''' </summary>
    Private Sub TS_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS.ItemClicked
        Try
            Save()
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Deletes every row with this FID and then inserts one new row, in the same transaction, so
    ''' the table ends with a single row for the record.
    ''' </summary>
    Private Sub Save()
        Try
            Dim sqlComm As SqlCommand
            Using sqlConn As New SqlConnection(PelbeNorEnum.g_ConnString)
            sqlConn.Open()
            Dim sqlTran As SqlTransaction = sqlConn.BeginTransaction()
            sqlComm = New SqlCommand
            With sqlComm
                .Connection = sqlConn
                .Transaction = sqlTran
                .CommandType = CommandType.Text
            End With
            sqlComm.CommandText = "insert into  PelbeNorECKFCont(FID,FNo,FHFile) values(@FID,@FNo,@FHFile)"
            Dim para As New SqlParameter("@FID", SqlDbType.Int, 100)
            para.Value = m_FID
            sqlComm.Parameters.Add(para)
            para = New SqlParameter("@FNo", SqlDbType.VarChar, 100)
            para.Value = m_FID.ToString
            sqlComm.Parameters.Add(para)


            para = New SqlParameter("@FHFile", SqlDbType.NText)
            para.Value = Me.Txtbody.Rtf
            ' This is copied before the commands run. If they fail, m_OK stays False, so the
            ' caller ignores it.
            m_strDoc = Txtbody.Rtf
            sqlComm.Parameters.Add(para)
            Dim strSql As String
            ' The delete is bound to the same transaction as the insert, so both take effect
            ' together at Commit.
            strSql = "delete from  PelbeNorECKFCont where fid=" & m_FID
            Dim delComm As New SqlCommand(strSql, sqlConn, sqlTran)
            delComm.ExecuteNonQuery()


            sqlComm.ExecuteNonQuery()
            sqlTran.Commit()
            End Using
            ' An exception in the commands skips this line and jumps to the Catch.
            m_OK = True
            ShowMsgBox("保存成功", vbOKOnly)
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), vbOKOnly)
        End Try

    End Sub
End Class
