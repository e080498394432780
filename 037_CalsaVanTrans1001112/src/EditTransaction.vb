' For template 1001112 only, fills the FHSRJY header field from an earlier SSSZSSCCD row with the
' same FHSJBHID. Init must run first to attach the handlers. FillHis is then called when an
' existing record finishes loading and when the FHSJBH header box loses focus.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor

Public Class EditTransaction
    'New注册方法
    Private WithEvents m_Trans As BaseTextEvent

    Sub Init(ByVal o As Object)
        ' Assigning the WithEvents field attaches the Handles methods, and o must convert to
        ' BaseTextEvent.
        m_Trans = o
    End Sub

    '窗体loadend事件
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            If m_Trans.m_Bill.m_TempID = 1001112 Then '只处理自己对应的模板ID单据，避免影响其它单据。
                If Not m_Trans.m_Bill.m_IsNewRecord Then
                    FillHis()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' 填分数历史
    '''  获取上套 或 同属性套的 SSSZSSCCD.FHSRJY
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillHis()
        Dim sSql As String
        Try
            ' Val gives 0 for an empty or non-numeric value, so with no FHSJBHID the field is
            ' cleared.
            If Val(m_Trans.m_Bill.GetHeadText("FHSJBH_FHSJBHID")) = 0 Then
                m_Trans.m_Bill.SetHeadCtlText("FHSRJY", "")
                Exit Sub
            End If
            If Not m_Trans.m_Bill.m_IsNewRecord Then
                ' Takes the closest earlier row: with current fid 50 and matching rows 12, 40 and
                ' 60, it picks 40.
                sSql = "select top 1 * from SSSZSSCCD where fid<" & CLng(Val(m_Trans.m_Bill.m_FID)) & " and FHSJBHID=" & CLng(Val(m_Trans.m_Bill.GetHeadText("FHSJBH_FHSJBHID"))) & " order by fid desc"
            Else
                ' A new record has no fid yet, so all matching rows are taken, newest first.
                sSql = "select * from SSSZSSCCD where FHSJBHID=" & CLng(Val(m_Trans.m_Bill.GetHeadText("FHSJBH_FHSJBHID"))) & " order by fid desc"
            End If
            Dim sFHSRJY As String
            sFHSRJY = ExecReturnName(sSql, "FHSRJY")
            m_Trans.m_Bill.SetHeadCtlText("FHSRJY", sFHSRJY)

        Catch ex As Exception
            Call ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '表头小箱子失却焦点后触发
    Private Sub m_Trans_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextboxLeaveEnd
        Try
            If m_Trans.m_Bill.m_TempID = 1001112 Then '只处理自己对应的模板ID单据，避免影响其它单据。
                ' The check is late-bound and matches only the FHSJBH control by its name.
                If sender.name = "FHSJBH" Then
                    FillHis()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
