// Stand-in for the capture product's CentralUI settings object (COM server "CentralUI.CentralUI.1"),
// which cannot be had here. It keeps the VRS settings in files of the profiles folder
// (<common application data>/Galtarix/VRS/Profiles, as the VRS UI library's Commons.ProfilesFolder):
// CentralUI.settings holds the profile list, the current profile and the current settings, and
// <profile>.cps the settings each profile saved. Every call reads the files again, so all instances
// share one set of settings as the one COM server gives them. The default scanner is the scanner
// configuration's. It holds no licence: the licensing settings read 0.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Galtarix.VRS.Administration.Console.ScannerConfiguration;

namespace Galtarix.CondorCentral
{
    public enum eCondor_SettingID
    {
        eCondorSetting_LICENSINGCLEVEL = 16842753,
        eCondorSetting_OEMLICENSE = 16842754,
        SETTING_VRSMainSettings_Profile_Name = 16867329,
        SETTING_VRSMainSettings_Profile_List = 16867330,
        SETTING_VRSMainSettings_Profile_Global_Settings_Profile_Name = 16867331,
    }

    public interface ICondorAll
    {
        object GetSetting(eCondor_SettingID id, int index1, int index2);
        void SetSetting(eCondor_SettingID id, ref object value, int index1, int index2);
        void Serialize(int mode);
    }

    /// <summary>
    /// The settings object. The profile list has one row a profile, whose columns 0 (name) and 1
    /// (path of its file, without extension) are both the profile's name; the current profile
    /// reads the same way. SETTING_VRSMainSettings_Profile_Global_Settings_Profile_Name acts on
    /// the named profile by its first index: 0 delete, 1 move up, 2 move down, 3 add, 4 update the
    /// list with the profile files that are not in it. Serialize(0) saves the current settings into
    /// the current profile's file, Serialize(1) loads them from it (the defaults when it has none).
    /// </summary>
    public class CentralUIClass : ICondorAll
    {
        private const int c_nDefaultScanner = 16875525;
        private const int c_nDelete = 0;
        private const int c_nMoveUp = 1;
        private const int c_nMoveDown = 2;
        private const int c_nAdd = 3;
        private const int c_nUpdate = 4;
        private const string c_strDefaultProfile = "Default settings";
        private const string c_strProfileExt = ".cps";
        private const string c_strProfileKey = "Profile=";
        private const string c_strCurrentKey = "Current=";

        private static readonly string sm_strFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix", "VRS", "Profiles");
        private static readonly string sm_strSettingsFile = Path.Combine(sm_strFolder, "CentralUI.settings");

        private List<string> m_oProfiles;
        private string m_strCurrent;
        private Dictionary<string, object> m_oSettings;

        public object GetSetting(eCondor_SettingID id, int index1, int index2)
        {
            if (id == eCondor_SettingID.eCondorSetting_LICENSINGCLEVEL || id == eCondor_SettingID.eCondorSetting_OEMLICENSE)
            {
                return 0;
            }
            if ((int)id == c_nDefaultScanner)
            {
                StringBuilder sbScanner = new StringBuilder(100, 100);
                return ScannerConfigUtils.ScannerConfig_GetDefaultScanner(sbScanner, 99) == 0 ? sbScanner.ToString() : string.Empty;
            }

            Load();
            switch (id)
            {
                case eCondor_SettingID.SETTING_VRSMainSettings_Profile_List:
                    return index1 >= 0 && index1 < m_oProfiles.Count ? m_oProfiles[index1] : null;
                case eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name:
                    return m_strCurrent;
                default:
                    object value;
                    return m_oSettings.TryGetValue(Key(id, index1, index2), out value) ? value : null;
            }
        }

        public void SetSetting(eCondor_SettingID id, ref object value, int index1, int index2)
        {
            Load();
            string strProfile = value as string;
            switch (id)
            {
                case eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name:
                    // Profile names, as the file names they are, do not tell case apart.
                    m_strCurrent = m_oProfiles.FirstOrDefault(strName => string.Equals(strName, strProfile, StringComparison.OrdinalIgnoreCase)) ?? strProfile;
                    break;
                case eCondor_SettingID.SETTING_VRSMainSettings_Profile_Global_Settings_Profile_Name:
                    ChangeProfileList(index1, strProfile);
                    break;
                default:
                    if (value == null)
                        m_oSettings.Remove(Key(id, index1, index2));
                    else
                        m_oSettings[Key(id, index1, index2)] = value;
                    break;
            }
            Save();
        }

