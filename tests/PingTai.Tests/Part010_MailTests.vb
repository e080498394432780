Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Pelbenor.PingTai.GarneVan
Imports WinAppMain

''' <summary>
''' The local mail server for 010's tests: smtp4dev (the dotnet tool of .config/dotnet-tools.json) with the program's
''' mail accounts (025_WinAppMain/mail/appsettings.json: sales, kehu1, kehu2, password = name) on free ports.
''' </summary>
Public Class MailServerFixture
    Implements IDisposable
    Public ReadOnly SmtpPort, Pop3Port As Integer
    Private ReadOnly m_Server As Process

    Public Sub New()
        Dim a As New TcpListener(IPAddress.Loopback, 0), b As New TcpListener(IPAddress.Loopback, 0)
        a.Start() : b.Start()
        SmtpPort = CType(a.LocalEndpoint, IPEndPoint).Port : Pop3Port = CType(b.LocalEndpoint, IPEndPoint).Port
        a.Stop() : b.Stop()
        Dim root As String = DatabaseFixture.RepoRoot()
        Dim psi As New ProcessStartInfo("dotnet", String.Format("smtp4dev --baseappdatapath=""{0}"" --smtpport={1} --pop3port={2} --imapport= --bindaddress=127.0.0.1 --urls=http://127.0.0.1:0 --db= --locksettings",
            Path.Combine(root, "025_WinAppMain", "mail"), SmtpPort, Pop3Port))
        psi.WorkingDirectory = root
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        m_Server = Process.Start(psi)
        Do
            Dim line As String = m_Server.StandardOutput.ReadLine()
            If line Is Nothing Then Throw New InvalidOperationException("the mail server ended before listening")
            If line.Contains("Now listening on") Then Exit Do
        Loop
        m_Server.StandardOutput.BaseStream.CopyToAsync(Stream.Null)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' SIGTERM: the dotnet host passes it on to the server process it started.
        If Not m_Server.HasExited Then Process.Start("kill", "-TERM " & m_Server.Id).WaitForExit()
        m_Server.WaitForExit(10000)
    End Sub
End Class

