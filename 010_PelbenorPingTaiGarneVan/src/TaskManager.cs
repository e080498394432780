using System.Collections.Generic;
using Pelbenor.PingTai.SyroDor;
using System.ComponentModel;
using System.Windows.Forms;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// 任务管理器, 
    /// 作用是管理任务窗体的显示隐藏, 和任务的添加与执行
    /// </summary>
    class TaskManager
    {
        #region private field

        /// <summary>
        /// 任务窗体
        /// </summary>
        private TaskDisplayerForm m_form;

        /// <summary>
        /// 后台工作对象
        /// </summary>
        public BackgroundWorker m_worker;

        /// <summary>
        /// 任务队列
        /// </summary>
        public Queue<ITaskRunner> m_taskQueue = new Queue<ITaskRunner>();

        #endregion

        #region constructor

        /// <summary>
        /// 构造TaskManger
        /// </summary>
        public TaskManager()
        {
            // 生成任务窗体, 并获取BackgroundWorker对象
            m_form = new TaskDisplayerForm();
            m_worker = m_form.worker;

            // The worker belongs to the task form, so the manager and the form share one
            // background thread.
            m_worker.DoWork += new DoWorkEventHandler(m_worker_DoWork);
            m_worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(m_worker_RunWorkerCompleted);
        }

        #endregion


        void m_worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // 如果线程完成后, 还有任务, 则开始新的处理
            if (m_taskQueue.Count > 0)
            {
                // Tasks added while the worker was finishing are not lost: the completed handler
                // starts another run when the queue is not empty.
                m_form.StartTask();
            }
        }


        void m_worker_DoWork(object sender, DoWorkEventArgs e)
        {
            // 如果没任务就退出啦
            if (m_taskQueue.Count == 0)
            {
                return;
            }


            // The queue is read on the worker thread and filled from the UI thread through AddTask
            // under a lock on the queue.
            while (m_taskQueue.Count > 0)
            {
                // 先检测是否取消
                if (Worker.CancellationPending)
                {
                    // clear queue
                    lock (m_taskQueue) { m_taskQueue.Clear(); }
                    // A cancel drops every queued task, not just the current one, and marks the
                    // run as cancelled.
                    e.Cancel = true;
                    return;
                }

                // 开始工作啦
                ITaskRunner task;
                lock (m_taskQueue) { task = m_taskQueue.Dequeue(); }
                // Tasks run one after another on the same thread, so a long mail job holds up
                // every task after it.
                task.DoTask(Worker, e);
            }
        }

        /// <summary>
        /// BackgorundWorker对象
        /// </summary>
        public BackgroundWorker Worker
        {
            get { return m_worker; }
        }

        /// <summary>
        /// 动态添加任务
        /// </summary>
        /// <param name="taskRunner">任务运行器</param>
        public void AddTask(ITaskRunner taskRunner)
        {
            // 添加到queue里面, 工作线程从queue里面取任务
            lock (m_taskQueue) { m_taskQueue.Enqueue(taskRunner); }
        }

        /// <summary>
        /// 开始运作
        /// </summary>
        /// <param name="displayForm">任务显示窗口是否显示</param>
        /// <param name="owner">任务显示窗口的owenr</param>
        public void StartTask(bool displayForm, IWin32Window owner)
        {
            // 确保线程在工作, 如果没工作就开始啦
            if (!m_worker.IsBusy)
            {
                // IsBusy is checked first because starting a worker that is already running
                // throws; a running worker picks up the new task from the queue.
                m_form.StartTask();
            }

            if (displayForm)
            {
                // 显示啦
                if (!m_form.Visible)
                {
                    // Show is only called when the form is hidden, so a visible form is not shown
                    // a second time.
                    m_form.Show(owner);
                }

                // 最小化的话恢复
                if (m_form.WindowState == FormWindowState.Minimized)
                {
                    m_form.WindowState = FormWindowState.Normal;
                }

                // 让form在最前面
                m_form.BringToFront();
            }
        }

        /// <summary>
        /// 显示任务窗口
        /// </summary>
        public void ShowTaskForm()
        {
            if (m_form != null)
            {
                m_form.Show();

                // 最小化的话恢复
                if (m_form.WindowState == FormWindowState.Minimized)
                {
                    m_form.WindowState = FormWindowState.Normal;
                }

                // 把窗体放置在最前面
                m_form.BringToFront();
            }
        }
    }
}
