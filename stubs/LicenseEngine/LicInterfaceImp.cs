// Stand-in for the licence engine behind ILicInterfaceImp (COM class D3F96FCF-2D4A-42C0-9D96-2A0A8ABD1BF9),
// which can't be had here. It holds no activation: every grant, check, volume use, activation and
// activation-data read is refused with the licence server's "licence not found" error (SAL code 8023
// in the low word of the HRESULT); it counts no licences and no remote clients, and is not in trial.
using System;
using System.Runtime.InteropServices;

namespace Galtarix.SAL.SALicImpLib
{
    [Guid("D3F96FCF-2D4A-42C0-9D96-2A0A8ABD1BF9")]
    public class LicInterfaceImp : ILicInterfaceImp
    {
        private const int LIC_NOT_FOUND_HRESULT = unchecked((int)0x80040000) | 8023;

        private static COMException NotFound() => new COMException("License not found.", LIC_NOT_FOUND_HRESULT);

        public void Init2(string bootGuid, out bool pIsUsingDatabase) => pIsUsingDatabase = false;
        public void Dispose() { }
        public int GetLicenseCount() => 0;
        public int GetRemoteClientCount() => 0;
        public bool IsEvaluationMode() => false;
        public bool HasLicense(int LicenseID) => false;
        public bool IsNamedUserLicense(int LicenseID) => false;
        public string GetSystemLicenseName(int LicenseID) => "";
        public int GetLicenseEquivalencyID(int LicenseID) => -1;
        public int FindEquivalentLicenseInActivation(int LicenseID) => -1;
        public string GetExpireSoonWarning() => "";
        public string GetDisplayAscentSerialNumber() => "";
        public int GetActivationChecksum() => 0;
        public void GetLicenseNames(out int[] pKeys, out string[] pNames) { pKeys = new int[0]; pNames = new string[0]; }

        // Nothing is held, so releases and the background work have nothing to do.
        public void ReleaseFeatureLicense(int LicenseID) { }
        public void ReleaseClusteredFeatureLicenses(int LicenseID, int UnitsRequested, ref int Challenge) { }
        public void CheckForBackgroundException() { }
        public void BackgroundFlush() { }
        public void NamedUserLicClean() { }
        public void RefreshNamedUserWhiteList() { }
        public void GenerateRegularReport() { }

        // Grants, checks and volume use.
        public void RequestFeatureLicense(int LicenseID, ref int Challenge) => throw NotFound();
        public void CheckFeatureLicense(int LicenseID, ref int Challenge) => throw NotFound();
        public int UseVolumeLicense(int LicenseID, int Units, ref int Challenge) => throw NotFound();
        public int UseVolumeLicense2(int LicenseID, int Units, ref string SavedUsage, ref int Challenge) => throw NotFound();
        public int UseVolumeLicenseWithRollover(int LicenseID, int Units, out int RolloverId, out int RolloverUnits, out int RolloverUnitsUsed, ref int Challenge) => throw NotFound();
        public int UseVolumeLicenseWithRollover2(int LicenseID, int Units, out int RolloverId, out int RolloverUnits, out int RolloverUnitsUsed, ref string SavedUsage, ref int Challenge) => throw NotFound();
        public int UpgradeEquivalentFeatureLicense(int LicenseID, int OldLicenseID, ref int Challenge) => throw NotFound();
        public int RequestSharedFeatureLicenses(int LicenseID, int UnitsRequested, ref int Challenge, out int ReserveID, out int ReserveUnits, out int RolloverUnitsUsed) => throw NotFound();
        public void RequestNamedUserLicense(int LicenseID, string NamedUser, string Host, string WinSID, ref int Challenge) => throw NotFound();
        public void RemoteCheckOutFeature(string ClientSiteGuid, string CentralSiteGuid, int LicenseID, int Units, ref int Challenge) => throw NotFound();
        public void RemoteCheckInFeatures(string ClientSiteGuid, string CentralSiteGuid) => throw NotFound();

        // Activation.
        public void Activate2(string Code, bool allowTerms) => throw NotFound();
        public void SetVolumeActivation(string Code, int ClientChallenge, int ClientResponse) => throw NotFound();
        public string UseVolumeActivations(string OldCode, string NewCode, ref int Challenge) => throw NotFound();
        public void SetRemoteActivationCode(string Code, int ClientChallenge, int ClientResponse) => throw NotFound();
        public void SetRemoteBackupActivationCode(string Code, int ClientChallenge, int ClientResponse) => throw NotFound();
        public void ResetRemoteBackupExpiration(int ClientChallenge, int ClientResponse) => throw NotFound();
        public void SetAllRemoteSitesFeatures(string CentralSiteGuid, string Features, ref string FirstFailedSiteGuid, ref int Challenge) => throw NotFound();
        public void SetVolumeLimits(string CentralSiteGuid, string RemoteSiteGuid, string Limits) => throw NotFound();
        public void SetRemoteClientInfo(string ClientSiteGuid, string ClientSiteName, string CentralSiteGuid) => throw NotFound();
        public void SetLicenseName(int LicenseID, string LicenseName) => throw NotFound();

        // Data of an activation, a licence or a remote client: there is none.
        public int GetVersion() => throw NotFound();
        public int GetAscentSerialNumber() => throw NotFound();
        public string GetRealDisplayAscentSerialNumber() => throw NotFound();
        public string GetMachineID() => throw NotFound();
        public string GetProductCode() => throw NotFound();
        public int GetLastUnlockCode() => throw NotFound();
        public CLicenseInfoImp GetLicenseInfoFromID(int LicenseID) => throw NotFound();
        public CLicenseInfoImp GetLicenseInfoFromIndex(int LicenseIndex) => throw NotFound();
        public string GetRemoteActivationCode(string ClientSiteGuid, string CentralSiteGuid, ref int Challenge) => throw NotFound();
        public string GetCurrentVolumeActivation(ref int Challenge) => throw NotFound();
        public string GetLastVolumeActivation() => throw NotFound();
        public string GetCurrentRemoteSiteGuid(ref int Challenge) => throw NotFound();
        public string GetCurrentCentralSiteGuid(ref int Challenge) => throw NotFound();
        public void GetRemoteClientInfo(int ClientIndex, ref string ClientSiteGuid, ref string ClientSiteName, ref string CentralSiteGuid) => throw NotFound();
        public int GetRemoteClientVersion(string ClientSiteGuid, string CentralSiteGuid) => throw NotFound();
        public int GetRemoteClientFeatureCount(string ClientSiteGuid, string CentralSiteGuid) => throw NotFound();
        public void GetRemoteClientFeature(string ClientSiteGuid, string CentralSiteGuid, int FeatureIndex, ref int LicenseID, ref int Units) => throw NotFound();
    }
}
