/*
 * Pairs two CaptionTextBox controls into a from/to input and turns their text into a range
 * condition on the column named by _FiledName. InitializeComponent builds the pair, with the left
 * box filling and the right box docked right. The Resize handler keeps the right box at half the
 * control's width. GetCondition reads both texts only when it is called, so _FiledName must be set
 * before then or it returns an empty string.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Pelbenor.PingTai.PelbeNorPublicEnum;

namespace Pelbenor.PingTai.GarneVan
{
    public class CaptionRangeTextBox : UserControl,ICondition
    {
        private System.ComponentModel.IContainer components;
        private CaptionTextBox fromCtl;
        private CaptionTextBox toCtl;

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
            this.fromCtl = new CaptionTextBox();
            this.toCtl = new CaptionTextBox();
            this.SuspendLayout();
            //
            // fromCtl
            // 
            this.fromCtl.Caption = "项目:";
            this.fromCtl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fromCtl.LabelWidth = 41;
            this.fromCtl.Location = new System.Drawing.Point(0, 0);
            this.fromCtl.Name = "fromCtl";
            this.fromCtl.Size = new System.Drawing.Size(204, 23);
            this.fromCtl.TabIndex = 0;
            this.fromCtl.TextBoxWidth = 163;
            // 
            // toCtl
            // 
            this.toCtl.Caption = "  至";
            this.toCtl.Dock = System.Windows.Forms.DockStyle.Right;
            this.toCtl.LabelWidth = 41;
            this.toCtl.Location = new System.Drawing.Point(204, 0);
            this.toCtl.Name = "toCtl";
            this.toCtl.Size = new System.Drawing.Size(192, 23);
            this.toCtl.TabIndex = 1;
            this.toCtl.TextBoxWidth = 151;
            // 
            // CaptionRangeTextBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.fromCtl);
            this.Controls.Add(this.toCtl);
            this.Name = "CaptionRangeTextBox";
            this.Size = new System.Drawing.Size(396, 23);
            this.Resize += new System.EventHandler(this.CaptionRangeTextBox_Resize);
            this.ResumeLayout(false);

        }

        public string Caption
        {
            get { return fromCtl.Caption; }
            set { fromCtl.Caption = value; }
        }

        #region ICondition 成员

        string m_filedName;

        public string _FiledName
        {
            get { return m_filedName; }
            set { m_filedName = value; }
        }

        #endregion

        public CaptionRangeTextBox()
        {
            InitializeComponent();
        }

        private void CaptionRangeTextBox_Resize(object sender, EventArgs e)
        {
            try
            {
                // Integer division: a 397-pixel control gives the right box 198 pixels, and the
                // left box, docked Fill, takes what remains.
                toCtl.Width = this.Width / 2;
            }
            catch { }
        }

        #region ICondition 成员

        public string GetCondition()
        {
            if (!string.IsNullOrEmpty(m_filedName))
            {
                // Both boxes empty means no filter; when only one is empty, an open-ended
                // comparison below is used instead.
                if (string.IsNullOrEmpty(fromCtl.Text) && string.IsNullOrEmpty(toCtl.Text))
                {
                    return string.Empty;
                }

                // Single quotes are doubled so that a value such as O'Brien becomes 'O''Brien'
                // inside the quoted literal.
                string fromValue = fromCtl.Text.Replace("'", "''");
                string toValue = toCtl.Text.Replace("'", "''");

                if (string.IsNullOrEmpty(toCtl.Text))
                {
                    return string.Format(" {0} >= '{1}'", m_filedName, fromValue);
                }

                if (string.IsNullOrEmpty(fromCtl.Text))
                {
                    return string.Format(" {0} <= '{1}'", m_filedName, toValue);
                }

                // With from A and to M on field Name this yields " Name BETWEEN 'A' AND 'M' ", and
                // both values are compared as quoted strings.
                return string.Format(" {0} BETWEEN '{1}' AND '{2}' ", m_filedName, fromValue, toValue);
            }

            return string.Empty;
        }

        #endregion
    }
}
