''' <summary>
''' Responds to events from a host bill window, acting only when the bill's template ID is 1001.
''' Once the form finishes loading, it adds a refresh button and hides the bill. When that button is
''' clicked, it reruns the bill's stored SQL and replaces the grid's data table. Both handlers catch
''' any exception and show its full text in a message box.
''' </summary>
Public Class treetable

    WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseTreeDGEvnet
    Private WithEvents m As Pelbenor.PingTai.DataGridEdit.CSGroupBox
    Public TreeData As New System.Data.DataTable
    Public CurrentRow As System.Data.DataRow
    Public CurrentColumn As System.Data.DataColumn

    Public Sub Init(ByVal o As Object)

    End Sub

    Private Sub m_Trans_AEvButtonClick(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try
            If Me.m_Trans.m_Bill.m_TempID = 1001 Then
                ' This name must match the item name passed to AddButton in the load handler.
                If e.ClickedItem.Name = "shuaxin" Then
                    Dim sql As String = Me.m_Trans.m_Bill.m_SQL
                    ' This assigns the query result as a whole new table, so the old rows are not
                    ' merged.
                    Me.m_Trans.m_Bill.DG.m_DataTable = Pelbenor.PingTai.BaseFunction.GetDataTable(sql, "DefaultTable")
                End If
            End If
        Catch ex As Exception
            Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If Me.m_Trans.m_Bill.m_TempID = 1001 Then
                Me.m_Trans.m_Bill.AddButton("刷新", "shuaxin", "", "", True)

                Me.m_Trans.m_Bill.Visible = False
            End If
        Catch ex As Exception
            Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
