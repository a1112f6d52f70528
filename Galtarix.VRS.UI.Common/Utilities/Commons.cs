// Common library of the VRS user interfaces (missing from the repo), written from its callers.
using System;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;

namespace Galtarix.VRS.UI.Common.Utilities
{
	/// <summary>
	/// What the VRS programs share: the configuration (one registry key a category below the VRS
	/// settings), the installation, the profiles folder and the event log.
	/// </summary>
	public static class Commons
	{
		private const string cm_strSettingsKey = @"Software\Galtarix\Condor\1.0\Settings\";

		public static string VirtualRescanCategory
		{
			get { return "VirtualReScan"; }
		}

		public static string CondorCategory
		{
			get { return "Condor"; }
		}

		/// <summary>
		/// The VRS installation folder; the programs run from its bin folder.
		/// </summary>
		public static string InstallationDirectory
		{
			get { return Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)); }
		}

		/// <summary>
		/// The Elite demo mode of an OEM installation.
		/// </summary>
		public static bool VRSEliteDemoMode
		{
			get { return GetConfigParamInt(VirtualRescanCategory, "VRSEliteDemoMode", 0) != 0; }
			set { SetConfigParamInt(VirtualRescanCategory, "VRSEliteDemoMode", value ? 1 : 0); }
		}

		public static string GetConfigParamString(string strCategory, string strName)
		{
			return Convert.ToString(GetConfigParam(strCategory, strName, string.Empty));
		}

		public static int GetConfigParamInt(string strCategory, string strName, int nDefault)
		{
			return Convert.ToInt32(GetConfigParam(strCategory, strName, nDefault));
		}

		public static void SetConfigParamString(string strCategory, string strName, string strValue)
		{
			SetConfigParam(strCategory, strName, strValue, RegistryValueKind.String);
		}

		public static void SetConfigParamInt(string strCategory, string strName, int nValue)
		{
			SetConfigParam(strCategory, strName, nValue, RegistryValueKind.DWord);
		}

		private static object GetConfigParam(string strCategory, string strName, object oDefault)
		{
			using (RegistryKey oKey = Registry.CurrentUser.OpenSubKey(cm_strSettingsKey + strCategory))
			{
				return oKey == null ? oDefault : oKey.GetValue(strName, oDefault);
			}
		}

		private static void SetConfigParam(string strCategory, string strName, object oValue, RegistryValueKind eKind)
		{
			using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(cm_strSettingsKey + strCategory))
			{
				oKey.SetValue(strName, oValue, eKind);
			}
		}

		/// <summary>
		/// The installation type in the configuration ("InstallType"); a standalone installation
		/// where none is set.
		/// </summary>
		public static InstallationType GetInstallationType()
		{
			InstallationType eType;
			return Enum.TryParse(GetConfigParamString(VirtualRescanCategory, "InstallType"), out eType) ? eType : InstallationType.Standalone;
		}

		/// <summary>
		/// The version of VRS, the same for every OEM brand.
		/// </summary>
		public static string GetVersionInfo(string strOEMName)
		{
			return typeof(Commons).Assembly.GetName().Version.ToString();
		}

		/// <summary>
		/// The name of the licensed (KEYMAN) scanner in the configuration, or empty.
		/// </summary>
		public static string GetScannerID()
		{
			return GetConfigParamString(VirtualRescanCategory, "ScannerID");
		}

		/// <summary>
		/// Whether Capture is installed: its CentralUI settings server is registered.
		/// </summary>
		public static bool IsKCInstalled()
		{
			using (RegistryKey oKey = Registry.ClassesRoot.OpenSubKey("CentralUI.CentralUI.1"))
			{
				return oKey != null;
			}
		}

		/// <summary>
		/// Tells a host that settings changed under it, so it can bring its other views up to date.
		/// </summary>
		public delegate void SettingsUpdateDelegate();

		/// <summary>
		/// The folder of the VRS profiles: the profile files the capture settings keep and the
		/// marks of the shared ones.
		/// </summary>
		public static string ProfilesFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix", "VRS", "Profiles");

		/// <summary>
		/// Writes an entry to the application event log under the source.
		/// </summary>
		public static void WriteToEventLog(string strSource, string strMessage, EventLogEntryType eType)
		{
			EventLog.WriteEntry(strSource, strMessage, eType);
		}

		/// <summary>
		/// Drops the characters a file name cannot hold; null gives an empty name. The cleaned name
		/// is also left in the argument.
		/// </summary>
		public static string RemoveInvalidFileNameChars(ref string strName)
		{
			strName = string.Concat((strName ?? string.Empty).Split(Path.GetInvalidFileNameChars()));
			return strName;
		}
	}
}
