/*
 * Sends a mailbox's unsent messages over SMTP. It loads the unsent rows through MailLoader, parses
 * each stored raw message, converts it to a System.Net.Mail message and sends it. Messages with a
 * BCC customer list go out in batches with those customers as Bcc, and each batch's customer ids
 * go to SaveBCCList after that batch is sent. Once a message's sends are done, FlagMailBodySend
 * marks it. An exception on any message ends the whole run.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using Kingthy.Mail;
using System.Data;
using System.Net.Mail;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// 发送邮件任务
    /// </summary>
    class SendMailRunner : MailTaskRunnerBase, ITaskRunner
    {
        public SendMailRunner()
        {
            ErrorInfo = "发送邮件任务失败,邮箱{0}";
            NormalInfo = "正在发送邮件,邮箱{0}";
            FinsihInfo = "发送邮件任务完成,邮箱{0}";
        }

        /// <summary>
        /// 邮件发送工作
        /// </summary>
        /// <param name="worker">BackgroundWorker对象</param>
        /// <param name="e">参数</param>
        public void DoTask(BackgroundWorker worker, DoWorkEventArgs e)
        {
            m_worker = worker;
            MailLoader loader = new MailLoader();
            try
            {
                DataTable sendMail = loader.LoadMailByType(MailSetting.MailName, MailDataTypeEnum.未发送);
                if (CheckTaskCancel(e)) return;
                // With no unsent rows it returns without reporting any status.
                if (sendMail.Rows.Count == 0) return;

                ReportNormalStatus(0, "准备发送邮件.");

                // One SmtpClient with the mailbox's account serves every message in the run.
                System.Net.Mail.SmtpClient sendClient = new System.Net.Mail.SmtpClient(MailSetting.SMTPServer, MailSetting.SMTPPort);
                {
                    // Default credentials are turned off so the server receives the mailbox's user
                    // name and password rather than the process's login.
                    sendClient.UseDefaultCredentials = false;
                    sendClient.Credentials = new System.Net.NetworkCredential(MailSetting.UserName, MailSetting.Password);
                }
                int index = 0;
                foreach (DataRow sendAddr in sendMail.Rows)
                {
                    try
                    {
                        index++;
                        // Progress covers 10 to 90: the 3rd of 4 messages reports 10 + 0.75 × 80 =
                        // 70.
                        ReportNormalStatus(10 + ((int)(((float)index / (float)sendMail.Rows.Count) * 80)), string.Format("准备发送第{0}封邮件,共{1}封.", index, sendMail.Rows.Count));

                        int id = Util.ToInt(sendAddr["FID"]);
                        DataTable mailDataTable = loader.LoadMailDataByID(id);
                        if (mailDataTable.Rows.Count > 0)
                        {
                            byte[] mailData = Util.ToByteArray(mailDataTable.Rows[0]["FFile"]);
                            if (mailData != null)
                            {
                                // Unlike the receive runner, which passes the POP3 client's
                                // charset, this parse passes ASCII.
                                Kingthy.Mail.MailMessage message = Kingthy.Mail.Mime.MimeParser.Parse(mailData, System.Text.Encoding.ASCII);
                                DataTable bccList = loader.LoadBCCList(id);
                                // A null list means one plain send to the message's own To and CC;
                                // any non-null list takes the batched path.
                                if (bccList == null)
                                {
                                    ReportNormalStatus(10 + ((int)(((float)index / (float)sendMail.Rows.Count) * 80)), string.Format("正发送第{0}封邮件,共{1}封.", index, sendMail.Rows.Count));
                                    System.Net.Mail.MailMessage msMessage = ConvertToMSMessage(message);
                                    sendClient.Send(msMessage);
                                    // The 200 ms pause spaces out consecutive sends on the shared
                                    // client.
                                    System.Threading.Thread.Sleep(200);
                                }
                                else
                                {
                                    List<System.Net.Mail.MailAddress> bccAddrList = new List<MailAddress>();
                                    List<int> idList = new List<int>();
                                    int lastProcessIndex = 0;
                                    for (int i = 0; i < bccList.Rows.Count; i++)
                                    {
                                        DataRow bccRow = bccList.Rows[i];
                                        try
                                        {
                                            // An address that MailAddress cannot parse throws
                                            // here. The catch reports the customer's FNo, FHName
                                            // and FHMail, and the loop goes on without that
                                            // customer.
                                            System.Net.Mail.MailAddress newAddr = new MailAddress(Util.ToC(bccRow["FHMail"]));
                                            idList.Add(Util.ToInt(bccRow["FID"]));
                                            bccAddrList.Add(newAddr);
                                        }
                                        catch
                                        {
                                            ReportErrorStatus(string.Format("客户:{0}({1})的email{2}无效.", bccRow["FNo"], bccRow["FHName"], bccRow["FHMail"]));
                                        }
                                        // A batch is sent once it holds more than 25 addresses, so
                                        // a send carries up to 26, and the last row sends whatever
                                        // remains. For example, 60 valid customers go out as 26,
                                        // 26 and 8.
                                        if (bccAddrList.Count > 0 && (bccAddrList.Count > 25 || i == (bccList.Rows.Count - 1)))
                                        {
                                            // lastProcessIndex + 1 and i + 1 are 1-based row
                                            // numbers for the report, giving rows 1 - 26 and then
                                            // 27 - 52.
                                            ReportNormalStatus(10 + ((int)(((float)index / (float)sendMail.Rows.Count) * 80)), string.Format("正发送第{0}封邮件,共{1}封.群发{2} - {3}客户", index, sendMail.Rows.Count, lastProcessIndex + 1, i + 1));

                                            lastProcessIndex = i + 1;
                                            System.Net.Mail.MailMessage msMessage = ConvertToMSMessage(message, bccAddrList);
                                            sendClient.Send(msMessage);
                                            System.Threading.Thread.Sleep(200);

                                            // Customer ids are saved only after their batch has
                                            // been sent, so a send that throws leaves that batch's
                                            // ids unsaved.
                                            loader.SaveBCCList(id, idList.ToArray());
                                            bccAddrList.Clear();
                                            idList.Clear();
                                        }
                                    }
                                }
                                // The mark comes after every send for this message; any throw
                                // before it skips the mark and, through the catch, ends the run.
                                loader.FlagMailBodySend(Util.ToInt(sendAddr["FID"]));
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        string errorInfo = ex.Message;
                        // When an inner exception exists, only its message is reported.
                        if (ex.InnerException != null)
                        {
                            errorInfo = ex.InnerException.Message;
                        }
                        ReportErrorStatus(errorInfo);
                        // This break stops all remaining messages after the first failure, unlike
                        // the per-customer catch for bad addresses.
                        break;
                    }
                    if (CheckTaskCancel(e)) break;
                }
                // The count reported is the number of rows loaded at the start.
                ReportFinsihStatus(sendMail.Rows.Count == 0 ? "没有待发邮件." : string.Format("发送{0}封邮件", sendMail.Rows.Count));
            }
            catch (Exception ex)
            {
                string errorInfo = ex.Message;
                if (ex.InnerException != null)
                {
                    errorInfo = ex.InnerException.Message;
                }
                ReportErrorStatus(errorInfo);
            }
        }

        /// <summary>
        /// 邮件格式转换
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        private System.Net.Mail.MailMessage ConvertToMSMessage(Kingthy.Mail.MailMessage message)
        {
            // An empty list means no Bcc addresses are added.
            return ConvertToMSMessage(message, new List<MailAddress>());
        }
        /// <summary>
        /// 邮件转换成传出的格式
        /// </summary>
        /// <param name="message"></param>
        /// <returns></returns>
        private System.Net.Mail.MailMessage ConvertToMSMessage(Kingthy.Mail.MailMessage message, List<MailAddress> bccList)
        {
            // Builds a new outgoing message from the parsed one's sender, subject, To and CC, and
            // adds the batch's Bcc addresses when there are any.
            System.Net.Mail.MailMessage msMessage = new System.Net.Mail.MailMessage();
            msMessage.From = message.From;
            msMessage.Subject = message.Subject;
            foreach (System.Net.Mail.MailAddress addr in message.To)
            {
                msMessage.To.Add(addr);
            }
            foreach (System.Net.Mail.MailAddress addr in message.CC)
            {
                msMessage.CC.Add(addr);
            }
            if (bccList.Count > 0)
            {
                foreach (System.Net.Mail.MailAddress addr in bccList)
                {
                    msMessage.Bcc.Add(addr);
                }
            }
            // The body is always sent as HTML, whatever type the stored mail had.
            // Mono's SmtpClient writes a lone alternate view beside attachments without its boundary, which loses
            // the body, so the HTML goes in as the message body (the same text/html part).
            msMessage.Body = message.Body;
            msMessage.IsBodyHtml = true;
            msMessage.BodyEncoding = Encoding.UTF8;
            // Each attachment is built from the parsed attachment's content stream under its
            // original file name.
            foreach (MailAttachment attach in message.Attachments)
            {
                System.Net.Mail.Attachment msAttach = new System.Net.Mail.Attachment(attach.ContentStream, attach.FileName);
                msMessage.Attachments.Add(msAttach);
            }
            return msMessage;
        }
    }
}
