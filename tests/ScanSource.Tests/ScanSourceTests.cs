/*
 * Drives the scan source through the example scan module's Program.Open under a temporary root.
 * The root's Server and Local folders are set through environment variables, so shared profiles
 * land in Server\SharedScannerProfiles and each source's local profiles in Local\ScannerProfiles.
 * Each test instance saves the VRS folder path from the machine hive and the active profile name
 * from the user hive, then points the folder at an empty test folder and clears the name. Dispose
 * disposes every opened source, writes both values back and deletes the whole root. The tests
 * cover profile naming and dialogs, sharing, reverting, transfer between sites, interrupted
 * shares, the file semaphore and keeping VRS's active profile in step.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Serialization;
using Microsoft.Win32;
using Galtarix.AC_ASBU;
using Galtarix.AscentCapture.ScanSource;
using GaltarixVRSAdministrationConsole.Tests;
using Xunit;

namespace ScanHost.Tests
{
	/// <summary>
	/// The scan source as the example scan module (ScanHost) opens it, on a server and a local folder of
	/// the tests' own. VRS's active profile lives in the machine's registry, so each test keeps it and
	/// puts it back; the folders are emptied after each test.
	/// </summary>
	public class ScanSourceTests : IDisposable
	{
		private const string c_strFolderKey = @"Software\Galtarix\Condor";
		private const string c_strSettingsKey = @"Software\Galtarix\Condor\1.0\Settings";
		/// <summary>
		/// One root per process serves all tests. Dispose deletes it after each test, and the
		/// constructor recreates only the VRS folder, so every other folder starts absent.
		/// </summary>
		private static readonly string sm_strRoot = Path.Combine(Path.GetTempPath(), "ScanSource.Tests." + Guid.NewGuid().ToString("N"));
		private static readonly string sm_strShared = Path.Combine(sm_strRoot, "Server", "SharedScannerProfiles");
		private static readonly string sm_strLocal = Path.Combine(sm_strRoot, "Local", "ScannerProfiles");
		private static readonly string sm_strVRSFolder = Path.Combine(sm_strRoot, "VRS Profiles");
		/// <summary>
		/// Read in field initializers, which run before the constructor overwrites the values, so
		/// Dispose writes back the machine's own settings. A missing value reads as null, and Write
		/// then deletes it again.
		/// </summary>
		private readonly object m_oSavedFolder = Read(Registry.LocalMachine, c_strFolderKey, "Path");
		private readonly object m_oSavedProfile = Read(Registry.CurrentUser, c_strSettingsKey, "Active profile name");
		/// <summary>
		/// Every source a test opens is kept here so Dispose can release it even when an assertion
		/// fails first.
		/// </summary>
		private readonly List<IScanSource> m_oSources = new List<IScanSource>();

		static ScanSourceTests()
		{
			// Set in the static constructor, before any source is opened, so the scan source finds
			// its server and local folders under the test root.
			Environment.SetEnvironmentVariable("GALTARIX_SERVER_PATH", Path.Combine(sm_strRoot, "Server"));
			Environment.SetEnvironmentVariable("GALTARIX_LOCAL_PATH", Path.Combine(sm_strRoot, "Local"));
		}

		public ScanSourceTests()
		{
			Directory.CreateDirectory(sm_strVRSFolder);
			Write(Registry.LocalMachine, c_strFolderKey, "Path", sm_strVRSFolder);
			// An empty active profile name gives each test the same starting state, whatever the
			// previous test selected.
			Write(Registry.CurrentUser, c_strSettingsKey, "Active profile name", "");
		}

		public void Dispose()
		{
			foreach (IScanSource oSource in m_oSources)
				oSource.Dispose();
			Write(Registry.LocalMachine, c_strFolderKey, "Path", m_oSavedFolder);
			Write(Registry.CurrentUser, c_strSettingsKey, "Active profile name", m_oSavedProfile);
			// Removes all profile folders, so the sources the next test opens start with nothing
			// saved.
			Directory.Delete(sm_strRoot, true);
		}

		[Fact]
		public void SelectingSourceAndProfileIsRememberedAndFound()
		{
			IScanSource oSource = Open("Desk: Front");
			// The colon in the source name is percent-escaped in the folder name, and a slash in a
			// profile name is escaped the same way, as the paths asserted below show. The profile
			// path stays empty until a profile is selected.
			string strFolder = Path.Combine(sm_strLocal, "Desk%3A Front");
			Assert.True(Directory.Exists(strFolder));
			Assert.Equal("", oSource.ScanProfilePath);

			oSource.ProfileName = "Mail/Post";
			Assert.Equal(Path.Combine(strFolder, "Mail%2FPost.ini"), oSource.ScanProfilePath);
			Assert.Equal(Path.Combine(strFolder, "Mail%2FPost.cps"), oSource.VRSProfilePath);
			// The profile counts as valid only once both its .ini file and the folder's
			// __ImageAddress__.ini exist.
			Assert.False(oSource.ValidProfileFileExists());
			File.WriteAllText(oSource.ScanProfilePath, "");
			File.WriteAllText(Path.Combine(strFolder, "__ImageAddress__.ini"), "");
			Assert.True(oSource.ValidProfileFileExists());

			// Opening the same source again restores the selected profile under its escaped name,
			// while the list shows it unescaped.
			IScanSource oAgain = Open("Desk: Front");
			Assert.Equal("Mail%2FPost", oAgain.ProfileName);
			Assert.Equal(new[] { "Mail/Post" }, oAgain.GetAvailableProfiles());
			Assert.False(oAgain.SourceProfilesAreShared);
			Assert.False(oAgain.SpecifiedSourceIsModified("Desk: Front"));
		}

		[Fact]
		public void ProfileDialogsSaveLoadAndDelete()
		{
			IScanSource oSource = Open("Dialogs");
			bool bDone = false;
			// The callback types the name into the save dialog and clicks Save;
			// ShowSaveProfileDialog's result is caught in bDone. Dialogs.Run gives back the
			// message texts that the later assertions compare, answered here with Yes.
			Dialogs.Run(() => bDone = oSource.ShowSaveProfileDialog(), DialogResult.Yes, oDialog =>
			{
				Find<TextBox>(oDialog).Text = "Front/Back";
				Find<Button>(oDialog, "Save").PerformClick();
			});
			Assert.True(bDone);
			Assert.Equal("Front%2FBack", oSource.ProfileName);
			// VRS saved its settings as the profile; the scan module writes the scan settings.
			Assert.True(File.Exists(oSource.VRSProfilePath));
			// The scan settings file and a second profile are written by hand, giving the load
			// dialog two entries.
			File.WriteAllText(oSource.ScanProfilePath, "");
			File.WriteAllText(Path.Combine(sm_strLocal, "Dialogs", "Simplex.ini"), "");

			// Saving again under the selected name raises the replace prompt, which is answered
			// Yes.
			List<string> oMessages = Dialogs.Run(() => bDone = oSource.ShowSaveProfileDialog(), DialogResult.Yes, oDialog => Find<Button>(oDialog, "Save").PerformClick());
			Assert.Equal(new[] { "Save Profile - Dialogs: The profile \"Front/Back\" already exists. Do you want to replace it?" }, oMessages);

			Dialogs.Run(() => bDone = oSource.ShowLoadProfileDialog(), DialogResult.Yes, oDialog =>
			{
				// The load list shows names unescaped, in the order asserted.
				Assert.Equal(new[] { "Front/Back", "Simplex" }, Find<ListBox>(oDialog).Items.Cast<string>());
				Find<ListBox>(oDialog).SelectedItem = "Simplex";
				Find<Button>(oDialog, "Load").PerformClick();
			});
			Assert.True(bDone);
			Assert.Equal("Simplex", oSource.ProfileName);

			// Deleting the selected profile after confirming clears ProfileName and leaves only
			// the other profile listed.
			oMessages = Dialogs.Run(() => bDone = oSource.ShowDeleteProfileDialog(), DialogResult.Yes, oDialog => Find<Button>(oDialog, "Delete").PerformClick());
			Assert.True(bDone);
			Assert.Equal(new[] { "Delete Profile - Dialogs: Do you want to delete the profile \"Simplex\"?" }, oMessages);
			Assert.Equal("", oSource.ProfileName);
			Assert.Equal(new[] { "Front/Back" }, oSource.GetAvailableProfiles());

			// Cancel makes the dialog method return false.
			Dialogs.Run(() => bDone = oSource.ShowLoadProfileDialog(), DialogResult.Yes, oDialog => Find<Button>(oDialog, "Cancel").PerformClick());
			Assert.False(bDone);
		}

		[Fact]
		public void AddScannerWithoutScannerConfigurationShowsError()
		{
			// The test root holds no VRS scanner configuration. The add-scanner dialog is
			// therefore reported unavailable, and showing it returns false after one error
			// message.
			IScanSource oSource = Open("Scanner");
			Assert.False(oSource.AddScannerDialogAvailable());
			bool bAdded = true;
			List<string> oMessages = Dialogs.Run(() => bAdded = oSource.ShowAddScannerDialog(), DialogResult.OK);
			Assert.False(bAdded);
			Assert.Equal(new[] { "Add Scanner: The VRS scanner configuration could not be opened. Check that VRS is installed and its folder is set." }, oMessages);
		}

		[Fact]
		public void SharedProfilesAreSeenFromAnotherStationAndNewerOnesPulled()
		{
			IScanSource oStation = Open("Shared");
			oStation.ProfileName = "Front";
			File.WriteAllText(oStation.ScanProfilePath, "front");
			// Before sharing there is no shared copy; SaveProfilesAsShared copies the local
			// profile file, content intact, into the shared folder.
			Assert.False(oStation.SharedProfilesExist());
			Assert.True(oStation.SaveProfilesAsShared());
			Assert.True(oStation.SourceProfilesAreShared);
			Assert.Equal("front", File.ReadAllText(Path.Combine(sm_strShared, "Shared", "Front.ini")));

			// A station that has never used the source
			Directory.Delete(Path.Combine(sm_strLocal, "Shared"), true);
			// With this station's local folder deleted, opening the source pulls in the shared
			// profiles and selects the one found. The source reports as shared and unmodified.
			IScanSource oOther = Open("Shared");
			Assert.True(oOther.SharedProfilesExist());
			Assert.True(oOther.SourceProfilesAreShared);
			Assert.False(oOther.SourceIsModified);
			Assert.Equal(new[] { "Front" }, oOther.GetAvailableProfiles());
			Assert.Equal("Front", oOther.ProfileName);

			// A newer shared copy comes in (as a transfer would bring it) and is pulled on the next selection.
			File.WriteAllText(Path.Combine(sm_strShared, "Shared", "Rear.ini"), "rear");
			// The shared folder's modified time is set a minute ahead of now, so it counts as
			// newer than the local copy, and the next Open pulls in the added Rear profile.
			Assert.True(oOther.SetProfileFolderModifiedDateTime("Shared", DateTime.UtcNow.AddMinutes(1).ToString("u")));
			Assert.Equal(new[] { "Front", "Rear" }, Open("Shared").GetAvailableProfiles().OrderBy(s => s));
		}

		[Fact]
		public void RevertReplacesLocalChangesWithSharedProfiles()
		{
			// Revert overwrites the changed profile with the shared text, drops the local-only
			// profile and writes a Revert.sync file in the source's local folder.
			IScanSource oSource = Shared("Revert", "Front");
			File.WriteAllText(oSource.ScanProfilePath, "changed");
			File.WriteAllText(Path.Combine(sm_strLocal, "Revert", "Local.ini"), "");
			Assert.True(oSource.RevertToSharedProfiles());
			Assert.Equal("Front", File.ReadAllText(oSource.ScanProfilePath));
			Assert.Equal(new[] { "Front" }, oSource.GetAvailableProfiles());
			Assert.True(oSource.SourceProfilesAreShared);
			Assert.True(File.Exists(Path.Combine(sm_strLocal, "Revert", "Revert.sync")));

			// Nothing shared: the local profiles stay.
			IScanSource oLocal = Open("NotShared");
			// With no shared copy of the source, RevertToSharedProfiles still returns true and the
			// local profile remains.
			File.WriteAllText(Path.Combine(sm_strLocal, "NotShared", "Mine.ini"), "");
			Assert.True(oLocal.RevertToSharedProfiles());
			Assert.Equal(new[] { "Mine" }, oLocal.GetAvailableProfiles());
		}

		[Fact]
		public void TransferCopiesFoldersDatesAndTakesOnlyNewerUploads()
		{
			IScanSource oSource = Shared("Transfer", "Front");
			string strTarget = Path.Combine(sm_strRoot, "Upload");
			// Copying the shared folders to a target writes each source folder, plus the same xml
			// that GetSharedProfileXMLString returns.
			Assert.True(oSource.CopySharedProfileFolders(strTarget));
			Assert.True(File.Exists(Path.Combine(strTarget, "Transfer", "Front.ini")));
			Assert.Equal(oSource.GetSharedProfileXMLString(), File.ReadAllText(Path.Combine(strTarget, "SharedProfileMod.xml")));

			// The transfer copy is made beside the shared source folders; a source with no shared
			// folder gives null.
			string strCopy = oSource.CopySourceProfilesForTransfer("Transfer");
			Assert.Equal(sm_strShared, Path.GetDirectoryName(strCopy));
			Assert.True(File.Exists(Path.Combine(strCopy, "Front.ini")));
			Assert.Null(oSource.CopySourceProfilesForTransfer("Missing"));

			Assert.True(oSource.SaveSharedProfileXMLFromString(oSource.GetSharedProfileXMLString(), Path.Combine(sm_strRoot, "Xml")));
			// An empty xml string is refused.
			Assert.False(oSource.SaveSharedProfileXMLFromString("", Path.Combine(sm_strRoot, "Xml")));

			// Times are strings in universal sortable form. A folder with no recorded transfer
			// reads as a fixed default rather than as empty.
			Assert.True(oSource.SetProfileFolderTransferDateTime("Transfer", "2030-05-01 08:00:00Z"));
			Assert.Equal("2030-05-01 08:00:00Z", oSource.GetProfileFolderTransferDateTime("Transfer"));
			Assert.Equal("1601-01-01 00:00:00Z", oSource.GetProfileFolderTransferDateTime("Missing"));
			// Comparison allows one second: 08:00:00 against 08:00:01 compares equal, while
			// 08:00:02 counts as later and gives a negative result.
			Assert.Equal(0, oSource.CompareProfileFolderDateTime("2030-05-01 08:00:00Z", "2030-05-01 08:00:01Z"));
			Assert.True(oSource.CompareProfileFolderDateTime("2030-05-01 08:00:00Z", "2030-05-01 08:00:02Z") < 0);

			// Another site's upload: a new folder is taken, then only an upload more than a second newer.
			Assert.True(oSource.UpdateFromRemote(Upload("Remote", "first", new DateTime(2030, 1, 1, 0, 0, 0, DateTimeKind.Utc))));
			Assert.Equal("first", File.ReadAllText(Path.Combine(sm_strShared, "Remote", "Front.ini")));
			Assert.Equal("2030-01-01 00:00:00Z", oSource.GetProfileFolderModifiedDateTime("Remote"));
			oSource.UpdateFromRemote(Upload("Remote", "same", new DateTime(2030, 1, 1, 0, 0, 1, DateTimeKind.Utc)));
			Assert.Equal("first", File.ReadAllText(Path.Combine(sm_strShared, "Remote", "Front.ini")));
			oSource.UpdateFromRemote(Upload("Remote", "newer", new DateTime(2030, 1, 2, 0, 0, 0, DateTimeKind.Utc)));
			Assert.Equal("newer", File.ReadAllText(Path.Combine(sm_strShared, "Remote", "Front.ini")));
		}

		[Fact]
		public void ReceiveAtSiteThatSharesNoProfilesEndsWithItsResult()
		{
			// The site's configuration turns sharing off; the scan source reads it once a process.
			Directory.CreateDirectory(Path.Combine(sm_strRoot, "Server"));
			// DisableSharingProfiles set to 1 in the server's ACConfig.xml turns sharing off for
			// the site.
			File.WriteAllText(Path.Combine(sm_strRoot, "Server", "ACConfig.xml"), "<ACConfig><ACIServer DisableSharingProfiles=\"1\"/></ACConfig>");
			FieldInfo oSetting = typeof(ScanSource).GetField("sm_nDisableSharingProfiles", BindingFlags.NonPublic | BindingFlags.Static);
			// The static setting is set to -1 before the run and again in finally. The value taken
			// from this test's configuration therefore does not stay cached for later tests in the
			// process.
			oSetting.SetValue(null, -1);
			try
			{
				// Main in Receive mode returns 0 and creates no Remote folder, because the site
				// shares nothing.
				Assert.Equal(0, Program.Main(new[] { "Receive", "receive", Upload("Remote", "first", DateTime.UtcNow) }));
				Assert.False(Directory.Exists(Path.Combine(sm_strShared, "Remote")));
			}
			finally
			{
				oSetting.SetValue(null, -1);
			}
		}

		[Fact]
		public void VRSActiveProfileIsKeptInStep()
		{
			// Through VRSInfo (the example's VRS folder): the profile's folder and name become VRS's.
			IScanSource oSource = Open("Vrs");
			oSource.ProfileName = "Front";
			File.WriteAllText(oSource.ScanProfilePath, "");
			File.WriteAllText(oSource.VRSProfilePath, "");
			// The profile files exist but VRS still points at its own test folder, so the profile
			// needs loading. SetVRSProfile writes the source's local folder and the profile name
			// to the registry, after which it no longer needs loading.
			Assert.True(oSource.VRSProfileNeedsToBeLoaded());
			Assert.True(oSource.SetVRSProfile());
			Assert.Equal(Path.Combine(sm_strLocal, "Vrs"), Read(Registry.LocalMachine, c_strFolderKey, "Path"));
			Assert.Equal("Front", Read(Registry.CurrentUser, c_strSettingsKey, "Active profile name"));
			Assert.False(oSource.VRSProfileNeedsToBeLoaded());

			// Without VRS's folder: the registry, where only the name is set.
			Write(Registry.LocalMachine, c_strFolderKey, "Path", sm_strVRSFolder);
			// Built directly rather than through Program.Open. While the registry folder points
			// elsewhere the profile needs loading, and once the folder matches it does not.
			IScanSource oNoVRS = new ScanSource();
			m_oSources.Add(oNoVRS);
			oNoVRS.SourceName = "Vrs";
			oNoVRS.ProfileName = "Front";
			Assert.True(oNoVRS.VRSProfileNeedsToBeLoaded());
			Write(Registry.LocalMachine, c_strFolderKey, "Path", Path.Combine(sm_strLocal, "Vrs"));
			Assert.False(oNoVRS.VRSProfileNeedsToBeLoaded());
			// After only the name changes, SetVRSProfile updates the active name and leaves the
			// folder path as it was.
			oNoVRS.ProfileName = "Rear";
			Assert.True(oNoVRS.SetVRSProfile());
			Assert.Equal("Rear", Read(Registry.CurrentUser, c_strSettingsKey, "Active profile name"));
			Assert.Equal(Path.Combine(sm_strLocal, "Vrs"), Read(Registry.LocalMachine, c_strFolderKey, "Path"));
		}

		[Fact]
		public void VRSProfileChangeMarksSharedProfilesModifiedWhileConnected()
		{
			// The first source is disposed so the next Open starts a fresh one. It stays in
			// m_oSources and is disposed again by Dispose.
			Shared("Notify", "Front").Dispose();
			// Selected again, the profile is VRS's active one, and the source listens to VRS.
			IScanSource oSource = Open("Notify");
			Assert.True(oSource.SourceProfilesAreShared);

			// While disconnected, a change to the VRS profile file must not mark the source
			// modified; the one-second sleep gives any watcher time to react.
			oSource.DisconnectVRSProfileNotify();
			File.WriteAllText(oSource.VRSProfilePath, "changed by VRS");
			Thread.Sleep(1000);
			Assert.False(oSource.SourceIsModified);

			// Connecting twice in a row must not fail, like the double Dispose below. After the
			// file changes, the source becomes modified within five seconds and stops counting as
			// shared.
			oSource.ConnectVRSProfileNotify();
			oSource.ConnectVRSProfileNotify();
			File.WriteAllText(oSource.VRSProfilePath, "changed again");
			Assert.True(SpinWait.SpinUntil(() => oSource.SourceIsModified, 5000));
			Assert.False(oSource.SourceProfilesAreShared);
			Assert.True(oSource.SpecifiedSourceIsModified("Notify"));
			oSource.Dispose();
			oSource.Dispose();
		}

		[Fact]
		public void BusySemaphoreStopsSharingAndTransfer()
		{
			IScanSource oSource = Open("Busy");
			oSource.ProfileName = "Front";
			File.WriteAllText(oSource.ScanProfilePath, "");
			// A second semaphore on the shared folder, seized first, stands for another process.
			// While it is held, sharing fails and the modified time reads as empty. Once it is
			// released, no folder has been left behind and sharing succeeds.
			using (KdoFileSemaphore oOtherHolder = new KdoFileSemaphore(sm_strShared))
			{
				Assert.True(oOtherHolder.Seize());
				Assert.False(oSource.SaveProfilesAsShared());
				Assert.Equal("", oSource.GetProfileFolderModifiedDateTime("Busy"));
			}
			Assert.False(Directory.Exists(Path.Combine(sm_strShared, "Busy")));
			Assert.True(oSource.SaveProfilesAsShared());
		}

		[Fact]
		public void InterruptedShareIsCompletedOrCleanedUp()
		{
			IScanSource oSource = Shared("Crash", "Front");
			string strFolder = Path.Combine(sm_strShared, "Crash");
			string strXml = Path.Combine(sm_strShared, "SharedProfileMod.xml");

			// Stopped after the new folder and xml were written: the swap is completed.
			Directory.CreateDirectory(strFolder + ".update");
			// A .update folder and a .update copy of the xml stand for a share stopped after both
			// were written. The next CopySharedProfileFolder finishes the swap, so the folder
			// holds only the new file and both .update items are gone.
			File.WriteAllText(Path.Combine(strFolder + ".update", "New.ini"), "");
			File.Copy(strXml, strXml + ".update");
			Assert.True(oSource.CopySharedProfileFolder("Crash", Path.Combine(sm_strRoot, "Target"), false));
			Assert.Equal(new[] { "New.ini" }, Directory.GetFiles(strFolder).Select(Path.GetFileName));
			Assert.False(Directory.Exists(strFolder + ".update"));
			Assert.False(File.Exists(strXml + ".update"));

			// Stopped with the old folder parked: it is put back, and a lone new xml is dropped.
			Directory.Move(strFolder, strFolder + ".save");
			// With the old folder parked as .save and no .update folder present, the .save folder
			// is moved back and the lone xml copy is deleted.
			File.Copy(strXml, strXml + ".update");
			Assert.True(oSource.CopySharedProfileFolder("", Path.Combine(sm_strRoot, "Target"), true));
			Assert.True(File.Exists(Path.Combine(strFolder, "New.ini")));
			Assert.False(Directory.Exists(strFolder + ".save"));
			Assert.False(File.Exists(strXml + ".update"));
		}

		[Fact]
		public void MissingSharedFoldersAreSkippedAndForgotten()
		{
			// Of two shared sources, Gone's folder is deleted outside the scan source. Copying the
			// folders skips it, while the xml still lists it.
			IScanSource oSource = Shared("Kept", "Front");
			Shared("Gone", "Front").Dispose();
			Directory.Delete(Path.Combine(sm_strShared, "Gone"), true);

			string strTarget = Path.Combine(sm_strRoot, "Target");
			Assert.True(oSource.CopySharedProfileFolders(strTarget));
			Assert.Equal(new[] { "Kept" }, Directory.GetDirectories(strTarget).Select(Path.GetFileName));
			Assert.Contains("Gone", oSource.GetSharedProfileXMLString());

			// The source's own folder missing with nothing to restore: its entry goes.
			IScanSource oGone = Open("Gone");
			Assert.False(oGone.SharedProfilesExist());
			Assert.True(oGone.CopySharedProfileFolder("", strTarget, false));
			Assert.DoesNotContain("Gone", oSource.GetSharedProfileXMLString());

			Directory.Delete(Path.Combine(sm_strShared, "Kept"), true);
			// With no shared folder left, the copy reports false.
			Assert.False(oSource.CopySharedProfileFolders(Path.Combine(sm_strRoot, "Empty")));
		}

		private IScanSource Open(string strSource)
		{
			// Opens the source as the scan module does and records it so Dispose releases it.
			IScanSource oSource = Program.Open(strSource);
			m_oSources.Add(oSource);
			return oSource;
		}

		/// <summary>
		/// A source whose one profile (text: its name) is shared, selected.
		/// </summary>
		private IScanSource Shared(string strSource, string strProfile)
		{
			// Selects the profile, writes the profile's name as the file's text so tests can tell
			// the shared copy by its content, and shares it.
			IScanSource oSource = Open(strSource);
			oSource.ProfileName = strProfile;
			File.WriteAllText(oSource.ScanProfilePath, strProfile);
			Assert.True(oSource.SaveProfilesAsShared());
			return oSource;
		}

		/// <summary>
		/// An upload folder as another site's transfer leaves it: the folder with one profile and the xml
		/// listing it under that site's path.
		/// </summary>
		private static string Upload(string strFolder, string strText, DateTime dtModified)
		{
			// A new folder per call, so repeated uploads within one test do not overwrite each
			// other.
			string strUpload = Path.Combine(sm_strRoot, "Remote" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(Path.Combine(strUpload, strFolder));
			File.WriteAllText(Path.Combine(strUpload, strFolder, "Front.ini"), strText);
			SharedProfileFolders oFolders = new SharedProfileFolders();
			// The xml entry uses another site's path ending in the folder name. The transfer test
			// shows UpdateFromRemote applying it to the local Remote folder.
			oFolders.SetDateTime("/othersite/SharedScannerProfiles/" + strFolder, dtModified);
			using (StreamWriter oWriter = new StreamWriter(Path.Combine(strUpload, "SharedProfileMod.xml")))
				new XmlSerializer(typeof(SharedProfileFolders)).Serialize(oWriter, oFolders);
			return strUpload;
		}

		private static T Find<T>(Control oParent, string strText = null) where T : Control
		{
			// Returns the first direct child of the given type, filtered by caption when one is
			// given; First throws if none matches.
			return oParent.Controls.OfType<T>().First(oControl => strText == null || oControl.Text == strText);
		}

		private static object Read(RegistryKey oRoot, string strKey, string strName)
		{
			// A missing key reads as null, the same as a missing value.
			using (RegistryKey oKey = oRoot.OpenSubKey(strKey))
				return oKey == null ? null : oKey.GetValue(strName);
		}

		private static void Write(RegistryKey oRoot, string strKey, string strName, object oValue)
		{
			using (RegistryKey oKey = oRoot.CreateSubKey(strKey))
			{
				// Null deletes the value, with no error if it is absent, so writing back a setting
				// that did not exist leaves it absent.
				if (oValue == null)
					oKey.DeleteValue(strName, false);
				else
					oKey.SetValue(strName, oValue);
			}
		}
	}
}
