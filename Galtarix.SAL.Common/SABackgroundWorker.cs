using System;
using System.Threading;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Runs DoWork on a named background thread at once, then once every polling interval until
    /// OnStop. DoWork returning true asks for an immediate rerun.
    /// </summary>
    public abstract class SABackgroundWorker : IDisposable
    {
        protected TimeSpan m_oPollingInterval;
        private readonly ThreadPriority m_ePriority;
        private readonly ManualResetEvent m_oStopEvent = new ManualResetEvent(false);
        private Thread m_oThread;

        protected SABackgroundWorker(TimeSpan oDelayTime, ThreadPriority ePriority)
        {
            m_oPollingInterval = oDelayTime;
            m_ePriority = ePriority;
        }

        protected abstract void HandleException(Exception oException);

        protected abstract string GetBackgroundThreadName();

        protected abstract bool DoWork();

        protected void OnStart()
        {
            m_oStopEvent.Reset();
            m_oThread = new Thread(Run) { Name = GetBackgroundThreadName(), Priority = m_ePriority, IsBackground = true };
            m_oThread.Start();
        }

        /// <summary>
        /// Signals the thread and waits until the running DoWork has returned.
        /// </summary>
        public void OnStop()
        {
            m_oStopEvent.Set();
            m_oThread?.Join();
            m_oThread = null;
        }

        public void Dispose()
        {
            OnStop();
        }

        private void Run()
        {
            bool bRerun;
            do
            {
                try
                {
                    bRerun = DoWork();
                }
                catch (Exception oException)
                {
                    HandleException(oException);
                    bRerun = false;
                }
            } while (!m_oStopEvent.WaitOne(bRerun ? TimeSpan.Zero : m_oPollingInterval));
        }
    }
}
