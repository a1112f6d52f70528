// Stand-in for the capture product's AC_ASBU library: a semaphore on a folder that holds across processes
// and stations. The lock is the file <folder>.lock beside the folder (so the folder need not exist yet),
// created exclusively and deleted on release; Seize waits a few seconds for another holder to let go.
using System;
using System.IO;
using System.Threading;

namespace Galtarix.AC_ASBU
{
    public class KdoFileSemaphore : IDisposable
    {
        private const int cm_nTimeoutMs = 3000;
        private const int cm_nRetryMs = 100;
        private readonly string m_strLockFile;
        private FileStream m_oLock;

        public KdoFileSemaphore(string strFolder)
        {
            m_strLockFile = strFolder.TrimEnd('\\', '/') + ".lock";
        }

        /// <summary>
        /// False when another holder keeps the lock past the timeout.
        /// </summary>
        public bool Seize()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(m_strLockFile));
            for (int nWaited = 0; ; nWaited += cm_nRetryMs)
            {
                try
                {
                    m_oLock = new FileStream(m_strLockFile, FileMode.CreateNew, FileAccess.Write, FileShare.None, 1, FileOptions.DeleteOnClose);
                    return true;
                }
                catch (IOException)
                {
                    if (nWaited >= cm_nTimeoutMs)
                    {
                        return false;
                    }
                    Thread.Sleep(cm_nRetryMs);
                }
            }
        }

        public void Dispose()
        {
            if (m_oLock != null)
            {
                m_oLock.Dispose();
                m_oLock = null;
            }
        }
    }
}
