// Stand-in for the capture product's shared base utilities (ASBU): the installation's folders. The server
// and local folders come from GALTARIX_SERVER_PATH and GALTARIX_LOCAL_PATH, else folders under the home folder.
using System;
using System.Globalization;
using System.IO;
using System.Threading;

namespace Galtarix.ASBU.Configuration
{
    public static class AscentInfo
    {
        public static string ServerPath
        {
            get { return Folder("GALTARIX_SERVER_PATH", "Server"); }
        }

        public static string LocalPath
        {
            get { return Folder("GALTARIX_LOCAL_PATH", "Local"); }
        }

        public static string ExePath
        {
            get { return AppDomain.CurrentDomain.BaseDirectory; }
        }

        /// <summary>
        /// The product's UI language is the one the system is installed with.
        /// </summary>
        public static void SetThreadUILanguage(Thread oThread)
        {
            oThread.CurrentUICulture = CultureInfo.InstalledUICulture;
        }

        private static string Folder(string strVariable, string strDefault)
        {
            return Environment.GetEnvironmentVariable(strVariable) ??
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Galtarix Capture", strDefault);
        }
    }
}
