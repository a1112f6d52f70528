using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using GaltarixVRS.Common;
using Galtarix.VRS.UI.Tray.Properties;

namespace Galtarix.VRS.UI.Tray
{
	/// <summary>
	/// The VRS icon in the system tray with its tooltip and balloon, and the alerts shown beside it.
	/// The form itself is never shown; it owns the icon and the open alerts.
	/// </summary>
	public class VrsTrayForm : XtraForm
	{
		private const int BALLOON_TIMEOUT = 5000;
		private const int MAX_TOOLTIP_LENGTH = 63;
		private const string ADMIN_CONSOLE = "GaltarixVRSAdministrationConsole.exe";

		private readonly NotifyIcon m_oNotifyIcon = new NotifyIcon();
		private readonly List<Form> m_oAlerts = new List<Form>();

		public VrsTrayForm(string strText, string strTooltip, string strTitle, VrsTrayBalloonTipIconType eIcon)
		{
			Text = strText;
			ShowInTaskbar = false;
			m_oNotifyIcon.Icon = Resources.TrayIcon;
			SetTooltip(strTooltip, strTitle, eIcon);
		}

		public void AddToTray()
		{
			m_oNotifyIcon.Visible = true;
		}

		public void RemoveFromTray()
		{
			m_oNotifyIcon.Visible = false;
		}

		/// <summary>
		/// Sets the icon's tooltip and shows it in a balloon under the title.
		/// </summary>
		public void UpdateTooltip(string strTooltip, string strTitle, VrsTrayBalloonTipIconType eIcon)
		{
			SetTooltip(strTooltip, strTitle, eIcon);
			if (m_oNotifyIcon.Visible)
			{
				m_oNotifyIcon.ShowBalloonTip(BALLOON_TIMEOUT);
			}
		}

		private void SetTooltip(string strTooltip, string strTitle, VrsTrayBalloonTipIconType eIcon)
		{
			// A tray tooltip holds at most 63 characters; the balloon shows the whole text.
			m_oNotifyIcon.Text = strTooltip.Length > MAX_TOOLTIP_LENGTH ? strTooltip.Substring(0, MAX_TOOLTIP_LENGTH) : strTooltip;
			m_oNotifyIcon.BalloonTipText = strTooltip;
			m_oNotifyIcon.BalloonTipTitle = strTitle;
			m_oNotifyIcon.BalloonTipIcon = (ToolTipIcon)eIcon;
		}

		/// <summary>
		/// The DevExpress skins are not to be had here, so the alerts keep the system look.
		/// </summary>
		public void SetThemes(string strSkinName)
		{
		}

		/// <summary>
		/// Shows the message in a window at the bottom right of the screen, with buttons that copy
		/// it and open the Admin Console.
		/// </summary>
		public void ShowAlert(string strTitle, string strMessage)
		{
			XtraForm oAlert = new XtraForm { Text = strTitle, FormBorderStyle = FormBorderStyle.FixedSingle, MaximizeBox = false, MinimizeBox = false, ShowInTaskbar = false,
				TopMost = true, StartPosition = FormStartPosition.Manual, ClientSize = new Size(340, 110) };
			LabelControl oMessage = new LabelControl { Text = strMessage, Dock = DockStyle.Fill, Padding = new Padding(8) };
			FlowLayoutPanel oButtons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
			oButtons.Controls.Add(CreateAlertButton(Resources.alertButton_OpenAdminConsole_Name, Resources.alertButton_OpenAdminConsole_Hint, 140, (sender, e) => OpenAdminConsole(oAlert)));
			oButtons.Controls.Add(CreateAlertButton(Resources.alertButton_CopyMessage_Name, Resources.alertButton_CopyMessage_Hint, 80, (sender, e) => Clipboard.SetText(strMessage)));
			oAlert.Controls.Add(oMessage);
			oAlert.Controls.Add(oButtons);

			Rectangle oArea = Screen.PrimaryScreen.WorkingArea;
			oAlert.Location = new Point(oArea.Right - oAlert.Width, oArea.Bottom - oAlert.Height);
			oAlert.FormClosed += (sender, e) => m_oAlerts.Remove(oAlert);
			m_oAlerts.Add(oAlert);
			oAlert.Show();
		}

		private static SimpleButton CreateAlertButton(string strText, string strHint, int nWidth, EventHandler oClick)
		{
			SimpleButton oButton = new SimpleButton { Text = strText, Size = new Size(nWidth, 26) };
			oButton.SetSuperTip(strHint);
			oButton.Click += oClick;
			return oButton;
		}

		/// <summary>
		/// Starts the Admin Console installed beside this program.
		/// </summary>
		private static void OpenAdminConsole(IWin32Window oOwner)
		{
			string strConsole = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ADMIN_CONSOLE);
			if (!File.Exists(strConsole))
			{
				MsgBox.ShowError(oOwner, Resources.Error_FileDoesNotExist + Environment.NewLine + strConsole, ADMIN_CONSOLE);
				return;
			}
			Process.Start(strConsole);
		}

		/// <summary>
		/// Removes the icon and closes the alerts and this form.
		/// </summary>
		public void Exit()
		{
			RemoveFromTray();
			foreach (Form oAlert in m_oAlerts.ToArray())
			{
				oAlert.Close();
			}
			m_oNotifyIcon.Dispose();
			Close();
			Dispose();
		}
	}
}
