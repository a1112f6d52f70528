// Stand-in for the licensing client library (ValnoRex KLC), which cannot be had here. The SAL
// licence server it talks to is the project's own (022): a ping reaches it over .NET Remoting at
// the configured name, on the server's default port and under its own URI (a hidden name, decoded
// as SALicSvr decodes it). Nothing else is asked of it, so nothing is learnt from it and no licence
// is granted.
using System;
using System.Security.Cryptography;
using System.Text;
using Galtarix.SAL.Inf;
using Galtarix.SAL.Server;
using Microsoft.Win32;

namespace Galtarix.ValnoRex.KLC
{
    /// <summary>
    /// The client of the shared SAL licence server.
    /// </summary>
    public class LicenseMgr
    {
        private const string c_ConfigKey = @"SOFTWARE\Galtarix\ValnoRex\KLC";
        private const string c_ServerName = "SALicServerName";

        private static readonly LicenseMgr sm_Instance = new LicenseMgr();

        private LicenseMgr()
        {
        }

        public static LicenseMgr getInstance()
        {
            return sm_Instance;
        }

        /// <summary>
        /// The configured licence server (empty when none is).
        /// </summary>
        public string SALicServerName
        {
            get
            {
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(c_ConfigKey))
                    return key == null ? string.Empty : (string)key.GetValue(c_ServerName, string.Empty);
            }
        }

        // What the server reports of its own licence; it is not asked, so nothing is known.
        public string SALicServerSerialNumber { get { return string.Empty; } }

        public string SALicServerProductCode { get { return string.Empty; } }

        public string SALicServerMachineID { get { return string.Empty; } }

        /// <summary>
        /// This machine's id: a digest of its name.
        /// </summary>
        public string GetPublicMachineId()
        {
            using (MD5 md5 = MD5.Create())
                return BitConverter.ToString(md5.ComputeHash(Encoding.UTF8.GetBytes(Environment.MachineName)), 0, 8).Replace("-", string.Empty);
        }

        /// <summary>
        /// Points the client at another server; returns the names it used before.
        /// </summary>
        public string[] ConfigureSalLicenseServer(string serverName, object credentials)
        {
            string oldName = SALicServerName;
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(c_ConfigKey))
                key.SetValue(c_ServerName, serverName);
            return string.IsNullOrEmpty(oldName) ? new string[0] : new[] { oldName };
        }

        /// <summary>
        /// Pings the configured server; throws when none is configured or it does not answer.
        /// </summary>
        public void PingSalLicenseServer()
        {
            if (string.IsNullOrEmpty(SALicServerName))
                throw new InvalidOperationException("No license server is configured.");
            try
            {
                ((ILicInterface)Activator.GetObject(typeof(ILicInterface), string.Format("http://{0}:{1}/{2}", SALicServerName, SALicSvr.DEFAULT_PORT, global::ValnoRex.StringDecoder.Decode("ᒵᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎ")))).Ping();
            }
            catch (Exception ex)
            {
                throw new TimeoutException(string.Format("The license server {0} did not answer.", SALicServerName), ex);
            }
        }
    }
}
