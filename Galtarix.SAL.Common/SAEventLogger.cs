using System.Diagnostics;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Writes the licence server's entries to the Application event log under the service's name.
    /// </summary>
    public static class SAEventLogger
    {
        private const string EVENT_SOURCE = "KSALicenseService";

        public static void WriteToEventLog(string strMessage, EventLogEntryType eType)
        {
            EventLog.WriteEntry(EVENT_SOURCE, strMessage, eType);
        }

        public static void WriteErrorToEventLog(string strMessage)
        {
            WriteToEventLog(strMessage, EventLogEntryType.Error);
        }
    }
}
