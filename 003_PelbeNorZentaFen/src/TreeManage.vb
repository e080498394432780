' Adds four toolstrip buttons and a separator to the bill form whose m_TempID is 1094, and handles
' their clicks. Init must run first with the form's BaseTreeDGEvnet, since both handlers read
' m_Trans. A click takes FHKaNo from the grid's current row and stops if it is empty. Otherwise it
' passes the value in a Hashtable to ShowBaseText or ShowBaseTextDG, or to CardMana through
' m_FKaNo. CheckDeleted gates every button except GuaShi.
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Public Class TreeManage
    ''' <summary>
    ''' Set by Init; WithEvents links the Handles clauses below, so neither handler runs until a
    ''' non-Nothing object is assigned.
    ''' </summary>
    Private WithEvents m_Trans As BaseTreeDGEvnet
    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub

    Private Sub m_Trans_AEvButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try
            Dim strKaHao As String = ""
            ' With no current cell, strKaHao stays empty and the handler exits before any button
            ' logic.
            If CType(m_Trans.m_Bill.DG, System.Windows.Forms.DataGridView).CurrentCell IsNot Nothing Then
                strKaHao = m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHKaNo")
            End If
            If strKaHao = "" Then
                Exit Sub
            End If
            If m_Trans.m_Bill.m_TempID = 1094 AndAlso e.ClickedItem.Name = "ChongZhi" Then
                If Not CheckDeleted(strKaHao) Then Exit Sub
                Dim FieldValue As New Hashtable
                Dim objFrom As New PelbeNor.PingTai.SyroDor.ClsPub
                ' With no dataset or an empty first table, FieldValue stays empty and the edit
                ' form opens without a card number.
                If m_Trans.m_Bill.m_Ds Is Nothing OrElse m_Trans.m_Bill.m_Ds.Tables(0).Rows.Count <= 0 Then
                Else
                    FieldValue("FHKaNo") = strKaHao
                End If
                objFrom.ShowBaseText(Nothing, True, "HuiYuanEdit", 1097, FieldValue)
            End If
            If m_Trans.m_Bill.m_TempID = 1094 Then
                If e.ClickedItem.Name = "DuiHuan" Then
                    If CheckDeleted(strKaHao) = False Then Exit Sub
                    Dim FieldValue As New Hashtable
                    Dim objFrom As New PelbeNor.PingTai.SyroDor.ClsPub
                    FieldValue("FHKaNo") = strKaHao
                    objFrom.ShowBaseTextDG(Nothing, True, "DuiHuanEdit", 1096, FieldValue)
                End If
                If e.ClickedItem.Name = "HuanKa" Then
                    If Not CheckDeleted(strKaHao) Then Exit Sub
                    Dim objFrom As New CardMana
                    objFrom.m_FType = PelbeNorPublicEnum.KaGuanLiFlag.HuanKa
                    objFrom.m_FKaNo = strKaHao
                    objFrom.ShowDialog()
                    objFrom.Dispose()
                End If

                If e.ClickedItem.Name = "GuaShi" Then
                    Dim objFrom As New CardMana
                    objFrom.m_FType = PelbeNorPublicEnum.KaGuanLiFlag.GuaShi
                    objFrom.m_FKaNo = strKaHao
                    objFrom.ShowDialog()
                    objFrom.Dispose()
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Buttons are added only for template 1094, matching the m_TempID checks in the click handler.
    ''' </summary>
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        If m_Trans.m_Bill.m_TempID = 1094 Then
            m_Trans.m_Bill.AddButton("充值", "ChongZhi", "", "", True)
            m_Trans.m_Bill.AddButton("积分兑换", "DuiHuan", "", "", True)
            m_Trans.m_Bill.AddButton("换卡", "HuanKa", "", "", True)
            m_Trans.m_Bill.AddButton("挂失", "GuaShi", "", "", True)
            m_Trans.m_Bill.AddToolStripSeparator("挂", "", True)
        End If
    End Sub

    Private Function CheckDeleted(ByVal KaHao As String) As Boolean
        Try
            If KaHao <> "" Then
                ' Single quotes are doubled so that a quote in the card number stays inside the
                ' SQL string literal.
                Dim strSQL As String = "SELECT * FROM PelbeNorHuiYuan A WHERE  a.fhkano='" & KaHao.Replace("'", "''") & "'"

                ' Only the exact text "-151" in FDeleted blocks the action; any other value
                ' returns True.
                If ExecReturnName(strSQL, "FDeleted") = "-151" Then
                    ShowMsgBox("此卡已停用", MsgBoxStyle.OkOnly)
                    Return False
                End If

            End If
            Return True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
End Class
