' Adds actions to a bill form whose template ID is 10151. The host passes its event object to
' Init, and assigning it to the WithEvents field routes the form-load and head-button events to
' the handlers here. On load, values handed over in the bill's parameter collections are copied
' into head controls, the linked customer row is loaded and the first tab grid is filtered by the
' city value. Head buttons open the customer editor, dial a number through the ActiveX phone
' control, send a text message through the SMS gateway, or send an email built from a preset
' template and the current employee's mail settings.
Imports System.Net.Mail
Imports System.Text
Public Class TextTabl
    Private WithEvents m_Trans1 As Pelbenor.PingTai.SyroDor.BaseTextEvent
    Friend WithEvents PhoneControl As AxTALRETRA.AxTALRETRAX
    ''' <summary>
    ''' Phone object used for dialling. It is created with the instance, so it exists before Init
    ''' runs, and it is connected and disconnected around each call.
    ''' </summary>
    Private WithEvents ocx As TALRETRA.TALRETRAX = New TALRETRA.TALRETRAXClass
    ''' <summary>
    ''' Passed to the customer editor as FParentID by the FHCK button.
    ''' </summary>
    Dim m_Parentid As Integer
    ''' <summary>
    ''' Must run before any form event, because assigning the WithEvents field m_Trans is what
    ''' attaches the handlers below. The phone control is created hidden and placed in the bill's
    ''' Controls so the ActiveX wrapper has a host form. Any failure is only shown, and m_Trans may
    ''' already be set by then.
    ''' </summary>
    Public Sub Init(ByVal o As Object)
        Try
            m_Trans = o
            PhoneControl = New AxTALRETRA.AxTALRETRAX()
            PhoneControl.Visible = False
            m_Trans.m_Bill.Controls.Add(PhoneControl)
        Catch ex As Exception
            Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Target of Init's late-bound assignment; it raises AEvFormLoadEnd and AEvHeadButtonClick.
    ''' </summary>
    Private WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseTextTabEvent

    ''' <summary>
    ''' Runs once the form has loaded, and every step applies only to template 10151. Incoming
    ''' caller values are read from m_Bill.m_ParCol, while the customer lookup uses GB.m_ParCol.
    ''' Only the second half is wrapped in Try.
    ''' </summary>
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        If m_Trans.m_Bill.m_TempID = 10151 Then
            ' Caller fields are copied only into a new record, so an existing bill keeps its
            ' stored values. A collection without LaiDianNum leaves these fields alone.
            If m_Trans.m_Bill.m_IsNewRecord And Not m_Trans.m_Bill.m_ParCol Is Nothing Then
                If m_Trans.m_Bill.m_ParCol.Contains("LaiDianNum") Then
                    m_Trans.m_Bill.SetHeadCtlText("FHPh", m_Trans.m_Bill.m_ParCol("LaiDianNum"))
                    m_Trans.m_Bill.SetHeadCtlText("FHLDGZD", m_Trans.m_Bill.m_ParCol("city"))
                    m_Trans.m_Bill.SetHeadCtlText("FHName", m_Trans.m_Bill.m_ParCol("FHName"))
                    m_Trans.m_Bill.SetHeadCtlText("FHBZ", m_Trans.m_Bill.m_ParCol("FHBZ"))
                    m_Trans.m_Bill.SetHeadCtlText("FHJDSJ", m_Trans.m_Bill.m_ParCol("FHJDSJ"))
                End If
            End If
            If Not m_Trans.m_Bill.m_ParCol Is Nothing Then
                ' Unlike the block above, the count in Num is written for new and existing records
                ' alike.
                If m_Trans.m_Bill.m_ParCol.Contains("Num") Then
                    m_Trans.m_Bill.SetHeadCtlText("FHLDCS", m_Trans.m_Bill.m_ParCol("Num"))
                End If
            End If
        End If
        Try
            If m_Trans.m_Bill.m_TempID = 10151 AndAlso Not m_Trans.m_Bill.m_ParCol Is Nothing Then
                If m_Trans.m_Bill.m_ParCol.Contains("ParentTempid") Then
                    ' A positive FCustID narrows GB's own query to that customer and fills the
                    ' head from the returned row; 0 or less skips the load. Example: FCustID 42
                    ' appends " and a.fid=42", with the number formatted in the invariant culture.
                    If m_Trans.m_Bill.m_ParCol("FCustID") > 0 Then
                        m_Trans.m_Bill.GB.FillData(Pelbenor.PingTai.BaseFunction.GetDataSet(m_Trans.m_Bill.GB.m_SQL & " and a.fid=" & CLng(m_Trans.m_Bill.GB.m_ParCol("FCustID")).ToString(Globalization.CultureInfo.InvariantCulture), "DefaultTable"), 0)
                    End If
                    ' Only a caller with the incoming number (041's double click has none) overwrites 手机/备注.
                    If m_Trans.m_Bill.GB.m_ParCol.Contains("LaiDianNum") Then
                        m_Trans.m_Bill.SetHeadCtlText("fhph", m_Trans.m_Bill.GB.m_ParCol("LaiDianNum"))
                        m_Trans.m_Bill.SetHeadCtlText("FHBZ", m_Trans.m_Bill.GB.m_ParCol("city"))
                    End If
                End If
            End If
            If m_Trans.m_Bill.m_TempID = 10151 Then
                Dim ctl As Pelbenor.PingTai.SyroDor.DgViewCtl = m_Trans.m_Bill.CsTab.GetControlCSGridView(0)
                ' Filters the grid on t1.FHName with a LIKE built from the start of the city
                ' value. Single quotes in the city are doubled so it stays inside the string
                ' literal, and appending "" turns a missing value into an empty string. The query
                ' starts from m_SQLOrg each time, so filters do not pile up.
                Dim str As String = ctl.m_SQLOrg & " and t1.FHName like" & "'%'+Substring('" & Replace(m_Trans.m_Bill.GB.m_ParCol("city") & "", "'", "''") & "',0,3)" & "+'%'"
                ctl.FillDataToGrid(Pelbenor.PingTai.BaseFunction.GetDataSet(str, "DefaultTable"))
            End If
        Catch ex As Exception
            Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked control's name. Every branch needs template 10151, and because the
    ''' names differ, at most one branch runs per click. bCancel is never set here.
    ''' </summary>
    Private Sub m_Trans_AEvHeadButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadButtonClick
        If m_Trans.m_Bill.m_TempID = 10151 Then
            If sender.name = "FHCK" Then
                Try
                    ' Looks up the customer whose FHName exactly equals the text in FHZJS,
                    ' doubling quotes as the load filter does.
                    Dim FHName As Object = m_Trans.m_Bill.GB.GetHeadText("FHZJS")
                    Dim sql As String = " select * from bscust where FHName='" + Replace(FHName & "", "'", "''") + "'"
                    Dim ds As DataSet = Pelbenor.PingTai.BaseFunction.GetDataSet(sql, "DefaultTable")
                    Dim Col As New Hashtable
                    Col("FHName") = FHName
                    ' With no match FCustID is 0. With several matches only the first row's FID is
                    ' used.
                    If ds.Tables(0).Rows.Count > 0 Then
                        Col("FCustID") = ds.Tables(0).Rows(0)("FID")
                    Else
                        Col("FCustID") = 0
                    End If
                    Col("ParentTempid") = 10149
                    Col("FParentID") = m_Parentid
                    '客户 (10149)
                    Dim editor As New BillEditor
                    Col("ShowDialog") = False
                    ' The editor opens only when a row exists and its FHJGID is 0. A match with
                    ' any other FHJGID does nothing visible, and no match shows a message.
                    If ds.Tables(0).Rows.Count > 0 Then
                        If ds.Tables(0).Rows(0)("FHJGID") = 0 Then
                            editor.ShowEdit(1001, ds.Tables(0).Rows(0)("FID"), Col)
                        End If
                    Else
                        MsgBox("没有联系人", MsgBoxStyle.Information)

                    End If
                Catch ex As Exception
                    Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
                End Try
            End If
            If sender.name = "FHLL" Then
                Try
                    ' Any exception from sending is discarded here, so only the message boxes
                    ' inside SendMail1 tell the user what happened.
                    SendMail1()
                Catch ex As Exception
                End Try
            End If
            If sender.name = "FHHB1" Then
                Try
                    ' Dials the mobile number in FHPh with the configured prefix in front. For
                    ' example, prefix "9" and number "5551234" are dialled as "95551234".
                    Dim yyserveripaddress As String = Pelbenor.PingTai.BaseFunction.GetSysItem("yyserveripaddress", 0)
                    Dim nbhm As String = m_Trans.m_Bill.GB.GetHeadText("FHPh")
                    Dim prefix As String = Pelbenor.PingTai.BaseFunction.GetSysItem("bhqz", 0) '编号前缀
                    ' With no server address configured nothing is dialled, yet the callback time
                    ' below is still written.
                    If yyserveripaddress.Trim <> "" Then
                        ocx.EC_Connect(yyserveripaddress)
                        ' Finally disconnects even when the dial throws, and disposes the hidden
                        ' PhoneControl added in Init.
                        Try
                            ocx.EC_SoftDialOut(GetLevelName(), prefix + nbhm)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    ' Stamps FHHFSJ with g_SystemTime in 24-hour yyyy-MM-dd HH:mm:ss form.
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(Pelbenor.PingTai.PelbeNorEnum.g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
                Catch ex As Exception
                    Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
                End Try
            End If
            ' Same sequence as FHHB1, dialling the number in FHGSDH.
            If sender.name = "FHHB2" Then
                Try
                    Dim yyserveripaddress As String = Pelbenor.PingTai.BaseFunction.GetSysItem("yyserveripaddress", 0)
                    Dim nbhm As String = m_Trans.m_Bill.GB.GetHeadText("FHGSDH")
                    Dim prefix As String = Pelbenor.PingTai.BaseFunction.GetSysItem("bhqz", 0) '编号前缀
                    If yyserveripaddress.Trim <> "" Then
                        ocx.EC_Connect(yyserveripaddress)
                        Try
                            ocx.EC_SoftDialOut(GetLevelName(), prefix + nbhm)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(Pelbenor.PingTai.PelbeNorEnum.g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
                Catch ex As Exception
                    Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
                End Try
            End If
            ' Same sequence as FHHB1, dialling the number in FHKHDH3.
            If sender.name = "FHHB3" Then
                Try
                    Dim yyserveripaddress As String = Pelbenor.PingTai.BaseFunction.GetSysItem("yyserveripaddress", 0)
                    Dim nbhm As String = m_Trans.m_Bill.GB.GetHeadText("FHKHDH3")
                    Dim prefix As String = Pelbenor.PingTai.BaseFunction.GetSysItem("bhqz", 0) '编号前缀
                    If yyserveripaddress.Trim <> "" Then
                        ocx.EC_Connect(yyserveripaddress)
                        Try
                            ocx.EC_SoftDialOut(GetLevelName(), prefix + nbhm)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(Pelbenor.PingTai.PelbeNorEnum.g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
                Catch ex As Exception
                    Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
                End Try
            End If
            If sender.name = "FHF1" Then
                ' Sends the configured text to the number in FHPh, using system items for the
                ' account, password and content. These SMS branches have no Try, so an exception
                ' leaves the handler.
                Dim smsObj As SmsGateway.SmsOperator = SmsGateway.SmsOperator.getInstance
                ' The array has 101 slots (indices 0 to 100). Only slot 0 is filled, and the rest
                ' stay Nothing.
                Dim phones() As String = New String(100) {}
                Dim account As String = Pelbenor.PingTai.BaseFunction.GetSysItem("dxzch", 0) '短信猫账号
                Dim password As String = Pelbenor.PingTai.BaseFunction.GetSysItem("dxmm", 0) '短信猫密码
                Dim content As String = Pelbenor.PingTai.BaseFunction.GetSysItem("dxnr", 0) '短信内容
                phones(0) = m_Trans.m_Bill.GB.GetHeadText("FHPh")
                Dim res As SmsGateway.Res = smsObj.sendMulSms(account, password, "", content, phones)
                ' The gateway's result code and description appear in two separate message boxes.
                MsgBox("服务器返回结果标示：" & res.result & vbCr)
                MsgBox("服务器返回结果描述：" & res.des & vbCr)

            End If
            ' Same as FHF1, for the number in FHGSDH.
            If sender.name = "FHF2" Then
                Dim smsObj As SmsGateway.SmsOperator = SmsGateway.SmsOperator.getInstance
                Dim phones() As String = New String(100) {}
                Dim account As String = Pelbenor.PingTai.BaseFunction.GetSysItem("dxzch", 0) '短信猫账号
                Dim password As String = Pelbenor.PingTai.BaseFunction.GetSysItem("dxmm", 0) '短信猫密码
                Dim content As String = Pelbenor.PingTai.BaseFunction.GetSysItem("dxnr", 0) '短信内容
                phones(0) = m_Trans.m_Bill.GB.GetHeadText("FHGSDH")
                Dim res As SmsGateway.Res = smsObj.sendMulSms(account, password, "", content, phones)
                MsgBox("服务器返回结果标示：" & res.result & vbCr)
                MsgBox("服务器返回结果描述：" & res.des & vbCr)
            End If
            ' Same as FHF1, for the number in FHKHDH3.
            If sender.name = "FHF3" Then
                Dim smsObj As SmsGateway.SmsOperator = SmsGateway.SmsOperator.getInstance
                Dim phones() As String = New String(100) {}
                Dim account As String = Pelbenor.PingTai.BaseFunction.GetSysItem("dxzch", 0) '短信猫账号
                Dim password As String = Pelbenor.PingTai.BaseFunction.GetSysItem("dxmm", 0) '短信猫密码
                Dim content As String = Pelbenor.PingTai.BaseFunction.GetSysItem("dxnr", 0) '短信内容
                phones(0) = m_Trans.m_Bill.GB.GetHeadText("FHKHDH3")
                Dim res As SmsGateway.Res = smsObj.sendMulSms(account, password, "", content, phones)
                MsgBox("服务器返回结果标示：" & res.result & vbCr)
                MsgBox("服务器返回结果描述：" & res.des & vbCr)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends one fixed plain-text, high-priority message with built-in addresses, credentials and
    ''' host. It takes no input from the bill.
    ''' </summary>
    Public Sub SendMail()
        Try
            '创建MailMessage对象
            Dim message As MailMessage = New MailMessage
            '发送到，可定义发送到多个人
            message.To.Add("receiver@mail.example")

            '发件人
            message.From = New MailAddress("sender@mail.example", "eeee显示名称", Encoding.UTF8)

            message.Subject = "eee这是测试邮件"
            message.SubjectEncoding = Encoding.UTF8
            '内容
            message.Body = "eee邮件内容"
            message.BodyEncoding = Encoding.UTF8

            message.IsBodyHtml = False
            message.Priority = MailPriority.High
            '创建SmtpClient对象
            Dim client As SmtpClient = New SmtpClient
            '初始化账户密码
            client.Credentials = New System.Net.NetworkCredential("sender@mail.example", "<password>")
            '发件人的SMTP服务器
            client.Host = "smtp.163.com"
            '发送邮件.
            Dim state As Object = message
            ' SMTP failures show only their message under a caption. Any other exception reaches
            ' the outer Catch, which shows the full text. Finally releases the message and client
            ' either way.
            Try
                client.Send(message)
                MsgBox("发送成功！")
            Catch ex1 As SmtpException
                MsgBox(ex1.Message, , "发送邮件出错！")
            Finally
                message.Dispose()
                client.Dispose()
            End Try

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' 发送邮件
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SendMail1()
        ' Builds an email from three sources. The subject and body come from selection list
        ' 1001131, the recipient and display name from the bill head, and the sender account,
        ' password and SMTP host from the current employee's bszhiyuan row.
        Dim mailAddress As String

        Dim FHBT As String = ""
        Dim FHYXZH As String = ""
        Dim FHYXMM As String = ""
        Dim FHSMTP As String = ""
        Dim FHYJZW As String = ""
        '发件人
        Dim LRRY As String = ""

        Dim myds As DataSet
        Dim table As DataRow
        Dim vCount As Integer
        ' Subject and body are taken only when the list returns exactly one item (vCount = 1).
        ' Otherwise both remain empty strings.
        table = Pelbenor.PingTai.ElsaNix.ClsSelectItem.SelItemTreeViewList(1001131, Nothing, vCount, Nothing, 0)
        If vCount = 1 Then
            FHYJZW = table.Item("FHYJZW")
            FHBT = table.Item("FHBT")
        End If
        LRRY = m_Trans.m_Bill.GB.GetHeadText("FHLRRY")
        mailAddress = m_Trans.m_Bill.GB.GetHeadText("FHMail")
        ' The prompt does not stop the method. An empty address later makes message.To.Add throw,
        ' and the outer Catch shows that text.
        If mailAddress = "" Then
            MsgBox("请输入客户的邮箱帐号！")
        End If

        ' One query supplies all three mail settings. With no row, each missing value gets its own
        ' prompt, and the empty sender address then makes the MailAddress constructor throw inside
        ' the Try.
        Dim sql As String = "select * from bszhiyuan where fid=" & Pelbenor.PingTai.PelbeNorEnum.g_FHEmpNoID
        myds = Pelbenor.PingTai.BaseFunction.GetDataSet(sql)
        If myds.Tables(0).Rows.Count > 0 Then
            FHYXZH = myds.Tables(0).Rows(0).Item("FHYXZH").ToString
        Else
            MsgBox("请在您的个人资料里输入邮箱帐号！")
        End If
        If myds.Tables(0).Rows.Count > 0 Then
            FHYXMM = myds.Tables(0).Rows(0).Item("FHYXMM").ToString
        Else
            MsgBox("请在您的个人资料里输入邮箱密码！")
        End If
        If myds.Tables(0).Rows.Count > 0 Then
            FHSMTP = myds.Tables(0).Rows(0).Item("FHSMTP").ToString
        Else
            MsgBox("请在您的个人资料里输入SMTP服务器地址！")

        End If
        Try
            '创建MailMessage对象 
            Dim message As MailMessage = New MailMessage
            '发送到，可定义发送到多个人
            message.To.Add(mailAddress)

            '发件人
            message.From = New MailAddress(FHYXZH, LRRY, Encoding.UTF8)

            message.Subject = FHBT
            ' UTF-8 for subject and body keeps non-ASCII template text intact.
            message.SubjectEncoding = Encoding.UTF8
            '内容
            message.Body = FHYJZW
            message.BodyEncoding = Encoding.UTF8

            message.IsBodyHtml = False
            message.Priority = MailPriority.High
            '创建SmtpClient对象
            Dim client As SmtpClient = New SmtpClient
            '初始化账户密码
            client.Credentials = New System.Net.NetworkCredential(FHYXZH, FHYXMM)
            '发件人的SMTP服务器
            client.Host = FHSMTP

            '发送邮件.
            Dim state As Object = message
            Try
                ' Send returns only after the server accepts the message. Delivery errors are
                ' raised here and shown by this Catch or the outer one.
                client.Send(message)
                MsgBox("发送成功！")
            Catch ex1 As SmtpException
                MsgBox(ex1.Message, , "发送邮件出错！")
            Finally
                ' The message and client are disposed whether the send succeeded or failed.
                message.Dispose()
                client.Dispose()
            End Try

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
End Class
