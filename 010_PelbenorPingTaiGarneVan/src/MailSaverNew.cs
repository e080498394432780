/*
 * Writes one parsed message to the database over a single SqlConnection that the constructor opens
 * and Dispose closes. The caller supplies the row id and calls the save methods. Attachments go to
 * t_MailAttachment, the raw message bytes to t_RecvMail_Data, the header and HTML body to
 * t_MailBody, and customer ids to t_MailBCCList. Each insert runs as its own command with no
 * surrounding transaction, so every insert commits on its own. The receive runner wraps the object
 * in using so the connection is closed after saving.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Kingthy.Mail;
using System.Data.SqlClient;
using System.Data;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// 邮件添加类
    /// </summary>
    class MailSaverNew : IDisposable
    {
        /// <summary>
        /// The parsed message whose addresses, subject, body and attachments the save methods read.
        /// </summary>
        private MailMessage m_mailMessage;//邮件
        /// <summary>
        /// Opened in the constructor and shared by every command; it stays open until Dispose.
        /// </summary>
        private SqlConnection m_connection;//sql连接

        /// <summary>
        /// 邮件添加类构造函数
        /// </summary>
        /// <param name="mailMessage">邮件</param>
        public MailSaverNew(MailMessage mailMessage)
        {
            // Open throws here if the database cannot be reached, so construction fails before any
            // save method can run.
            m_connection = new SqlConnection(Pelbenor.PingTai.PelbeNorPublicEnum.PelbeNorEnum.g_ConnString);
            m_connection.Open();
            m_mailMessage = mailMessage;
        }

        /// <summary>
        /// 保存附件
        /// </summary>
        /// <param name="id">邮件序号</param>
        /// <param name="mailDate">日期</param>
        public void DoSaveAttatch(Int32 id, DateTime mailDate)
        {
            // FIndex is 1-based: the first attachment gets 1 and the second 2, in the order the
            // message lists them. A message with no attachments inserts nothing.
            Int32 index = 0;
            foreach (MailAttachment attatch in m_mailMessage.Attachments)
            {
                index++;
                // A new command is built for each attachment, so parameters never carry over
                // between rows.
                SqlCommand cmd = new SqlCommand();
                cmd.Connection = m_connection;
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = "insert into t_MailAttachment(FID,FIndex,FFileName,FSize) values(@FID,@FIndex,@FFileName,@FSize)";
                SqlParameter sqlPara = new SqlParameter("@FID", System.Data.SqlDbType.Int);
                sqlPara.Value = id;
                cmd.Parameters.Add(sqlPara);
                sqlPara = new SqlParameter("@FIndex", System.Data.SqlDbType.Int);
                sqlPara.Value = index;
                cmd.Parameters.Add(sqlPara);
                sqlPara = new SqlParameter("@FFileName", System.Data.SqlDbType.VarChar, 300);
                sqlPara.Value = attatch.FileName;
                cmd.Parameters.Add(sqlPara);
                sqlPara = new SqlParameter("@FSize", System.Data.SqlDbType.Int);
                // FSize is the byte length of the attachment's content stream; for example, a
                // 2,048-byte file stores 2048.
                sqlPara.Value = attatch.ContentStream.Length;
                cmd.Parameters.Add(sqlPara);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// 保存邮件内容
        /// </summary>
        /// <param name="id">邮件序号</param>
        /// <param name="mailData">内容</param>
        public void DoSaveMailData(Int32 id, byte[] mailData)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_connection;
            cmd.CommandType = CommandType.Text;
            // The raw message bytes are stored unchanged in an Image column, so the complete
            // message can be parsed again later from FFile.
            cmd.CommandText = "insert into t_RecvMail_Data(FID,FFile) values(@FID,@FFile)";
            SqlParameter sqlPara = new SqlParameter();
            sqlPara = new SqlParameter("@FFile", System.Data.SqlDbType.Image);
            sqlPara.Value = mailData;
            cmd.Parameters.Add(sqlPara);
            // Parameters bind by name, so adding @FFile before @FID makes no difference.
            sqlPara = new SqlParameter("@FID", System.Data.SqlDbType.Int);
            sqlPara.Value = id;
            cmd.Parameters.Add(sqlPara);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// 保存邮件标题
        /// </summary>
        /// <param name="id">邮件序号</param>
        /// <param name="mailName">所属邮箱名</param>
        /// <param name="size">邮件size</param>
        /// <param name="uid">邮件uid</param>
        /// <param name="mailType">邮件类型</param>
        public void DoSaveMailHeader(Int32 id, String mailName, Int32 size, string uid, MailDataTypeEnum mailType)
        {
            // To and CC are each flattened into one semicolon-terminated string; for example, two
            // recipients give "a@x;b@y;", each written by MailAddress.ToString.
            StringBuilder addrs = new StringBuilder();
            foreach (System.Net.Mail.MailAddress addr in m_mailMessage.To)
            {
                addrs.Append(addr.ToString() + ";");
            }
            string to = addrs.ToString();
            // The list is trimmed to 500 characters before it goes into the VarChar(1000)
            // parameter, so a long list may end partway through an address.
            if (to.Length > 500)
            {
                to = to.Substring(0, 500);
            }
            StringBuilder ccs = new StringBuilder();
            foreach (System.Net.Mail.MailAddress addr in m_mailMessage.CC)
            {
                ccs.Append(addr.ToString() + ";");
            }
            string cc = ccs.ToString();
            if (cc.Length > 500)
            {
                cc = cc.Substring(0, 500);
            }
            StringBuilder sqlStr = new StringBuilder();
            sqlStr.AppendLine("insert into t_MailBody(FID,FMailAddress,FTo,FFrom,FCC,Fsubject,Fdate,Fbody,Fsize,Ftype,FUID)");
            sqlStr.AppendLine("values(@FID,@FMailAddress,@FTo,@FFrom,@FCC,@Fsubject,@Fdate,@Fbody,@Fsize,@Ftype,@FUID)");
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = m_connection;
            cmd.CommandType = CommandType.Text;
            cmd.CommandText = sqlStr.ToString();
            SqlParameter sqlPara = new SqlParameter();
            sqlPara = new SqlParameter("@FID", System.Data.SqlDbType.Int);
            sqlPara.Value = id;
            cmd.Parameters.Add(sqlPara);
            // The parameter sizes cap the mailbox name at 40 characters and the sender at 80.
            sqlPara = new SqlParameter("@FMailAddress", System.Data.SqlDbType.VarChar, 40);
            sqlPara.Value = mailName;
            cmd.Parameters.Add(sqlPara);
            sqlPara = new SqlParameter("@FTo", System.Data.SqlDbType.VarChar, 1000);
            sqlPara.Value = to;
            cmd.Parameters.Add(sqlPara);
            sqlPara = new SqlParameter("@FFrom", System.Data.SqlDbType.VarChar, 80);
            // Only the sender's bare address is stored, without any display name.
            sqlPara.Value = m_mailMessage.From.Address;
            cmd.Parameters.Add(sqlPara);
            sqlPara = new SqlParameter("@FCC", System.Data.SqlDbType.VarChar, 1000);
            sqlPara.Value = cc;
            cmd.Parameters.Add(sqlPara);
            sqlPara = new SqlParameter("@Fsubject", System.Data.SqlDbType.VarChar, 500);
            sqlPara.Value = Util.ToC(m_mailMessage.Subject);
            cmd.Parameters.Add(sqlPara);
            sqlPara = new SqlParameter("@Fdate", System.Data.SqlDbType.DateTime);
            sqlPara.Value = m_mailMessage.DeliveryDate;
            cmd.Parameters.Add(sqlPara);
            sqlPara = new SqlParameter("@Fbody", System.Data.SqlDbType.NText);
            // Only the text/html body is kept here as the readable body; the full original stays
            // in t_RecvMail_Data.
            sqlPara.Value = m_mailMessage.GetBody("text/html");
            cmd.Parameters.Add(sqlPara);
            sqlPara = new SqlParameter("@FSize", System.Data.SqlDbType.Int);
            sqlPara.Value = size;
            cmd.Parameters.Add(sqlPara);
            sqlPara = new SqlParameter("@Ftype", System.Data.SqlDbType.Int);
            // The enum is stored as its integer value; the receive runner passes 接收.
            sqlPara.Value = (int)mailType;
            cmd.Parameters.Add(sqlPara);
            sqlPara = new SqlParameter("@FUID", System.Data.SqlDbType.VarChar, 50);
            // The POP3 UID saved here is what the receive runner looks up in t_MailBody to skip
            // messages it has already downloaded.
            sqlPara.Value = uid;
            cmd.Parameters.Add(sqlPara);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// 保存BCC
        /// </summary>
        /// <param name="id">邮件序号</param>
        /// <param name="bccList">群发信息</param>
        public void DoSaveBCCList(Int32 id, Dictionary<int, int> bccList)
        {
            // A data adapter sends the new rows through its InsertCommand. Fill gives the table
            // its FID, FCustID and FSendFlag columns, then each dictionary key is added as a new
            // row.
            SqlDataAdapter sqlda = new SqlDataAdapter();
            sqlda.SelectCommand = new SqlCommand("select FID,FCustID,FSendFlag from t_MailBCCList where FID = @id", m_connection);
            sqlda.InsertCommand = new SqlCommand("insert into t_MailBCCList(FID,FCustID,FSendFlag) values (@id,@custid,0) ", m_connection);
            sqlda.SelectCommand.Parameters.Add("@id", SqlDbType.Int).Value = id;
            // SourceColumn maps each added row's FID and FCustID into the insert. FSendFlag is a
            // literal 0 in the insert text, so the row's own value for it is ignored.
            sqlda.InsertCommand.Parameters.Add("@id", SqlDbType.Int).SourceColumn = "FID";
            sqlda.InsertCommand.Parameters.Add("@custid", SqlDbType.Int, 4).SourceColumn = "FCustID";
            // No values are read back into the table after each insert.
            sqlda.InsertCommand.UpdatedRowSource = UpdateRowSource.None;
            // A batch size of 0 lets the adapter send the added rows in the largest batches the
            // server allows, instead of one round trip per row.
            sqlda.UpdateBatchSize = 0;
            DataTable dt = new DataTable();
            // Rows already stored for this id load as Unchanged, and Update does not insert them
            // again. Only the bccList keys are inserted, and they are not checked against the
            // loaded rows.
            sqlda.Fill(dt);
            int saveRow = 0;
            foreach (KeyValuePair<int, int> bcc in bccList)
            {
                DataRow row = dt.NewRow();
                row["FID"] = id;
                row["FCustID"] = bcc.Key;
                dt.Rows.Add(row);
                saveRow++;
            }
            // An empty dictionary skips Update, so no insert runs.
            if (saveRow > 0)
            {
                sqlda.Update(dt);
            }
        }

        #region IDisposable 成员

        /// <summary>
        /// 释放资源时的处理
        /// </summary>
        public void Dispose()
        {
            // Only an open connection is closed, so a second call to Dispose does nothing.
            if (m_connection != null && m_connection.State == ConnectionState.Open)
            {
                m_connection.Close();
            }
        }

        #endregion
    }
}