''' <summary>
''' 010 the mail client over the SQL Server stand-in and the local mail server, driven as a user drives it: the mail
''' screen opened from its menu (业务 > 邮件 > 邮件) in the main window, its toolbar and trees clicked; the seeded
''' mailbox sales@pingtai.local and customers 客户甲/乙 (group 客户) point at the test server.
''' </summary>
<Collection("Database")>
Public Class Part010_MailTests
    Inherits SignedInTests
    Implements IClassFixture(Of MailServerFixture)
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private ReadOnly m_Mail As MailServerFixture
    Private m_Main As frmMain
    Private ReadOnly m_Context As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
    Private ReadOnly m_AutoInstall As Boolean = WindowsFormsSynchronizationContext.AutoInstall

    Public Sub New(db As DatabaseFixture, mail As MailServerFixture)
        m_Mail = mail
        BaseFunction.ExecParam("update GarneVanAdd set FHPopDK=@pop, FHSMTPDK=@smtp where FID=1", "@pop", mail.Pop3Port, "@smtp", mail.SmtpPort)
    End Sub

    Public Overrides Sub Dispose()
        If m_Main IsNot Nothing Then
            For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot m_Main).ToArray() : f.Dispose() : Next
            m_Main.Dispose()
        End If
        Threading.SynchronizationContext.SetSynchronizationContext(m_Context)
        WindowsFormsSynchronizationContext.AutoInstall = m_AutoInstall
        MyBase.Dispose()
    End Sub

    ' A mailbox of the test server set up in GarneVanAdd (as the settings form 1123 saves it).
    Private Sub AddMailbox(fid As Integer, account As String, password As String)
        BaseFunction.ExecParam("delete from GarneVanAdd where FID=@fid" & vbCrLf &
            "insert into GarneVanAdd(FID,FHMailName,FHPop,FHPopDK,FHPopAcc,FHPopMiMa,FHSMTP,FHSMTPDK) values(@fid,@name,'127.0.0.1',@pop,@acc,@pwd,'127.0.0.1',@smtp)",
            "@fid", fid, "@name", account & "@pingtai.local", "@pop", m_Mail.Pop3Port, "@acc", account, "@pwd", password, "@smtp", m_Mail.SmtpPort)
    End Sub

    ' The program's UI thread context (WindowsFormsSynchronizationContext) for the test's thread. Mono's posts through
    ' one control made on the thread that first used that class, which need not be the test's; this one posts through
    ' a control of the test's thread, so the test's DoEvents runs the job's end as the program's message loop does.
    ' Mono puts its own in place whenever a control is made, unless AutoInstall is off.
    Private Class TestThreadContext
        Inherits Threading.SynchronizationContext
        Private ReadOnly m_Control As New Control()

        Public Sub New()
            m_Control.CreateControl()
            Dim unused = m_Control.Handle
        End Sub

        Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
            m_Control.BeginInvoke(d, state)
        End Sub

        Public Overrides Sub Send(d As Threading.SendOrPostCallback, state As Object)
            m_Control.Invoke(d, state)
        End Sub

        Public Overrides Function CreateCopy() As Threading.SynchronizationContext
            Return Me
        End Function
    End Class

    ' The main window as a plain login builds it; its menu item 邮件 opens the mail screen. As on the program's
    ' UI thread, the mail jobs report back through this thread's message loop (not the test runner's threads).
    Private Function OpenMailScreen() As MailListForm
        WindowsFormsSynchronizationContext.AutoInstall = False
        Threading.SynchronizationContext.SetSynchronizationContext(New TestThreadContext())
        m_Main = MainWindow(False)
        Dim item = FindItem(m_Main.Menu.MenuItems, "920001")
        Assert.Equal("邮件", item.Text)
        ModalDriver.Watch(Sub() item.PerformClick())
        Return m_Main.MdiChildren.OfType(Of MailListForm)().Single()
    End Function

    Private Shared Function Part(Of T As Control)(f As Control, name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function

    ' Picks the mailbox (or its folder) in the mail screen's tree.
    Private Shared Sub Pick(screen As MailListForm, mailbox As String, Optional folder As String = Nothing)
        Dim tv = Part(Of TreeView)(screen, "tvMailAddr")
        ' A tree selects (and raises AfterSelect) once it has its window, as it has on the shown screen.
        tv.CreateControl() : Dim unused = tv.Handle
        Dim node = tv.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = mailbox)
        tv.SelectedNode = If(folder Is Nothing, node, node.Nodes(folder))
    End Sub

    ' Clicks a mail job's button and waits until the task window reports its end; the window's lines.
    Private Shared Function RunTask(ts As ToolStrip, name As String) As String()
        Dim task As Form = Nothing
        ModalDriver.Watch(Sub() Press(ts, name))
        Dim until = Now.AddSeconds(180)
        Do
            Application.DoEvents()
            task = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "TaskDisplayerForm")
            If task IsNot Nothing AndAlso Not CType(task.GetType().GetField("worker").GetValue(task), ComponentModel.BackgroundWorker).IsBusy Then Exit Do
            Assert.True(Now < until, "the mail job did not end")
            Threading.Thread.Sleep(20)
        Loop
        Application.DoEvents()
        Dim list = Part(Of ListBox)(task, "lstInfo")
        Dim lines = list.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray()
        list.Items.Clear()
        Return lines
    End Function

    Private Shared Function MailRows(subject As String) As DataTable
        Return BaseFunction.GetDataTableParam("select * from t_MailBody where FSubject=@s order by FID", "@s", subject)
    End Function

    <Fact>
    Public Sub Mail_to_a_customer_group_with_an_attachment_is_sent_then_received_listed_and_its_attachment_saved()
        AddMailbox(920101, "kehu1", "kehu1")
        Dim subject = "报价 " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim file = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName, "报价单.txt")
        IO.File.WriteAllText(file, "单价 12.5 元")
        Dim screen = OpenMailScreen()
        Pick(screen, "sales@pingtai.local")
        ' 新邮件: a mail to the customer group 客户 (客户甲 and 客户乙 as blind copies), with a file attached.
        Dim tsMain = Part(Of ToolStrip)(screen, "tsMain")
        ModalDriver.Watch(Sub() Press(tsMain, "newmail"))
        Dim compose = Application.OpenForms.OfType(Of SendMailForm)().Single()
        ModalDriver.RunModal(Of SelectCustTreeListForm)(
            Sub(dlg)
                Dim group = Part(Of TreeView)(dlg, "tvwCust").Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "01(客户)")
                group.Checked = True
                Press(Part(Of ToolStrip)(dlg, "toolStrip1"), "select")
            End Sub, Sub() Press(Part(Of ToolStrip)(compose, "TS"), "CustList"))
        Assert.Equal("新邮件,选择2客户", compose.Text)
        Part(Of CaptionTextBox)(compose, "txtMailSubject").Text = subject
        Part(Of Control)(compose, "txtBody").Text = "<p>附件是报价单。</p>"
        compose.GetType().GetMethod("AddAttachmentFile", Flags).Invoke(compose, {file})
        ' 发送: saved as waiting with its group, then sent by the job that the send starts.
        Dim lines = RunTask(Part(Of ToolStrip)(compose, "TS"), "Send")
        Assert.Contains(lines, Function(l) l.StartsWith("发送邮件任务完成,邮箱sales@pingtai.local"))
        Assert.True(compose.IsDisposed, "the compose window stays open")
        Dim sent = MailRows(subject)
        Assert.Equal(1, sent.Rows.Count)
        Assert.Equal(2, CInt(sent.Rows(0)("FType")))
        ' Both customers are recorded as sent for this mail.
        Assert.Equal({920001, 920002}, BaseFunction.GetDataTableParam("select FCustID from t_MailBCCList where FID=@id and FSendFlag=1 order by FCustID", "@id", sent.Rows(0)("FID")).
            Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("FCustID"))).ToArray())

        ' 客户甲's mailbox, set up beside sales, receives it.
        Pick(screen, "kehu1@pingtai.local")
        lines = RunTask(tsMain, "sycmail")
        Assert.Contains(lines, Function(l) l.StartsWith("收取邮件任务完成,邮箱kehu1@pingtai.local"))
        Dim got = MailRows(subject).Select("FMailAddress='kehu1@pingtai.local'").Single()
        Assert.Equal(1, CInt(got("FType")))
        Assert.Equal("sales@pingtai.local", got("FFrom"))
        ' Listed under its 收件箱 and shown when picked, with its attachment.
        Pick(screen, "kehu1@pingtai.local", "接收")
        Dim list = Part(Of DataGridView)(screen, "lvwMailHeader")
        Dim row = list.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("FSubject").Value) = subject)
        ModalDriver.Watch(Sub() list.CurrentCell = row.Cells("FSubject"))
        Dim shown = Part(Of MailDisplayer)(screen, "mailDisplayer1").MailMessage
        Assert.Equal(subject, shown.Subject)
        Assert.Contains("附件是报价单", shown.GetBody("text/html"))
        Dim attachment = BaseFunction.GetDataTableParam("select FIndex,FFileName,FSize from t_MailAttachment where FID=@id", "@id", got("FID")).Rows.Cast(Of DataRow)().Single()
        Assert.Equal("报价单.txt", attachment("FFileName"))
        Assert.Equal(15, CInt(attachment("FSize")))
        Dim item = Part(Of ListView)(screen, "lstAttachment").Items.Cast(Of ListViewItem)().Single()
        Dim copy = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        CType(item.Tag, Kingthy.Mail.MailAttachment).SaveToFile(copy)
        Assert.Equal("单价 12.5 元", IO.File.ReadAllText(copy))
    End Sub

    <Fact>
    Public Sub Mail_to_a_customer_group_with_no_valid_address_reports_the_customer_and_sends_no_copy()
        BaseFunction.ExecNoReturn("insert into tgroup(FID,FNo,FName,FType,FParentID) values(920011,'02','退信',1001,0)" & vbCrLf &
            "insert into bscust(FID,FNo,FHName,FParentID,FHMail) values(920003,'M003','客户丙',920011,'kehu3')")
        Try
            Dim screen = OpenMailScreen()
            Pick(screen, "sales@pingtai.local")
            Dim tsMain = Part(Of ToolStrip)(screen, "tsMain")
            RunTask(tsMain, "sycmail")
            ModalDriver.Watch(Sub() Press(tsMain, "newmail"))
            Dim compose = Application.OpenForms.OfType(Of SendMailForm)().Single()
            ModalDriver.RunModal(Of SelectCustTreeListForm)(
                Sub(dlg)
                    Part(Of TreeView)(dlg, "tvwCust").Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "02(退信)").Checked = True
                    Press(Part(Of ToolStrip)(dlg, "toolStrip1"), "select")
                End Sub, Sub() Press(Part(Of ToolStrip)(compose, "TS"), "CustList"))
            Part(Of CaptionTextBox)(compose, "txtMailSubject").Text = "通知 " & Guid.NewGuid().ToString("N").Substring(0, 8)
            Part(Of Control)(compose, "txtBody").Text = "<p>放假。</p>"
            Dim lines = RunTask(Part(Of ToolStrip)(compose, "TS"), "Send")
            Assert.Contains("发送邮件任务失败,邮箱sales@pingtai.local: 客户:M003(客户丙)的emailkehu3无效.", lines)
            Assert.Contains(lines, Function(l) l.StartsWith("发送邮件任务完成,邮箱sales@pingtai.local"))
            ' The group mail's 收件人 is the mailbox itself: with no blind copy left, nothing goes out, not even to it.
            Assert.Contains("收取邮件任务完成,邮箱sales@pingtai.local: 没有新邮件", RunTask(tsMain, "sycmail"))
        Finally
            BaseFunction.ExecNoReturn("delete from bscust where FID=920003" & vbCrLf & "delete from tgroup where FID=920011")
        End Try
    End Sub

    <Fact>
    Public Sub Mail_already_received_is_skipped_by_its_UID()
        AddMailbox(920101, "kehu1", "kehu1")
        Dim subject = "对账 " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' A mail to 客户甲 from outside the program.
        Dim smtp As New Net.Mail.SmtpClient("127.0.0.1", m_Mail.SmtpPort) With {.Credentials = New NetworkCredential("kehu2", "kehu2")}
        smtp.Send("kehu2@pingtai.local", "kehu1@pingtai.local", subject, "请核对。")
        Dim screen = OpenMailScreen()
        Pick(screen, "kehu1@pingtai.local")
        Dim tsMain = Part(Of ToolStrip)(screen, "tsMain")
        RunTask(tsMain, "sycmail")
        Assert.Equal(1, MailRows(subject).Rows.Count)
        ' Still on the server, it is not fetched a second time.
        Dim lines = RunTask(tsMain, "sycmail")
        Assert.Contains(lines, Function(l) l = "收取邮件任务完成,邮箱kehu1@pingtai.local: 没有新邮件")
        Assert.Equal(1, MailRows(subject).Rows.Count)
    End Sub

    <Fact>
    Public Sub Mail_list_shows_the_sender_under_发件人_and_the_recipient_under_收件人()
        Dim subject = "回执 " & Guid.NewGuid().ToString("N").Substring(0, 8)
        BaseFunction.ExecParam("insert into t_MailBody(FID,FMailAddress,FTo,FFrom,FSubject,FDate,FType) values(920201,'sales@pingtai.local','sales@pingtai.local','kehu2@pingtai.local',@s,'2099-01-01',1)" & vbCrLf &
            "insert into t_RecvMail_Data(FID,FFile) values(920201,@f)", "@s", subject, "@f", Text.Encoding.ASCII.GetBytes("From: kehu2@pingtai.local" & vbCrLf & "To: sales@pingtai.local" & vbCrLf & vbCrLf & "x"))
        Try
            Dim screen = OpenMailScreen()
            ModalDriver.Watch(Sub() Pick(screen, "sales@pingtai.local", "接收"))
            Dim list = Part(Of DataGridView)(screen, "lvwMailHeader")
            Dim row = list.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("FSubject").Value) = subject)
            Dim cell = Function(header As String) row.Cells.Cast(Of DataGridViewCell)().Single(Function(c) c.OwningColumn.HeaderText = header).Value
            Assert.Equal("kehu2@pingtai.local", cell("发件人"))
            Assert.Equal("sales@pingtai.local", cell("收件人"))
        Finally
            BaseFunction.ExecNoReturn("delete from t_MailBody where FID=920201" & vbCrLf & "delete from t_RecvMail_Data where FID=920201")
        End Try
    End Sub

    <Fact>
    Public Sub Send_refused_by_the_server_reports_the_error_and_leaves_the_mail_unsent()
        AddMailbox(920102, "kehu2", "wrong")
        Dim subject = "通知 " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim screen = OpenMailScreen()
        Pick(screen, "kehu2@pingtai.local")
        ModalDriver.Watch(Sub() Press(Part(Of ToolStrip)(screen, "tsMain"), "newmail"))
        Dim compose = Application.OpenForms.OfType(Of SendMailForm)().Single()
        Dim ts = Part(Of ToolStrip)(compose, "TS")
        ' 客户: the customers named 客户… picked in the customer list.
        ModalDriver.RunModal(Of SelectCustomForm)(
            Sub(dlg)
                Dim bar = Part(Of ToolStrip)(dlg, "toolStrip1")
                Part(Of CaptionTextBox)(dlg, "txtCustName").Text = "客户"
                Press(bar, "Search")
                Press(bar, "SelAll")
                Press(bar, "select")
            End Sub, Sub() Press(ts, "MailTo"))
        Dim sendTo = Part(Of CaptionTextBox)(compose, "txtSendTo")
        Assert.Equal("kehu1@pingtai.local;kehu2@pingtai.local", sendTo.Text)
        Part(Of CaptionTextBox)(compose, "txtMailSubject").Text = subject
        Part(Of Control)(compose, "txtBody").Text = "明天停电。"
        ' The server refuses the login: the job reports it and the mail waits in 待发件箱.
        Dim lines = RunTask(ts, "Send")
        Assert.Contains(lines, Function(l) l.StartsWith("发送邮件任务失败,邮箱kehu2@pingtai.local: ") AndAlso l.Contains("535"))
        Assert.Equal(3, CInt(MailRows(subject).Rows.Cast(Of DataRow)().Single()("FType")))
    End Sub
End Class
