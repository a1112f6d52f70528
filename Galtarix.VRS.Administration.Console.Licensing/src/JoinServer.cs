/*
 * Dialog that points this console at a license server. For a Client install, the constructor pings
 * the current server, fills the read-only serial, product code and machine fields and the editable
 * server name, then copies those values into the parent's license state. The Join handler
 * configures and pings the typed server name. It records that name in the license state and the
 * configuration as a Client install, deactivates any active license, and sets DialogResult to OK
 * only when every step succeeds.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using GaltarixVRS.Common;
using Galtarix.VRS.UI.Common.Utilities;
using P = Galtarix.VRS.Administration.Console.Licensing.Properties;

namespace Galtarix.VRS.Administration.Console.Licensing
{
	public partial class JoinServer : XtraForm
	{
		/// <summary>
		/// Set at the end of the constructor; the Join handler uses it for the license manager, the
		/// license state and the install type.
		/// </summary>
		private UserControlLicensing m_Parent;

		public JoinServer(UserControlLicensing parent)
		{
			InitializeComponent();

			TooltipHelper.SetSuperTip(textSerialNumber, P.Resources.JSSerialNumberTooltip);
			TooltipHelper.SetSuperTip(textProductCode, P.Resources.JSProductCodeTooltip);
			TooltipHelper.SetSuperTip(textMachineID, P.Resources.MachineIDTooltip);
			TooltipHelper.SetSuperTip(textServerName, P.Resources.JSServerNameTooltip);

			// Any other install type skips the ping and leaves both the fields and the license
			// state untouched.
			if (parent.InstallType == InstallationType.Client)
			{
				var savedCursor = Cursor.Current;
				Cursor.Current = Cursors.WaitCursor;
				try
				{
					parent.LicenseManager.PingSalLicenseServer();
					textSerialNumber.Text = parent.LicenseManager.SALicServerSerialNumber;
					textProductCode.Text = parent.LicenseManager.SALicServerProductCode;
					textMachineID.Text = parent.LicenseManager.SALicServerMachineID;
					textServerName.Text = parent.LicenseManager.SALicServerName;
					Cursor.Current = savedCursor;
				}
				catch (Exception ex)
				{
					// There is no finally block, so the cursor is restored separately in the try
					// and catch branches.
					Cursor.Current = savedCursor;
					MsgBox.ShowError(string.Format(P.Resources.JoinServer_LicenseServerError, ex.Message), P.Resources.ApplicationName);
					// The fields are cleared so that the copy below writes empty strings into the
					// license state instead of stale values.
					textSerialNumber.Text = string.Empty;
					textProductCode.Text = string.Empty;
					textMachineID.Text = string.Empty;
					textServerName.Text = string.Empty;
				}

				parent.CurrentLicenseState.ServerSerialNumber = textSerialNumber.Text;
				parent.CurrentLicenseState.ServerProductCode = textProductCode.Text;
				parent.CurrentLicenseState.ServerMachineID = textMachineID.Text;
				parent.CurrentLicenseState.LicenseServerAddress = textServerName.Text;
				parent.CurrentLicenseState.AdminMachineAddress = textServerName.Text;
			}

			m_Parent = parent;
		}

		private void simpleButtonJoin_Click(object sender, EventArgs e)
		{
			var success = true;

			if (string.IsNullOrEmpty(textServerName.Text))
			{
				// A blank name leaves success false, so the dialog stays open.
				MsgBox.ShowWarning(P.Resources.JoinServer_BlankName, P.Resources.ApplicationName);
				success = false;
			}
			else
			{
				var savedCursor = Cursor.Current;
				try
				{
					Cursor.Current = Cursors.WaitCursor;
					var serverName = textServerName.Text.Trim();
					// An exception from the configure or ping call jumps to the catch before any
					// license state or configuration is written.
					var oldServerNames = m_Parent.LicenseManager.ConfigureSalLicenseServer(serverName, null);
					m_Parent.LicenseManager.PingSalLicenseServer();
					Cursor.Current = savedCursor;

					LogManager.GetInstance().Log(this, "Successfully pinged Galtarix license server. Old server name(s): " + string.Join(",", oldServerNames));

					m_Parent.CurrentLicenseState.LicenseServerAddress = serverName;
					m_Parent.CurrentLicenseState.AdminMachineAddress = serverName;

					Commons.SetConfigParamString(Commons.VirtualRescanCategory, "SharedElementServer", serverName);
					Commons.SetConfigParamString(Commons.VirtualRescanCategory, "InstallType", InstallationType.Client.ToString());
					m_Parent.InstallType = InstallationType.Client;

					// Deactivation runs only after the switch to the new server has been saved.
					if (m_Parent.CurrentLicenseState.LicenseActive)
					{
						m_Parent.DoLicenseDeactivation();
					}
				}
				catch (Exception ex)
				{
					Cursor.Current = savedCursor;
					MsgBox.ShowError(string.Format(P.Resources.JoinServer_LicenseServerError, ex.Message), P.Resources.ApplicationName);
					success = false;
				}
			}

			if (success)
			{
				DialogResult = DialogResult.OK;
			}
		}
	}
}
