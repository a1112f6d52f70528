/*
 * Process-wide debug logger for the OCR engine. It writes only when a marker file sits next to
 * this assembly. The single instance is created lazily under a static lock. Its constructor picks
 * a log file, writes a start line, and falls back to a shared application data folder if the first
 * location cannot be written. AppendLog then adds timestamped lines to that file under the same
 * lock, returning false whenever logging is off or a write fails.
 */
namespace Galtarix.VrsOmniPageOcr
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Reflection;

    internal class EngineFileLogger
    {
        private bool m_EngineDebugEnabled;
        private string m_strDebugFilePath = string.Empty;
        private static object sm_oLock = new object();
        private static EngineFileLogger sm_oEngineFileLoger = null;

        public static EngineFileLogger GetInstance()
        {
            // The constructor calls AppendTextFile, which takes this same lock again. Monitor
            // locks are reentrant, so the nested lock on the same thread does not block.
            lock (sm_oLock)
            {
                if (sm_oEngineFileLoger == null)
                {
                    sm_oEngineFileLoger = new EngineFileLogger();
                }

                return sm_oEngineFileLoger;
            }
        }

        // Constructors
        private EngineFileLogger()
        {
            var oAssemblyFileInfo = new FileInfo(Assembly.GetExecutingAssembly().Location);

            // check for debug file enablers
            var strEnableDebug = Path.Combine(oAssemblyFileInfo.DirectoryName, "vrs_ocr.debug");
            var strEnableDebug2 = Path.Combine(oAssemblyFileInfo.DirectoryName, "vrs_ocr.debug.txt");

            // Either of the two marker names turns logging on. With neither present, the path
            // stays empty and AppendLog always returns false.
            if (File.Exists(strEnableDebug) ||
                File.Exists(strEnableDebug2))
            {
                // enable logging
                this.m_EngineDebugEnabled = true;

                string strTimeStamp = DateTime.Now.ToString("yyyy.MM.dd.HHmmss");

                // find out what process this is
                string strMyProcessName = string.Empty;
                int nMyProcessId = -1;
                string defaultDebugFileName;
                using (Process currentProcess = Process.GetCurrentProcess())
                {
                    strMyProcessName = currentProcess.ProcessName;
                    nMyProcessId = currentProcess.Id;
                }

                // create the debug file name
                defaultDebugFileName = string.Format("OCR_{0}_{1}_Debug.log", strTimeStamp, nMyProcessId);
                // The name combines the start time and the process id, giving each process its own
                // file, shaped like OCR_<yyyy.MM.dd.HHmmss>_<pid>_Debug.log.
                this.m_strDebugFilePath = Path.Combine(oAssemblyFileInfo.DirectoryName, defaultDebugFileName);
                string strMsgForDebugFile = string.Format("{0} - started.\r\n", strMyProcessName);

                // If not able to log the messages into the debug file present in the OCR enigne folder,
                // then trying to log into the debug file in the Express3 folder 
                if (!this.AppendTextFile(m_strDebugFilePath, strMsgForDebugFile))
                {
                    string strCommonFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                    this.m_strDebugFilePath = Path.Combine(strCommonFolderPath, @"Galtarix\Galtarix Express 3.3", defaultDebugFileName);

                    // If the fallback write also fails, logging stays off for the rest of the
                    // process, because the instance is never rebuilt.
                    if (!this.AppendTextFile(m_strDebugFilePath, strMsgForDebugFile))
                    {
                        // disable loggin
                        this.m_EngineDebugEnabled = false;
                        this.m_strDebugFilePath = string.Empty;
                    }
                }
            }
        }

        public bool AppendLog(string strMsgToAppend)
        {
            if (this.m_EngineDebugEnabled)
            {
                return this.AppendTextFile(this.m_strDebugFilePath, strMsgToAppend);
            }

            return false;
        }

        private bool AppendTextFile(string strFileName, string strMsgToAppend)
        {
            // An empty path means logging is off, so no file is opened.
            if (string.IsNullOrEmpty(strFileName))
            {
                return false;
            }

            lock (sm_oLock)
            {
                string strTimeStamp = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss.fff");
                var strTextLine = string.Format("{0}: {1}", strTimeStamp, strMsgToAppend);

                try
                {
                    // File.AppendText creates the file if it is missing. The writer is disposed
                    // after each line, so every entry is flushed before the lock is released.
                    using (StreamWriter oFileStream = File.AppendText(strFileName))
                    {
                        oFileStream.WriteLine(strTextLine);
                    }

                    return true;
                }
                catch (Exception)
                { }

                // Note: disabling log file logger should not be done here
                return false;
            }
        }
    }
}
