// Stand-in for the capture product's data-objects library: locks on design objects. A lock is a lock file
// under <server folder>/Locks, created exclusively and deleted on release, so it holds between processes and
// stations; seizing an object that another holder has throws.
using System;
using System.IO;
using Galtarix.ASBU.Configuration;
using Galtarix.ASBU.Error;

namespace Galtarix.CaptureDataObjects
{
    public enum BatchOrder
    {
        BATCH_ORDER_UNORDERED
    }

    public abstract class DesignObjectSemaphore : IDisposable
    {
        private readonly string m_strKind;
        private FileStream m_oLock;
        private string m_strFile;

        protected DesignObjectSemaphore(string strKind)
        {
            m_strKind = strKind;
        }

        protected void SeizeObject(string strName)
        {
            string strFolder = Path.Combine(AscentInfo.ServerPath, "Locks");
            Directory.CreateDirectory(strFolder);
            m_strFile = Path.Combine(strFolder, m_strKind + strName + ".lock");
            try
            {
                m_oLock = new FileStream(m_strFile, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.None);
            }
            catch (IOException e)
            {
                throw new DorvolinException("CaptureDataObjects", 1, m_strKind + " " + strName + " is locked: " + e.Message);
            }
        }

        public void Relinquish()
        {
            if (m_oLock != null)
            {
                m_oLock.Dispose();
                m_oLock = null;
                File.Delete(m_strFile);
            }
        }

        public void Dispose()
        {
            Relinquish();
        }
    }

    public class BatchClassSemaphore : DesignObjectSemaphore
    {
        public BatchClassSemaphore() : base("BatchClass") { }
        public void Seize(int nBatchDefID) { SeizeObject(nBatchDefID.ToString()); }
    }

    public class DocumentClassSemaphore : DesignObjectSemaphore
    {
        public DocumentClassSemaphore() : base("DocumentClass") { }
        public void Seize(int nDocDefID) { SeizeObject(nDocDefID.ToString()); }
    }

    public class FolderClassSemaphore : DesignObjectSemaphore
    {
        public FolderClassSemaphore() : base("FolderClass") { }
        public void Seize(int nFolderDefID) { SeizeObject(nFolderDefID.ToString()); }
    }

    public class FieldTypeSemaphore : DesignObjectSemaphore
    {
        public FieldTypeSemaphore() : base("FieldType") { }
        public void Seize(int nFieldDefID) { SeizeObject(nFieldDefID.ToString()); }
    }

    /// <summary>
    /// The administration-wide lock.
    /// </summary>
    public class AdminSemaphore : DesignObjectSemaphore
    {
        public AdminSemaphore() : base("Admin") { }
        public void Seize() { SeizeObject(""); }
    }
}
