/*
 * Helpers for the licensing console: part-number and install-tool constants, email validation,
 * localized enum names, and two ways of deriving a license level. One reads a part-number string.
 * The other calls the native security manager through the P/Invoke declaration below and maps the
 * license value it reports to a LicenseLevel.
 */
using Galtarix.ValnoRex.KLC;
using Galtarix.VRS.UI.Common.Utilities;
using System;
using System.Text;
using System.Text.RegularExpressions;
using P = Galtarix.VRS.Administration.Console.Licensing.Properties;

namespace Galtarix.VRS.Administration.Console.Licensing
{
	public static class LicenseUtils
	{
		public const string c_TextFormat = "{0}.txt";

		public const string c_InstallUtil = "VRSInstallUtil.exe";
		public const string c_RegisterDH = "-RegisterDevHealth";
		public const string c_UnregisterDH = "-UnregisterDevHealth";

		public const string c_MigrationFolder = @"Galtarix\VRS5\MigrationInfo";
		public const string c_UpgradePartNumber = "UP";
		public const string c_UpgradeOEMPartNo = "UO";
		public const string c_BasicPartNumber = "VS";
		public const string c_AdrenalinePartNumber = "EH";

		public const string c_Version5 = "5";
		public const string c_Desktop = "D";
		public const string c_Workgroup = "W";
		public const string c_Production = "P";

		public const string c_UpgradeOEMFile = "vrs5uo.tmp";

		public const int c_PartNumberLength = 12;
		public const int c_MaxScanner = 256;

		private const int eSecFeatureScanRequest = 1;
		private const int eSecFeatureScanDesktop = 2;
		private const int eSecFeatureScanWorkgroup = 4;
		private const int eSecFeatureScanProduction = 8;

		public const int kas_eVRSStandard = 2;
		public const int kas_eVRSDesktop = 4;
		public const int kas_eVRSWorkgroup = 8;
		public const int kas_eVRSProduction = 16;

		/// <summary>
		/// The library is searched for in this assembly's directory. The two StringBuilder
		/// arguments are buffers that the native call writes into.
		/// </summary>
		[System.Runtime.InteropServices.DllImport(
			"KSecMgr.dll",
			EntryPoint = "SecurityManager_GetCurrentStateEx",
			CallingConvention = System.Runtime.InteropServices.CallingConvention.StdCall)]
		[System.Runtime.InteropServices.DefaultDllImportSearchPaths(
			System.Runtime.InteropServices.DllImportSearchPath.AssemblyDirectory)]
		private static extern int SecurityManager_GetCurrentStateEx(
			int eFeatureID,
			out bool bPermitted,
			out int dwState,
			out int dwLicenseFound,
			out int dwLicenseRequired,
			out int hGlobalBag,
			StringBuilder szScannerMake,
			StringBuilder szScannerModel);

		public static bool ValidEmailAddress(string emailAddress)
		{
			var emailPattern = "^([0-9a-zA-Z]([-.\\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\\w]*[0-9a-zA-Z]\\.)+[a-zA-Z]{2,9})$";

			var objRegExp = new Regex(emailPattern);
			return objRegExp.IsMatch(emailAddress);
		}



		public static string GetEnumString(Enum value)
		{
			// For a member Desktop of an enum named LicenseLevel, the key is
			// Enum_LicenseLevel_Desktop, looked up in the resource culture.
			var resourceKey = "Enum_" + value.GetType().Name + "_" + value.ToString();
			var returnString = P.Resources.ResourceManager.GetString(resourceKey, P.Resources.Culture);
			// A missing or empty resource is logged, and the member name is returned instead.
			if (string.IsNullOrEmpty(returnString))
			{
				LogManager.GetInstance().Log("LicenseUtils.GetEnumString", string.Format("Missing resource: {0}", resourceKey));
				return value.ToString();
			}
			return returnString;
		}


		public static LicenseLevel GetPartNumberLevel(String partNumber)
		{
			var licenseType = LicenseLevel.NoLicense;

			// Only the fourth character (index 3) decides the level. VS5DXXXXXXXX gives Desktop,
			// and any letter other than D, W or P gives NoLicense. Strings of four or fewer
			// characters skip the switch and give NoLicense. A null part number throws.
			if (partNumber.Length > 4)
			{
				switch (partNumber.Substring(3, 1))
				{
					case c_Desktop: licenseType = LicenseLevel.Desktop; break;
					case c_Workgroup: licenseType = LicenseLevel.Workgroup; break;
					case c_Production: licenseType = LicenseLevel.Production; break;
					default: licenseType = LicenseLevel.NoLicense; break;
				}
			}
			return licenseType;
		}


		public static LicenseLevel GetSecurityManagerLicense()
		{
			Int32 iState,
				dwLicenseFound,
				dwLicenseRequired,
				hGlobalBag;
			// Capacity c_MaxScanner for the native call to fill with the scanner make and model;
			// their contents are not read afterwards.
			var szScannerMake = new StringBuilder(c_MaxScanner);
			var szScannerModel = new StringBuilder(c_MaxScanner);
			bool bPermitted;
			var failReturn = LicenseLevel.NoLicense;
			var hResult = SecurityManager_GetCurrentStateEx(
				eSecFeatureScanRequest,
				out bPermitted,
				out iState,
				out dwLicenseFound,
				out dwLicenseRequired,
				out hGlobalBag,
				szScannerMake,
				szScannerModel);
			// A nonzero result or a refusal gives NoLicense. Otherwise the license value found
			// picks the level, and any value outside the listed cases also gives NoLicense.
			if (hResult == 0 && bPermitted)
			{
				switch (dwLicenseFound)
				{
					// OK - we have a license.
					// don't test for equating to license actually REQUIRED.
					case kas_eVRSStandard: return LicenseLevel.Desktop;
					case kas_eVRSDesktop: return LicenseLevel.Workgroup;
					case kas_eVRSWorkgroup: return LicenseLevel.Production;
					default: return LicenseLevel.NoLicense;
				}
			}
			return failReturn;
		}
	}
}
