using Galtarix.Eclipse.Toolkit;
using Galtarix.VRS.UI.Common.Utilities;
using System;
using System.Drawing;
using System.IO;
using System.Linq;

namespace Galtarix.VRS.Administration.Console
{
	/// <summary>
	/// This class is used as the storage mechanism for program properties with the program.
	/// The values are saved within the resource file used for the project.
	/// 
	/// Replaced ApplicationPreferences with BaseApplicationSettings.
	/// BaseApplicationSettings is the newer version of ApplicationPreferences, with more features.
	/// </summary>
	public class VacApplicationSettings : BaseApplicationSettings
	{
		/// <summary>
		/// Created on the first GetInstance call and reused after that. The constructor is public,
		/// so other instances can also exist.
		/// </summary>
		private static VacApplicationSettings sm_oInstance;

		private int m_nAppState;
		private string m_strLastUsedTab;
		private bool m_bDevHealthAnalysisEnabled;
		private string m_strDefaultLogPath;
		private string m_strLogFilePath;

		private bool m_bCertified;
		private bool m_bConfigured;
		private string m_strManufacturerSelected;

		/// <summary>
		/// This method returns the instance of the applications property manager.
		/// </summary>
		/// <returns></returns>
		public static VacApplicationSettings GetInstance()
		{
			if (sm_oInstance == null)
			{
				sm_oInstance = new VacApplicationSettings();
			}

			return sm_oInstance;
		}

		/// <summary>
		/// This method is the constructor.
		/// NOTE - In the final version, VAC uses AppProfile for the profile file (with extension changed to .AppProfile).
		/// </summary>
		public VacApplicationSettings()
		{
			// Application data area and profile name.
			// Specifying AppProfile uses that file instead of BaseApplicationSettings.xml.
			m_strApplicationDataPath = Path.Combine(m_strCommonAppData, "VAC");
			m_strApplicationImagesPath = m_strApplicationDataPath;
			// LoadSettings and SaveSettings read and write this file, <common app
			// data>\VAC\App.AppProfile.
			m_strAppProfile = Path.Combine(m_strApplicationDataPath, "App.AppProfile");

			// VAC - set defaults we want different from BaseApplicationSettings.
			Size = new Size(100, 100);
			QuickAccessToolbar = "Unknown";
			QuickAccessToolbarLocation = "Unknown";

			// This stays true until LoadSettings reads a profile without error.
			IsDefaultSettings = true;
			LastUsedTab = "AboutPanel";
			ManufacturerSelected = "All";
			AppState = 0;
			Certified = true;

			// VAC - set a path to logging if the profile doesn't exist.
			m_strDefaultLogPath = Path.Combine(m_strApplicationDataPath, "Logs");
			// The default path must be assigned before this line, because the setter falls back to
			// it for null or empty values.
			LogFilePath = m_strDefaultLogPath;

			// Create the APP Data directory so that I'll have something when Settings are saved.
			CreateDirectory(m_strApplicationDataPath);
			// No profile has been read yet, so this always creates the default Logs folder under
			// the data path.
			CreateDirectory(LogFilePath);
		}

		/// <summary>
		/// At this time, is VAC idle (ready for user input) or processing?
		/// </summary>
		public Int32 AppState
		{
			get
			{
				return m_nAppState;
			}

			set
			{
				m_nAppState = value;
			}
		}

		/// <summary>
		/// A simple property indicating if Device Health Analysis is enabled for this run of VAC.
		/// </summary>
		public bool DevHealthAnalysisEnabled
		{
			get
			{
				return m_bDevHealthAnalysisEnabled;
			}

			set
			{
				m_bDevHealthAnalysisEnabled = value;
			}
		}

		/// <summary>
		/// Property to read class version.
		/// </summary>
		public override Int32 ClassVersion
		{
			get
			{
				return 1;
			}
		}

		#region Additional methods since migration from ApplicationPreferences

		/// <summary>
		/// Actual Scanner Manufacturer selected in the Preferences UI.
		/// </summary>
		public string ManufacturerSelected
		{
			get
			{
				return m_strManufacturerSelected;
			}

			set
			{
				m_strManufacturerSelected = value;
			}
		}

		/// <summary>
		/// Passthrough for the Properties Certified value.
		/// </summary>
		public bool Certified
		{
			get
			{
				return m_bCertified;
			}

			set
			{
				m_bCertified = value;
			}
		}

		/// <summary>
		/// Passthrough for the Properties Configured value.
		/// </summary>
		public bool Configured
		{
			get
			{
				return m_bConfigured;
			}

			set
			{
				m_bConfigured = value;
			}
		}

