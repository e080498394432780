/*
 * Downloads new messages from the mailbox's POP3 server and stores each one through MailSaverNew,
 * reporting progress and errors through the base class. It lists the server's messages and keeps
 * those whose UID has no t_MailBody row. For each kept message it fetches the raw bytes, parses
 * them, takes a new id from GetMaxID, and saves the attachments, raw data and header under that
 * id. A failure on one message is reported and the loop moves on, and cancellation is checked
 * after every message.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Kingthy.Mail.POP3;
using Kingthy.Mail;
using Kingthy.Mail.Mime;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// 收邮件任务
    /// </summary>
    class RecvMailRunner : MailTaskRunnerBase, ITaskRunner
    {
        public RecvMailRunner()
        {
            ErrorInfo = "收取邮件任务失败,邮箱{0}";
            NormalInfo = "正在收取邮件,邮箱{0}";
            FinsihInfo = "收取邮件任务完成,邮箱{0}";
        }

        #region ITaskRunner Members
        /// <summary>
        /// 收邮件的工作
        /// </summary>
        /// <param name="worker"></param>
        /// <param name="e"></param>
        public void DoTask(BackgroundWorker worker, DoWorkEventArgs e)
        {
            this.m_worker = worker;

            // The client is built from the node's EMailSetting before the try block, so the catch
            // can call Disconnect on it.
            POP3Client pop3 = new POP3Client(MailSetting.Pop3Server, MailSetting.Pop3Port, MailSetting.UserName, MailSetting.Password);

            try
            {
                // 准备开始连接数据
                ReportNormalStatus(0, "正在连接邮箱...");

                // 连接服务器
                pop3.Connect();

                // 获取服务器上的邮件列表
                List<MailInfo> serverMails = pop3.GetMailList(true);
                List<MailInfo> downloadMails = new List<MailInfo>();

                if (CheckTaskCancel(e)) return;

                ReportNormalStatus(5, "连接成功，获取待下载邮件信息....");

                // 过滤需要下载的
                foreach (MailInfo mail in serverMails)
                {
                    // Single quotes in the UID are doubled so it stays one SQL string literal, and
                    // a null UID becomes an empty string. A message whose UID already has a
                    // t_MailBody row is not downloaded.
                    string sql = String.Format("select 1 from t_MailBody where FUID ='{0}'", (mail.UID ?? string.Empty).Replace("'", "''"));
                    int hadMail = Pelbenor.PingTai.BaseFunction.ExecReturnRowCount(sql);
                    if (hadMail == 0)
                    {
                        downloadMails.Add(mail);
                    }
                    // This break ends only the filter loop; messages already picked still start
                    // downloading, and cancellation is checked again after the first one.
                    if (CheckTaskCancel(e)) break;
                }
                int mailIndex = 0;//邮件序号
                if (downloadMails.Count > 0)
                {
                    foreach (MailInfo mail in downloadMails)
                    {
                        mailIndex++;
                        // Progress runs from 10 to 100 across the downloads: with 4 messages, the
                        // second reports 10 + 0.5 × 90 = 55 before its data is fetched.
                        try
                        {
                            //总体划分, 95%下载邮件, 5%保存完成
                            string notify = string.Format("正在下载第{0}封邮件,共({1})封邮件...", mailIndex, downloadMails.Count);

                            //下载邮件
                            ReportNormalStatus(10 + (int)(((float)mailIndex / (float)downloadMails.Count) * 90), notify);
                            // A null result skips the message without reporting an error.
                            Byte[] mailData = pop3.GetMailData(mail.Id);
                            if (mailData != null)
                            {
                                MailMessage mailMessage = MimeParser.Parse(mailData, pop3.Charset);
                                // The id is taken once and shared by all three saves, so the
                                // attachment, data and body rows for one message carry the same
                                // FID.
                                Int32 recvMailID = Pelbenor.PingTai.BaseFunction.GetMaxID("t_MailBody", 1);
                                // using closes the saver's connection even when a save throws; the
                                // catch below then reports the error and the next message is
                                // tried.
                                using (MailSaverNew mailSaver = new MailSaverNew(mailMessage))
                                {
                                    mailSaver.DoSaveAttatch(recvMailID, mailMessage.DeliveryDate);
                                    mailSaver.DoSaveMailData(recvMailID, mailData);
                                    mailSaver.DoSaveMailHeader(recvMailID, MailSetting.MailName, mail.Size, mail.UID, MailDataTypeEnum.接收);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            ReportErrorStatus(ex.Message);
                        }
                        if (CheckTaskCancel(e)) break;
                    }
                }
                pop3.Disconnect();
                // mailIndex counts every message attempted, including ones that failed or returned
                // no data, and it stops short if a cancel broke the loop.
                ReportFinsihStatus(downloadMails.Count > 0 ? string.Format("共收取了{0}封新邮件", mailIndex) : "没有新邮件");
            }
            catch (Exception ex)
            {
                pop3.Disconnect();
                ReportErrorStatus(ex.Message);
            }
        }
        #endregion
    }
}
