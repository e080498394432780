/*
 * A form for composing and sending a mail with recipients, CC, subject, HTML body and attachments.
 * Recipients are typed, appended from SelectCustomForm, or chosen as customer-tree groups through
 * SelectCustTreeListForm; in the group case the To box is locked to the sender's own address and
 * the groups are saved as a BCC list. DoSendMail checks input, builds a UTF-8 MIME message, parses
 * it back into a MailMessage, saves attachments, data and an unsent header under one new ID, then
 * queues a SendMailRunner on MailTaskManager. The caller must set MailSetting and MailTaskManager
 * before sending or choosing groups.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using LumiSoft.Net.Mime;

using Kingthy.Mail;
using Kingthy.Mail.Mime;
using System.IO;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary> 写邮件窗口
    /// </summary>
    public class SendMailForm : Form
    {
        /// <summary>
        /// Toolbar keys, matched against the clicked item's name in TS_ItemClicked.
        /// </summary>
        private const string SEND_KEY = "Send";
        private const string ATTACH_KEY = "Attach";

        private const string MAILTO = "MailTo";

        private const string CUSTLIST = "CustList";

        /// <summary>
        /// Sender account; MailName becomes the From address and, when customer groups are chosen,
        /// the To address.
        /// </summary>
        internal EMailSetting MailSetting;
        /// <summary>
        /// Receives the SendMailRunner queued at the end of DoSendMail.
        /// </summary>
        internal TaskManager MailTaskManager;

        internal System.Windows.Forms.ImageList Ilst;
        internal System.Windows.Forms.OpenFileDialog OFD;
        internal System.Windows.Forms.ToolStrip TS;
        internal PelbeNor.PingTai.HtmlTextbox.HTMLTextBox txtBody;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ImageList ilstAttach;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ListView lstAttach;
        private CaptionTextBox txtSendTo;
        private CaptionTextBox txtCCTo;
        private CaptionTextBox txtMailSubject;

        /// <summary>
        /// 客户树，Key： customtreeid, value: 客户树数量
        /// </summary>
        private Dictionary<int, int> m_custTreeList = null;

        public SendMailForm()
        {
            InitializeComponent();

            // Assigned before AddButton so the buttons' image keys resolve against Ilst.
            TS.ImageList = Ilst;
            lstAttach.SmallImageList = this.ilstAttach;
            TS.GripStyle = ToolStripGripStyle.Visible;

            Util.AddButton(TS, "发送", SEND_KEY, Pelbenor.PingTai.PelbeNorPublicEnum.PelbeNorEnum.PelbeNorStripButton.按钮, string.Empty, "Mail-New.bmp");
            Util.AddButton(TS, "附件", ATTACH_KEY, Pelbenor.PingTai.PelbeNorPublicEnum.PelbeNorEnum.PelbeNorStripButton.按钮, string.Empty, "attach.bmp");

            Util.AddButton(TS, "客户", MAILTO, Pelbenor.PingTai.PelbeNorPublicEnum.PelbeNorEnum.PelbeNorStripButton.按钮, string.Empty, "ok2.bmp");
            Util.AddButton(TS, "客户列表", CUSTLIST, Pelbenor.PingTai.PelbeNorPublicEnum.PelbeNorEnum.PelbeNorStripButton.按钮, string.Empty, "Folder List.bmp");   
        }

        /// <summary> 创建一个新邮件
        /// 
        /// </summary>
        /// <param name="收件箱">收件人</param>
        /// <param name="邮件标题">邮件标题</param>
        /// <param name="邮件正文">邮件正文</param>
        public void NewMail(string 收件箱, string 邮件标题, string 邮件正文)
        {
            // Overwrites whatever is in the three boxes; nothing else on the form is reset.
            this.txtSendTo.Text = 收件箱;
            this.txtMailSubject.Text = 邮件标题;
            this.txtBody.Text = 邮件正文;
        }

        /// <summary>
        /// TS 的item点击事件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void TS_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            if (e.ClickedItem.Name == SEND_KEY)//发送
            {
                DoSendMail();
                return;
            }
            if (e.ClickedItem.Name == ATTACH_KEY)//附件
            {
                DoAddAttachment();
                return;
            }
            if (e.ClickedItem.Name == MAILTO)//邮件给客户
            {
                DoSelectCust();
                return;
            }

            if (e.ClickedItem.Name == CUSTLIST)//选择客户树
            {
                DoSelectCustList();
                return;
            }
        }

        /// <summary>
        /// 选择客户树列表
        /// </summary>
        private void DoSelectCustList()
        {
            SelectCustTreeListForm form = new SelectCustTreeListForm();
            // Passing the earlier choice lets the dialog start from it.
            form.LastCustTreeIDList = this.m_custTreeList;

            if (form.ShowDialog() == DialogResult.OK)
            {
                // The dialog's result replaces the stored choice; null or empty returns the form
                // to ordinary typed recipients.
                m_custTreeList = form.CustTreeIDList;
                if (m_custTreeList != null && m_custTreeList.Count > 0)
                {
                    int[] CustTreeIDList = new int[m_custTreeList.Keys.Count];
                    m_custTreeList.Keys.CopyTo(CustTreeIDList, 0);

                    // The key array is used only to show the customer count in the title.
                    int customCountSel = MailLoader.CalcSelectCustCount(CustTreeIDList);

                    this.Text = string.Format("新邮件,选择{0}客户", customCountSel);
                    // With groups chosen, the visible recipient is the sender and the box is
                    // locked; the groups are stored as the BCC list at send time.
                    this.txtSendTo.Text = this.MailSetting.MailName;
                    this.txtSendTo.Enabled = false;
                }
                else
                {
                    this.Text = "新邮件";
                    // The box is unlocked but its text, possibly the sender address, is left as it
                    // was.
                    this.txtSendTo.Enabled = true;
                }
            }
        }

        /// <summary>
        /// 选择客户
        /// </summary>
        private void DoSelectCust()
        {
            SelectCustomForm form = new SelectCustomForm();
            if (form.ShowDialog() == DialogResult.OK)
            {
                // Not empty, because SelectCustomForm returns OK only with at least one ticked
                // row.
                DataRow[] rows = form.SelRows;

                System.Text.StringBuilder sbRows = new System.Text.StringBuilder();
                foreach (DataRow row in rows)
                {
                    sbRows.AppendFormat(";{0}", Util.ToC(row["FHMail"]));
                }

                // Each address was prefixed with ';', e.g. existing "a@x" plus ";b@y;c@z" gives
                // "a@x;b@y;c@z"; with an empty box ";b@y" is trimmed to "b@y".
                this.txtSendTo.Text = (this.txtSendTo.Text + sbRows.ToString()).TrimStart(';');
            }
        }

        /// <summary>
        /// 添加附件
        /// </summary>
        private void DoAddAttachment()
        {
            // OFD allows multiple selection, so every chosen path is added.
            if (this.OFD.ShowDialog(this) == DialogResult.OK && OFD.FileNames != null)
            {
                foreach (string filename in OFD.FileNames)
                {
                    this.AddAttachmentFile(filename);
                }
            }
        }

        /// <summary>
        /// 添加附件,显示在附件listview中
        /// </summary>
        /// <param name="filename"></param>
        private void AddAttachmentFile(string filename)
        {
            //添加附件显示项
            Pelbenor.PingTai.GarneVan.AttachmentViewItem viewitem = new Pelbenor.PingTai.GarneVan.AttachmentViewItem(filename);

            //添加附件图标
            if (!this.ilstAttach.Images.ContainsKey(viewitem.Ext))
            {
                // One icon per file extension: later files with the same extension reuse the image
                // already stored under that key.
                System.Drawing.Icon icon = Util.GetSmallIcon(filename);
                this.ilstAttach.Images.Add(viewitem.Ext, icon);
            }
            // The key points into ilstAttach, which is lstAttach's small image list.
            viewitem.ImageKey = viewitem.Ext;

            this.lstAttach.Items.Add(viewitem);
        }

        /// <summary>
        /// 从附件列表中移除附件
        /// </summary>
        private void RemoveAttachmentFile()
        {
            if (this.lstAttach.SelectedItems != null)
            {
                foreach (ListViewItem item in this.lstAttach.SelectedItems)
                {
                    this.lstAttach.Items.Remove(item);
                }
            }
        }

        /// <summary>
        /// 发送邮件
        /// </summary>
        private void DoSendMail()
        {
            //验证必填项
            if (this.txtSendTo.Text.Trim() == string.Empty)
            {
                // Blank or whitespace-only recipients stop the send before anything is built or
                // saved.
                BaseFunctonWrapper.ShowMsgBox("必须输入收件人.");
                return;
            }
            if (this.txtMailSubject.Text.Trim()==string.Empty)
            {
                // An empty subject needs confirmation; answering No aborts with nothing saved.
                if (BaseFunction.ShowMsgBox("主题为空，是否继续?", Microsoft.VisualBasic.MsgBoxStyle.YesNo) == Microsoft.VisualBasic.MsgBoxResult.No) return;
            }

            // Disabled while the mail is built and saved; re-enabled on the parse-failure return
            // and before Close.
            this.Enabled = false;
            LumiSoft.Net.Mime.MimeConstructor constructor = new LumiSoft.Net.Mime.MimeConstructor();
            constructor.CharSet = "UTF-8";
            constructor.Body = this.txtBody.Text;
            // The editor text is used both as the plain body and as the HTML body.
            constructor.BodyHtml = this.txtBody.Text;
            constructor.From = this.MailSetting.MailName;

            // Recipients are ';'-separated, e.g. "a@x;b@y" gives two addresses.
            constructor.To = this.txtSendTo.Text.Split(';');
            constructor.Cc = this.txtCCTo.Text.Split(';');
            constructor.Subject = this.txtMailSubject.Text;

            //添加附件到mime中
            foreach (ListViewItem item in this.lstAttach.Items)
            {
                Pelbenor.PingTai.GarneVan.AttachmentViewItem att = item as Pelbenor.PingTai.GarneVan.AttachmentViewItem;
                if (att != null)
                {
                    // Only AttachmentViewItem entries contribute, each by its PathName.
                    constructor.Attachments.Add(att.PathName);
                }
            }
            // The MIME bytes are built once; the same stream is parsed, stored and measured below.
            System.IO.MemoryStream merStream = constructor.ConstructBinaryMime();

            // A null result means the built MIME could not be parsed; the form is re-enabled and
            // nothing is saved.
            Kingthy.Mail.MailMessage mailMessage = MimeParser.Parse(merStream, System.Text.Encoding.ASCII);
            //如果转换邮件失败,则返回
            if (mailMessage == null)
            {
                BaseFunctonWrapper.ShowMsgBox("邮件格式错误.");
                this.Enabled = true;
                return;
            }

            #region 本地保存邮件信息
            //---------保存发送邮件信息---------
            System.DateTime sendDatetime = DateTime.Now; //发送时间
            MailSaverNew mailsaver = new MailSaverNew(mailMessage);
            // One new ID keys the attachments, mail data, header and BCC list, so all four saves
            // must use this same value.
            int max_mailid = BaseFunction.GetMaxID("t_MailBody", 1);

            //把附件保存到本地数据库
            mailsaver.DoSaveAttatch(max_mailid, sendDatetime);

            //把邮件正文等写入到数据库
            mailsaver.DoSaveMailData(max_mailid, merStream.ToArray());

            //把邮件事物写入本地数据库,
            mailsaver.DoSaveMailHeader(max_mailid, this.MailSetting.MailName, (int)merStream.Length, constructor.MessageID, MailDataTypeEnum.未发送);

            //把密送客户列表写入本地数据库.
            if (this.m_custTreeList != null && this.m_custTreeList.Count > 0)
            {
                // Written only when customer groups were chosen in DoSelectCustList.
                mailsaver.DoSaveBCCList(max_mailid, this.m_custTreeList);
            }
            #endregion

            //开始发送邮件
            Pelbenor.PingTai.GarneVan.SendMailRunner runner = new Pelbenor.PingTai.GarneVan.SendMailRunner();
            // The runner is given the account settings but no reference to this message or its ID.
            runner.MailSetting = this.MailSetting;
            this.MailTaskManager.AddTask(runner);
            this.MailTaskManager.StartTask(true, null);

            // Mono ignores Close on a disabled form (the window would stay open and greyed).
            this.Enabled = true;
            // The form closes as soon as the task is queued and started, without waiting for the
            // send.
            this.Close();
        }

        /// <summary>
        /// 监测 附件lstView中的 delete 事件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lstAttach_KeyDown(object sender, KeyEventArgs e)
        {
            // Delete removes the selected entries from the attachment list only; the files
            // themselves are untouched.
            if (e.KeyCode == Keys.Delete)
            {
                this.RemoveAttachmentFile();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SendMailForm));
            this.Ilst = new System.Windows.Forms.ImageList(this.components);
            this.OFD = new System.Windows.Forms.OpenFileDialog();
            this.TS = new System.Windows.Forms.ToolStrip();
            this.ilstAttach = new System.Windows.Forms.ImageList(this.components);
            this.txtBody = new PelbeNor.PingTai.HtmlTextbox.HTMLTextBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.lstAttach = new System.Windows.Forms.ListView();
            this.label1 = new System.Windows.Forms.Label();
            this.txtMailSubject = new CaptionTextBox();
            this.txtCCTo = new CaptionTextBox();
            this.txtSendTo = new CaptionTextBox();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // Ilst
            // 
            this.Ilst.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("Ilst.ImageStream")));
            this.Ilst.TransparentColor = System.Drawing.Color.Fuchsia;
            this.Ilst.Images.SetKeyName(0, "attach.bmp");
            this.Ilst.Images.SetKeyName(1, "Mail-New.bmp");
            this.Ilst.Images.SetKeyName(2, "ok2.bmp");
            this.Ilst.Images.SetKeyName(3, "Folder List.bmp");
            // 
            // OFD
            // 
            this.OFD.Multiselect = true;
            // 
            // TS
            // 
            this.TS.Location = new System.Drawing.Point(0, 0);
            this.TS.Name = "TS";
            this.TS.Size = new System.Drawing.Size(737, 25);
            this.TS.TabIndex = 11;
            this.TS.Text = "ToolStrip1";
            this.TS.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.TS_ItemClicked);
            // 
            // ilstAttach
            // 
            this.ilstAttach.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.ilstAttach.ImageSize = new System.Drawing.Size(16, 16);
            this.ilstAttach.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // txtBody
            // 
            this.txtBody.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtBody.Location = new System.Drawing.Point(0, 148);
            this.txtBody.Name = "txtBody";
            this.txtBody.Size = new System.Drawing.Size(737, 324);
            this.txtBody.TabIndex = 18;
            this.txtBody.toolStripToolBarVisible = true;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.panel2);
            this.panel1.Controls.Add(this.txtMailSubject);
            this.panel1.Controls.Add(this.txtCCTo);
            this.panel1.Controls.Add(this.txtSendTo);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 25);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(737, 123);
            this.panel1.TabIndex = 19;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.lstAttach);
            this.panel2.Controls.Add(this.label1);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel2.Location = new System.Drawing.Point(0, 63);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(737, 56);
            this.panel2.TabIndex = 26;
            // 
            // lstAttach
            // 
            this.lstAttach.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lstAttach.Location = new System.Drawing.Point(60, 0);
            this.lstAttach.Name = "lstAttach";
            this.lstAttach.Scrollable = false;
            this.lstAttach.ShowGroups = false;
            this.lstAttach.Size = new System.Drawing.Size(677, 56);
            this.lstAttach.SmallImageList = this.ilstAttach;
            this.lstAttach.TabIndex = 28;
            this.lstAttach.UseCompatibleStateImageBehavior = false;
            this.lstAttach.View = System.Windows.Forms.View.SmallIcon;
            this.lstAttach.KeyDown += new System.Windows.Forms.KeyEventHandler(lstAttach_KeyDown);
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Left;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(60, 56);
            this.label1.TabIndex = 29;
            this.label1.Text = "附件:";
            // 
            // txtMailSubject
            // 
            this.txtMailSubject._ConditionType = Pelbenor.PingTai.PelbeNorPublicEnum.ConditionTypeEnum.Equal;
            this.txtMailSubject._FieldName = null;
            this.txtMailSubject.Caption = "主  题:";
            this.txtMailSubject.Dock = System.Windows.Forms.DockStyle.Top;
            this.txtMailSubject.LabelWidth = 35;
            this.txtMailSubject.Location = new System.Drawing.Point(0, 42);
            this.txtMailSubject.Name = "txtMailSubject";
            this.txtMailSubject.Size = new System.Drawing.Size(737, 21);
            this.txtMailSubject.TabIndex = 25;
            this.txtMailSubject.TextBoxWidth = 702;
            // 
            // txtCCTo
            // 
            this.txtCCTo._ConditionType = Pelbenor.PingTai.PelbeNorPublicEnum.ConditionTypeEnum.Equal;
            this.txtCCTo._FieldName = null;
            this.txtCCTo.Caption = "抄  送:";
            this.txtCCTo.Dock = System.Windows.Forms.DockStyle.Top;
            this.txtCCTo.LabelWidth = 35;
            this.txtCCTo.Location = new System.Drawing.Point(0, 21);
            this.txtCCTo.Name = "txtCCTo";
            this.txtCCTo.Size = new System.Drawing.Size(737, 21);
            this.txtCCTo.TabIndex = 24;
            this.txtCCTo.TextBoxWidth = 702;
            // 
            // txtSendTo
            // 
            this.txtSendTo._ConditionType = Pelbenor.PingTai.PelbeNorPublicEnum.ConditionTypeEnum.Equal;
            this.txtSendTo._FieldName = null;
            this.txtSendTo.Caption = "收件人:";
            this.txtSendTo.Dock = System.Windows.Forms.DockStyle.Top;
            this.txtSendTo.LabelWidth = 47;
            this.txtSendTo.Location = new System.Drawing.Point(0, 0);
            this.txtSendTo.Name = "txtSendTo";
            this.txtSendTo.Size = new System.Drawing.Size(737, 21);
            this.txtSendTo.TabIndex = 23;
            this.txtSendTo.TextBoxWidth = 690;
            // 
            // SendMailForm
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(737, 472);
            this.Controls.Add(this.txtBody);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.TS);
            this.Name = "SendMailForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "新邮件";
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

    }
}
