/*
 * Defines the admin console's panel and help-topic enumerations, plus two singletons built on
 * shared UI base classes. VACResourceManager overrides OEMResourceManager's images and colours,
 * taking bitmaps from the project's generated Resources class. VACHelpManager turns a HelpID,
 * passed as an object, into a relative help page and a context ID returned through an out
 * parameter. Each singleton is created on its first GetInstance call and reused after that.
 */
using System;
using System.Media;
using System.Resources;
using System.Security;
using Galtarix.VRS.UI.Common.Utilities;
using System.Drawing;
using Galtarix.VRS.UI.Common.OEMBase;
using Galtarix.VRS.Administration.Console.Tools.Properties;

namespace Galtarix.VRS.Administration.Console.Tools
{
	/// <summary>
	/// Values start at 0 and rise by one in declaration order, so inserting a member shifts every
	/// later value.
	/// </summary>
	public enum AdminConsolePanel
	{
		VrsExceptionsPanel = 0,
		ProfilesPanel,
		ScannerConfigurationPanel,
		DeviceHealthPanel,
		LicensingPanel,
		PreferencesPanel,
		AutoProfilePanel,
		RegisterPanel,
		ProductivityPanel,
		AboutPanel
	};

	/// <summary>
	/// The order differs from AdminConsolePanel, so the two enums cannot be cast into each other by
	/// value: ProfilesPanel is 1, while ProfilesTab is 2.
	/// </summary>
	public enum HelpID
	{
		PreferencesTab = 0,
		ExceptionsTab,
		ProfilesTab,
		AutoProfileTab,
		LicenseTab,
		ScannerConfigTab,
		RegisterTab,
		DeviceHealthTab,
		ProductivityTab,
		AboutTab,
		ConfigureSources,
		SourceProperties,
		HelpTabIndex,
		HelpTabSearch,
		RunFromCapture
	};

	/// <summary>
	/// A singleton class that manages the resources for this project
	/// </summary>
	public class VACResourceManager : OEMResourceManager
	{
		#region Constants

		/// <summary>
		/// Stays null until the first GetInstance call, then holds the single instance for the life
		/// of the process.
		/// </summary>
		private static VACResourceManager sm_Instance = null;

		#endregion

		#region Construction

		/// <summary>
		/// Get an instance of the VACResourceManager, if it does not exist, create one
		/// </summary>
		public static VACResourceManager GetInstance()
		{
			if (sm_Instance == null)
			{
				sm_Instance = new VACResourceManager();
			}

			return sm_Instance;
		}

		/// <summary>
		/// Private constructor
		/// </summary>
		private VACResourceManager() : base("VrsAdminConsole-426BBEBD-4A93-4744-8B0E-E860CA1BFB50")
		{
		}

		#endregion

		#region Public Members

		public override Image ApplicationMenuImage
		{
			get
			{
				// It's an odd size, so keep them off this one for now.
				return null;
			}
		}

		public override Image AboutImage
		{
			get
			{
				// Reads the VACAboutVRS bitmap through the generated Resources class, which looks
				// it up by name in this assembly's resources.
				return Tools.Properties.Resources.VACAboutVRS;
			}
		}

		public override Image AboutEliteImage
		{
			get
			{
				return Tools.Properties.Resources.VACAboutElite;
			}
		}

		public override Color AboutForeColor
		{
			get
			{
				return Color.White;
			}
		}

		public override Color AboutBackColor
		{
			get
			{
				return Color.White;
			}
		}

		/// <summary>
		/// Returning null means this console supplies no splash image.
		/// </summary>
		public override Image SplashScreenImage
		{
			get
			{
				return null;
			}
		}

		#endregion
	}

	/// <summary>
	/// A class to represent the help manager used within the Administration Console
	/// </summary>
	public class VACHelpManager : BaseHelpManager
	{
		#region Attributes

		private static VACHelpManager m_helpManager = null;

		#endregion


		#region Construction

		/// <summary>
		/// Private constructor
		/// </summary>
		private VACHelpManager()
		{
		}

		/// <summary>
		/// Method that gets the instance of this class
		/// </summary>
		public static VACHelpManager GetInstance()
		{
			// Lazy creation works the same way as VACResourceManager.GetInstance.
			if (m_helpManager == null)
			{
				m_helpManager = new VACHelpManager();
			}

			return m_helpManager;
		}

		#endregion

		#region Protected Methods

		/// <summary>
		/// A method that returns the name of the help application
		/// </summary>
		protected override string GetHelpAppName()
		{
			return "VRS";
		}

		/// <summary>
		/// Unboxes helpID to HelpID, so a null argument throws before the switch runs.
		/// </summary>
		protected override string GetHelpFileUri(object helpID, out string strContextID)
		{
			HelpID iHelpID = (HelpID)helpID;
			// Both outputs get defaults before the switch, so every path assigns the out
			// parameter.
			strContextID = string.Empty;
			string strHelpFileName = string.Empty;

			switch (iHelpID)
			{
				case HelpID.PreferencesTab:
					{
						strContextID = "25609";
						strHelpFileName = "VRS_help/c_preferencespaneloem.html";
					}
					break;
				case HelpID.ExceptionsTab:
					{
						strContextID = "25610";
						strHelpFileName = "VRS_help/c_exceptions.html";
					}
					break;
				case HelpID.ProfilesTab:
					{
						strContextID = "25611";
						strHelpFileName = "VRS_help/c_profiles.html";
					}
					break;
				case HelpID.AutoProfileTab:
					{
						strContextID = "25612";
						strHelpFileName = "VRS_help/c_autoprofile.html";
					}
					break;
				case HelpID.LicenseTab:
					{
						strContextID = "25613";
						strHelpFileName = "VRS_help/c_license.html";
					}
					break;
				case HelpID.ScannerConfigTab:
					{
						strContextID = "25614";
						strHelpFileName = "VRS_help/c_scannerconfiguration.html";
					}
					break;
				case HelpID.ConfigureSources:
					{
						strContextID = "25621";
						strHelpFileName = "VRS_help/c_configuresources.html";
					}
					break;
				case HelpID.SourceProperties:
					{
						strContextID = "25624";
						strHelpFileName = "VRS_help/c_createsourceproperties.html";
					}
					break;
				case HelpID.RegisterTab:
					{
						strContextID = "25615";
						strHelpFileName = "VRS_help/c_registeroem.html";
					}
					break;
				case HelpID.DeviceHealthTab:
					{
						strContextID = "25616";
						strHelpFileName = "VRS_help/c_devicehealth.html";
					}
					break;
				case HelpID.AboutTab:
					{
						strContextID = "25617";
						strHelpFileName = "VRS_help/c_about.html";
					}
					break;
				case HelpID.ProductivityTab:
					{
						strContextID = "25625";
						strHelpFileName = "VRS_help/c_desktopproductivity.html";
					}
					break;
				// RunFromCapture, HelpTabIndex, HelpTabSearch and any out-of-range value land
				// here. For example, HelpID.HelpTabSearch yields context "25607" and
				// "VRS_help/c_welcome.html".
				case HelpID.RunFromCapture:
				default:
					{
						strContextID = "25607";
						strHelpFileName = "VRS_help/c_welcome.html";
					}
					break;
			}

			// The returned path is relative and uses forward slashes, and it is never empty
			// because every branch sets it.
			return strHelpFileName;
		}
		#endregion
	}
}
