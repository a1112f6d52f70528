/*
 * Tests the console's Licensing panel and its dialogs against the machine's licence store and VRS
 * configuration, which the MachineState base clears before each test and restores after. Panels
 * are reached through the console helpers imported from ConsoleTests. Text and Caption build the
 * expected messages from the licensing assembly's own resources, in the same "caption: text" form
 * that WithDialogs records for each message box. Most tests start a console, open the panel and
 * trigger an action inside WithDialogs, then compare the windows seen and read back the store,
 * configuration or files.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.SAL.Server;
using Galtarix.ValnoRex.KLC;
using Galtarix.VRS.Administration.Console;
using Galtarix.VRS.Administration.Console.Licensing;
using Galtarix.VRS.Administration.Console.Tools;
using Galtarix.VRS.UI.Common.Utilities;
using Xunit;
using static GaltarixVRSAdministrationConsole.Tests.ConsoleTests;

namespace GaltarixVRSAdministrationConsole.Tests
{
	/// <summary>
	/// The Licensing panel as the console joins it. The licensing client holds no licence and
	/// refuses every code, so each activation ends at a refusal.
	/// </summary>
	public class LicensingTests : MachineState
	{
		private static string Text(string strKey)
		{
			// Resources come from the assembly and namespace of UserControlLicensing, so keys are
			// looked up in that namespace's Properties.Resources.
			return Text(typeof(UserControlLicensing), strKey);
		}

		private static string Caption(string strKey)
		{
			// Fills the product name into a caption resource and adds the separator WithDialogs
			// puts between a message box's caption and its text.
			return string.Format(Text(strKey), Text("Galtarix_VRS")) + ": ";
		}

		private static UserControlLicensing ShowLicensing(AdminConsoleForm oForm)
		{
			// Selecting the entry and checking the visible panel's type fail the test if the
			// Licensing entry shows anything else.
			Select(oForm, "Licensing");
			return Assert.IsType<UserControlLicensing>(Shown(oForm));
		}

		private static void Enter(Control oPanel, string strName, string strCompany, string strEmail, string strPart1, string strPart2, string strPart3, string strSerial, string strProductCode)
		{
			// Box names and values pair by position; the three part-number pieces go into separate
			// boxes.
			string[] strBoxes = { "textName", "textCompany", "textEmail", "textPartNumber1", "textPartNumber2", "textPartNumber3", "textSerialNumber", "textProductCode" };
			string[] strValues = { strName, strCompany, strEmail, strPart1, strPart2, strPart3, strSerial, strProductCode };
			for (int i = 0; i < strBoxes.Length; i++)
				Find<TextEdit>(oPanel, strBoxes[i]).Text = strValues[i];
		}

		[Fact]
		public void TheLicensingPanelShowsNoLicenceAndThisMachine()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				// The base class deleted the licence store, so the panel starts with no licence,
				// not in use and with no level.
				Assert.Equal(TheLicenseState.NoLicense, oPanel.CurrentLicenseState.TheLicenseState);
				Assert.False(oPanel.CurrentLicenseState.LicenseInUse);
				Assert.Equal(LicenseLevel.none, oPanel.CurrentLicenseState.ProductLevel);
				Assert.Equal(LicenseMgr.getInstance().GetPublicMachineId(), Find<TextEdit>(oPanel, "textMachineID").Text);
				Assert.Equal(Commons.GetVersionInfo(null), Find<TextEdit>(oPanel, "textVrsVersion").Text);
				Assert.Equal(string.Empty, Find<TextEdit>(oPanel, "textSerialNumber").Text);
			}
		}

		/// <summary>
		/// Each row breaks one field: a blank company, an email with no dot after the @, W15, then
		/// W100 in place of W105, and finally nothing, so the check reaches the product code
		/// ABC123456, which is refused. The first row carries the same refused product code yet
		/// reports the identity error, so Activate checks identity before the product code.
		/// </summary>
		[Theory]
		[InlineData("", "jane@acme.com", "W105", "Error_UserIdentificationIncomplete")]
		[InlineData("Acme", "jane@acme", "W105", "Error_EmailAddressInvalid")]
		[InlineData("Acme", "jane@acme.com", "W15", "Error_LicenseInformationIncomplete")]
		[InlineData("Acme", "jane@acme.com", "W100", "Error_PartNumberNot50")]
		[InlineData("Acme", "jane@acme.com", "W105", "Error_ProductCodeInvalid")]
		public void ActivateChecksTheFieldsAndStopsAtTheProductCode(string strCompany, string strEmail, string strPart2, string strError)
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				Enter(oPanel, "Jane Smith", strCompany, strEmail, "VS", strPart2, "0001", "SN12345", "ABC123456");
				// Starts true so the false asserted below shows the call returned false rather
				// than never running.
				bool bActive = true;
				// The error text takes the Elite product name and the caption the VRS name;
				// exactly one message box is expected.
				string strExpected = Caption("Caption_Activate") + string.Format(Text(strError), Text("Galtarix_VRS_Elite"));
				Assert.Equal(new[] { strExpected }, WithDialogs(() => bActive = oPanel.TryLicenseActivate(this, EventArgs.Empty)));

				Assert.False(bActive);
				Assert.Equal(TheLicenseState.NoLicense, oPanel.CurrentLicenseState.TheLicenseState);
				string strUser, strCompanyStored, strEmailStored;
				bool bOld;
				// The stored user is empty, so a refused activation writes no identity to the
				// store.
				KAdminServices.GetUserIdent(out strUser, out strCompanyStored, out strEmailStored, out bOld);
				Assert.Equal(string.Empty, strUser);
			}
		}

		[Fact]
		public void ManualActivationMeetsTheProductCodeCheckFirst()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				// All identity fields are empty, yet the manual button reports the product code,
				// so this path checks the product code first, unlike Activate.
				Enter(oPanel, "", "", "", "VS", "W105", "0001", "SN12345", "ABC123456");
				Assert.Equal(new[] { Caption("Caption_Activate") + Text("Error_ProductCodeInvalid") },
					WithDialogs(Find<SimpleButton>(oPanel, "simpleButtonManual").PerformClick));
			}
		}

		[Fact]
		public void TheManualActivationDialogWritesTheRequestAndRefusesAPastedCode()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				// Writes the product identity straight to the store, past the panel's checks, and
				// then updates the panel's licence state.
				KAdminServices.SetProductIdent("VS-W105-0001", "SN12345", "ABC123456");
				oPanel.CurrentLicenseState.UpdateLicenseState(false, false, null);
				DialogResult eResult = DialogResult.None;
				// Runs inside the dialog's message loop; each click that shows a message box
				// blocks until the timer answers it with OK, since no further answers are queued.
				Action<Form> oDialog = oManual =>
				{
					Find<SimpleButton>(oManual, "simpleButtonCreate").PerformClick();
					// A padded code is refused as invalid; the next code leads to an email reset
					// for the serial, which the cleared store cannot find.
					Find<TextEdit>(oManual, "textLicenseCode").Text = "  1234-5678-9ABC ";
					Find<SimpleButton>(oManual, "simpleButtonActivate").PerformClick();
					Find<TextEdit>(oManual, "textLicenseCode").Text = "UNVERIFYEMAIL";
					Find<SimpleButton>(oManual, "simpleButtonActivate").PerformClick();
					Find<SimpleButton>(oManual, "simpleButtonCancel").PerformClick();
				};
				// ShowDialog blocks until the handler clicks Cancel; the lambda keeps its result.
				List<string> oSeen = WithDialogs(() => eResult = new ManualActivation(oPanel).ShowDialog(oPanel), oDialog);

				Assert.Equal(DialogResult.Cancel, eResult);
				// The first entry is the manual dialog's own title; the three message boxes follow
				// in click order.
				Assert.Equal(new[]
				{
					"Manual Activation",
					Text("Caption_FileCreated") + ": " + string.Format(Text("Info_FileCreated"), oPanel.CurrentLicenseState.ActivateFile),
					Caption("Caption_LicenseCodeInvalid") + Text("Info_LicenseCodeInvalid"),
					"ResetValidEmail: Email verification not reset: Serial number 'SN12345' was not found.",
				}, oSeen);
				// The request that Create wrote holds key=value lines with the serial and this
				// machine's public id.
				string[] strRequest = File.ReadAllLines(sm_strActivateFile);
				Assert.Contains("SerialNumber=SN12345", strRequest);
				Assert.Contains("MachineID=" + LicenseMgr.getInstance().GetPublicMachineId(), strRequest);
				// No licence code is stored and the product is not registered after the refusals.
				Assert.Equal(string.Empty, KAdminServices.GetLicenseCode());
				Assert.False(KAdminServices.GetRegistered());
			}
		}

		[Fact]
		public void DeactivateWithNoLicenceSaysSo()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				// With no licence the button only reports that nothing is activated, and
				// DeactivateNow returns 0.
				Assert.Equal(new[] { Caption("Caption_Deactivate") + Text("Info_DeactivateNotActivated") },
					WithDialogs(Find<SimpleButton>(oPanel, "simpleButtonDeactivate").PerformClick));
				Assert.Equal(0, oPanel.DeactivateNow());
			}
		}

		[Fact]
		public void JoinServerReportsTheServerUnreachableAndChangesNothing()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				Action<Form> oJoin = oDialog =>
				{
					// Join with an empty name gives the blank-name message; Join with a name that
					// does not answer gives the server error and leaves DialogResult at None, so
					// the dialog stays open until Cancel.
					Find<SimpleButton>(oDialog, "simpleButtonJoin").PerformClick();
					Find<TextEdit>(oDialog, "textServerName").Text = "licserver01";
					Find<SimpleButton>(oDialog, "simpleButtonJoin").PerformClick();
					Assert.Equal(DialogResult.None, oDialog.DialogResult);
					Find<SimpleButton>(oDialog, "simpleButtonCancel").PerformClick();
				};
				string strApplication = Text("ApplicationName") + ": ";
				Assert.Equal(new[]
				{
					"Join License Server",
					strApplication + Text("JoinServer_BlankName"),
					strApplication + string.Format(Text("JoinServer_LicenseServerError"), "The license server licserver01 did not answer."),
				}, WithDialogs(Find<SimpleButton>(oPanel, "simpleButtonServer").PerformClick, oJoin));

				// A failed join leaves the stored and the panel's installation type at Standalone.
				Assert.Equal(InstallationType.Standalone, Commons.GetInstallationType());
				Assert.Equal(InstallationType.Standalone, oPanel.InstallType);
			}
		}

		[Fact]
		public void JoinServerJoinsARunningLicenceServerWhoseClientPingsItAgain()
		{
			HttpChannel oChannel = new HttpChannel(new Hashtable { ["port"] = SALicSvr.DEFAULT_PORT, ["bindTo"] = "127.0.0.1" }, null, null);
			ChannelServices.RegisterChannel(oChannel, false);
			SALicSvr oServer = new SALicSvr();
			oServer.Init(new SALicSvrOptions());
			oServer.Start();
			try
			{
				using (AdminConsoleForm oForm = StartConsole())
				{
					UserControlLicensing oPanel = ShowLicensing(oForm);
					Action<Form> oJoin = oDialog =>
					{
						Find<TextEdit>(oDialog, "textServerName").Text = "127.0.0.1";
						Find<SimpleButton>(oDialog, "simpleButtonJoin").PerformClick();
					};
					string strServerName = null;
					Action<Form> oReopened = oDialog =>
					{
						strServerName = Find<TextEdit>(oDialog, "textServerName").Text;
						Find<SimpleButton>(oDialog, "simpleButtonCancel").PerformClick();
					};
					// Only the dialog title is seen, so the join raised no message box.
					Assert.Equal(new[] { "Join License Server" }, WithDialogs(Find<SimpleButton>(oPanel, "simpleButtonServer").PerformClick, oJoin));
					Assert.Equal(InstallationType.Client, oPanel.InstallType);
					Assert.Equal("127.0.0.1", Commons.GetConfigParamString(Commons.VirtualRescanCategory, "SharedElementServer"));
					// Reopened as a client, the dialog shows the stored server name and no error,
					// so the ping to the running server succeeded.
					Assert.Equal(new[] { "Join License Server" }, WithDialogs(Find<SimpleButton>(oPanel, "simpleButtonServer").PerformClick, oReopened));
					Assert.Equal("127.0.0.1", strServerName);
					Assert.Equal(TheLicenseState.NoLicense, oPanel.CurrentLicenseState.TheLicenseState);
				}
			}
			finally
			{
				// Stopping the server and unregistering the channel free the port for any later
				// test that hosts it.
				oServer.Stop();
				ChannelServices.UnregisterChannel(oChannel);
			}
		}

		[Fact]
		public void AClientPingsItsServerWhenTheDialogOpens()
		{
			// A client with no server configured: opening the dialog first reports the missing
			// server, answered with OK, then shows the dialog, closed with Cancel.
			Commons.SetConfigParamString(Commons.VirtualRescanCategory, "InstallType", "Client");
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				Assert.Equal(InstallationType.Client, oPanel.InstallType);
				Assert.Equal(new[] { Text("ApplicationName") + ": " + string.Format(Text("JoinServer_LicenseServerError"), "No license server is configured."), "Join License Server" },
					WithDialogs(Find<SimpleButton>(oPanel, "simpleButtonServer").PerformClick, Answer(DialogResult.OK), Answer(DialogResult.Cancel)));
			}
		}

		[Theory]
		[InlineData(null, "Enum_InstallationType_Standalone")]
		[InlineData("Server", "Enum_InstallationType_Server")]
		public void TheAboutPanelShowsTheStateTheLicensingPanelComputes(string strInstallType, string strState)
		{
			// A null row writes nothing, leaving the configuration as the base class cleared it.
			if (strInstallType != null)
				Commons.SetConfigParamString(Commons.VirtualRescanCategory, "InstallType", strInstallType);
			using (AdminConsoleForm oForm = StartConsole())
			{
				Control oAbout = Shown(oForm);
				Assert.Equal(Text(strState), Find<LabelControl>(oAbout, "labelStateValue").Text);
				// No licence level is shown in either state.
				Assert.False(Find<LabelControl>(oAbout, "labelLicenseLevel").Visible);
			}
		}

		[Fact]
		public void AnOemNameAloneLicensesNothing()
		{
			// An OEM name alone in the store licenses nothing: the About panel still reads
			// Standalone and the state stays NoLicense.
			KAdminServices.SetOEMName("Canon");
			using (AdminConsoleForm oForm = StartConsole())
			{
				Assert.Equal(Text("Enum_InstallationType_Standalone"), Find<LabelControl>(Shown(oForm), "labelStateValue").Text);
				Assert.Equal(TheLicenseState.NoLicense, ShowLicensing(oForm).CurrentLicenseState.TheLicenseState);
			}
		}

		[Fact]
		public void ClosingWithUnactivatedDataAsksFirst()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				// A typed name counts as data not yet activated.
				Find<TextEdit>(oPanel, "textName").Text = "Jane Smith";
				string strQuestion = Text("ApplicationName") + ": " + Text("Question_LicenseNotActivated");

				// The same question comes each time; Yes keeps the console open and No lets it
				// close.
				Assert.Equal(new[] { strQuestion }, WithDialogs(oForm.Close, Answer(DialogResult.Yes)));
				Assert.True(oForm.Visible);
				Assert.Equal(new[] { strQuestion }, WithDialogs(oForm.Close, Answer(DialogResult.No)));
				Assert.False(oForm.Visible);
			}
		}

		[Fact]
		public void TheIdentityOfAnOldVersionFillsTheEmptyFields()
		{
			// The base class deletes the file but not its folder, which may not exist;
			// CreateDirectory does nothing when it does.
			Directory.CreateDirectory(Path.GetDirectoryName(sm_strMigrationFile));
			File.WriteAllLines(sm_strMigrationFile, new[] { "[OldInfo]", "GraceDays=0", "MachineID=M1", "Name=Old User", "Company=Old Company",
				"Email=old@example.com", "PartNumber=VS-W405-0001", "SerialNumber=OLD1", "ProductCode=X", "Valid=true", "Level=W", "LicenseCode=", "OEM=", "Scanner=", "Dongle=false" });
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				// Identity fields take the old values, while the serial box stays empty even
				// though the file holds OLD1.
				Assert.Equal(new[] { "Old User", "Old Company", "old@example.com", string.Empty },
					new[] { "textName", "textCompany", "textEmail", "textSerialNumber" }.Select(strBox => Find<TextEdit>(oPanel, strBox).Text));
			}
		}

		[Fact]
		public void TheDemoModeSwitchAsksAndFlipsTheSetting()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				UserControlLicensing oPanel = ShowLicensing(oForm);
				string strCaption = Text("Caption_VrsEliteDemoMode") + ": ";
				// Yes answers the question and OK the notice that follows, turning demo mode on.
				Assert.Equal(new[] { strCaption + Text("Question_ToggleDemoMode_On"), strCaption + Text("Info_DemoModeOn") },
					WithDialogs(() => oPanel.ToggleDemoMode(), Answer(DialogResult.Yes)));
				Assert.True(Commons.VRSEliteDemoMode);
				// Answered No, the toggle changes nothing, so the setting stays on.
				WithDialogs(() => oPanel.ToggleDemoMode(), Answer(DialogResult.No));
				Assert.True(Commons.VRSEliteDemoMode);
			}
		}

		[Fact]
		public void The4xLicenceDialogRefusesTheProductCode()
		{
			using (License4x oDialog = new License4x("VS-W405-0001", "OLD1", "abc123", "M1", null))
			{
				Assert.Equal("VS-W405-0001", oDialog.Lic4xPartNumber);
				// The licence code box is hidden for this input.
				Assert.False(Find<TextEdit>(oDialog, "txtLicenseCode").Visible);
				DialogResult eAfterOk = DialogResult.OK;
				Action<Form> oOk = oShown =>
				{
					// The click shows the invalid product code message, which the timer answers
					// with OK; the result read afterwards is None, so the dialog stayed open, and
					// setting Cancel closes it.
					Find<SimpleButton>(oShown, "simpleButtonOK").PerformClick();
					eAfterOk = oShown.DialogResult;
					oShown.DialogResult = DialogResult.Cancel;
				};
				Assert.Equal(new[] { oDialog.Text, Text("Caption_ProductCodeInvalid") + ": " + Text("Error_ProductCodeInvalid") },
					WithDialogs(() => oDialog.ShowDialog(), oOk));
				Assert.Equal(DialogResult.None, eAfterOk);
			}
		}

		[Fact]
		public void TheLicensingUtilitiesReadAddressesPartNumbersAndEnumTexts()
		{
			Assert.True(LicenseUtils.ValidEmailAddress("jane.smith@acme.co.uk"));
			Assert.False(LicenseUtils.ValidEmailAddress("jane@acme"));
			Assert.False(LicenseUtils.ValidEmailAddress(".jane@acme.com"));
			// The letter after "VS-" picks the level: D, W and P map to a level, X gives
			// NoLicense, and "VS-W", with nothing after the letter, also gives NoLicense.
			Assert.Equal(new[] { LicenseLevel.Desktop, LicenseLevel.Workgroup, LicenseLevel.Production, LicenseLevel.NoLicense, LicenseLevel.NoLicense },
				new[] { "VS-D105-0001", "VS-W105-0001", "VS-P105-0001", "VS-X105-0001", "VS-W" }.Select(LicenseUtils.GetPartNumberLevel).ToArray());
			Assert.Equal(Text("Enum_LicenseLevel_Workgroup"), LicenseUtils.GetEnumString(LicenseLevel.Workgroup));
			// Removed comes back as the plain word.
			Assert.Equal("Removed", LicenseUtils.GetEnumString(TheLicenseState.Removed));
		}
	}
}
