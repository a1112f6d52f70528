// Stand-in for the capture product's robust file system (COM): the same file and folder operations over
// System.IO. Copying or removing a folder that is not there does nothing; a caller that retries an
// operation is told to retry a few times, a moment apart.
using System;
using System.IO;
using System.Linq;
using System.Threading;

namespace Galtarix.DorvolinFileSys
{
    public interface IDorvolinRobustFilesystem
    {
        bool DirectoryExists(string strPath);
        bool FileExists(string strPath);
        void CreateDirectory(string strPath);
        void CopyDirectory(string strFromPath, string strToPath);
        void RemoveDirectory(string strPath, bool bRecursive);
        void CopyFile(string strFromPath, string strToPath);
        void MoveFile(string strFromPath, string strToPath);
        void DeleteFile(string strPath);
        void DeleteFile(string strPath, bool bQuiet);
        void GetFiles(string strFolder, string strPattern, out string[] arrNames);
        DateTime GetLastWriteTime(string strPath);
        void WriteFile(string strPath, string strText);
        void OperationStart(string strReadPath, string strWritePath);
        bool OperationNeedsRetry(bool bFailed);
    }

    public class DorvolinRobustFilesystemClass : IDorvolinRobustFilesystem
    {
        private const int cm_nMaxRetries = 3;
        private const int cm_nRetryDelayMs = 200;
        private int m_nRetries;

        public bool DirectoryExists(string strPath)
        {
            return Directory.Exists(strPath);
        }

        public bool FileExists(string strPath)
        {
            return File.Exists(strPath);
        }

        public void CreateDirectory(string strPath)
        {
            Directory.CreateDirectory(strPath);
        }

        /// <summary>
        /// Copies the folder with all its files and subfolders, overwriting files of the same name.
        /// </summary>
        public void CopyDirectory(string strFromPath, string strToPath)
        {
            if (!Directory.Exists(strFromPath))
            {
                return;
            }
            Directory.CreateDirectory(strToPath);
            foreach (string strFile in Directory.GetFiles(strFromPath))
            {
                File.Copy(strFile, Path.Combine(strToPath, Path.GetFileName(strFile)), true);
            }
            foreach (string strFolder in Directory.GetDirectories(strFromPath))
            {
                CopyDirectory(strFolder, Path.Combine(strToPath, Path.GetFileName(strFolder)));
            }
        }

        public void RemoveDirectory(string strPath, bool bRecursive)
        {
            if (Directory.Exists(strPath))
            {
                Directory.Delete(strPath, bRecursive);
            }
        }

        public void CopyFile(string strFromPath, string strToPath)
        {
            File.Copy(strFromPath, strToPath, true);
        }

        /// <summary>
        /// Replaces a file of the target name.
        /// </summary>
        public void MoveFile(string strFromPath, string strToPath)
        {
            File.Delete(strToPath);
            File.Move(strFromPath, strToPath);
        }

        public void DeleteFile(string strPath)
        {
            DeleteFile(strPath, false);
        }

        /// <summary>
        /// A missing file is an error unless bQuiet.
        /// </summary>
        public void DeleteFile(string strPath, bool bQuiet)
        {
            if (File.Exists(strPath))
            {
                File.Delete(strPath);
            }
            else if (!bQuiet)
            {
                throw new FileNotFoundException(strPath, strPath);
            }
        }

        /// <summary>
        /// The names, without the folder, of the folder's files that match the pattern.
        /// </summary>
        public void GetFiles(string strFolder, string strPattern, out string[] arrNames)
        {
            arrNames = Directory.GetFiles(strFolder, strPattern).Select(Path.GetFileName).ToArray();
        }

        /// <summary>
        /// Of a file or a folder.
        /// </summary>
        public DateTime GetLastWriteTime(string strPath)
        {
            return Directory.Exists(strPath) ? Directory.GetLastWriteTime(strPath) : File.GetLastWriteTime(strPath);
        }

        public void WriteFile(string strPath, string strText)
        {
            File.WriteAllText(strPath, strText);
        }

        public void OperationStart(string strReadPath, string strWritePath)
        {
            m_nRetries = 0;
        }

        public bool OperationNeedsRetry(bool bFailed)
        {
            if (!bFailed || ++m_nRetries > cm_nMaxRetries)
            {
                return false;
            }
            Thread.Sleep(cm_nRetryDelayMs);
            return true;
        }
    }
}
