/*
 * A tree node built from one mailbox row. The row's FHMailName becomes the node text, and the POP3
 * and SMTP host, port, account and password columns are copied into an EMailSetting that the node
 * exposes through MailSetting.
 */
using System;
using System.ComponentModel;
using System.Data;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// 邮件树节点
    /// </summary>
    [Serializable]
    [TypeConverter(typeof(System.Windows.Forms.TreeNodeConverter))]
    [DefaultProperty("Text")]
    class MailAddrTreeNode : System.Windows.Forms.TreeNode
    {
        /// <summary>
        /// Kept for the node's lifetime, but only the constructor reads it.
        /// </summary>
        private System.Data.DataRow m_row;//数据表

        #region mail setting & include class MailSetting
        //邮件配置
        internal EMailSetting MailSetting
        {
            get { return m_mailSetting; }
        }
        private EMailSetting m_mailSetting = new EMailSetting();
        #endregion

        /// <summary>
        /// 邮件树节点
        /// </summary>
        public MailAddrTreeNode(DataRow row)
        {
            m_row = row;
            this.Text = Util.ToC(row["FHMailName"]);

            //邮件服务参数
            m_mailSetting.MailName = Util.ToC(m_row["FHMailName"]);
            m_mailSetting.Pop3Server = Util.ToC(m_row["FHPop"]);
            // Port columns go through Util.ToInt and text columns through Util.ToC.
            m_mailSetting.Pop3Port = Util.ToInt(m_row["FHPopDK"]);
            m_mailSetting.Password = Util.ToC(m_row["FHPopMiMa"]);
            m_mailSetting.UserName = Util.ToC(m_row["FHPopAcc"]);
            m_mailSetting.SMTPServer = Util.ToC(m_row["FHSMTP"]);
            m_mailSetting.SMTPPort = Util.ToInt(m_row["FHSMTPDK"]);
        }
    }

    /// <summary>
    /// 邮件参数类
    /// </summary>
    public class EMailSetting
    {
        /// <summary>
        /// Plain public fields with no checks; they hold whatever the node's constructor copied
        /// from the row.
        /// </summary>
        public string Pop3Server;
        public Int32 Pop3Port;
        public string UserName;
        public string Password;
        public string MailName;
        public string SMTPServer;
        public int SMTPPort;
    }
}