		/// <summary>
		/// Passthrough for the Properties LogFilePath value.
		/// Will use the default if null or empty.
		/// </summary>
		public string LogFilePath
		{
			get
			{
				return m_strLogFilePath;
			}

			set
			{
				// Null or empty resets the path to the Logs folder, so a profile without a log
				// path keeps the default.
				m_strLogFilePath = string.IsNullOrEmpty(value) ? m_strDefaultLogPath : value;
			}
		}

		/// <summary>
		/// Passthrough for the Properties LastUsedTab value.
		/// </summary>
		public string LastUsedTab
		{
			get
			{
				return m_strLastUsedTab;
			}

			set
			{
				m_strLastUsedTab = value;
			}
		}
		#endregion
		
		#region Deserialization and Serialization methods

		/// <summary>
		/// This method loads all of the properties for the application into the properties object.
		/// </summary>
		public override void LoadSettings()
		{
			// If the profile file is missing, the current values and IsDefaultSettings are left
			// unchanged.
			string strPath = AppProfile;

			// Ingest the file here if it exists and copy to properties.
			if (File.Exists(strPath) == true)
			{
				try
				{
					// The profile is read into a separate instance, and only its fields are copied
					// onto this one.
					VacApplicationSettings oVacSettings = TextDeserializer.ReadFile<VacApplicationSettings>(strPath, "AppSettings");
					this.CopyFields(oVacSettings);
					IsDefaultSettings = false;
				}
				catch (Exception oEx)
				{
					// Any read or copy error is only shown to the user. Values copied before the
					// error remain, and IsDefaultSettings is not cleared.
					ToolkitMessageBox.Show(oEx.Message);
				}
			}
		}

		/// <summary>
		/// This method saves the application settings from the properties to the description file.
		/// </summary>
		public override void SaveSettings()
		{
			// Save the file.
			TextSerializer.WriteFile(AppProfile, "AppSettings", this);

			// Load the values back into properties.
			LoadSettings();
		}

		/// <summary>
		/// This method serializes the attributes of the class.
		/// </summary>
		/// <param name="serializer">The structure serializer.</param>
		public override void Serialize(Serializer serializer)
		{
			// Base fields are written first. Each key name must match the one read in Deserialize.
			base.Serialize(serializer);
			serializer.Write("AppState", AppState);
			serializer.Write("LastUsedTab", LastUsedTab);
			serializer.Write("DevHealthAnalysisEnabled", DevHealthAnalysisEnabled);
			serializer.Write("LogFilePath", LogFilePath);

			// UI-configurable properties.
			serializer.Write("ManufacturerSelected", ManufacturerSelected);
			serializer.Write("Certified", Certified);
			serializer.Write("Configured", Configured);
		}

		/// <summary>
		/// This method deserializes the attributes of the class.
		/// </summary>
		/// <param name="deserializer">The structure deserializer</param>
		/// <param name="classVersion">The class version.</param>
		public override void Deserialize(Deserializer deserializer, Int32 classVersion)
		{
			// Keys are read with the same names that Serialize writes, base fields first.
			base.Deserialize(deserializer, classVersion);
			AppState = deserializer.Read<Int32>("AppState");
			LastUsedTab = deserializer.Read<string>("LastUsedTab");
			DevHealthAnalysisEnabled = deserializer.Read<bool>("DevHealthAnalysisEnabled");
			// This assignment goes through the setter, so an empty stored path becomes the default
			// Logs folder.
			LogFilePath = deserializer.Read<string>("LogFilePath");

			// UI-configurable properties.
			ManufacturerSelected = deserializer.Read<string>("ManufacturerSelected");
			Certified = deserializer.Read<bool>("Certified");
			Configured = deserializer.Read<bool>("Configured");
		}
		#endregion
			      
		#region Private methods
		/// <summary>
		/// This method copies the class fields from one structure to another.
		/// </summary>
		/// <param name="oAppSettings"></param>
		protected override void CopyFields(BaseApplicationSettings oAppSettings)
		{
			// Base fields are always copied. The VAC fields are copied only when the source is a
			// VacApplicationSettings.
			base.CopyFields(oAppSettings);
			if (oAppSettings is VacApplicationSettings)
			{
				var oSettings = oAppSettings as VacApplicationSettings;
				AppState = oSettings.AppState;
				LastUsedTab = oSettings.LastUsedTab;
				DevHealthAnalysisEnabled = oSettings.DevHealthAnalysisEnabled;
				// An empty source path keeps the path already held here instead of resetting it to
				// the default.
				if (!string.IsNullOrEmpty(oSettings.LogFilePath))
				{
					LogFilePath = oSettings.LogFilePath;
				}

				ManufacturerSelected = oSettings.ManufacturerSelected;
				Certified = oSettings.Certified;
				Configured = oSettings.Configured;
			}
		}
		#endregion
	}
}
