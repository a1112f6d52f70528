using System.Diagnostics;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Writes the licence server's entries to the Application event log under the service's name
    /// (a hidden name, decoded as SAService decodes it).
    /// </summary>
    public static class SAEventLogger
    {
        private static readonly string EVENT_SOURCE = ValnoRex.StringDecoder.Decode("ᒴᒼᒪᒵᓒᓌᓎᓗᓜᓎᒼᓎᓛᓟᓒᓌᓎ");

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
