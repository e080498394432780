/*
 * Displays one mail message: the sender, the recipients, an attachment strip and the subject,
 * above an embedded browser that shows the HTML body. Assigning a non-null MailMessage runs
 * RefreshMail, which fills every control; assigning null stores null but leaves the previous
 * display in place. Attachment icons are looked up per file extension through empty placeholder
 * files in the temp folder. A double-click saves the chosen attachment to a temp file and passes
 * it to Process.Start. The body passes through StripActiveContent, which uses regular expressions
 * to remove script-like elements and attributes before the body reaches the browser.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using Kingthy.Mail;

namespace Pelbenor.PingTai.GarneVan
{
    public class MailDisplayer : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lblMailFrom;
        private CaptionTextBox txtTo;
        private System.Windows.Forms.Label lblSubject;
        private System.Windows.Forms.WebBrowser br;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lblMailFrom = new System.Windows.Forms.Label();
            this.lblSubject = new System.Windows.Forms.Label();
            this.br = new System.Windows.Forms.WebBrowser();
            this.lstAttachment = new System.Windows.Forms.ListView();
            this.imglstAttachment = new System.Windows.Forms.ImageList(this.components);
            this.txtTo = new Pelbenor.PingTai.GarneVan.CaptionTextBox();
            this.SuspendLayout();
            // 
            // lblMailFrom
            // 
            this.lblMailFrom.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblMailFrom.Font = new System.Drawing.Font("宋体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lblMailFrom.Location = new System.Drawing.Point(0, 0);
            this.lblMailFrom.Name = "lblMailFrom";
            this.lblMailFrom.Size = new System.Drawing.Size(718, 36);
            this.lblMailFrom.TabIndex = 1;
            this.lblMailFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            
            // 
            // lblSubject
            // 
            this.lblSubject.BackColor = System.Drawing.Color.White;
            this.lblSubject.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblSubject.Font = new System.Drawing.Font("宋体", 20F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lblSubject.ForeColor = System.Drawing.SystemColors.HotTrack;
            this.lblSubject.ImageAlign = System.Drawing.ContentAlignment.BottomCenter;
            this.lblSubject.Location = new System.Drawing.Point(0, 95);
            this.lblSubject.Name = "lblSubject";
            this.lblSubject.Size = new System.Drawing.Size(718, 43);
            this.lblSubject.TabIndex = 3;
            // 
            // br
            // 
            this.br.Dock = System.Windows.Forms.DockStyle.Fill;
            this.br.Location = new System.Drawing.Point(0, 138);
            this.br.MinimumSize = new System.Drawing.Size(20, 20);
            this.br.Name = "br";
            this.br.Size = new System.Drawing.Size(718, 246);
            this.br.TabIndex = 5;
            // 
            // lstAttachment
            // 
            this.lstAttachment.Activation = System.Windows.Forms.ItemActivation.OneClick;
            this.lstAttachment.AutoArrange = false;
            this.lstAttachment.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lstAttachment.Dock = System.Windows.Forms.DockStyle.Top;
            this.lstAttachment.HoverSelection = true;
            this.lstAttachment.LabelWrap = false;
            this.lstAttachment.Location = new System.Drawing.Point(0, 57);
            this.lstAttachment.Name = "lstAttachment";
            this.lstAttachment.Scrollable = false;
            this.lstAttachment.ShowGroups = false;
            this.lstAttachment.Size = new System.Drawing.Size(718, 38);
            this.lstAttachment.SmallImageList = this.imglstAttachment;
            this.lstAttachment.TabIndex = 6;
            this.lstAttachment.UseCompatibleStateImageBehavior = false;
            this.lstAttachment.View = System.Windows.Forms.View.SmallIcon;
            this.lstAttachment.DoubleClick += new System.EventHandler(this.lstAttachment_DoubleClick);
            // 
            // imglstAttachment
            // 
            this.imglstAttachment.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.imglstAttachment.ImageSize = new System.Drawing.Size(16, 16);
            this.imglstAttachment.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // txtTo
            // 
            this.txtTo._ConditionType = Pelbenor.PingTai.PelbeNorPublicEnum.ConditionTypeEnum.Equal;
            this.txtTo._FieldName = null;
            this.txtTo.Caption = "收件人：";
            this.txtTo.Dock = System.Windows.Forms.DockStyle.Top;
            this.txtTo.Enabled = false;
            this.txtTo.LabelWidth = 55;
            this.txtTo.Location = new System.Drawing.Point(0, 36);
            this.txtTo.Name = "txtTo";
            this.txtTo.Size = new System.Drawing.Size(718, 21);
            this.txtTo.TabIndex = 2;
            this.txtTo.TextBoxWidth = 663;
            // 
            // MailDisplayer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.br);
            this.Controls.Add(this.lblSubject);
            this.Controls.Add(this.lstAttachment);
            this.Controls.Add(this.txtTo);
            this.Controls.Add(this.lblMailFrom);
            this.Name = "MailDisplayer";
            this.Size = new System.Drawing.Size(718, 384);
            this.ResumeLayout(false);

        }

        private MailMessage m_MailMessage;

        public MailMessage MailMessage
        {
            get { return m_MailMessage; }
            set
            {
                m_MailMessage = value;
                if (m_MailMessage != null)
                {
                    RefreshMail();
                }
            }
        }

        public MailDisplayer()
        {
            InitializeComponent();
        }

        private void RefreshMail()
        {
            lblMailFrom.Text = m_MailMessage.From.ToString();
            txtTo.Text = m_MailMessage.To.ToString();
            
            // Clearing first keeps items from a previous message out of the list, and the strip is
            // hidden entirely when there are no attachments.
            lstAttachment.Items.Clear();
            if (m_MailMessage.Attachments.Count > 0)
            {
                lstAttachment.Visible = true;
                string ext, file;
                Icon icon;
                ListViewItem item;
                foreach (MailAttachment attch in m_MailMessage.Attachments)
                {
                    ext = System.IO.Path.GetExtension(attch.FileName);
                    // The image list is keyed by extension, so the icon for .pdf, for example, is
                    // fetched once and then reused by later items. If the lookup fails the key
                    // stays absent and the item shows no image.
                    if (!imglstAttachment.Images.ContainsKey(ext))
                    {
                        // The icon is looked up from a file path, so an empty file with the
                        // attachment's name is first created in the temp folder to query.
                        file = CreateFakeFile(attch.FileName);
                        if (!string.IsNullOrEmpty(file))
                        {
                            icon = Pelbenor.PingTai.GarneVan.Util.GetSmallIcon(file);
                            if (icon != null)
                            {
                                System.IO.Path.GetTempFileName();
                                imglstAttachment.Images.Add(ext, icon);
                            }
                        }
                    }
                    item = new ListViewItem(attch.FileName);
                    item.ImageKey = ext;
                    item.Tag = attch;
                    lstAttachment.Items.Add(item);
                }
            }
            else
            {
                lstAttachment.Visible = false;
            }
            lblSubject.Text = m_MailMessage.Subject;
            // GetBody is asked for the text/html part, and the result is filtered before it is set
            // as the browser's document.
            br.DocumentText = StripActiveContent(m_MailMessage.GetBody("text/html"));
        }

        private static string StripActiveContent(string html)
        {
            if (string.IsNullOrEmpty(html))
            {
                return html;
            }
            // The first pass removes these elements together with their content, matching lazily
            // up to the nearest closing tag of the same name through the \1 back-reference.
            html = Regex.Replace(html, @"<(script|object|applet|iframe)\b[\s\S]*?</\1\s*>", string.Empty, RegexOptions.IgnoreCase);
            // The second pass removes any remaining lone opening or closing tags of these kinds,
            // including embed, frame and frameset, which the first pass does not cover.
            html = Regex.Replace(html, @"</?(script|object|embed|applet|iframe|frame|frameset)\b[^>]*>", string.Empty, RegexOptions.IgnoreCase);
            // Handlers, script addresses and CSS expressions are taken out of the markup only, so the mail's text stays as written.
            return Regex.Replace(html, @"<style\b[\s\S]*?</style\s*>|<[^>]*>", markup =>
            {
                // Runs on each tag or whole style block. Attributes such as onclick="..." are
                // removed whether their value is double-quoted, single-quoted or bare.
                string tag = Regex.Replace(markup.Value, @"\s+on\w+\s*=\s*(""[^""]*""|'[^']*'|[^\s>]+)", string.Empty, RegexOptions.IgnoreCase);
                // Removes javascript: and vbscript: prefixes, so href="javascript:x()" becomes
                // href="x()".
                tag = Regex.Replace(tag, @"(java|vb)script\s*:", string.Empty, RegexOptions.IgnoreCase);
                // Replaces expression( with a bare parenthesis, so width:expression(1) becomes
                // width:(1).
                return Regex.Replace(tag, @"expression\s*\(", "(", RegexOptions.IgnoreCase);
            }, RegexOptions.IgnoreCase);
        }

        private string CreateFakeFile(string fileName)
        {
            try
            {
                // Only the file-name part of the attachment name is kept, so any folders in it
                // never reach the temp path.
                string tempFile = System.IO.Path.GetTempPath() + System.IO.Path.GetFileName(fileName);
                //创建文件，这个文件只可能以临时文件来创建
                System.IO.File.Create(tempFile).Close();
                return tempFile;
            }
            catch
            {
                // Any creation failure gives an empty string, which RefreshMail treats as meaning
                // no icon.
                return string.Empty;
            }
        }

        private System.Windows.Forms.ListView lstAttachment;
        private System.Windows.Forms.ImageList imglstAttachment;

        private void lstAttachment_DoubleClick(object sender, EventArgs e)
        {
            if (lstAttachment.SelectedItems.Count > 0)
            {
                // Tag holds the MailAttachment stored by RefreshMail; the as-cast returns null for
                // items that don't hold one.
                MailAttachment attch = lstAttachment.SelectedItems[0].Tag as MailAttachment;
                if (attch != null)
                {
                    DoOpenAttachment(attch);
                }
            }
        }

        private void DoOpenAttachment(MailAttachment attch)
        {
            // GetTempFileName supplies a unique base name, and the attachment's own extension is
            // then put on it, so for example tmp1A2.tmp becomes tmp1A2.pdf.
            string tempFile = System.IO.Path.GetTempFileName();
            tempFile = System.IO.Path.GetTempPath() + System.IO.Path.GetFileNameWithoutExtension(tempFile) + System.IO.Path.GetExtension(attch.FileName);
            attch.SaveToFile(tempFile);
            System.Diagnostics.Process.Start(tempFile);
        }


    }
}
