' Builds a tabbed form from template rows selected by m_TempID. Run loads the transaction data set
' only when the caller has not supplied one, and titles the form from that set's first
' FDescription. It then gives CsTab its page list: the caller's "TabCol" entry in m_ParCol if
' there is one, otherwise one Hashtable per bstemplate row holding that row's SelItemCls under
' "TempID". m_Loading stays true for the whole of Run, so the tab-change handler leaves the title
' alone until setup ends. After that, the title follows the text of the selected page's grid view.
Imports Pelbenor.PingTai.SyroDor.BaseFunction
Imports Pelbenor.PingTai.SyroDor.PelbeNorEnum
Imports PelbeNor.PingTai.ListGrid

Public Class BaseTab
    Public m_TempID As Integer
    Public m_ParCol As Hashtable
    Public m_BsTransactionDs As DataSet
    Public m_BsTemplateDs As DataSet
    Public m_Loading As Boolean

    Public Sub Run()
        Try
            Dim i As Integer
            Dim Col As Collection
            Dim Htb As Hashtable

            m_Loading = True
            CsTab.m_FTabCtlType = TabCtlType.GridList
            If m_BsTransactionDs Is Nothing Then
                m_BsTransactionDs = GetBsTransaction(m_TempID)
            End If
            ' An empty transaction set throws here and ends up in the Catch. This title stays only
            ' when CsTab ends up with no pages.
            Me.Text = CStr(m_BsTransactionDs.Tables(0).Rows(0).Item("FDescription"))

            If m_ParCol.Contains("TabCol") Then
                CsTab.m_TabCol = m_ParCol("TabCol")
            Else
                If m_BsTemplateDs Is Nothing Then
                    ' Rows are ordered by fpage then fid, and Col is filled in that same row
                    ' order.
                    m_BsTemplateDs = GetDataSet("select * from bstemplate where ftype=" & m_TempID & " order by fpage,fid", "DefaultTable")
                End If
                Col = New Collection()
                For i = 0 To m_BsTemplateDs.Tables(0).Rows.Count - 1
                    Htb = New Hashtable
                    Htb("TempID") = m_BsTemplateDs.Tables(0).Rows(i).Item("SelItemCls")
                    Col.Add(Htb)
                Next
                CsTab.m_TabCol = Col
            End If

            CsTab.m_ParCol = m_ParCol
            CsTab.Run()
            If CsTab.TabCount > 0 Then
                Me.Text = CsTab.GetControlCSGridView(0).text
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            m_Loading = False
        End Try

    End Sub

    Private Sub CsTab_AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles CsTab.AEVTsItemClicked
        Select Case e.ClickedItem.Name
            Case "Exits"
                Me.Close()
        End Select
    End Sub

    Private Sub CsTab_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CsTab.SelectedIndexChanged
        If m_Loading Then Exit Sub ' Run clears and adds the pages (Mono raises this then) and sets the title itself
        Me.Text = CsTab.GetControlCSGridView(CsTab.SelectedIndex).text
    End Sub
End Class
