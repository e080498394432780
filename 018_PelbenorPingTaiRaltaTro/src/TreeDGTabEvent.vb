' Handles events raised by the object passed to Init. For the help template, it shows a read-only
' RichTextBox inside the first grid group box and adds an "EditHelp" button. Entering a row loads
' that row's stored RTF into the box. The button opens HelpEdit with the current text and FID.
Imports System.Data.SqlClient
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.DataGridEdit
Imports Pelbenor.PingTai.BaseFunction.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Public Class TreeDGTabEvent
    ''' <summary>
    ''' Set only by Init. Its events are handled only after Init has run.
    ''' </summary>
    Private WithEvents m_Trans As BaseTreeDGTabEvnet
    ''' <summary>
    ''' One viewer shared by all handlers: row enter fills it, and the editor reads from and writes
    ''' back to it.
    ''' </summary>
    Private m_Br As New RichTextBox
    Public Sub Init(ByVal obj As Object)
        m_Trans = obj
    End Sub

    Private Sub m_Trans_AEvDGRowEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGRowEnter
        Try
            ' Val turns a blank or non-numeric cell into 0.
            Dim FID As Integer = Val(m_Trans.m_Bill.TreeDg.DG.GetGridCellValue(e.RowIndex, "FID"))
            Dim strsql As String = "select * from PelbeNorECKFCont where fid=" & FID
            Dim ds As DataTable = GetDataTable(strsql, "DefaultTable")
            If ds.Rows.Count > 0 Then
                ' Only the first matching row is shown.
                m_Br.Rtf = ds.Rows(0).Item("FHFile")
            Else
                m_Br.Text = ""
            End If
        Catch ex As Exception
            m_Br.Text = ""
            ShowMsgBox(ex.ToString(), vbOKOnly)
        End Try


    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If m_Trans.m_Bill.m_TempID = EnumCSTemplet.帮助 Then
                Try
                    Dim frm As CSGroupBox = m_Trans.m_Bill.CsTab.GetControlCSGridView(0)
                    m_Br.Dock = DockStyle.Fill

                    m_Br.Visible = True
                    m_Br.ReadOnly = True
                    frm.Controls.Add(m_Br)

                    m_Trans.m_Bill.TreeDg.AddTreeTsButton("编辑内容", "EditHelp", PelbeNorEnum.PelbeNorStripButton.主菜单按钮, "", "", True)
                Catch ex As Exception
                    ShowMsgBox(ex.ToString(), vbOKOnly)
                End Try
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub m_Trans_AEvTreeViewTBClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvTreeViewTBClick
        Try
            If e.ClickedItem.Name = "EditHelp" And m_Trans.m_Bill.m_TempID = EnumCSTemplet.帮助 Then
                ' Rows whose FID is 0, blank or non-numeric open no editor.
                If Val(m_Trans.m_Bill.TreeDg.DG.GetGridCurrentRowCellValue("FID")) > 0 Then
                    Dim FO As New HelpEdit
                    FO.m_strDoc = m_Br.Rtf
                    FO.m_FID = Val(m_Trans.m_Bill.TreeDg.DG.GetGridCurrentRowCellValue("FID"))
                    FO.ShowDialog()
                    ' The viewer is refreshed only after a committed save. Cancelling or a failed
                    ' save leaves it unchanged.
                    If FO.m_OK = True Then
                        m_Br.Rtf = FO.m_strDoc
                    End If
                End If


            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), vbOKOnly)
        End Try
    End Sub
End Class
