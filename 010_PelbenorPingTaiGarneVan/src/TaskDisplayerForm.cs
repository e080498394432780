using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// The task window of the TaskManager: owns the background worker the mail jobs run on, lists their reports
    /// with the progress of the running job, and cancels it on request. Closing only hides it, as
    /// the manager shows the same window again.
    /// </summary>
    class TaskDisplayerForm : Form
    {
        public BackgroundWorker worker = new BackgroundWorker { WorkerReportsProgress = true, WorkerSupportsCancellation = true };
        private readonly ListBox lstInfo = new ListBox { Name = "lstInfo", Dock = DockStyle.Fill };
        private readonly ProgressBar progress = new ProgressBar { Name = "progress", Dock = DockStyle.Top };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "取消", Dock = DockStyle.Bottom, Enabled = false };

        public TaskDisplayerForm()
        {
            Text = "任务信息";
            ClientSize = new Size(480, 240);
            StartPosition = FormStartPosition.CenterScreen;
            Controls.Add(lstInfo);
            Controls.Add(progress);
            Controls.Add(btnCancel);
            worker.ProgressChanged += (s, e) =>
            {
                if (e.ProgressPercentage >= 0) progress.Value = Math.Min(100, e.ProgressPercentage);
                lstInfo.Items.Add(e.UserState);
                lstInfo.TopIndex = lstInfo.Items.Count - 1;
            };
            worker.RunWorkerCompleted += (s, e) => btnCancel.Enabled = false;
            btnCancel.Click += (s, e) => worker.CancelAsync();
        }

        public void StartTask()
        {
            btnCancel.Enabled = true;
            worker.RunWorkerAsync();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                Hide();
            }
            base.OnFormClosing(e);
        }
    }
}
