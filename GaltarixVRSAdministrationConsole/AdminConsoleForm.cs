using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Galtarix.VRS.Administration.Console.AboutBox;
using Galtarix.VRS.Administration.Console.Licensing;
using Galtarix.VRS.Administration.Console.Preferences;
using Galtarix.VRS.Administration.Console.ProfileManager;
using Galtarix.VRS.Administration.Console.Productivity;
using Galtarix.VRS.Administration.Console.ScannerConfiguration;
using Galtarix.VRS.Administration.Console.Tools;
using Galtarix.VRS.UI.Common.Utilities;
using GaltarixVRS.Common;

namespace Galtarix.VRS.Administration.Console
{
	/// <summary>
	/// The console's main window: the list of panels on the left, the chosen panel beside it.
	/// Panels refresh when they become visible, so switching hides one and shows the other.
	/// </summary>
	public class AdminConsoleForm : Form
	{
		/// <summary>
		/// One panel of the console: its catalogue entry, help topic and control, what is set on
		/// it before each show and what is done on leaving it.
		/// </summary>
		private class PanelEntry
		{
			public AdminConsolePanel Panel;
			public HelpID HelpID;
			public Control Control;
			public Action BeforeShow;
			public Action Leave;

			public override string ToString()
			{
				// "ScannerConfigurationPanel" is listed as "Scanner Configuration".
				return Regex.Replace(Panel.ToString().Replace("Panel", string.Empty), "(?<=[a-z])(?=[A-Z])", " ");
			}
		}

		/// <summary>
		/// Held while the console runs: VacUtility.IsAdminConsoleInRunningMode looks for it.
		/// </summary>
		private readonly Mutex m_oRunningMutex = new Mutex(false, "GaltarixVRSAdministrationConsole");

		private readonly List<PanelEntry> m_oPanels = new List<PanelEntry>();
		private readonly ListBox m_oPanelList = new ListBox();
		private readonly Panel m_oContent = new Panel();
		private PanelEntry m_oCurrent;

		private UserControlAboutBox m_oAboutBox;
		private UserControlLicensing m_oLicensing;
		private UserControlVrsPreferences m_oPreferences;
		private UserControlProfileManager m_oProfileManager;
		private UserControlScannerConfiguration m_oScannerConfiguration;

		public AdminConsoleForm()
		{
			VacApplicationSettings oSettings = VacApplicationSettings.GetInstance();
			oSettings.LoadSettings();
			LogManager.GetInstance().LogFile = Path.Combine(oSettings.LogFilePath, "VAC.log");

			Text = "VRS Administration Console";
			ClientSize = new Size(800, 470);
			KeyPreview = true;
			m_oPanelList.Dock = DockStyle.Left;
			m_oPanelList.Width = 180;
			m_oPanelList.IntegralHeight = false;
			m_oContent.Dock = DockStyle.Fill;
			Controls.Add(m_oContent);
			Controls.Add(m_oPanelList);

			CreatePanels();

			// Listed in catalogue order, whatever the order they were added in.
			m_oPanels.Sort((oA, oB) => oA.Panel.CompareTo(oB.Panel));
			m_oPanelList.Items.AddRange(m_oPanels.ToArray());
			m_oPanelList.SelectedIndexChanged += (sender, e) => ShowPanel((PanelEntry)m_oPanelList.SelectedItem);

			// The last panel used, if it is one of this build's, else About.
			AdminConsolePanel eLastUsed;
			if (!Enum.TryParse(oSettings.LastUsedTab, out eLastUsed) || m_oPanels.Find(oEntry => oEntry.Panel == eLastUsed) == null)
			{
				eLastUsed = AdminConsolePanel.AboutPanel;
			}
			m_oPanelList.SelectedIndex = m_oPanels.FindIndex(oEntry => oEntry.Panel == eLastUsed);
		}

		/// <summary>
		/// Creates the console's panels; each joins with one AddPanel call.
		/// </summary>
		private void CreatePanels()
		{
			AddPanel(AdminConsolePanel.ProductivityPanel, HelpID.ProductivityTab, new AdminConsoleProductivity());

			m_oLicensing = new UserControlLicensing();
			m_oLicensing.LoadSettings();
			AddPanel(AdminConsolePanel.LicensingPanel, HelpID.LicenseTab, m_oLicensing, () => m_oLicensing.InstallType = Commons.GetInstallationType(), m_oLicensing.SaveSettings);

			m_oPreferences = new UserControlVrsPreferences();
			m_oPreferences.LoadSettings();
			m_oPreferences.updateNow = DownloadSharedProfiles;
			AddPanel(AdminConsolePanel.PreferencesPanel, HelpID.PreferencesTab, m_oPreferences, () =>
			{
				LicenseState oState = m_oLicensing.CurrentLicenseState;
				m_oPreferences.InstallType = Commons.GetInstallationType();
				m_oPreferences.KCInstalled = Commons.IsKCInstalled();
				m_oPreferences.OEMInstallation = oState.OEMInstalled;
				m_oPreferences.LicenseState = GetEvaluationState(oState.TheLicenseState);
				m_oPreferences.ProductLevel = oState.ProductLevel;
			}, m_oPreferences.SaveSettings);

			m_oProfileManager = new UserControlProfileManager();
			FormClosed += (sender, e) => m_oProfileManager.Terminate();
			AddPanel(AdminConsolePanel.ProfilesPanel, HelpID.ProfilesTab, m_oProfileManager, InitializeProfileManager, m_oProfileManager.SaveSettings);
			AddDownloadMenu();

			m_oScannerConfiguration = new UserControlScannerConfiguration();
			m_oScannerConfiguration.closeDialog = Close;
			m_oScannerConfiguration.showHelp = strTopic => VACHelpManager.GetInstance().ShowHelp(Enum.Parse(typeof(HelpID), strTopic), this);
			AddPanel(AdminConsolePanel.ScannerConfigurationPanel, HelpID.ScannerConfigTab, m_oScannerConfiguration, m_oScannerConfiguration.LoadScannerInformation, m_oScannerConfiguration.SaveSettings);

			m_oAboutBox = new UserControlAboutBox();
			m_oAboutBox.LoadSettings();
			AddPanel(AdminConsolePanel.AboutPanel, HelpID.AboutTab, m_oAboutBox, () =>
			{
				m_oAboutBox.OEMResourceManager = VACResourceManager.GetInstance();
				m_oAboutBox.LicenseData = GetAboutBoxData();
			}, m_oAboutBox.SaveSettings);
		}

