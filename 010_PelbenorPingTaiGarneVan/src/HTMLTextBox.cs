using System.Windows.Forms;

namespace PelbeNor.PingTai.HtmlTextbox
{
    /// <summary>
    /// The body editor of the compose window: its Text is the mail's HTML, typed as text. The formatting tool bar
    /// that toolStripToolBarVisible switches is not built.
    /// </summary>
    public class HTMLTextBox : UserControl
    {
        private readonly TextBox txtHtml = new TextBox { Name = "txtHtml", Multiline = true, AcceptsReturn = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill };

        public HTMLTextBox()
        {
            Controls.Add(txtHtml);
        }

        public bool toolStripToolBarVisible { get; set; }

        public override string Text
        {
            get { return txtHtml.Text; }
            set { txtHtml.Text = value; }
        }
    }
}
