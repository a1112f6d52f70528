/*
 * Drives the Profile Manager panel of a started console against the real capture settings, plus a
 * repository service opened in-process on a temporary folder for publishing and downloading.
 * Profiles are created through the settings component the way the capture runtime saves them. The
 * tests then click the panel's buttons, answer dialogs through Dialogs.Run, and compare the list,
 * the settings and the .cps files. The constructor deletes the console profile and sets the
 * profiles panel as the last-used tab, so each console opens on it. SavedState sets aside the
 * console profile, the VRS folder and the scanner database. Dispose closes the host, removes the
 * repository and restores them.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using System.ServiceModel;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.CondorCentral;
using Galtarix.VRS.Administration.Console;
using Galtarix.VRS.Administration.Console.ProfileManager;
using Galtarix.VRS.UI.Common.Utilities;
using VRSRepositoryServer.Services;
using Xunit;
using static GaltarixVRSAdministrationConsole.Tests.ConsoleTests;

namespace GaltarixVRSAdministrationConsole.Tests
{
	/// <summary>
	/// The Profile Manager panel as the console joins it, on the capture settings of the profiles
	/// folder and the repository service hosted in-process at the tests' RepositoryUrl. The
	/// console's settings, the VRS folder and the scanner database are the machine's own, so each
	/// test keeps them and puts them back.
	/// </summary>
	public class ProfileManagerTests : IDisposable
	{
		/// <summary>
		/// The one setting the tests write and read as a profile's content; its number is also the
		/// key at the start of the .cps lines compared below.
		/// </summary>
		private const eCondor_SettingID c_eSetting = (eCondor_SettingID)16867334;
		/// <summary>
		/// Published files are looked for under this scanner's folder in the repository, so it has
		/// to be the scanner the console publishes and downloads for.
		/// </summary>
		private const string c_strScanner = "Fujitsu fi-7160";

		/// <summary>
		/// Field initializers run before the constructor body, so the console profile, the VRS
		/// folder and the scanner database are set aside before the constructor deletes the
		/// profile.
		/// </summary>
		private readonly SavedState m_oSaved = new SavedState(VacApplicationSettings.GetInstance().AppProfile, Path.GetDirectoryName(Commons.ProfilesFolder),
			Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ScannerConfig.txt"));
		/// <summary>
		/// xUnit creates a new instance for each test, so every test gets its own empty repository
		/// folder.
		/// </summary>
		private readonly string m_strRepository = Path.Combine(Path.GetTempPath(), "vrsrepo-" + Guid.NewGuid().ToString("N"));
		private ServiceHost m_oHost;

		public ProfileManagerTests()
		{
			// Deleting the console profile starts the console from its defaults; LastUsedTab is
			// set afterwards so the console opens on the profiles panel.
			File.Delete(VacApplicationSettings.GetInstance().AppProfile);
			VacApplicationSettings.GetInstance().LastUsedTab = "ProfilesPanel";
			Directory.CreateDirectory(m_strRepository);
		}

		public void Dispose()
		{
			// Only tests that called StartRepository have a host to close.
			if (m_oHost != null)
				m_oHost.Close();
			// The host is closed before its folder is deleted, and the machine state is put back
			// last.
			Directory.Delete(m_strRepository, true);
			m_oSaved.Dispose();
		}

		private void StartRepository()
		{
			// Serves the temporary folder at the URL from the test configuration; tests that skip
			// this call see the service as unreachable.
			m_oHost = VRSRepositoryServer.Program.CreateHost(new VRSRepositoryService { RepositoryDirectory = m_strRepository }, ConfigurationManager.AppSettings["RepositoryUrl"]);
			m_oHost.Open();
		}

		private string Published(params string[] astrPath)
		{
			// Builds a path inside the repository's Profiles folder for the scanner; with no
			// arguments it is that folder itself, e.g. Published("Sales.cps") is
			// <repository>\Profiles\<scanner>\Sales.cps.
			return Path.Combine(new[] { m_strRepository, "Profiles", c_strScanner }.Concat(astrPath).ToArray());
		}

		/// <summary>
		/// Adds a profile as the capture runtime saves one: the setting's value, saved in it.
		/// </summary>
		private static void AddProfile(string strName, string strValue)
		{
			// The call with Profiles.c_Add registers the name, the next one makes it the current
			// profile, and the value then goes into the current settings. Serialize comes last, so
			// all of it is stored before a console starts. The profile added last is therefore the
			// active one.
			ICondorAll oSettings = new CentralUIClass();
			object oName = strName;
			object oValue = strValue;
			oSettings.SetSetting(eCondor_SettingID.SETTING_VRSMainSettings_Profile_Global_Settings_Profile_Name, ref oName, Profiles.c_Add, 0);
			oSettings.SetSetting(eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name, ref oName, 0, 0);
			oSettings.SetSetting(c_eSetting, ref oValue, 0, 0);
			oSettings.Serialize(0);
		}

		/// <summary>
		/// Reads through a new settings object each time; zero indexes give the plain value, and
		/// nIndex1 picks a row of list settings.
		/// </summary>
		private static object Setting(eCondor_SettingID eId, int nIndex1 = 0, int nIndex2 = 0)
		{
			return new CentralUIClass().GetSetting(eId, nIndex1, nIndex2);
		}

		/// <summary>
		/// Changes only the current value of the test setting, so a later save decides whether it
		/// reaches a profile file.
		/// </summary>
		private static void SetSetting(string strValue)
		{
			object oValue = strValue;
			new CentralUIClass().SetSetting(c_eSetting, ref oValue, 0, 0);
		}

		private static string[] ProfileRows()
		{
			// Reads profile-list rows 0 to 9 and stops at the first null, so at most ten rows are
			// seen; rows "Default settings", "Sales", null give a two-element array.
			return Enumerable.Range(0, 10).Select(i => (string)Setting(eCondor_SettingID.SETTING_VRSMainSettings_Profile_List, i)).TakeWhile(strName => strName != null).ToArray();
		}

		private static UserControlProfileManager Panel(AdminConsoleForm oForm)
		{
			return Assert.IsType<UserControlProfileManager>(Shown(oForm));
		}

		private static ListBoxControl List(AdminConsoleForm oForm)
		{
			return Find<ListBoxControl>(Shown(oForm), "listBoxProfiles");
		}

		private static void SelectOnly(AdminConsoleForm oForm, params string[] astrItems)
		{
			// Clears the selection first so only the given items stay selected; names must match
			// the list text exactly, including a trailing <S> mark.
			ListBoxControl oList = List(oForm);
			oList.ClearSelected();
			foreach (string strItem in astrItems)
				oList.SetSelected(oList.Items.IndexOf(strItem), true);
		}

		private static SimpleButton Button(AdminConsoleForm oForm, string strName)
		{
			return Find<SimpleButton>(Shown(oForm), strName);
		}

		[Fact]
		public void TheListShowsEachProfileWithTheActiveOneSelectedAndTheSharedOneMarked()
		{
			// Sales is marked shared by an empty .shared file beside it. The list shows the
			// default first and Sales with <S>, and Invoices is selected because it was added last
			// and so is current.
			AddProfile("Sales", "s");
			AddProfile("Invoices", "i");
			File.WriteAllText(Path.Combine(Commons.ProfilesFolder, "Sales.shared"), string.Empty);
			using (AdminConsoleForm oForm = StartConsole())
			{
				Assert.Equal(new[] { "Default settings", "Sales <S>", "Invoices" }, List(oForm).Items.Cast<string>());
				Assert.Equal(new object[] { "Invoices" }, List(oForm).SelectedItems.Cast<object>());
				Assert.True(Button(oForm, "simpleButtonSave").Enabled);

				// The default profile is neither saved over nor deleted.
				SelectOnly(oForm, "Default settings");
				Assert.False(Button(oForm, "simpleButtonSave").Enabled);
				Assert.False(Button(oForm, "simpleButtonDelete").Enabled);
				Assert.True(Button(oForm, "simpleButtonLoad").Enabled);
			}

			// A name ending in its only dash is no default profile.
			AddProfile("Scan-", "x");
			// A new console is started so the list is read again, now with the added profile.
			using (AdminConsoleForm oForm = StartConsole())
			{
				SelectOnly(oForm, "Scan-");
				Assert.True(Button(oForm, "simpleButtonSave").Enabled);
			}
		}

		[Fact]
		public void SaveAsRefusesEachBadNameAndAddsTheGoodOneOrReplacesItAfterAsking()
		{
			// The current settings hold "current", which a successful Save As has to copy into the
			// new profile file.
			SetSetting("current");
			using (AdminConsoleForm oForm = StartConsole())
			{
				// One name for each showing of the dialog: blank, 121 characters (one over the
				// limit), a forbidden dot, the reserved name in another case, then a valid name.
				// Each bad name leaves the dialog open for the next.
				Queue<string> oNames = new Queue<string>(new[] { " ", new string('x', 121), "a.b", "DEFAULT settings", "Sales" });
				// Each time the name dialog appears, the callback fills in the next name and
				// clicks OK; message boxes are answered OK and their texts are collected in order.
				List<string> oMessages = Dialogs.Run(() => Button(oForm, "simpleButtonSaveAs").PerformClick(), DialogResult.OK, oDialog =>
				{
					Find<TextEdit>(oDialog, "textProfileName").Text = oNames.Dequeue();
					Find<SimpleButton>(oDialog, "simpleButtonOK").PerformClick();
				});

				Assert.Equal(new[]
				{
					"Profile Name: Enter a profile name.",
					"Profile Name Too Long: A profile name can have at most 120 characters.",
					"Save Profile As: A profile name cannot contain any of these characters: : \\ / ; | & ? * . ^ < > ' \"",
					"Reserved Profile Name: The profile Default settings cannot be changed. Enter another name.",
				}, oMessages);
				Assert.Equal(new[] { "Default settings", "Sales" }, List(oForm).Items.Cast<string>());
				Assert.Equal("Sales", List(oForm).SelectedItem);
				// The saved file holds the test setting as its one line, ending in the value
				// copied from the current settings.
				Assert.Equal("16867334/0/0=18|current", File.ReadAllText(Path.Combine(Commons.ProfilesFolder, "Sales.cps")).Trim());

				SetSetting("changed");
				// "sales" in lower case still matches Sales, so a replace question appears. Yes
				// overwrites the file without adding a row or changing the listed name.
				oMessages = Dialogs.Run(() => Button(oForm, "simpleButtonSaveAs").PerformClick(), DialogResult.Yes, oDialog =>
				{
					Find<TextEdit>(oDialog, "textProfileName").Text = "sales";
					Find<SimpleButton>(oDialog, "simpleButtonOK").PerformClick();
				});

				Assert.Equal(new[] { "Profile Exists: The profile sales already exists. Do you want to replace it?" }, oMessages);
				Assert.Equal(new[] { "Default settings", "Sales" }, ProfileRows());
				Assert.Equal("16867334/0/0=18|changed", File.ReadAllText(Path.Combine(Commons.ProfilesFolder, "Sales.cps")).Trim());

				// No replaces nothing and hands the dialog back for another name.
				SetSetting("again");
				// Counts showings of the name dialog. The first enters "sales" again and the
				// question is answered No, which brings the dialog back; the second showing
				// cancels. Two showings and an unchanged file show that No wrote nothing.
				int nShown = 0;
				Dialogs.Run(() => Button(oForm, "simpleButtonSaveAs").PerformClick(), DialogResult.No, oDialog =>
				{
					if (nShown++ > 0)
					{
						Find<SimpleButton>(oDialog, "simpleButtonCancel").PerformClick();
						return;
					}
					Find<TextEdit>(oDialog, "textProfileName").Text = "sales";
					Find<SimpleButton>(oDialog, "simpleButtonOK").PerformClick();
				});
				Assert.Equal(2, nShown);
				Assert.Equal("16867334/0/0=18|changed", File.ReadAllText(Path.Combine(Commons.ProfilesFolder, "Sales.cps")).Trim());
			}
		}

		[Fact]
		public void LoadAndSaveTakeAndKeepTheSettingsOfTheSelectedProfile()
		{
			AddProfile("Sales", "s");
			// The name starting with "F2" is the one LoadProfileByKey("F2") picks below.
			AddProfile("F2 - Invoices", "i");
			using (AdminConsoleForm oForm = StartConsole())
			{
				SelectOnly(oForm, "Sales");
				Button(oForm, "simpleButtonLoad").PerformClick();
				Assert.Equal("s", Setting(c_eSetting));
				Assert.Equal("Sales", Setting(eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name));

				// Save writes the changed current value into the selected Sales profile, which is
				// read back when ActiveProfile switches to Sales.
				SetSetting("changed");
				Button(oForm, "simpleButtonSave").PerformClick();
				SelectOnly(oForm, "F2 - Invoices");
				Button(oForm, "simpleButtonLoad").PerformClick();
				Assert.Equal("i", Setting(c_eSetting));

				// No profile name starts with "F1", so the current profile stays "F2 - Invoices".
				Panel(oForm).ProfileList.LoadProfileByKey("F1");
				Assert.Equal("F2 - Invoices", Setting(eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name));
				Panel(oForm).ProfileList.ActiveProfile = "Sales";
				Assert.Equal("changed", Setting(c_eSetting));
				Panel(oForm).ProfileList.LoadProfileByKey("F2");
				Assert.Equal("i", Setting(c_eSetting));
			}
		}

		[Fact]
		public void MoveUpAndDownChangeTheOrderOfTheList()
		{
			AddProfile("Sales", "s");
			AddProfile("Invoices", "i");
			using (AdminConsoleForm oForm = StartConsole())
			{
				// The profile added last is selected at the bottom, so Down is disabled; each Up
				// swaps it with the row above, both in the list and in the stored profile list.
				Assert.False(Button(oForm, "simpleButtonDown").Enabled);
				Button(oForm, "simpleButtonUp").PerformClick();
				Assert.Equal(new[] { "Default settings", "Invoices", "Sales" }, ProfileRows());
				Assert.Equal("Invoices", List(oForm).SelectedItem);

				Button(oForm, "simpleButtonUp").PerformClick();
				// Reaching the top disables Up, even above the default profile.
				Assert.Equal(new[] { "Invoices", "Default settings", "Sales" }, List(oForm).Items.Cast<string>());
				Assert.False(Button(oForm, "simpleButtonUp").Enabled);

				Button(oForm, "simpleButtonDown").PerformClick();
				Assert.Equal(new[] { "Default settings", "Invoices", "Sales" }, ProfileRows());
			}
		}

		[Fact]
		public void DeleteRemovesTheProfilesAndTheirPublishedCopiesAndFallsBackToTheDefault()
		{
			// Only Sales has a published copy in the repository; Invoices has none.
			StartRepository();
			AddProfile("Sales", "s");
			AddProfile("Invoices", "i");
			Directory.CreateDirectory(Published());
			File.WriteAllText(Published("Sales.cps"), "published");
			using (AdminConsoleForm oForm = StartConsole())
			{
				SelectOnly(oForm, "Sales", "Invoices");
				// Answering No keeps all three rows.
				Assert.Equal(new[] { "Delete Profiles: Do you want to delete the selected profiles?" },
					Dialogs.Run(() => Button(oForm, "simpleButtonDelete").PerformClick(), DialogResult.No));
				Assert.Equal(3, List(oForm).Items.Count);

				// Yes deletes both local profiles and then updates the repository; its messages
				// follow the question in order.
				List<string> oMessages = Dialogs.Run(() => Button(oForm, "simpleButtonDelete").PerformClick(), DialogResult.Yes);

				Assert.Equal(new[]
				{
					"Delete Profiles: Do you want to delete the selected profiles?",
					"Publish Profiles: The VRS repository holds no shared profiles of this scanner.",
					"Publish Profiles: The VRS repository was updated.",
				}, oMessages);
				Assert.Equal(new[] { "Default settings" }, List(oForm).Items.Cast<string>());
				// With the active profile deleted, the current profile falls back to the default.
				Assert.Equal("Default settings", Setting(eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name));
				Assert.False(File.Exists(Path.Combine(Commons.ProfilesFolder, "Sales.cps")));
				Assert.False(File.Exists(Published("Sales.cps")));
				// The published copy is not simply removed: its content is kept under a .deleted
				// extension.
				Assert.Equal("published", File.ReadAllText(Published("Sales.deleted")));
			}
		}

		[Fact]
		public void PublishSendsTheProfilesAndTheTrainingDataEachWithItsMessage()
		{
			StartRepository();
			AddProfile("Sales", "s");
			// Training data lies beside the profiles folder, under the scanner's name and a source
			// folder. It is published under APC in the scanner's repository folder, e.g.
			// ...\Front\t1.dat becomes Published("APC", "Front", "t1.dat").
			string strTraining = Path.Combine(Path.GetDirectoryName(Commons.ProfilesFolder), "ProcessClientBiometric", c_strScanner, "Front");
			Directory.CreateDirectory(strTraining);
			File.WriteAllText(Path.Combine(strTraining, "t1.dat"), "training");
			using (AdminConsoleForm oForm = StartConsole())
			{
				List<string> oMessages = Dialogs.Run(() => Button(oForm, "simpleButtonPublish").PerformClick(), DialogResult.OK);

				Assert.Equal(new[] { "Publish Profiles: The profiles were published to the VRS repository.", "Publish Training Data: The VRS repository was updated." }, oMessages);
				Assert.Equal(File.ReadAllText(Path.Combine(Commons.ProfilesFolder, "Sales.cps")), File.ReadAllText(Published("Sales.cps")));
				// The default profile is not published.
				Assert.False(File.Exists(Published("Default settings.cps")));
				Assert.Equal("training", File.ReadAllText(Published("APC", "Front", "t1.dat")));

				// With the scanner's training folder gone, the second message of the next publish
				// reports that there is nothing to publish; the first message still concerns the
				// profiles.
				Directory.Delete(Path.GetDirectoryName(strTraining), true);
				Assert.Equal("Publish Training Data: There is no training data of this scanner to publish.",
					Dialogs.Run(() => Button(oForm, "simpleButtonPublish").PerformClick(), DialogResult.OK)[1]);
			}
		}

		[Fact]
		public void DownloadFromTheMenuBringsTheSharedProfilesInMarked()
		{
			StartRepository();
			using (AdminConsoleForm oForm = StartConsole())
			{
				// The first item of the first menu is the download command; its first message is a
				// confirmation question, which Yes accepts.
				ToolStripItem oDownload = ((ToolStripMenuItem)oForm.MainMenuStrip.Items[0]).DropDownItems[0];
				Assert.Equal(new[]
				{
					"Download Shared Profiles: Downloading the shared profiles replaces the local copies. Do you want to continue?",
					"Download Profiles: The VRS repository holds no shared profiles of this scanner.",
				}, Dialogs.Run(oDownload.PerformClick, DialogResult.Yes));

				Directory.CreateDirectory(Published());
				// A published file in the saved-profile format; after the download it shows up
				// marked shared, and loading it sets the test setting to its value.
				File.WriteAllText(Published("Sales.cps"), "16867334/0/0=18|shared");
				Assert.Equal("Download Profiles: The shared profiles were downloaded from the VRS repository.", Dialogs.Run(oDownload.PerformClick, DialogResult.Yes)[1]);

				Assert.Equal(new[] { "Default settings", "Sales <S>" }, List(oForm).Items.Cast<string>());
				SelectOnly(oForm, "Sales <S>");
				Button(oForm, "simpleButtonLoad").PerformClick();
				Assert.Equal("shared", Setting(c_eSetting));
			}
		}

		[Fact]
		public void UpdateNowOnThePreferencesPanelDownloadsTheSharedProfiles()
		{
			StartRepository();
			Directory.CreateDirectory(Published());
			File.WriteAllText(Published("Sales.cps"), "16867334/0/0=18|shared");
			using (AdminConsoleForm oForm = StartConsole())
			{
				Select(oForm, "Preferences");
				Assert.Equal(new[] { "Download Profiles: The shared profiles were downloaded from the VRS repository." },
					Dialogs.Run(Find<SimpleButton>(Shown(oForm), "simpleButtonUpdate").PerformClick, DialogResult.OK));

				// Switching to the profiles panel shows the downloaded profile marked shared
				// without a restart.
				Select(oForm, "Profiles");
				Assert.Equal(new[] { "Default settings", "Sales <S>" }, List(oForm).Items.Cast<string>());
			}
		}

		[Fact]
		public void WithTheServiceDownPublishAndDownloadShowTheError()
		{
			// No repository is started, so nothing listens at the service URL.
			AddProfile("Sales", "s");
			string strTraining = Path.Combine(Path.GetDirectoryName(Commons.ProfilesFolder), "ProcessClientBiometric", c_strScanner);
			Directory.CreateDirectory(strTraining);
			File.WriteAllText(Path.Combine(strTraining, "t1.dat"), "training");
			using (AdminConsoleForm oForm = StartConsole())
			{
				List<string> oMessages = Dialogs.Run(() => Button(oForm, "simpleButtonPublish").PerformClick(), DialogResult.OK);
				// Skip(1) drops the download confirmation question and keeps only the error.
				oMessages.AddRange(Dialogs.Run(((ToolStripMenuItem)oForm.MainMenuStrip.Items[0]).DropDownItems[0].PerformClick, DialogResult.Yes).Skip(1));

				// Only the start of each message is compared, since the rest carries the
				// communication error text.
				Assert.Collection(oMessages,
					strMessage => Assert.StartsWith("Publish Profiles: The profiles could not be published to the VRS repository: ", strMessage),
					strMessage => Assert.StartsWith("Publish Training Data: The VRS repository could not be used: ", strMessage),
					strMessage => Assert.StartsWith("Download Profiles: The VRS repository could not be used: ", strMessage));
			}
		}
	}

	/// <summary>
	/// Keeps files and folders of the machine for a test and puts them back after it: a file's
	/// content is kept as it is, a folder is moved aside so the test starts without it.
	/// </summary>
	internal sealed class SavedState : IDisposable
	{
		/// <summary>
		/// Keyed by the given path; a null value means no file existed, so Dispose deletes any file
		/// a test created there.
		/// </summary>
		private readonly Dictionary<string, byte[]> m_oSaved = new Dictionary<string, byte[]>();

		public SavedState(params string[] astrPaths)
		{
			foreach (string strPath in astrPaths)
			{
				// A folder path is stored with null and then moved to path + ".saved", so the test
				// starts without it.
				m_oSaved[strPath] = File.Exists(strPath) ? File.ReadAllBytes(strPath) : null;
				if (Directory.Exists(strPath))
					Directory.Move(strPath, strPath + ".saved");
			}
		}

		public void Dispose()
		{
			foreach (KeyValuePair<string, byte[]> oSaved in m_oSaved)
			{
				// Any folder the test created at the path is removed first, since Directory.Move
				// needs the target to be free.
				if (Directory.Exists(oSaved.Key))
					Directory.Delete(oSaved.Key, true);
				// A set-aside folder takes priority over saved file content when restoring.
				if (Directory.Exists(oSaved.Key + ".saved"))
					Directory.Move(oSaved.Key + ".saved", oSaved.Key);
				else if (oSaved.Value != null)
					File.WriteAllBytes(oSaved.Key, oSaved.Value);
				else
					File.Delete(oSaved.Key);
			}
		}
	}
}
