/*
 * Loads the shared configuration XML into static fields and answers whether reporting and admin
 * auditing are switched on. It also finds the machine's first IPv4 address and the current Windows
 * user's account and display names. Both settings queries call Initialize first. Initialize loads
 * only while the root element is null, then caches the Reporting and UserTracking children for
 * later calls. Any exception during loading is swallowed, so the queries fall back to their
 * defaults.
 */
using System;
using System.Linq;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using Galtarix.ACConfiguration;
using Galtarix.ASBU.Configuration;
using Galtarix.ASBU.Xml;
using Galtarix.Capture.Reporting.Interfaces;
using Galtarix.Reporting.Integration;

namespace Galtarix.Capture.Reporting
{
    class Global
    {
        private static DataElement sm_oRootElement = null;
        private static DataElement sm_oReportingElement = null;
        private static DataElement sm_oTrackingElement = null;
        /// <summary>
        /// Starts true and holds the last value read, so AdminAuditEnabled returns it unchanged
        /// whenever the UserTracking element is missing.
        /// </summary>
        private static bool sm_bEnableAdminAudit = true;
        public static string ACTIVATE_PWD = "<ACTIVATE_PASSWORD>";

        #region Native APIs

        [DllImport("secur32.dll", CharSet = CharSet.Auto)]
        public static extern int GetUserNameEx(int nameFormat, StringBuilder userName, ref int userNameSize);

        #endregion

        private static void Initialize()
        {
            try
            {
                if (sm_oRootElement == null)
                {
                    IACConfig configClass = new ACConfig();
                    configClass.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath);

                    // The root is assigned before the XML is parsed, so if parsing or the child
                    // lookups throw, later calls skip the load and the child elements stay null.
                    sm_oRootElement = new DataElement();
                    sm_oRootElement.SetXmlString(configClass.Read());

                    sm_oReportingElement = sm_oRootElement.FindChildElementByName("Reporting");
                    sm_oTrackingElement = sm_oRootElement.FindChildElementByName("UserTracking");
                }
            }
            catch (Exception)
            {
                // do nothing here
            }
        }

        public static bool ReportingEnabled()
        {
            bool bEnabled = false;

            Initialize();
            if (sm_oReportingElement != null && !sm_oReportingElement.IsNull())
            {
                string strEnableReporting = sm_oReportingElement.GetStringAttribute("Enable", "0");
                // Reporting is on only when Enable trims to exactly "1"; "0", "yes" or a missing
                // attribute (default "0") leave it off.
                bEnabled = 0 == String.Compare("1", strEnableReporting.Trim());
            }

            return bEnabled;
        }

        public static bool AdminAuditEnabled()
        {
            Initialize();
            if (sm_oTrackingElement != null && !sm_oTrackingElement.IsNull())
            {
                string strEnableAudit = sm_oTrackingElement.GetStringAttribute("EnableAdminAudit", "1");
                // Auditing stays on unless the value trims to exactly "0", so a missing attribute
                // (default "1") or text such as "no" enables it.
                sm_bEnableAdminAudit = 0 != String.Compare("0", strEnableAudit.Trim());
            }

            return sm_bEnableAdminAudit;
        }

        /// <summary>
        /// Use the host name to get the user IP address.
        /// </summary>
        public static string GetIPAddr()
        {
            string strIPAddress = "";

            // Takes the first InterNetwork (IPv4) entry in the host's address list and skips IPv6
            // ones, returning an empty string if there is none.
            foreach (IPAddress oAddress in Dns.GetHostEntry(Dns.GetHostName()).AddressList)
            {
                if (oAddress.AddressFamily == AddressFamily.InterNetwork)
                {
                    strIPAddress = oAddress.ToString();
                    break;
                }
            }

            return strIPAddress;
        }

        public static void GetCurrentUserInfo(ref string sUserID, ref string sDisplayName)
        {
            StringBuilder sb = new StringBuilder(1024);
            int size = sb.Capacity;

            // UserName (sAMAccountName)
            // https://docs.microsoft.com/en-us/previous-versions/windows/desktop/api/secext/ne-secext-extended_name_format
            size = sb.Capacity;
            // A nonzero return means success. Size is reset to the buffer capacity before each
            // call because the call overwrites it with the length written.
            if (GetUserNameEx(2, sb, ref size) != 0)
            {
                sUserID = sb.ToString();

                // If the service is interacting with the user's desktop, then, we use the username
                // Else, then, get the username from build windows identity
                if (!Environment.UserInteractive && sUserID.IndexOf(Environment.MachineName + "$") >= 0)
                {
                    // A non-interactive process whose account name contains the machine name plus
                    // "$" takes its name from the current Windows identity instead.
                    sUserID = System.Security.Principal.WindowsIdentity.GetCurrent().Name;
                }
            }
            
            // DisplayName (displayName)
            size = sb.Capacity;
            // If either call fails, that ref argument keeps the value the caller passed in.
            if (GetUserNameEx(3, sb, ref size) != 0)
            {
                sDisplayName = sb.ToString();
            }
        }
    }
}
