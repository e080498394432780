' Connects a host bill form to a serial SMS device through sms.dll and drains the OutBox table one
' message at a time. Init must be called first with the BaseTextEvent source, since every handler
' here is wired through m_trans. The FHQiDong head button opens the COM port named in FHCom and
' starts m_Timer1. Each tick then sends the oldest OutBox row, archives it to SendedOutBox and
' deletes it. Closing the bill stops the timer and disconnects. The FHZhuangTAi head field shows
' progress and errors throughout.
Imports System.Windows.Forms
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.ElsaNix

Public Class MsgSever
    ''' <summary>
    ''' Polling timer for OutBox; it is started only after a successful connection.
    ''' </summary>
    Private WithEvents m_Timer1 As New Timer
    Private WithEvents m_Timer2 As New Timer
    Private WithEvents m_trans As BaseTextEvent
    ''' <summary>
    ''' Running counts since this instance was created: messages sent, and failed send attempts
    ''' (Rowindex_Fa). Both appear in every status text.
    ''' </summary>
    Private Rowindex_Success As Integer
    Private Rowindex_Fa As Integer

    ''' <summary>
    ''' The code treats a nonzero return from Sms_Connection and Sms_Send as success.
    ''' </summary>
    Declare Function Sms_Connection Lib "sms.dll" (ByVal CopyRight As String, ByVal Com_Port As Int16, ByVal Com_BaudRate As Int16, ByRef Mobile_Type As String, ByRef CopyRightToCOM As String) As Int32
    Declare Function Sms_Send Lib "sms.dll" (ByVal Sms_TelNum As String, ByVal Sms_Text As String) As Int32
    Declare Function Sms_Receive Lib "sms.dll" (ByVal Sms_Type As String, ByRef Sms_Text As String) As Int32
    Declare Function Sms_Delete Lib "sms.dll" (ByVal Sms_Index As String) As Int32
    Declare Function Sms_AutoFlag Lib "sms.dll" () As Int32
    Declare Function Sms_NewFlag Lib "sms.dll" () As Int32
    Declare Function Sms_Disconnection Lib "sms.dll" () As Int32
    ''' <summary>
    ''' obj is assigned to a WithEvents field, so the event handlers below attach here; it must be a
    ''' BaseTextEvent or the assignment throws.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        m_trans = obj
    End Sub

    ''' <summary>
    ''' The timer is stopped before disconnecting so no tick runs against a closed port; errors from
    ''' the disconnect, for example when no connection was made, are ignored.
    ''' </summary>
    Private Sub m_trans_AEvBillClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_trans.AEvBillClosed
        m_Timer1.Stop()
        m_Timer1.Dispose()
        Try
            Sms_Disconnection()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub m_trans_AEvFormLoadEnd() Handles m_trans.AEvFormLoadEnd
        Try
            m_trans.m_Bill.SetHeadCtlText("FHZhuangTAi", "请选择端口并启动服务")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the FHQiDong button does anything; clicks on other head buttons fall through unchanged.
    ''' </summary>
    Private Sub m_trans_AEvHeadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadButtonClick
        Dim FLen As Int32

        Dim Copyright As String
        Dim CopyRightToCOM As String
        Dim Mobile_Type As String
        Try
            If sender.name = "FHQiDong" Then
                Cursor.Current = Cursors.WaitCursor

                Copyright = "//深圳市国爵电子有限公司,网址www.gprscat.com //"
                If m_trans.m_Bill.GetHeadText("FHCom").Trim() = "" Then
                    ShowMsgBox("必须选择Com口才能启动程序", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                ' The trailing digits of FHCom become the port number, so "COM10" gives 10.
                FLen = CInt(System.Text.RegularExpressions.Regex.Match(m_trans.m_Bill.GetHeadText("FHCom").Trim(), "\d+$").Value)
                If Sms_Connection(Copyright, FLen, 9600, Mobile_Type, CopyRightToCOM) <> 0 Then
                    ' After success, the port field and the start button are disabled so the
                    ' service cannot be started a second time.
                    m_trans.m_Bill.SetHeadCtlEnable("FHCom", False)
                    Dim b As Button
                    b = CType(m_trans.m_Bill.GB.GetHeadControl("FHQiDong"), Button)
                    b.Enabled = False
                    m_trans.m_Bill.SetHeadCtlEnable("FHCom", False)
                    Me.m_trans.m_Bill.SetHeadCtlText("FHZhuangTAi", "服务启动成功")
                    ' 6000 ms means at most one message every 6 seconds, about 10 per minute.
                    Me.m_Timer1.Interval = 6000
                    Me.m_Timer1.Start()
                Else
                    Me.m_trans.m_Bill.SetHeadCtlText("FHZhuangTAi", "服务启动失败")
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)

        End Try
    End Sub

    Private Sub m_Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Timer1.Tick
        Dim sql As String
        Dim dt As DataTable
        Try
            ' Oldest SendTime first and one row per tick, so messages leave in queue order.
            sql = "select top 1 * from OutBox order by SendTime"
            dt = GetDataTable(sql, "DefaultTable")
            If dt.Rows.Count > 0 Then
                ' A row failing this check can never be sent, so it is removed from OutBox.
                If dt.Rows(0).Item("Mbno").ToString.Trim.Length = 11 And dt.Rows(0).Item("Msg").ToString.Trim.Length > 0 Then
                    Dim str1 As String = dt.Rows(0).Item("Mbno").ToString.Trim
                    Dim str2 As String = dt.Rows(0).Item("Msg").ToString.Trim
                    ' On a failed send the row stays in OutBox, so the next tick retries the same
                    ' row. Rowindex_Fa therefore counts attempts, not distinct messages.
                    If Sms_Send(str1, str2) <> 0 Then
                        ' Archive and delete run as one batch. The archived SendTime is the
                        ' server's current time, not the queued time.
                        sql = "insert into SendedOutBox(username,mbno,Msg,SendTime)"
                        sql = sql & vbCrLf & "select username,mbno,Msg,getdate() from OutBox where id=" & dt.Rows(0).Item("id")
                        sql = sql & vbCrLf & "delete from OutBox where id=" & dt.Rows(0).Item("id")
                        ExecNoReturn(sql)
                        Me.Rowindex_Success += 1
                        m_trans.m_Bill.SetHeadCtlText("FHZhuangTAi", "成功发送短信，共成功发送" & Me.Rowindex_Success & "条，发送失败" & Me.Rowindex_Fa & "次")
                    Else
                        Me.Rowindex_Fa += 1
                        m_trans.m_Bill.SetHeadCtlText("FHZhuangTAi", "成功发送失败，共成功发送" & Me.Rowindex_Success & "条，发送失败" & Me.Rowindex_Fa & "次")
                    End If
                Else
                    m_trans.m_Bill.SetHeadCtlText("FHZhuangTAi", "短信发送失败,手机号码:" & dt.Rows(0).Item("Mbno").ToString.Trim & ",内容:" & dt.Rows(0).Item("Msg").ToString.Trim)
                    ExecParam("delete from OutBox where id=@id", "@id", dt.Rows(0).Item("id"))
                End If

            End If
        Catch ex As Exception
            ' Any error leaves the row in place and only updates the status text; the timer keeps
            ' running and tries again on the next tick.
            m_trans.m_Bill.SetHeadCtlText("FHZhuangTAi", "服务运行出错:" & ex.Message)
        End Try
    End Sub

End Class
