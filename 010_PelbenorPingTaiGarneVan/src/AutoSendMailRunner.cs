using System;
using System.ComponentModel;
using System.Data;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// The auto-send job (timer of the mail screen, admin only): sends each t_AutoSendMail row not yet sent
    /// (FSendFlag 0) from the current mailbox as an HTML mail to its FTo (addresses separated by ';'), then flags
    /// it and logs it (MailLoader.FlagAutoSendMailSend). The first failure ends the run; the rest stay queued.
    /// </summary>
    class AutoSendMailRunner : MailTaskRunnerBase, ITaskRunner
    {
        public AutoSendMailRunner()
        {
            ErrorInfo = "自动发送邮件任务失败,邮箱{0}";
            NormalInfo = "正在自动发送邮件,邮箱{0}";
            FinsihInfo = "自动发送邮件任务完成,邮箱{0}";
        }

        public void DoTask(BackgroundWorker worker, DoWorkEventArgs e)
        {
            m_worker = worker;
            MailLoader loader = new MailLoader();
            try
            {
                DataTable mails = loader.LoadAutoSendMail();
                if (mails.Rows.Count == 0) return;
                var client = new System.Net.Mail.SmtpClient(MailSetting.SMTPServer, MailSetting.SMTPPort);
                client.UseDefaultCredentials = false;
                client.Credentials = new System.Net.NetworkCredential(MailSetting.UserName, MailSetting.Password);
                int index = 0;
                foreach (DataRow row in mails.Rows)
                {
                    index++;
                    ReportNormalStatus(index * 100 / mails.Rows.Count, string.Format("正发送第{0}封邮件,共{1}封.", index, mails.Rows.Count));
                    string to = Util.ToC(row["FTo"]), subject = Util.ToC(row["FSubject"]);
                    var message = new System.Net.Mail.MailMessage(MailSetting.MailName, to.Trim(';').Replace(';', ','), subject, Util.ToC(row["FBody"]));
                    message.IsBodyHtml = true;
                    message.SubjectEncoding = message.BodyEncoding = System.Text.Encoding.UTF8;
                    client.Send(message);
                    loader.FlagAutoSendMailSend(Util.ToInt(row["FID"]), to, subject);
                    if (CheckTaskCancel(e)) break;
                }
                ReportFinsihStatus(string.Format("发送{0}封邮件", index));
            }
            catch (Exception ex)
            {
                ReportErrorStatus(ex.InnerException != null ? ex.InnerException.Message : ex.Message);
            }
        }
    }
}