		/// <summary>
		/// The Profile Manager works on the capture settings object it creates, for the default
		/// scanner; publishing is open on this workstation console.
		/// </summary>
		private void InitializeProfileManager()
		{
			m_oProfileManager.Initialize(null, null, VRSRepository.InstallationType.Workstation, false, false);
		}

		/// <summary>
		/// The Download menu: after a confirmation, the shared profiles of the default scanner
		/// replace the local ones and are listed.
		/// </summary>
		private void AddDownloadMenu()
		{
			ResourceManager oToolsResources = new ResourceManager("Galtarix.VRS.Administration.Console.Tools.Properties.Resources", typeof(VACHelpManager).Assembly);
			string strCaption = oToolsResources.GetString("Caption_DownloadSharedProfiles");
			ToolStripMenuItem oDownload = new ToolStripMenuItem(oToolsResources.GetString("Caption_Download"));
			oDownload.DropDownItems.Add(strCaption, null, (sender, e) =>
			{
				if (MsgBox.AskQuestion(this, oToolsResources.GetString("Warning_DownloadSharedProfiles"), strCaption, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
				{
					DownloadSharedProfiles();
				}
			});
			MainMenuStrip = new MenuStrip();
			MainMenuStrip.Items.Add(oDownload);
			Controls.Add(MainMenuStrip);
		}

		/// <summary>
		/// The shared profiles of the default scanner replace the local ones and are listed: the
		/// Download menu's steps, and the Preferences panel's Update Now.
		/// </summary>
		private void DownloadSharedProfiles()
		{
			InitializeProfileManager();
			m_oProfileManager.DownloadProfiles();
			InitializeProfileManager();
		}

		private void AddPanel(AdminConsolePanel ePanel, HelpID eHelpID, Control oControl, Action oBeforeShow = null, Action oLeave = null)
		{
			oControl.Dock = DockStyle.Fill;
			oControl.Visible = false;
			m_oContent.Controls.Add(oControl);
			m_oPanels.Add(new PanelEntry { Panel = ePanel, HelpID = eHelpID, Control = oControl, BeforeShow = oBeforeShow, Leave = oLeave });
		}

		/// <summary>
		/// The About panel's eight slots (level, state, version, scanner, superb, registration
		/// name, number and level), as the Licensing panel's licence state gives them.
		/// </summary>
		private string[] GetAboutBoxData()
		{
			return m_oLicensing.CurrentLicenseState.GetAboutBoxData(Commons.GetInstallationType(), null);
		}

		/// <summary>
		/// The OEM evaluation state the Preferences panel is given for a licence state: licensed,
		/// evaluating in the grace period, or evaluation over.
		/// </summary>
		private static TheLicenseState GetEvaluationState(TheLicenseState eState)
		{
			switch (eState)
			{
				case TheLicenseState.LicenseInGrace:
					return TheLicenseState.ccUnlimitedFunctionalTimeEvaluation;
				case TheLicenseState.LicenseInGracePeriodExpired:
				case TheLicenseState.LicenseRequired:
				case TheLicenseState.NoLicense:
					return TheLicenseState.ccEvaluationCompleted;
				default:
					return TheLicenseState.ccLicensed;
			}
		}

		private void ShowPanel(PanelEntry oEntry)
		{
			if (m_oCurrent != null)
			{
				m_oCurrent.Control.Visible = false;
				m_oCurrent.Leave?.Invoke();
			}

			m_oCurrent = oEntry;
			m_oCurrent.BeforeShow?.Invoke();
			m_oCurrent.Control.Visible = true;
		}

		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			if (keyData == Keys.F1)
			{
				VACHelpManager.GetInstance().ShowHelp(m_oCurrent.HelpID, this);
				return true;
			}

			return base.ProcessCmdKey(ref msg, keyData);
		}

		/// <summary>
		/// Licence data entered but not activated: the Licensing panel asks before the console closes.
		/// </summary>
		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			e.Cancel = !m_oLicensing.AllowLicenseDialogClose();
			base.OnFormClosing(e);
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			m_oCurrent.Leave?.Invoke();
			VacApplicationSettings oSettings = VacApplicationSettings.GetInstance();
			oSettings.LastUsedTab = m_oCurrent.Panel.ToString();
			oSettings.SaveSettings();
			m_oRunningMutex.Dispose();
			base.OnFormClosed(e);
		}
	}
}
