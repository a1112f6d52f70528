/*
 * Exercises the tray manager singleton through its public calls and checks the effects on its
 * private notify icon and on open alert forms, then checks that tray help writes a not-found line
 * to the log for each topic's page. Both tests restore shared state in finally blocks: the first
 * disposes whatever manager is current, the second puts the log file path back.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.VRS.UI.Common.Utilities;
using Galtarix.VRS.UI.Tray;
using Xunit;
using static GaltarixVRSAdministrationConsole.Tests.ConsoleTests;

namespace GaltarixVRSAdministrationConsole.Tests
{
	/// <summary>
	/// The tray manager (011) as the VRS scan runtime uses it.
	/// </summary>
	public class TrayTests : MachineState
	{
		/// <summary>
		/// Reads a private instance field by reflection; a wrong name makes GetField return null
		/// and the call throw, so a renamed field shows up as a failure here.
		/// </summary>
		private static T Field<T>(object oOwner, string strName)
		{
			return (T)oOwner.GetType().GetField(strName, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(oOwner);
		}

		[Fact]
		public void TheTrayNamesTheProductFromTheLicenceAndShowsIconTooltipAndAlert()
		{
			VrsTrayManager oTray = VrsTrayManager.Instance;
			try
			{
				// No licence, so no OEM brand: the tray names the product Elite.
				Assert.Equal("Galtarix VRS Elite", oTray.ProductName);
				// The icon is reached through the tray form's private field, because visibility,
				// tooltip text and balloon settings can only be observed on the NotifyIcon itself.
				NotifyIcon oIcon = Field<NotifyIcon>(Field<VrsTrayForm>(oTray, "_vrsTrayForm"), "m_oNotifyIcon");
				oTray.ShowVrsTray();
				Assert.True(oIcon.Visible);
				oTray.UpdateVrsTrayTooltip("Scanning with profile Default", "Galtarix VRS", VrsTrayBalloonTipIconType.Warning);
				Assert.Equal(new object[] { "Scanning with profile Default", "Galtarix VRS", ToolTipIcon.Warning }, new object[] { oIcon.Text, oIcon.BalloonTipTitle, oIcon.BalloonTipIcon });

				oTray.ShowAlert("Scanner", "Paper jam");
				// The alert is found among all open forms by its caption, which is the title
				// passed to ShowAlert; Single fails if none or more than one is open.
				Form oAlert = Application.OpenForms.Cast<Form>().Single(oForm => oForm.Text == "Scanner");
				Assert.Equal("Paper jam", oAlert.Controls.OfType<LabelControl>().Single().Text);
				oAlert.Controls.OfType<FlowLayoutPanel>().Single().Controls.OfType<SimpleButton>().Single(oButton => oButton.Text == "Copy").PerformClick();
				Assert.Equal("Paper jam", Clipboard.GetText());

				oTray.HideVrsTray();
				Assert.False(oIcon.Visible);
				oTray.Dispose();
				Assert.Empty(Application.OpenForms.Cast<Form>().Where(oForm => oForm.Text == "Scanner"));
				// Dispose drops the singleton, so the next read of Instance builds a new manager.
				Assert.NotSame(oTray, VrsTrayManager.Instance);
			}
			finally
			{
				// Disposes the manager that Instance now returns, so a failed assertion above
				// still leaves no tray icon or alert behind for other tests.
				VrsTrayManager.Instance.Dispose();
			}
		}

		[Fact]
		public void TrayHelpLogsTheMissingPageOfItsTopic()
		{
			LogManager oLog = LogManager.GetInstance();
			string strSavedLog = oLog.LogFile;
			// A fresh temp log for each run means the Contains checks below see only lines written
			// by these two calls.
			oLog.LogFile = Path.Combine(Path.GetTempPath(), "vrs-tray-" + Guid.NewGuid().ToString("N") + ".log");
			try
			{
				VIVHelpManager.GetInstance().ShowHelp(VivHelpTopic.ImageQuality, null);
				VIVHelpManager.GetInstance().ShowHelp(VivHelpTopic.MainHelp, null);
				string strLog = File.ReadAllText(oLog.LogFile);
				Assert.Contains("VRS_help/c_imagequalitytab.html (context 25619) not found", strLog);
				Assert.Contains("VRS_help/c_welcome.html (context 25607) not found", strLog);
			}
			finally
			{
				File.Delete(oLog.LogFile);
				oLog.LogFile = strSavedLog;
			}
		}
	}
}
