' Handles toolbar clicks from a grid event object. For template 1001089 it replaces the Filter
' button with the PeiTaoYongLiang dialog. Init must be given that object first, because assigning
' the WithEvents field is what attaches the handler. The entered BOM number is looked up in bsbom.
' Its FID and the quantity then feed MutiBomExpandForPeiTao, whose result fills the bill's grid.
Imports Pelbenor.PingTai.BaseFunction
Public Class QueryTrans
    Private WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseDGViewEvent
    Public Sub Init(ByVal obj As Object)
        m_Trans = obj
    End Sub
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, _
                                       ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        If m_Trans.m_Bill.m_TempID = 1001089 AndAlso e.ClickedItem.Name = "Filter" Then
            ' Setting the ByRef flag tells the host to skip its own Filter handling.
            bCancel = True
            showPeiTaoYongLiangFilter()
        End If
    End Sub
    Private Sub showPeiTaoYongLiangFilter()
        Try
            Using frm As New PeiTaoYongLiang
            frm.ShowDialog()
            If frm.m_Ok Then
                Dim ds As DataSet
                Dim strSQL As String
                ' Single quotes are doubled so that a BOM number containing an apostrophe stays
                ' inside the SQL literal.
                strSQL = "select * from bsbom where fno='" & Replace(frm.m_BomNo, "'", "''") & "'"
                ds = GetDataSet(strSQL, "DefaultTable")
                If ds.Tables(0).Rows.Count = 0 Then
                    ' An unknown BOM number fills the grid with Nothing instead of expanded rows.
                    m_Trans.m_Bill.FillDataToGrid(Nothing)
                Else
                    ' Only the first matching row's FID is used. For example, FID 12 and quantity
                    ' 3 give "MutiBomExpandForPeiTao 50,12,0,3".
                    strSQL = "MutiBomExpandForPeiTao 50," & ds.Tables(0).Rows(0).Item("FID") & ",0," & frm.m_Qty
                    m_Trans.m_Bill.FillDataToGrid(GetDataSet(strSQL, "DefaultTable"))
                End If
            End If
            End Using
        Catch ex As Exception
            ' Any error, including a failed query, is shown to the user as full exception text.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
