' Handles the events of a bill form passed in through Init, and acts only when the form's template
' is 1001. Toolbar and head buttons are told apart by the sender's name. They look up a bscust row
' and open an editor for it, dial a phone number taken from a head field through a telephony
' control, send text messages through a gateway, or send an e-mail built from the staff profile.
' Init must run first: it sets m_Trans, which wires every Handles clause, and it adds the hidden
' phone control to the form. On form load, head fields are filled from the parameters the bill was
' opened with. The bill-closed event disconnects the telephony object and releases both controls.
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.ElsaNix
Imports System.Math

Public Class txtbutton

    ''' <summary>
    ''' Because it is declared WithEvents, the Handles clauses below fire only after Init assigns
    ''' this field; before that no handler in the class runs.
    ''' </summary>
    Dim WithEvents m_Trans As BaseTextEvent
    ''' <summary>
    ''' Hidden ActiveX host that Init adds to the bill's Controls collection; each dial branch
    ''' disposes it, and so does the close handler.
    ''' </summary>
    Friend WithEvents PhoneControl As AxTALRETRA.AxTALRETRAX
    ''' <summary>
    ''' Created together with the class instance; this is the object that does the work, always in
    ''' the order EC_Connect, EC_SoftDialOut, EC_DisConnect.
    ''' </summary>
    Private WithEvents ocx As TALRETRA.TALRETRAX = New TALRETRA.TALRETRAXClass
    ''' <summary>
    ''' Not assigned anywhere in this class, so it keeps the Integer default of 0 when passed as
    ''' FParentID.
    ''' </summary>
    Dim m_Parentid As Integer


    ''' <summary>
    ''' The argument is converted to BaseTextEvent on assignment; an object of another type throws,
    ''' and the Catch shows the full exception text.
    ''' </summary>
    Public Sub Init(ByVal o As Object)
        Try
            m_Trans = o
            PhoneControl = New AxTALRETRA.AxTALRETRAX
            PhoneControl.Visible = False
            m_Trans.m_Bill.Controls.Add(PhoneControl)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Each If below tests sender.name late-bound, so the sender must expose a name member; the
    ''' names differ, so one click runs at most one branch, and bCancel is left untouched.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick


        If m_Trans.m_Bill.m_TempID = 1001 Then
            If sender.name = "FHCK" Then
                Try

                    Dim strsql As String
                    Dim ds As DataSet
                    Dim FHZJS As Object = m_Trans.m_Bill.GB.GetHeadText("FHZJS")
                    ' Doubling each single quote keeps the name inside the SQL string literal; for
                    ' example O'Neil is sent as 'O''Neil'.
                    strsql = " select * from bscust where FHName=" & "'" & Replace(CStr(FHZJS), "'", "''") & "'"
                    ds = GetDataSet(strsql, "DefaultTable")
                    Dim hashPar As Hashtable
                    hashPar = New Hashtable
                    hashPar("FHName") = FHZJS
                    ' FCustID is the FID of the first matching row, or 0 when the query returns
                    ' nothing.
                    If ds.Tables(0).Rows.Count > 0 Then
                        hashPar("FCustID") = ds.Tables(0).Rows(0)("FID")
                    Else
                        hashPar("FCustID") = 0
                    End If
                    ' The parent template is the fixed value 10149, and ShowDialog False is handed
                    ' to the editor in the same table.
                    hashPar("ParentTempid") = 10149
                    hashPar("FParentID") = m_Parentid
                    Dim entityPub As New BillEditor
                    hashPar("ShowDialog") = False
                    If ds.Tables(0).Rows.Count > 0 Then
                        ' Only the first matching bscust row is used, and the editor opens only
                        ' when its FHJGID is 0. Any other value ends the branch with no message. A
                        ' null FHJGID fails the comparison, and the Catch shows the error.
                        If ds.Tables(0).Rows(0)("FHJGID") = 0 Then
                            entityPub.ShowEdit(1001, ds.Tables(0).Rows(0)("FID"), hashPar)
                        End If
                    Else
                        ' With no matching row, an information box is shown and the editor is not
                        ' opened.
                        MsgBox("没有联系人", MsgBoxStyle.Information)
                    End If
                Catch ex As Exception
                    ShowMsgBox(ex.ToString)
                End Try
            End If
            ' This branch dials the FHKHDH3 field, the same number the FHHB3 branch uses.
            If sender.name = "FHLL" Then
                Try
                    Dim strCusName, strCusTel, strAreaCode As String
                    ' The server address comes from a system item; if it is blank or only spaces,
                    ' no call is placed, but the callback time below is still stamped.
                    strCusName = GetSysItem("yyserveripaddress", 0)
                    strCusTel = m_Trans.m_Bill.GB.GetHeadText("FHKHDH3")
                    strAreaCode = GetSysItem("bhqz", 0)
                    If strCusName.Trim <> "" Then
                        ocx.EC_Connect(strCusName)
                        Try
                            ' The dialled string is the prefix from system item bhqz followed by
                            ' the field text; for example a prefix "9" and the text "12345" dial
                            ' "912345".
                            ocx.EC_SoftDialOut(GetLevelName(), strAreaCode & strCusTel)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    ' The pattern gives a 19-character, 24-hour timestamp, written to FHHFSJ after
                    ' every dial attempt that did not throw.
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
                Catch ex As Exception
                    ShowMsgBox(ex.ToString)
                End Try

            End If
            '呼叫客户电话
            If sender.name = "FHHB1" Then
                Try

                    Dim strCusName, strCusTel, strAreaCode As String
                    strCusName = GetSysItem("yyserveripaddress", 0)
                    ' FHHB1 dials the FHPh field; apart from the field, the steps match the FHLL
                    ' branch.
                    strCusTel = m_Trans.m_Bill.GB.GetHeadText("FHPh")
                    strAreaCode = GetSysItem("bhqz", 0)
                    If strCusName.Trim <> "" Then
                        ocx.EC_Connect(strCusName)
                        Try
                            ocx.EC_SoftDialOut(GetLevelName(), strAreaCode & strCusTel)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
                Catch ex As Exception
                    ShowMsgBox(ex.ToString)
                End Try

            End If
            '呼叫公司电话
            If sender.name = "FHHB2" Then
                Try

                    Dim strCusName, strCusTel, strAreaCode As String
                    strCusName = GetSysItem("yyserveripaddress", 0)
                    ' FHHB2 dials the FHGSDH field.
                    strCusTel = m_Trans.m_Bill.GB.GetHeadText("FHGSDH")
                    strAreaCode = GetSysItem("bhqz", 0)
                    If strCusName.Trim <> "" Then
                        ocx.EC_Connect(strCusName)
                        Try
                            ocx.EC_SoftDialOut(GetLevelName(), strAreaCode & strCusTel)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
                Catch ex As Exception
                    ShowMsgBox(ex.ToString)
                End Try

            End If

            '呼叫客户3电话
            If sender.name = "FHHB3" Then
                Try

                    Dim strCusName, strCusTel, strAreaCode As String
                    strCusName = GetSysItem("yyserveripaddress", 0)
                    ' FHHB3 dials the FHKHDH3 field.
                    strCusTel = m_Trans.m_Bill.GB.GetHeadText("FHKHDH3")
                    strAreaCode = GetSysItem("bhqz", 0)
                    If strCusName.Trim <> "" Then
                        ocx.EC_Connect(strCusName)
                        Try
                            ocx.EC_SoftDialOut(GetLevelName(), strAreaCode & strCusTel)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))

                Catch ex As Exception
                    ShowMsgBox(ex.ToString)
                End Try

            End If
            ' Unlike the dial branches, the SMS branches have no Try, so any exception from them
            ' goes back to the code that raised the event.
            If sender.name = "FHF1" Then

                Dim t As New CalsaVan.ZenleVia.manuclick
                ' This reads the head text through m_Bill directly, not through GB as the other
                ' lookups do.
                t.SendMobileMsgSingle(m_Trans.m_Bill.GetHeadText("FHPh"), _
                "尊敬的客户您好", Now, True)

                Dim s As SmsGateway.SmsOperator = SmsGateway.SmsOperator.getInstance
                ' The array has 101 slots (0 to 100); only index 0 is filled, and the rest stay
                ' Nothing.
                Dim PhoneList(100) As String '保存手机号码

                PhoneList(0) = m_Trans.m_Bill.GB.GetHeadText("FHPh")
                Dim resa As SmsGateway.Res
                '发送短信
                resa = s.sendMulSms("YOUR_SMS_SERIAL", "YOUR_SMS_PASSWORD", "1980-05-01 19:00:00", "测试短信+测试短信", PhoneList)
                '返回: Res res 里面包括result 和des 两个成员变量

                MsgBox("服务器返回结果标示：" & resa.result & vbCr)
                ' The gateway's result code and description are shown in two separate message
                ' boxes.
                MsgBox("服务器返回结果描述：" & resa.des & vbCr)
            End If


            ' FHF2 sends to the FHGSDH field with fixed gateway arguments.
            If sender.name = "FHF2" Then
                Dim s2 As SmsGateway.SmsOperator = SmsGateway.SmsOperator.getInstance
                Dim PhoneList(100) As String '保存手机号码

                PhoneList(0) = m_Trans.m_Bill.GB.GetHeadText("FHGSDH")
                Dim resa As SmsGateway.Res
                '发送短信
                resa = s2.sendMulSms("YOUR_SMS_SERIAL", "YOUR_SMS_PASSWORD", "1980-05-01 19:00:00", "测试短信+测试短信", PhoneList)
                '返回: Res res 里面包括result 和des 两个成员变量

                MsgBox("服务器返回结果标示：" & resa.result & vbCr)
                MsgBox("服务器返回结果描述：" & resa.des & vbCr)
            End If


            ' FHF3 sends to the FHKHDH3 field with the same fixed arguments.
            If sender.name = "FHF3" Then
                Dim s3 As SmsGateway.SmsOperator = SmsGateway.SmsOperator.getInstance
                Dim PhoneList(100) As String '保存手机号码

                PhoneList(0) = m_Trans.m_Bill.GB.GetHeadText("FHKHDH3")
                Dim resa As SmsGateway.Res
                '发送短信
                resa = s3.sendMulSms("YOUR_SMS_SERIAL", "YOUR_SMS_PASSWORD", "1980-05-01 19:00:00", "测试短信+测试短信", PhoneList)

                MsgBox("服务器返回结果标示：" & resa.result & vbCr)
                MsgBox("服务器返回结果描述：" & resa.des & vbCr)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Runs once the bill form has finished loading; any exception is shown in a message box rather
    ''' than stopping the load.
    ''' </summary>
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try

            If m_Trans.m_Bill.m_IsNewRecord Then
                ' Every new record gets its reception time FHJDSJ set to the system time; for
                ' template 1001 this can be overwritten a few lines below.
                m_Trans.m_Bill.SetHeadCtlText("FHJDSJ", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
            End If
            If m_Trans.m_Bill.m_TempID = 1001 Then

                ' Only LaiDianNum is checked with Contains; the other six keys are read on the
                ' assumption that the caller passed them together.
                If m_Trans.m_Bill.m_IsNewRecord AndAlso m_Trans.m_Bill.m_ParCol IsNot Nothing AndAlso m_Trans.m_Bill.m_ParCol.Contains("LaiDianNum") Then
                    m_Trans.m_Bill.SetHeadCtlText("FHPh", CStr(m_Trans.m_Bill.m_ParCol("LaiDianNum")))
                    m_Trans.m_Bill.SetHeadCtlText("FHBZ", CStr(m_Trans.m_Bill.m_ParCol("city")))
                    m_Trans.m_Bill.SetHeadCtlText("FHName", CStr(m_Trans.m_Bill.m_ParCol("FHName")))
                    m_Trans.m_Bill.SetHeadCtlText("FHSXBH", CStr(m_Trans.m_Bill.m_ParCol("FHSXBH")))
                    m_Trans.m_Bill.SetHeadCtlText("FHSXBH_FHName", CStr(m_Trans.m_Bill.m_ParCol("FHSXBH_FHName")))
                    m_Trans.m_Bill.SetHeadCtlText("FHSXBH_FHSXBHID", CStr(m_Trans.m_Bill.m_ParCol("FHSXBH_FHSXBHID")))
                    ' Runs after the timestamp above, so a passed-in FHJDSJ replaces the current
                    ' time.
                    m_Trans.m_Bill.SetHeadCtlText("FHJDSJ", CStr(m_Trans.m_Bill.m_ParCol("FHJDSJ")))
                End If
                '添加接待次数
                If m_Trans.m_Bill.m_ParCol IsNot Nothing AndAlso m_Trans.m_Bill.m_ParCol.Contains("Num") Then

                    ' Unlike the block above, this applies to existing records too, whenever a Num
                    ' parameter was passed.
                    m_Trans.m_Bill.SetHeadCtlText("FHLDCS", CStr(m_Trans.m_Bill.m_ParCol("Num")))

                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Process.Start gives the FHweb text to the shell, which opens it with the default handler,
    ''' for example a browser for a URL; any failure is swallowed with no message.
    ''' </summary>
    Private Sub btnweb(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Dim farenweb As String = m_Trans.m_Bill.GB.GetHeadText("FHweb")
            Process.Start(farenweb)
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Disconnects the telephony object and drops both references; exceptions are swallowed so the
    ''' bill still closes.
    ''' </summary>
    Private Sub m_Trans_AEvBillClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Trans.AEvBillClosed
        Try
            ocx.EC_DisConnect()
            PhoneControl.Dispose()
            PhoneControl = Nothing
            ocx = Nothing
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Mirrors the toolbar handler for head buttons, with these differences: FHLL sends mail, FHF1
    ''' runs the checked SMS routine, and FHF2 and FHF3 take their gateway credentials and text from
    ''' system items.
    ''' </summary>
    Private Sub m_Trans_AEvHeadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadButtonClick

        If m_Trans.m_Bill.m_TempID = 1001 Then
            If sender.name = "FHCK" Then
                Try
                    Dim strsql As String
                    Dim ds As DataSet
                    Dim FHZJS As Object = m_Trans.m_Bill.GB.GetHeadText("FHZJS")
                    strsql = " select * from bscust where FHName=" & "'" & Replace(CStr(FHZJS), "'", "''") & "'"
                    ds = GetDataSet(strsql, "DefaultTable")
                    Dim hashPar As Hashtable
                    hashPar = New Hashtable
                    hashPar("FHName") = FHZJS
                    If ds.Tables(0).Rows.Count > 0 Then
                        hashPar("FCustID") = ds.Tables(0).Rows(0)("FID")
                    Else
                        hashPar("FCustID") = 0
                    End If
                    hashPar("ParentTempid") = 10149
                    hashPar("FParentID") = m_Parentid
                    Dim entityPub As New BillEditor
                    hashPar("ShowDialog") = False
                    If ds.Tables(0).Rows.Count > 0 Then
                        If ds.Tables(0).Rows(0)("FHJGID") = 0 Then
                            entityPub.ShowEdit(1001, ds.Tables(0).Rows(0)("FID"), hashPar)
                        End If
                    Else
                        MsgBox("没有联系人", MsgBoxStyle.Information)
                    End If
                Catch ex As Exception
                    ShowMsgBox(ex.ToString)
                End Try

            End If
            If sender.name = "FHLL" Then


                ' Here FHLL sends an e-mail instead of dialling as it does on the toolbar;
                ' SendMail1 handles its own errors and messages.
                SendMail1()
            End If
            If sender.name = "FHHB1" Then
                Try


                    Dim strCusName, strCusTel, strAreaCode As String
                    strCusName = GetSysItem("yyserveripaddress", 0)
                    ' Same dial sequence as the toolbar FHHB1 branch, using the FHPh field.
                    strCusTel = m_Trans.m_Bill.GB.GetHeadText("FHPh")
                    strAreaCode = GetSysItem("bhqz", 0)
                    If strCusName.Trim <> "" Then
                        ocx.EC_Connect(strCusName)
                        Try
                            ocx.EC_SoftDialOut(GetLevelName(), strAreaCode & strCusTel)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
                Catch ex As Exception
                    ShowMsgBox(ex.ToString)
                End Try
            End If

            If sender.name = "FHHB2" Then
                Try
                    Dim strCusName, strCusTel, strAreaCode As String
                    strCusName = GetSysItem("yyserveripaddress", 0)
                    strCusTel = m_Trans.m_Bill.GB.GetHeadText("FHGSDH")
                    strAreaCode = GetSysItem("bhqz", 0)
                    If strCusName.Trim <> "" Then
                        ocx.EC_Connect(strCusName)
                        Try
                            ocx.EC_SoftDialOut(GetLevelName(), strAreaCode & strCusTel)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
                Catch ex As Exception
                    ShowMsgBox(ex.ToString)
                End Try

            End If
            If sender.name = "FHHB3" Then
                Try

                    Dim strCusName, strCusTel, strAreaCode As String
                    strCusName = GetSysItem("yyserveripaddress", 0)
                    strCusTel = m_Trans.m_Bill.GB.GetHeadText("FHKHDH3")
                    strAreaCode = GetSysItem("bhqz", 0)
                    If strCusName.Trim <> "" Then
                        ocx.EC_Connect(strCusName)
                        Try
                            ocx.EC_SoftDialOut(GetLevelName(), strAreaCode & strCusTel)
                        Finally
                            ocx.EC_DisConnect()
                            PhoneControl.Dispose()
                        End Try
                    End If
                    m_Trans.m_Bill.SetHeadCtlText("FHHFSJ", Format(g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
                Catch ex As Exception
                    ShowMsgBox(ex.ToString)
                End Try

            End If
            If sender.name = "FHF1" Then

                ' Runs outside any Try, so an exception from the selection or the send goes back
                ' to the event source.
                Me.SendMobileMsg()

            End If

            If sender.name = "FHF2" Then
                Dim s2 As SmsGateway.SmsOperator = SmsGateway.SmsOperator.getInstance
                Dim PhoneList(100) As String '保存手机号码
                Dim GSDHUser, GSDHPwd, GSDHNr As String
                ' The system items dxzch, dxmm and dxnr supply the gateway user, password and
                ' message text; the third argument is an empty string.
                GSDHUser = GetSysItem("dxzch", 0)
                GSDHPwd = GetSysItem("dxmm", 0)
                GSDHNr = GetSysItem("dxnr", 0)
                PhoneList(0) = m_Trans.m_Bill.GB.GetHeadText("FHGSDH")
                Dim resa As SmsGateway.Res
                '发送短信
                resa = s2.sendMulSms(GSDHUser, GSDHPwd, "", GSDHNr, PhoneList)
                '返回: Res res 里面包括result 和des 两个成员变量

                MsgBox("服务器返回结果标示：" & resa.result & vbCr)
                MsgBox("服务器返回结果描述：" & resa.des & vbCr)
            End If


            If sender.name = "FHF3" Then
                Dim s3 As SmsGateway.SmsOperator = SmsGateway.SmsOperator.getInstance
                Dim PhoneList(100) As String '保存手机号码
                Dim GSDHUser, GSDHPwd, GSDHNr As String
                GSDHUser = GetSysItem("dxzch", 0)
                GSDHPwd = GetSysItem("dxmm", 0)
                GSDHNr = GetSysItem("dxnr", 0)
                ' Same steps as FHF2, but sent to the FHKHDH3 field.
                PhoneList(0) = m_Trans.m_Bill.GB.GetHeadText("FHKHDH3")
                Dim resa As SmsGateway.Res
                '发送短信
                resa = s3.sendMulSms(GSDHUser, GSDHPwd, "", GSDHNr, PhoneList)
                '返回: Res res 里面包括result 和des 两个成员变量

                MsgBox("服务器返回结果标示：" & resa.result & vbCr)
                MsgBox("服务器返回结果描述：" & resa.des & vbCr)
            End If


        End If
    End Sub
    ''' <summary>
    ''' Asks the user to pick an entry from selection list 1001128 and sends its FHDXNR text to the
    ''' FHPh number, checking content and number before sending.
    ''' </summary>
    Private Sub SendMobileMsg()
        Dim tt As New CalsaVan.ZenleVia.manuclick
        Dim p_DataRow As DataRow
        Dim ii As Integer
        p_DataRow = ClsSelectItem.SelItemTreeViewList(1001128, "", ii, "", 0)


        Dim DXUser, DXPwd, Dxnr As String
        Dim s As SmsGateway.SmsOperator = SmsGateway.SmsOperator.getInstance
        Dim PhoneList(100) As String '保存手机号码

        DXUser = GetSysItem("dxzch", 0)
        DXPwd = GetSysItem("dxmm", 0)
        Dxnr = GetSysItem("dxnr", 0)
        PhoneList(0) = m_Trans.m_Bill.GB.GetHeadText("FHPh")

        Dim resa As SmsGateway.Res
        ' The checks run in order (content, then a non-empty number, then its length), so only the
        ' first failing rule shows a message.
        If p_DataRow("FHDXNR") <> "" Then
            If PhoneList(0) <> "" Then
                ' The number must be exactly 11 characters; for example a 10-character entry gets
                ' the wrong-length message and nothing is sent.
                If PhoneList(0).Length = 11 Then
                    '发送短信
                    resa = s.sendMulSms(DXUser, DXPwd, "", CStr(p_DataRow("FHDXNR")), PhoneList)
                    MsgBox("服务器返回结果标示：" & resa.result & vbCr & resa.des & vbCr)
                Else
                    MsgBox("您输入的手机位数不正确，请重新确认！")
                End If
            Else
                MsgBox("手机号码不能为空！")
            End If
        Else
            MsgBox("短信内容不能为空！")
        End If

    End Sub

    ''' <summary>
    ''' Builds and sends one plain-text, high-priority e-mail to the FHMail address. The subject and
    ''' body come from a row chosen in selection list 1001131, and the sender account, password and
    ''' SMTP host from the current staff member's bszhiyuan row.
    ''' </summary>
    Sub SendMail1()

        Dim YJ, PassWord, smtp, Fyr, MailTo As String
        YJ = ""
        PassWord = ""
        smtp = ""

        Dim neirong, ZT As String
        Dim p_DataRow As DataRow
        Dim dsZyy As DataSet
        neirong = ""
        ZT = ""
        Dim ii As Integer
        p_DataRow = ClsSelectItem.SelItemTreeViewList(1001131, "", ii, "", 0)
        ' The subject and body are taken only when ii is 1; otherwise both stay empty strings and
        ' the mail is sent without them.
        If ii = 1 Then
            neirong = p_DataRow("FHYJZW")
            ZT = p_DataRow("FHBT")

        End If

        Fyr = Me.m_Trans.m_Bill.GB.GetHeadText("FHLRRY")
        MailTo = m_Trans.m_Bill.GB.GetHeadText("FHMail")
        ' An empty address only shows a prompt, and execution continues; msg.To.Add with an empty
        ' string then throws, and the outer Catch shows it.
        If MailTo = "" Then

            MsgBox("请输入客户的邮箱帐号！")
        End If
        ' The current staff ID g_FHEmpNoID is joined into the SQL as a number, without quotes.
        Dim sql As String = "select * from bszhiyuan where fid=" & g_FHEmpNoID

        dsZyy = GetDataSet(sql, "DefaultTable")
        ' Three separate checks test the same row count, so with no profile row all three prompts
        ' appear in turn and the account, password and host stay empty.
        If dsZyy.Tables(0).Rows.Count > 0 Then
            YJ = dsZyy.Tables(0).Rows(0).Item("FHYXZH").ToString
        Else
            MsgBox("请在您的个人资料里输入邮箱帐号！")
        End If
        If dsZyy.Tables(0).Rows.Count > 0 Then
            PassWord = dsZyy.Tables(0).Rows(0).Item("FHYXMM").ToString
        Else
            MsgBox("请在您的个人资料里输入邮箱密码！")
        End If
        If dsZyy.Tables(0).Rows.Count > 0 Then
            smtp = dsZyy.Tables(0).Rows(0).Item("FHSMTP").ToString
        Else
            MsgBox("请在您的个人资料里输入SMTP服务器地址！")
        End If
        Try
            Dim msg As New System.Net.Mail.MailMessage '消息
            msg.To.Add(MailTo)    '收信人
            ' The sender's display name is the FHLRRY head text, encoded in UTF-8; an empty
            ' account address makes this constructor throw, which ends in the outer Catch.
            msg.From = New System.Net.Mail.MailAddress(YJ, Fyr, System.Text.Encoding.UTF8) '　发件人 
            msg.Subject = ZT  '主题 
            msg.SubjectEncoding = System.Text.Encoding.UTF8  '主题编码格式
            msg.Body = neirong '正文
            msg.BodyEncoding = System.Text.Encoding.UTF8 '正文编码格式
            msg.IsBodyHtml = False '是否是HTML邮件
            msg.Priority = System.Net.Mail.MailPriority.High '优先级
            ' Only Host and Credentials are set, so the port and other options stay at
            ' SmtpClient's defaults.
            Dim client As New System.Net.Mail.SmtpClient
            client.Credentials = New System.Net.NetworkCredential(YJ, PassWord) '用户名，密码
            client.Host = smtp '邮件服务器
            Try
                ' Send returns only after the server has accepted the message, so the success box
                ' means the hand-off to the server finished, and SMTP errors reach the inner Catch.
                client.Send(msg) '发送邮件
                MsgBox("发送成功！")
            Catch sex As System.Net.Mail.SmtpException
                MsgBox(sex.Message, MsgBoxStyle.OkOnly, "发送邮件出错！")
            Finally
                ' Both objects are disposed whether sending succeeded or failed.
                msg.Dispose()
                client.Dispose()
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

End Class
