/*
 * Drives the administration console through its real start: each test builds an AdminConsoleForm,
 * shows it and pumps messages, then reads controls by name from the panel left visible. Select,
 * Shown and Find rely on the form's layout: one list box of entries, plus one panel whose only
 * visible child is the current panel. The constructor and Dispose bracket every test by saving and
 * then restoring the settings profile file and the LoadBehavior values of five add-in registry
 * keys. The assembly attribute runs the tests one at a time because all of them share that machine
 * state and the settings singleton.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.VRS.Administration.Console;
using Galtarix.VRS.Administration.Console.AboutBox;
using Galtarix.VRS.Administration.Console.Productivity;
using Galtarix.VRS.Administration.Console.Tools;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GaltarixVRSAdministrationConsole.Tests
{
	/// <summary>
	/// The console as its start builds it. The settings profile and the add-in registry values are
	/// the machine's own, so each test keeps a copy and puts it back.
	/// </summary>
	public class ConsoleTests : IDisposable
	{
		/// <summary>
		/// The first four keys map in order onto the Excel, Outlook, PowerPoint and Word boxes of
		/// the Productivity panel, and the fifth onto the File Explorer box, as the productivity
		/// test indexes them.
		/// </summary>
		private static readonly string[] sm_strAddInKeys =
		{
			@"Software\Microsoft\Office\Excel\Addins\VrsProductivity.Addin.Connect",
			@"Software\Microsoft\Office\Outlook\Addins\VrsProductivity.Addin.Connect",
			@"Software\Microsoft\Office\PowerPoint\Addins\VrsProductivity.Addin.Connect",
			@"Software\Microsoft\Office\Word\Addins\VrsProductivity.Addin.Connect",
			@"Software\Galtarix\Condor\1.0\Settings\VrsProductivity.Addin",
		};

		private readonly string m_strProfile = VacApplicationSettings.GetInstance().AppProfile;
		private readonly string m_strSavedProfile;
		private readonly object[] m_oSavedLoadBehaviors;

		public ConsoleTests()
		{
			// A null copy marks a profile that did not exist, so Dispose deletes the file instead
			// of writing it back.
			m_strSavedProfile = File.Exists(m_strProfile) ? File.ReadAllText(m_strProfile) : null;
			// Deleting the profile and setting LastUsedTab on the shared settings instance make
			// each start open on the About panel unless the test changes that; File.Delete does
			// nothing when the file is missing.
			File.Delete(m_strProfile);
			VacApplicationSettings.GetInstance().LastUsedTab = "AboutPanel";
			// One entry per key, in key order; null stands for a key or value that was absent.
			m_oSavedLoadBehaviors = sm_strAddInKeys.Select(ReadLoadBehavior).ToArray();
		}

		public void Dispose()
		{
			if (m_strSavedProfile == null)
				File.Delete(m_strProfile);
			else
				File.WriteAllText(m_strProfile, m_strSavedProfile);
			// Each key gets its saved value back, or is deleted with its whole subtree when its
			// saved value was null.
			for (int i = 0; i < sm_strAddInKeys.Length; i++)
				SetLoadBehavior(sm_strAddInKeys[i], m_oSavedLoadBehaviors[i]);
		}

		private static object ReadLoadBehavior(string strKey)
		{
			// Opened read-only; a missing key gives null rather than an exception.
			using (RegistryKey oKey = Registry.CurrentUser.OpenSubKey(strKey))
				return oKey == null ? null : oKey.GetValue("LoadBehavior");
		}

		private static void SetLoadBehavior(string strKey, object oValue)
		{
			// Null removes the key itself, not just the value, so a test can make a key absent;
			// the false argument keeps a missing key from throwing.
			if (oValue == null)
				Registry.CurrentUser.DeleteSubKeyTree(strKey, false);
			else
				using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(strKey))
					oKey.SetValue("LoadBehavior", oValue, RegistryValueKind.DWord);
		}

		internal static AdminConsoleForm StartConsole()
		{
			AdminConsoleForm oForm = new AdminConsoleForm();
			oForm.Show();
			// Lets the messages queued by Show, such as the load and first layout, run before the
			// test reads the controls.
			Application.DoEvents();
			return oForm;
		}

		internal static void Select(AdminConsoleForm oForm, string strEntry)
		{
			// Single throws unless the form holds exactly one ListBox. FindStringExact gives -1
			// for an unknown entry, which clears the selection.
			ListBox oList = oForm.Controls.OfType<ListBox>().Single();
			oList.SelectedIndex = oList.FindStringExact(strEntry);
			// Pumps messages so the panel switch caused by the new selection has happened before
			// Shown is called.
			Application.DoEvents();
		}

		internal static Control Shown(AdminConsoleForm oForm)
		{
			// Takes the form's only Panel and the one child in it that is visible; it throws when
			// no child or more than one child is visible.
			return oForm.Controls.OfType<Panel>().Single().Controls.Cast<Control>().Single(oControl => oControl.Visible);
		}

		internal static T Find<T>(Control oParent, string strName) where T : Control
		{
			// Searches all nested controls; a name that matches none or several throws.
			return (T)oParent.Controls.Find(strName, true).Single();
		}

		[Fact]
		public void AboutPanelShowsVersionAndCopyrightOverTheOemImage()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				// The constructor set LastUsedTab to AboutPanel, so the first visible panel is the
				// About box.
				UserControlAboutBox oAbout = Assert.IsType<UserControlAboutBox>(Shown(oForm));
				Assert.Equal(typeof(AdminConsoleForm).Assembly.GetName().Version.ToString(), Find<LabelControl>(oAbout, "labelVersionValue").Text);
				Assert.True(Find<LabelControl>(oAbout, "labelProductVersion").Visible);
				Assert.False(Find<LabelControl>(oAbout, "labelLicenseLevel").Visible);
				Assert.Equal(VACResourceManager.GetInstance().Copyright, Find<LabelControl>(oAbout, "labelCopyright").Text);
				// Colours are compared by ARGB value because Color equality also compares whether
				// a colour is named, so a named White and an equal unnamed colour would differ.
				Assert.Equal(System.Drawing.Color.White.ToArgb(), Find<LabelControl>(oAbout, "labelCopyright").ForeColor.ToArgb());
				Assert.Equal(VACResourceManager.GetInstance().AboutEliteImage.Size, oAbout.BackgroundImage.Size);
			}
		}

		[Fact]
		public void LegalOpensTheNoticesDialogAndOkClosesIt()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				string strNotices = null;
				// PerformClick below shows the notices dialog modally and does not return until it
				// closes, so this Windows Forms timer, ticking inside the dialog's message loop,
				// is what reads and closes it.
				Timer oTimer = new Timer { Interval = 200 };
				oTimer.Tick += (sender, e) =>
				{
					LegalNoticesForm oDialog = Application.OpenForms.OfType<LegalNoticesForm>().SingleOrDefault();
					if (oDialog != null)
					{
						// Stopped first so a later tick cannot act on the dialog again while it is
						// closing.
						oTimer.Stop();
						strNotices = Find<MemoEdit>(oDialog, "memoEditLegal").Text;
						Find<SimpleButton>(oDialog, "simpleButtonOK").PerformClick();
					}
				};
				oTimer.Start();
				Find<SimpleButton>(Shown(oForm), "simpleButtonLegal").PerformClick();

				// If the dialog never appeared, PerformClick returns at once and strNotices is
				// still null, so this fails.
				Assert.Equal(VACResourceManager.GetInstance().FullCopyright, strNotices);
				Assert.Empty(Application.OpenForms.OfType<LegalNoticesForm>());
			}
		}

		[Fact]
		public void ProductivityShowsTheAddInStatesAndSaveWritesAChange()
		{
			// Seeds one state per key: 3 for Excel and File Explorer, 2 for Outlook, no key for
			// PowerPoint and 1 for Word; the assertion below shows only the value 3 reads as
			// checked.
			SetLoadBehavior(sm_strAddInKeys[0], 3);
			SetLoadBehavior(sm_strAddInKeys[1], 2);
			SetLoadBehavior(sm_strAddInKeys[2], null);
			SetLoadBehavior(sm_strAddInKeys[3], 1);
			SetLoadBehavior(sm_strAddInKeys[4], 3);
			using (AdminConsoleForm oForm = StartConsole())
			{
				Select(oForm, "Productivity");
				AdminConsoleProductivity oPanel = Assert.IsType<AdminConsoleProductivity>(Shown(oForm));
				string[] strBoxes = { "chkMsExcel", "chkMsOutlook", "chkMsPowerPoint", "chkMsWord", "chkMsFileExplorer" };
				Assert.Equal(new[] { true, false, false, false, true }, strBoxes.Select(strBox => Find<CheckEdit>(oPanel, strBox).Checked));
				SimpleButton oSave = Find<SimpleButton>(oPanel, "btnSave");
				// Save starts disabled because nothing differs from what was read.
				Assert.False(oSave.Enabled);

				CheckEdit oWord = Find<CheckEdit>(oPanel, "chkMsWord");
				oWord.Checked = true;
				Assert.True(oSave.Enabled);
				// Putting Word back to its read state disables Save again, so Save follows the
				// difference from the read state rather than any edit.
				oWord.Checked = false;
				Assert.False(oSave.Enabled);
				oWord.Checked = true;
				oSave.PerformClick();

				// Word goes from 1 to 3 on save while Outlook keeps 2 and PowerPoint stays without
				// a key, so only the changed box is written.
				Assert.Equal(3, ReadLoadBehavior(sm_strAddInKeys[3]));
				Assert.Equal(2, ReadLoadBehavior(sm_strAddInKeys[1]));
				Assert.Null(ReadLoadBehavior(sm_strAddInKeys[2]));
				Assert.True(oWord.Checked);
				// After saving, the saved state counts as read, so Save turns off again.
				Assert.False(oSave.Enabled);
			}
		}

		[Fact]
		public void ABoxSetBackToItsReadStateSavesThatState()
		{
			SetLoadBehavior(sm_strAddInKeys[0], 3);
			SetLoadBehavior(sm_strAddInKeys[1], 2);
			using (AdminConsoleForm oForm = StartConsole())
			{
				Select(oForm, "Productivity");
				Control oPanel = Shown(oForm);
				CheckEdit oExcel = Find<CheckEdit>(oPanel, "chkMsExcel");
				// Unchecking and rechecking Excel returns it to its read state of 3 before
				// Outlook, read as 2, is checked.
				oExcel.Checked = false;
				oExcel.Checked = true;
				Find<CheckEdit>(oPanel, "chkMsOutlook").Checked = true;
				Find<SimpleButton>(oPanel, "btnSave").PerformClick();

				// Excel is still 3 after the save and Outlook now holds 3, the value written for a
				// checked box.
				Assert.Equal(3, ReadLoadBehavior(sm_strAddInKeys[0]));
				Assert.Equal(3, ReadLoadBehavior(sm_strAddInKeys[1]));
				Assert.True(oExcel.Checked);
			}
		}

		[Fact]
		public void TheNextStartRestoresTheLastPanelFromTheSettingsFile()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				Select(oForm, "Productivity");
				oForm.Close();
			}

			// A fresh instance reads the file from disk, apart from the shared instance.
			VacApplicationSettings oSaved = new VacApplicationSettings();
			oSaved.LoadSettings();
			Assert.Equal("ProductivityPanel", oSaved.LastUsedTab);

			// The shared instance is put back to AboutPanel, so Productivity showing on the next
			// start proves the start reads the file rather than the value in memory.
			VacApplicationSettings.GetInstance().LastUsedTab = "AboutPanel";
			using (AdminConsoleForm oForm = StartConsole())
			{
				Assert.IsType<AdminConsoleProductivity>(Shown(oForm));
			}
		}

		[Fact]
		public void APanelThatIsNotInTheBuildFallsBackToAbout()
		{
			// No panel of this form answers to this name, so the start falls back to About.
			VacApplicationSettings.GetInstance().LastUsedTab = "DeviceHealthPanel";
			using (AdminConsoleForm oForm = StartConsole())
			{
				Assert.IsType<UserControlAboutBox>(Shown(oForm));
			}
		}

		[Fact]
		public void F1LogsTheMissingHelpPageOfTheShownPanel()
		{
			string strLog = Path.Combine(VacApplicationSettings.GetInstance().LogFilePath, "VAC.log");
			// The length before the test marks where new lines start, so older entries cannot
			// satisfy the check; a missing log counts as empty.
			long nLength = File.Exists(strLog) ? new FileInfo(strLog).Length : 0;
			using (AdminConsoleForm oForm = StartConsole())
			{
				// 0x0100 is WM_KEYDOWN; PreProcessMessage returning true means the form handled F1
				// itself.
				Message oKeyDown = Message.Create(oForm.Handle, 0x0100, (IntPtr)Keys.F1, IntPtr.Zero);
				Assert.True(oForm.PreProcessMessage(ref oKeyDown));
			}

			using (FileStream oStream = File.OpenRead(strLog))
			{
				// Only the bytes written after the saved length are read.
				oStream.Seek(nLength, SeekOrigin.Begin);
				Assert.Contains("VRS_help/c_about.html (context 25617) not found", new StreamReader(oStream).ReadToEnd());
			}
		}

		[Fact]
		public void AnEmptyLogFolderInTheProfileGivesTheDefaultOne()
		{
			// A unique folder name makes sure the text replaced below appears in the profile only
			// where the settings wrote it.
			string strLogs = Path.Combine(Path.GetTempPath(), "vac-logs-" + Guid.NewGuid().ToString("N"));
			VacApplicationSettings oSettings = new VacApplicationSettings();
			string strDefaultLogs = oSettings.LogFilePath;
			oSettings.LogFilePath = strLogs;
			oSettings.SaveSettings();

			// Blanking the folder in the saved file, then loading into the same instance, shows an
			// empty value resets to the default rather than keeping the folder set above.
			File.WriteAllText(m_strProfile, File.ReadAllText(m_strProfile).Replace(strLogs, string.Empty));
			oSettings.LoadSettings();
			Assert.Equal(strDefaultLogs, oSettings.LogFilePath);
		}
	}
}
