' Adds barcode stock-in, stock-out and transfer buttons to a grid-based bill form and controls how
' its rows are edited and deleted. Init must be called first, because it stores the event source
' whose Handles clauses drive everything else. On form load the three buttons are added, and
' clicking one opens an edit window through ShowTextEdit, which passes the button name as
' TMEDITTYPE. Edit clears that parameter, and delete either queues SQL to run before saving or
' cancels. Everything acts only when m_TempID is 10101.
Imports System.Data.SqlClient
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.PubFunction
Imports Pelbenor.PingTai.ElsaNix

Public Class StoreSnQuery

    Private WithEvents m_Trans As BaseDGViewEvent

#Region "初始化"

    ''' <summary>
    ''' o is assigned straight to the WithEvents field, so it must be a BaseDGViewEvent; no handler
    ''' fires before this.
    ''' </summary>
    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub
#End Region

    ''' <summary>
    ''' 按扭响应事件
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try
            ' Forms with any other m_TempID pass through untouched.
            If m_Trans.m_Bill.m_TempID = 10101 Then
                If e.ClickedItem.Name = "RuKu" Or e.ClickedItem.Name = "ChuKu" Or e.ClickedItem.Name = "DiaoBo" Then
                    '条码入库、出库、调拨
                    ShowTextEdit(0, e.ClickedItem.Name)
                End If
                If e.ClickedItem.Name = "Edit" Then
                    Dim p As New Hashtable
                    ' Edit sends an empty TMEDITTYPE, unlike the three barcode buttons.
                    p("TMEDITTYPE") = ""
                    m_Trans.m_Bill.m_ParCol = p
                End If
                ' Delete is matched case-insensitively; the other names are not.
                If e.ClickedItem.Name.ToLower = "delete" Then
                    Dim FHStNoID As Integer, str As String
                    FHStNoID = Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHStNo_FHStNoID"))
                    ' Val turns an empty cell into 0. A row with FHStNoID 5 and FHStNoChuID 0
                    ' passes, while FHStNoChuID 3 is cancelled.
                    If FHStNoID <> 0 And Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHStNoChu_FHStNoChuID")) = 0 Then
                        ' The queued script raises an error if the TMRuKu row is flagged
                        ' FHYiChuKu=1. It then lowers the matching ststoreqty row's quantity by 1
                        ' and its amount by FHPrice, so qty 4 and amount 100 at price 25 become 3
                        ' and 75.
                        str = "if exists(select * from TMRuKu where fid=" & Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FID")) & " and FHYiChuKu=1)"
                        str = str + vbCrLf + "RAISERROR('此条码已经出库不能删除', 16, 1)  "
                        str = str + vbCrLf + "update  a set a.fqty=a.fqty-1 ,a.famount=a.famount-b.fhprice from ststoreqty a,TMRuKu b where a.fid=b.FHItemNoID and a.fstid=b.FHStNoID and b.fid=" & Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FID"))
                        m_Trans.m_Bill.m_SaveSqlBefore = str
                    Else
                        ' Setting bCancel stops the delete.
                        bCancel = True
                        ShowMsgBox("只有入库条码记录可以删除", MsgBoxStyle.OkOnly)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' 显示条码编辑窗口
    ''' </summary>
    ''' <param name="FID"></param>
    ''' <param name="FType"></param>
    ''' <remarks></remarks>
    Private Sub ShowTextEdit(ByVal FID As Integer, ByVal FType As String)
        Try
            Dim pub As New ClsPub
            Dim p As New Hashtable

            p("TMEDITTYPE") = FType
            pub.ShowEdit(10101, FID, p)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' FORM LOAD END
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If m_Trans.m_Bill.m_TempID = 10101 Then
                ' These button names must match the ones checked in the click handler.
                m_Trans.m_Bill.AddButton("条码入库", "RuKu", "", "", True)
                m_Trans.m_Bill.AddButton("条码出库", "ChuKu", "", "", True)
                m_Trans.m_Bill.AddButton("条码调拨", "DiaoBo", "", "", True)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
