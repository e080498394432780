using System.ComponentModel;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>A job the TaskManager runs on its background worker.</summary>
    interface ITaskRunner
    {
        void DoTask(BackgroundWorker worker, DoWorkEventArgs e);
    }

    /// <summary>
    /// What the mail jobs share: the mailbox they work on and their reports to the task window. Each report is one
    /// line, the job's ErrorInfo / NormalInfo / FinsihInfo (with {0} = the mailbox) followed by the detail; a
    /// normal report carries its percentage, an error -1 and the finish 100.
    /// </summary>
    abstract class MailTaskRunnerBase
    {
        internal EMailSetting MailSetting;
        protected BackgroundWorker m_worker;
        protected string ErrorInfo, NormalInfo, FinsihInfo;

        protected void ReportNormalStatus(int percent, string info)
        {
            Report(percent, NormalInfo, info);
        }

        protected void ReportErrorStatus(string info)
        {
            Report(-1, ErrorInfo, info);
        }

        protected void ReportFinsihStatus(string info)
        {
            Report(100, FinsihInfo, info);
        }

        private void Report(int percent, string title, string info)
        {
            m_worker.ReportProgress(percent, string.Format(title, MailSetting.MailName) + ": " + info);
        }

        /// <summary>True when the user cancelled the task; marks the run as cancelled.</summary>
        protected bool CheckTaskCancel(DoWorkEventArgs e)
        {
            if (!m_worker.CancellationPending) return false;
            e.Cancel = true;
            return true;
        }
    }
}