        public void Serialize(int mode)
        {
            Load();
            string strFile = Path.Combine(sm_strFolder, m_strCurrent + c_strProfileExt);
            if (mode == 0)
            {
                File.WriteAllLines(strFile, WriteSettings());
            }
            else
            {
                // A profile that never saved its settings has the defaults.
                m_oSettings.Clear();
                ReadSettings(File.Exists(strFile) ? File.ReadAllLines(strFile) : new string[0]);
                Save();
            }
        }

        private void ChangeProfileList(int nAction, string strProfile)
        {
            int nIndex = m_oProfiles.IndexOf(strProfile);
            switch (nAction)
            {
                case c_nDelete:
                    if (nIndex >= 0)
                    {
                        m_oProfiles.RemoveAt(nIndex);
                        File.Delete(Path.Combine(sm_strFolder, strProfile + c_strProfileExt));
                        File.Delete(Path.Combine(sm_strFolder, strProfile + ".shared"));
                    }
                    break;
                case c_nMoveUp:
                case c_nMoveDown:
                    int nOther = nAction == c_nMoveUp ? nIndex - 1 : nIndex + 1;
                    if (nIndex >= 0 && nOther >= 0 && nOther < m_oProfiles.Count)
                    {
                        m_oProfiles[nIndex] = m_oProfiles[nOther];
                        m_oProfiles[nOther] = strProfile;
                    }
                    break;
                case c_nAdd:
                    if (nIndex < 0 && !string.IsNullOrEmpty(strProfile))
                        m_oProfiles.Add(strProfile);
                    break;
                case c_nUpdate:
                    m_oProfiles.AddRange(Directory.GetFiles(sm_strFolder, "*" + c_strProfileExt).Select(Path.GetFileNameWithoutExtension)
                        .Where(strName => !m_oProfiles.Contains(strName)).OrderBy(strName => strName, StringComparer.CurrentCultureIgnoreCase));
                    break;
            }
        }

        /// <summary>
        /// Reads the settings file; without one, there is only the default profile, current and
        /// without settings.
        /// </summary>
        private void Load()
        {
            m_oProfiles = new List<string>();
            m_strCurrent = c_strDefaultProfile;
            m_oSettings = new Dictionary<string, object>();
            Directory.CreateDirectory(sm_strFolder);
            if (!File.Exists(sm_strSettingsFile))
            {
                m_oProfiles.Add(c_strDefaultProfile);
                return;
            }

            string[] astrLines = File.ReadAllLines(sm_strSettingsFile);
            m_oProfiles.AddRange(astrLines.Where(strLine => strLine.StartsWith(c_strProfileKey)).Select(strLine => strLine.Substring(c_strProfileKey.Length)));
            m_strCurrent = astrLines.Where(strLine => strLine.StartsWith(c_strCurrentKey)).Select(strLine => strLine.Substring(c_strCurrentKey.Length)).FirstOrDefault();
            ReadSettings(astrLines);
        }

        private void Save()
        {
            File.WriteAllLines(sm_strSettingsFile, m_oProfiles.Select(strName => c_strProfileKey + strName)
                .Concat(new[] { c_strCurrentKey + m_strCurrent }).Concat(WriteSettings()));
        }

        /// <summary>
        /// A setting is a line "id/index1/index2=type code|value", in invariant text.
        /// </summary>
        private IEnumerable<string> WriteSettings()
        {
            return m_oSettings.Select(oPair => string.Format(CultureInfo.InvariantCulture, "{0}={1}|{2}", oPair.Key, (int)Type.GetTypeCode(oPair.Value.GetType()), oPair.Value));
        }

        private void ReadSettings(IEnumerable<string> oLines)
        {
            foreach (string strLine in oLines.Where(strText => strText.Length > 0 && char.IsDigit(strText[0])))
            {
                int nEquals = strLine.IndexOf('=');
                int nBar = strLine.IndexOf('|', nEquals);
                TypeCode eType = (TypeCode)int.Parse(strLine.Substring(nEquals + 1, nBar - nEquals - 1));
                m_oSettings[strLine.Substring(0, nEquals)] = Convert.ChangeType(strLine.Substring(nBar + 1), eType, CultureInfo.InvariantCulture);
            }
        }

        private static string Key(eCondor_SettingID id, int index1, int index2)
        {
            return string.Format("{0}/{1}/{2}", (int)id, index1, index2);
        }
    }
}
