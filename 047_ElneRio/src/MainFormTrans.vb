' Handles the main form's grid double-click and, when the current row's FHMsg text names one of
' four newly uploaded reports, cancels the default handling and opens the matching menu entry
' through MainManuClick. Init must run first, since assigning the WithEvents field attaches the
' handler.
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.DormeZo

Public Class MainFormTrans

    Private WithEvents m_trans As MainFormEvent

    ''' <summary>
    ''' A later call replaces the watched object and moves the handler to it.
    ''' </summary>
    Sub Init(ByVal o As Object)
        '目的是可以调用主窗体的一些属相，例如DataGrid，当前节点级别左右树的当前选择，
        m_trans = o
    End Sub


    Private Sub m_trans_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvDGDoubleClick
        Try
            Dim sFHMsg As String = m_trans.m_DG.GetGridCurrentRowCellValue("FHMsg").Trim
            If sFHMsg = "" Then
                Exit Sub
            End If

            ' The texts are tested in order and the first one found anywhere in the message wins;
            ' with no match, bCancel is left unchanged.
            If sFHMsg.IndexOf("新上传库存装船情况表") <> -1 Then
                bCancel = True
                Dim M As New MainManuClick
                Dim htPar As New Hashtable          '必须实例化，否则报错，（不能弹窗的情况下必须，否则空对象调用内部事件错或者没有效果）
                ' The same key is passed both as FHKey in the table and as the menu id.
                htPar("FHKey") = 1010041
                M.ManuClick(1010041, htPar)

            ElseIf sFHMsg.IndexOf("新上传装卸预报表") <> -1 Then
                bCancel = True
                Dim M As New MainManuClick
                Dim htPar As New Hashtable          '必须实例化，否则报错，（不能弹窗的情况下必须，否则空对象调用内部事件错或者没有效果）
                htPar("FHKey") = 1010051
                M.ManuClick(1010051, htPar)

            ElseIf sFHMsg.IndexOf("新上传装卸月报表") <> -1 Then
                bCancel = True
                Dim M As New MainManuClick
                Dim htPar As New Hashtable          '必须实例化，否则报错，（不能弹窗的情况下必须，否则空对象调用内部事件错或者没有效果）
                htPar("FHKey") = 1010061
                M.ManuClick(1010061, htPar)

            ElseIf sFHMsg.IndexOf("新上传散货每日明细表") <> -1 Then
                bCancel = True
                Dim M As New MainManuClick
                Dim htPar As New Hashtable          '必须实例化，否则报错，（不能弹窗的情况下必须，否则空对象调用内部事件错或者没有效果）
                htPar("FHKey") = 1010071
                M.ManuClick(1010071, htPar)

            End If
        Catch ex As Exception
            ' Any exception is shown in a message box instead of reaching the grid's event.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Sub

End Class
