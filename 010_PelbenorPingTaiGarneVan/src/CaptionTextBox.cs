/*
 * Shows a caption label docked left beside a filling text box and builds a one-field filter clause
 * from the box's text. Text reads and writes the inner TextBox, and LabelWidth and TextBoxWidth
 * push widths to the child controls. The constructor and the Resize handler copy the children's
 * actual widths back into the stored fields. GetCondition combines _FieldName, _ConditionType and
 * the escaped text into an equals or LIKE comparison.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Pelbenor.PingTai.PelbeNorPublicEnum;

namespace Pelbenor.PingTai.GarneVan
{
    public class CaptionTextBox : UserControl,ICondition
    {
        int m_labelWidth;
        int m_textBoxWidth;

        public int LabelWidth
        {
            get { return m_labelWidth; }
            set
            {
                // Zero or negative widths are ignored and the last value is kept; ResizeControl
                // then reads both stored widths back from the child controls.
                if (value > 0)
                {
                    m_labelWidth = value;
                    caption.Width = m_labelWidth;
                    ResizeControl();
                }
            }
        }

        public int TextBoxWidth
        {
            get { return m_textBoxWidth; }
            set
            {
                if (value > 0)
                {
                    m_textBoxWidth = value;
                    txtBox.Width = m_textBoxWidth;
                    ResizeControl();
                }
            }
        }

        public string Caption
        {
            set { caption.Text = value; }
            get { return caption.Text; }
        }

        /// <summary>
        /// Overriding Text routes the control's text to the inner box, so the caption is never part
        /// of Text and GetCondition tests only the typed value.
        /// </summary>
        public override string Text
        {
            get { return txtBox.Text; }
            set { txtBox.Text = value; }
        }

        #region ICondition 成员

        string m_fieldName;
        ConditionTypeEnum m_ConditionType;

        public string _FieldName
        {
            get { return m_fieldName; }
            set { m_fieldName = value; }
        }

        public ConditionTypeEnum _ConditionType
        {
            get { return m_ConditionType; }
            set { m_ConditionType = value; }
        }


        #endregion


        public CaptionTextBox()
        {
            InitializeComponent();

            // Seeded from the designer sizes so that both width properties report real values
            // before either one is set.
            m_labelWidth = caption.Width;
            m_textBoxWidth = txtBox.Width;
        }

        private void ResizeControl()
        {
            m_textBoxWidth = txtBox.Width;
            m_labelWidth = caption.Width;
        }

        private void CaptionTextBox_Resize(object sender, EventArgs e)
        {
            m_labelWidth = caption.Width;
            m_textBoxWidth = txtBox.Width;
        }

        public string GetCondition()
        {
            // Needs both typed text and a field name; otherwise the empty string signals that
            // there is no condition.
            if (!string.IsNullOrEmpty(Text) && !string.IsNullOrEmpty(m_fieldName))
            {
                // For field Name, type Like and text ab this gives " Name Like 'ab%' ".
                return string.Format(" {0} {1} ", m_fieldName, GetConditionTypeAndValue());
            }

            return string.Empty;
        }

        string GetConditionTypeAndValue()
        {
            // Quotes are doubled once here, before the value is placed inside a quoted literal by
            // any of the three forms.
            string value = Text.Replace("'", "''");
            switch (m_ConditionType)
            {
                case ConditionTypeEnum.Equal:
                    return string.Format("= '{0}'", value);
                case ConditionTypeEnum.Like:
                    return string.Format("Like '{0}%'", value);
                case ConditionTypeEnum.AllLike:
                    // AllLike wraps the value in % on both sides, so ab matches anywhere in the
                    // column, while Like only matches values that start with it.
                    return string.Format("Like '%{0}%'", value);
                default:
                    return string.Empty;
            }
        }

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label caption;
        private System.Windows.Forms.TextBox txtBox;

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
            this.caption = new System.Windows.Forms.Label();
            this.txtBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // caption
            // 
            this.caption.AutoSize = true;
            this.caption.Dock = System.Windows.Forms.DockStyle.Left;
            this.caption.Location = new System.Drawing.Point(0, 0);
            this.caption.Name = "caption";
            this.caption.Size = new System.Drawing.Size(41, 12);
            this.caption.TabIndex = 0;
            this.caption.Text = "label1";
            this.caption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtBox
            // 
            this.txtBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtBox.Location = new System.Drawing.Point(41, 0);
            this.txtBox.Name = "txtBox";
            this.txtBox.Size = new System.Drawing.Size(137, 21);
            this.txtBox.TabIndex = 1;
            // 
            // CaptionTextBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.txtBox);
            this.Controls.Add(this.caption);
            this.Name = "CaptionTextBox";
            this.Size = new System.Drawing.Size(178, 21);
            this.Resize += new System.EventHandler(this.CaptionTextBox_Resize);
            this.ResumeLayout(false);
            this.PerformLayout();

        }






    }
}
