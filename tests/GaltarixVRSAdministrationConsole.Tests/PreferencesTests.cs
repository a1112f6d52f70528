/*
 * Drives the Preferences panel through a started console and checks what it shows and what it
 * writes: which groups and buttons are available per install type, the log folder saved when the
 * panel is left, and the language and multicore choices written to the configuration. The last
 * test instead hosts a panel alone in a plain form in OEM mode. Each console test reaches the
 * panel by selecting its entry and asserting the type of the shown control, then finds child
 * controls by name. Values written by one console are read after it is disposed or from a fresh
 * console, so the order of disposing and reading matters.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.VRS.Administration.Console;
using Galtarix.VRS.Administration.Console.Preferences;
using Galtarix.VRS.Administration.Console.Tools;
using Galtarix.VRS.UI.Common.Utilities;
using Microsoft.Win32;
using Xunit;
using static GaltarixVRSAdministrationConsole.Tests.ConsoleTests;

namespace GaltarixVRSAdministrationConsole.Tests
{
	/// <summary>
	/// The Preferences panel as the console joins it, and as a host sets it up for an OEM installation.
	/// </summary>
	public class PreferencesTests : MachineState
	{
		/// <summary>
		/// Looks up the panel's own resource text by key, so expected dialog messages are built
		/// from the same strings the panel shows rather than fixed English.
		/// </summary>
		private static string Text(string strKey)
		{
			return Text(typeof(UserControlVrsPreferences), strKey);
		}

		/// <summary>
		/// Selects the Preferences entry and fails the test unless the shown control is the
		/// Preferences panel; the returned panel is where child controls are searched.
		/// </summary>
		private static UserControlVrsPreferences ShowPreferences(AdminConsoleForm oForm)
		{
			Select(oForm, "Preferences");
			return Assert.IsType<UserControlVrsPreferences>(Shown(oForm));
		}

		[Theory]
		[InlineData(null, true)]
		[InlineData("Server", false)]
		public void TheGroupsFollowTheInstallation(string strInstallType, bool bUpdate)
		{
			// A null install type leaves the configuration alone, and that case expects Update
			// enabled; "Server" is written before the console starts, and that case expects Update
			// disabled.
			if (strInstallType != null)
				Commons.SetConfigParamString(Commons.VirtualRescanCategory, "InstallType", strInstallType);
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlVrsPreferences oPanel = ShowPreferences(oForm);
				// In both cases the demo group stays hidden outside OEM mode, the shared-elements
				// group sits at the top-left corner and multicore stays enabled; only the Update
				// button differs.
				Assert.False(Find<GroupControl>(oPanel, "groupEliteDemo").Visible);
				Assert.Equal(Point.Empty, Find<GroupControl>(oPanel, "groupSharedElements").Location);
				Assert.Equal(bUpdate, Find<SimpleButton>(oPanel, "simpleButtonUpdate").Enabled);
				Assert.True(Find<RadioGroup>(oPanel, "radioGroupMulticore").Enabled);
			}
		}

		[Fact]
		public void TheLogFolderIsSavedOnLeavingAndAMissingOneIsRefused()
		{
			// A unique existing folder, so the panel accepts it; appending "-missing" later gives
			// a path that surely does not exist.
			string strLogs = Path.Combine(Path.GetTempPath(), "vac-logs-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(strLogs);
			try
			{
				using (AdminConsoleForm oForm = StartConsole())
				{
					ButtonEdit oLogFolder = Find<ButtonEdit>(ShowPreferences(oForm), "txtLogFilePath");
					oLogFolder.Text = strLogs;
					// Leaving the panel is what saves the path; a new settings object loaded from
					// storage shows that it was persisted, not just held in the shared instance.
					Select(oForm, "About");
					VacApplicationSettings oSaved = new VacApplicationSettings();
					oSaved.LoadSettings();
					Assert.Equal(strLogs, oSaved.LogFilePath);

					ShowPreferences(oForm);
					oLogFolder.Text = strLogs + "-missing";
					// The nonexistent folder raises exactly one error dialog on leaving, and the
					// shared settings keep the earlier valid path.
					Assert.Equal(new[] { Text("Caption_VrsPreferences") + ": " + Text("Error_InvalidLogFilePath") }, WithDialogs(() => Select(oForm, "About")));
					Assert.Equal(strLogs, VacApplicationSettings.GetInstance().LogFilePath);
				}
			}
			finally
			{
				// Runs even when an assertion failed, removing the folder and anything in it.
				Directory.Delete(strLogs, true);
			}
		}

		[Fact]
		public void TheLanguageIsWrittenToTheConfigurationAndShownAgain()
		{
			const string cm_strProductivityKey = @"Software\Galtarix\Condor\1.0\Settings\DesktopProductivity";
			// The per-user key has to exist because PreferredLanguage is read from it later;
			// CreateSubKey opens the key if it already exists.
			Registry.CurrentUser.CreateSubKey(cm_strProductivityKey).Dispose();
			using (AdminConsoleForm oForm = StartConsole())
			{
				ComboBoxEdit oLanguages = Find<ComboBoxEdit>(ShowPreferences(oForm), "comboBoxEditLanguages");
				// Choosing Japanese by its enum position raises one warning dialog; the console is
				// disposed before the stored values are checked.
				Assert.Equal(new[] { Text("Caption_VrsLanguage") + ": " + Text("Warning_VrsLanguage") },
					WithDialogs(() => oLanguages.SelectedIndex = (int)Galtarix.VRS.Administration.Console.Preferences.VrsLanguage.Jpn));
			}

			// The language is stored both as a name and as a numeric id, and the same id is
			// written to the per-user registry value.
			Assert.Equal("Jpn", Commons.GetConfigParamString(Commons.VirtualRescanCategory, "VRSLanguage"));
			Assert.Equal(0x0411, Commons.GetConfigParamInt(Commons.VirtualRescanCategory, "VRSLanguageID", 0));
			using (RegistryKey oKey = Registry.CurrentUser.OpenSubKey(cm_strProductivityKey))
				Assert.Equal(0x0411, oKey.GetValue("PreferredLanguage"));
			// A second console reads the stored language back and shows its display name in the
			// combo box.
			using (AdminConsoleForm oForm = StartConsole())
			{
				Assert.Equal("Japanese", Find<ComboBoxEdit>(ShowPreferences(oForm), "comboBoxEditLanguages").Text);
			}
		}

		[Fact]
		public void TheMulticorePolicyIsWrittenToTheConfiguration()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				Find<RadioGroup>(ShowPreferences(oForm), "radioGroupMulticore").SelectedIndex = 2;
			}
			// Read after the console is disposed: selecting index 2 stores the MulticorePolicy
			// value 2.
			Assert.Equal(2, Commons.GetConfigParamInt(Commons.CondorCategory, "MulticorePolicy", 0));
		}

		[Fact]
		public void AnOemInstallationOffersTheDemoModeWhichUnlocksMulticore()
		{
			using (Form oHost = new Form())
			{
				bool bPanelAccess = false;
				// OEM mode and the licence state are set while the panel is hidden, and it is only
				// made visible after the host is shown, so the checks see the state the panel
				// takes when it becomes visible.
				UserControlVrsPreferences oPanel = new UserControlVrsPreferences { OEMInstallation = true, LicenseState = TheLicenseState.ccLicensed, Visible = false };
				// Records whether the panel calls back to its host to update panel access.
				oPanel.setPanelAccess = () => bPanelAccess = true;
				oHost.Controls.Add(oPanel);
				oHost.Show();
				oPanel.Visible = true;
				RadioGroup oMulticore = Find<RadioGroup>(oPanel, "radioGroupMulticore");
				Assert.True(Find<GroupControl>(oPanel, "groupEliteDemo").Visible);
				Assert.False(oMulticore.Enabled);
				Assert.False(Find<SimpleButton>(oPanel, "simpleButtonUpdate").Enabled);

				// Turning demo mode on with index 1 shows one info dialog, sets the global demo
				// flag, enables the multicore choice and calls the access callback.
				Assert.Equal(new[] { Text("Caption_VrsElite") + ": " + Text("Info_DemoModeOn") },
					WithDialogs(() => Find<RadioGroup>(oPanel, "radioGroupDemoMode").SelectedIndex = 1));
				Assert.True(Commons.VRSEliteDemoMode);
				Assert.True(oMulticore.Enabled);
				Assert.True(bPanelAccess);

				// Hiding and showing the panel again lets it take up VRSRunning; while it is set,
				// the demo-mode choice is disabled.
				oPanel.Visible = false;
				oPanel.VRSRunning = true;
				oPanel.Visible = true;
				Assert.False(Find<RadioGroup>(oPanel, "radioGroupDemoMode").Enabled);
			}
		}
	}
}
