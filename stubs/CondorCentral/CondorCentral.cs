// Stand-in for the capture product's CentralUI settings object (COM server "CentralUI.CentralUI.1"),
// which cannot be had here. It holds no licence: the licensing settings read 0.
using System.Collections.Generic;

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

    public class CentralUIClass : ICondorAll
    {
        private readonly Dictionary<string, object> m_settings = new Dictionary<string, object>();

        public object GetSetting(eCondor_SettingID id, int index1, int index2)
        {
            object value;
            if (m_settings.TryGetValue($"{(int)id}/{index1}/{index2}", out value))
            {
                return value;
            }
            return id == eCondor_SettingID.eCondorSetting_LICENSINGCLEVEL || id == eCondor_SettingID.eCondorSetting_OEMLICENSE ? (object)0 : null;
        }

        public void SetSetting(eCondor_SettingID id, ref object value, int index1, int index2)
        {
            m_settings[$"{(int)id}/{index1}/{index2}"] = value;
        }

        public void Serialize(int mode)
        {
        }
    }
}
