/*
 * Holds an empty marker interface and a static factory. The factory reads each scalar value of a
 * COM CLicenseInfoImp once into a new SALicenseInfo, then walks the term licences by index.
 */
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;

namespace ACLicInf
{
    /// <summary>
    /// Marks the licence data that clients get.
    /// </summary>
    public interface ILicenseInfo
    {
    }

    public static class LicenseInfoFactory
    {
        /// <summary>
        /// Copies an engine licence, with its term licences, into the data that crosses to clients.
        /// </summary>
        public static SALicenseInfo GetLicenseInfoObject(CLicenseInfoImp oInfo)
        {
            SALicenseInfo oLicenseInfo = new SALicenseInfo
            {
                ID = oInfo.ID,
                Name = oInfo.Name,
                AbsoluteVolumeMax = oInfo.AbsoluteVolumeMax,
                AbsoluteVolumeCurrent = oInfo.AbsoluteVolumeCurrent,
                PeriodicVolumeMax = oInfo.PeriodicVolumeMax,
                PeriodicVolumeCurrent = oInfo.PeriodicVolumeCurrent,
                FeatureCountMax = oInfo.FeatureCountMax,
                FeatureCountCurrent = oInfo.FeatureCountCurrent,
                TermOnly = oInfo.TermOnly
            };
            // TermLicenseCount is read through COM again on each pass. A count of zero adds no
            // terms.
            for (int i = 0; i < oInfo.TermLicenseCount; i++)
            {
                ITermLicenseImp oTerm = oInfo.GetTermLicenseFromIndex(i);
                // Each term object is released as soon as its values are read, even if reading
                // throws. oInfo itself is not released here, so it stays the caller's to release.
                using (new SAComDisposer(oTerm))
                {
                    // Only the start date, end date and warning days are copied, and
                    // ExpireWarningDays becomes WarningDays.
                    oLicenseInfo.TermLicenses.Add(new SATermLicense { StartDate = oTerm.StartDate, EndDate = oTerm.EndDate, WarningDays = oTerm.ExpireWarningDays });
                }
            }
            return oLicenseInfo;
        }
    }
}
