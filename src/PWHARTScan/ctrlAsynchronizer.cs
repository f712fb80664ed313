using System.ComponentModel;
using System.Threading;

namespace AsynchronizerLibrary
{
    /// <summary>
    /// Runs one step at a time on a worker thread, so that the view does not block while it runs;
    /// the step's reports and its end run on the thread of SynchronizingObject (the view's). After
    /// Cancel the step is asked to stop, and reports still on their way are dropped.
    /// </summary>
    public class ctrlAsynchronizer : Component
    {
        private volatile bool m_Cancel;

        public ISynchronizeInvoke SynchronizingObject { get; set; }
        public bool IsBusy { get; private set; }
        public bool CancellationPending => m_Cancel;

        public void Run(Action step, Action finished)
        {
            m_Cancel = false;
            IsBusy = true;
            new Thread(() =>
            {
                try
                {
                    step();
                }
                finally
                {
                    Post(() =>
                    {
                        IsBusy = false;
                        finished();
                    });
                }
            }) { IsBackground = true }.Start();
        }

        public void Report(Action report)
        {
            Post(() =>
            {
                if (!m_Cancel) report();
            });
        }

        /// <summary>
        /// Nothing is posted once the view is gone.
        /// </summary>
        private void Post(Action action)
        {
            try
            {
                SynchronizingObject.BeginInvoke(action, null);
            }
            catch (InvalidOperationException)
            {
            }
        }

        public void Cancel()
        {
            m_Cancel = true;
        }
    }
}
