using System;
using System.Runtime.InteropServices;
using Galtarix.VrsInfo;

namespace Galtarix.AscentCapture.ScanSource
{
    public partial class ScanSource
    {
        // Listen for VRS changing a profile. VRS is optional, so a failure is only logged; a second call
        // keeps the first connection.
        public void ConnectVRSProfileNotify()
        {
            if (m_oVRSProfNotify != null)
            {
                return;
            }
            try
            {
                m_oVRSProfNotify = new ProfNotifyClass();
                m_oVRSProfNotify.ProfileModified += OnVRSProfileModified;
            }
            catch (Exception e)
            {
                m_oVRSProfNotify = null;
                LogMessage(e.Message, 0, 0);
            }
        }

        // Stop listening; Dispose and the finalizer call this too, so it may run when not connected.
        public void DisconnectVRSProfileNotify()
        {
            if (m_oVRSProfNotify != null)
            {
                m_oVRSProfNotify.ProfileModified -= OnVRSProfileModified;
                if (Marshal.IsComObject(m_oVRSProfNotify))
                    Marshal.ReleaseComObject(m_oVRSProfNotify);
                m_oVRSProfNotify = null;
            }
        }
    }
}
