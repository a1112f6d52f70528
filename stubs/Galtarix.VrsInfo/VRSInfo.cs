// Stand-in for VRS's information object (COM): tells a host the scanner driver's active profile, makes
// another one active and saves the driver's settings as a profile. The active profile is kept where the
// driver keeps it: its folder in HKLM Software\Galtarix\Condor "Path", its name in
// HKCU Software\Galtarix\Condor\1.0\Settings "Active profile name". The driver's current settings are the
// active profile's file, <folder>/<name>.cps.
using System.IO;
using Microsoft.Win32;

namespace Galtarix.VrsInfo
{
    public class VRSInfoClass
    {
        private const string cm_strFolderKey = @"Software\Galtarix\Condor";
        private const string cm_strSettingsKey = @"Software\Galtarix\Condor\1.0\Settings";
        private const string cm_strProfileExt = ".cps";

        public void GetProfileFolder(ref string strFolder)
        {
            strFolder = Read(Registry.LocalMachine, cm_strFolderKey, "Path");
        }

        public void GetDefaultProfile(ref string strProfile)
        {
            strProfile = Read(Registry.CurrentUser, cm_strSettingsKey, "Active profile name");
        }

        /// <summary>
        /// The active profile's file, or "" when no profile is active.
        /// </summary>
        public void GetFullProfilePath(ref string strPath)
        {
            string strFolder = null, strProfile = null;
            GetProfileFolder(ref strFolder);
            GetDefaultProfile(ref strProfile);
            strPath = string.IsNullOrEmpty(strProfile) ? "" : Path.Combine(strFolder, strProfile + cm_strProfileExt);
        }

        public void SetDefaultProfile(string strProfile)
        {
            Write(Registry.CurrentUser, cm_strSettingsKey, "Active profile name", strProfile);
        }

        /// <summary>
        /// strPath is the profile's folder and name, without the extension.
        /// </summary>
        public void SetFullProfilePath(string strPath)
        {
            Write(Registry.LocalMachine, cm_strFolderKey, "Path", Path.GetDirectoryName(strPath));
            SetDefaultProfile(Path.GetFileName(strPath));
        }

        /// <summary>
        /// Saves the driver's current settings as the profile strPath (folder and name, without the extension);
        /// with no active profile file the driver is at its defaults, an empty profile.
        /// </summary>
        public void SaveVRSProfile(string strPath)
        {
            string strActive = null;
            GetFullProfilePath(ref strActive);
            string strTarget = Path.GetFullPath(strPath + cm_strProfileExt);
            if (!File.Exists(strActive))
            {
                File.WriteAllText(strTarget, "");
            }
            else if (Path.GetFullPath(strActive) != strTarget)
            {
                File.Copy(strActive, strTarget, true);
            }
        }

        private static string Read(RegistryKey oRoot, string strKey, string strName)
        {
            using (RegistryKey oKey = oRoot.OpenSubKey(strKey))
            {
                return oKey == null ? "" : (string)oKey.GetValue(strName, "");
            }
        }

        private static void Write(RegistryKey oRoot, string strKey, string strName, string strValue)
        {
            using (RegistryKey oKey = oRoot.CreateSubKey(strKey))
            {
                oKey.SetValue(strName, strValue);
            }
        }
    }
}
