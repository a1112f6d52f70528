using System;
using System.IO;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Diagnostic output of the licence server: trace listeners, and a trace file that is written
    /// only where an administrator has created it.
    /// </summary>
    public static class DiagnosticLog
    {
        public enum LogType
        {
            Information,
            Warning,
            Error
        }

        public static void Error(Exception oException)
        {
            Trace(LogType.Error, oException.ToString());
        }

        public static void Trace(LogType eType, string strMessage)
        {
            switch (eType)
            {
                case LogType.Error:
                    System.Diagnostics.Trace.TraceError(strMessage);
                    break;
                case LogType.Warning:
                    System.Diagnostics.Trace.TraceWarning(strMessage);
                    break;
                default:
                    System.Diagnostics.Trace.TraceInformation(strMessage);
                    break;
            }
        }

        /// <summary>
        /// Appends a time-stamped line to the file, if it exists.
        /// </summary>
        public static void Trace(string strMessage, string strFilePath)
        {
            if (File.Exists(strFilePath))
            {
                File.AppendAllText(strFilePath, DateTime.Now.ToString("s") + " " + strMessage + Environment.NewLine);
            }
        }
    }
}
