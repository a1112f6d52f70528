// Stand-in for VRS's profile notification (COM events): ProfileModified is raised, with the file's path as
// a zero-ended ANSI string, whenever a profile file (*.cps) is written in the active profile's folder (the
// folder at the time the first handler is added). Watching stops when the last handler is removed.
using System.IO;
using System.Text;

namespace Galtarix.VrsInfo
{
    public delegate void ProfileModifiedEventHandler(ref sbyte svProfilePath);

    public class ProfNotifyClass
    {
        private ProfileModifiedEventHandler m_oHandlers;
        private FileSystemWatcher m_oWatcher;

        public event ProfileModifiedEventHandler ProfileModified
        {
            add
            {
                if (m_oWatcher == null)
                {
                    string strFolder = null;
                    new VRSInfoClass().GetProfileFolder(ref strFolder);
                    m_oWatcher = new FileSystemWatcher(strFolder, "*.cps");
                    m_oWatcher.Changed += OnProfileWritten;
                    m_oWatcher.Created += OnProfileWritten;
                    m_oWatcher.EnableRaisingEvents = true;
                }
                m_oHandlers += value;
            }
            remove
            {
                m_oHandlers -= value;
                if (m_oHandlers == null && m_oWatcher != null)
                {
                    m_oWatcher.Dispose();
                    m_oWatcher = null;
                }
            }
        }

        private void OnProfileWritten(object oSender, FileSystemEventArgs e)
        {
            sbyte[] arrPath = (sbyte[])(object)Encoding.Default.GetBytes(e.FullPath + "\0");
            ProfileModifiedEventHandler oHandlers = m_oHandlers;
            if (oHandlers != null)
            {
                oHandlers(ref arrPath[0]);
            }
        }
    }
}
