using System.Windows.Forms;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>The mail list of the mail screen: read-only rows of t_MailBody, one selected at a time, the key hidden.</summary>
    class MailHeaderListView : DataGridView
    {
        public void InitListView()
        {
            ReadOnly = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            RowHeadersVisible = false;
            MultiSelect = false;
        }

        protected override void OnDataBindingComplete(DataGridViewBindingCompleteEventArgs e)
        {
            base.OnDataBindingComplete(e);
            foreach (DataGridViewColumn column in Columns)
            {
                switch (column.DataPropertyName.ToUpperInvariant())
                {
                    case "FID": column.Visible = false; break;
                    case "FDATE": column.HeaderText = "日期"; break;
                    case "FSUBJECT": column.HeaderText = "主题"; break;
                    case "FFROM": column.HeaderText = "发件人"; break;
                    case "FTO": column.HeaderText = "收件人"; break;
                }
            }
        }
    }

    /// <summary>An attachment in the compose window's list: the file's name, its full path and its extension (the icon key).</summary>
    class AttachmentViewItem : ListViewItem
    {
        public readonly string PathName;
        public readonly string Ext;

        public AttachmentViewItem(string pathName) : base(System.IO.Path.GetFileName(pathName))
        {
            PathName = pathName;
            Ext = System.IO.Path.GetExtension(pathName);
        }
    }
}
