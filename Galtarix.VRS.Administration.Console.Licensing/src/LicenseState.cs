using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Runtime.InteropServices;

using DevExpress.Utils.Controls;
using DevExpress.XtraEditors;
using GaltarixVRS.Common;
using Galtarix.ValnoRex.KLC;
using Galtarix.VRS.UI.Common.Utilities;
using Galtarix.VRS.Administration.Console.Tools;
using Galtarix.VRS.Administration.Console.Licensing.Properties;
using Galtarix.CondorCentral;

namespace Galtarix.VRS.Administration.Console.Licensing
{
	public class LicenseState
	{
		private string m_VrsVersion = string.Empty;
		private string m_Scanner = string.Empty;
		private string m_MachineID = string.Empty;
		private string m_OEMName = string.Empty;
		private string m_RegistrationName = string.Empty;
		private string m_RegistrationCode = string.Empty;
		private string m_LicenseCode = string.Empty;
		private string m_DeactivationCode = string.Empty;
		private string m_ActivateFile = string.Empty;
		private string m_DeactivateFile = string.Empty;
		private string m_OldLicenseLevel = string.Empty;
		private string m_OldScannerName = string.Empty;
		private string m_ServerSerialNumber = string.Empty;
		private string m_ServerProductCode = string.Empty;
		private string m_ServerMachineID = string.Empty;
		private string m_LicenseServerAddress = string.Empty;
		private string m_AdminMachineAddress = string.Empty;
		private bool m_Registered = false;
		private bool m_CorporateRegistration = false;
		private bool m_InGracePeriod = false;
		private int m_GraceDaysLeft = 0;
		private int m_RegistrationGraceDaysLeft = 0;
		private bool m_ValidOldLicense = false;
		private bool m_HadDongle = false;
		private bool m_Read4xLicense = false;
		private int m_OldGraceDays = 0;

		private License m_License = new License();
		private LicenseLevel m_ProductLevel = LicenseLevel.none;
		private TheLicenseState m_LicenseState = TheLicenseState.Unknown;
		private TheLicenseState m_InitialState;
		private bool m_LicenseIsOEM;

		#region Public Properties
		public License LicenseData { get { return m_License; } set { m_License = value; } }
		public string UserName { get { return m_License.UserName; } set { m_License.UserName = value; } }
		public string Company { get { return m_License.Company; } set { m_License.Company = value; } }
		public string Email { get { return m_License.Email; } set { m_License.Email = value; } }
		public string PartNumber { get { return m_License.PartNumber; } set { m_License.PartNumber = value; } }
		public string SerialNumber { get { return m_License.SerialNumber; } set { m_License.SerialNumber = value; } }
		public string ProductCode { get { return m_License.ProductCode; } set { m_License.ProductCode = value; } }
		public string VrsVersion { get { return m_VrsVersion; } }
		public string Scanner { get { return m_Scanner; } }
		public string MachineID { get { return m_MachineID; } set { m_MachineID = value; } }
		public string OEMName { get { return m_OEMName; } set { m_OEMName = value; } }
		public string LicenseCode { get { return m_LicenseCode; } set { m_LicenseCode = value; } }
		public LicenseLevel ProductLevel { get { return m_ProductLevel; } }
		public TheLicenseState TheLicenseState { get { return m_LicenseState; } }
		public TheLicenseState InitialState { get { return m_InitialState; } }
		public string DeactivationCode { get { return m_DeactivationCode; } set { m_DeactivationCode = value; } }
		public string RegistrationName { get { return m_RegistrationName; } set { m_RegistrationName = value; } }
		public string RegistrationCode { get { return m_RegistrationCode; } set { m_RegistrationCode = value; } }
		public bool Registered { get { return m_Registered; } }
		public bool CorporateRegistration { get { return m_CorporateRegistration; } }
		public string ActivateFile { get { return m_ActivateFile; } set { m_ActivateFile = value; } }
		public string DeactivateFile { get { return m_DeactivateFile; } set { m_DeactivateFile = value; } }
		public int GraceDaysLeft { get { return m_GraceDaysLeft; } }
		public int RegistrationGraceDaysLeft { get { return m_RegistrationGraceDaysLeft; } }
		/// <summary>
		/// Expired grace still counts as "in grace", so LicenseInUse stays true after expiry until
		/// the state changes.
		/// </summary>
		public bool LicenseInGrace { get { return ((m_LicenseState == TheLicenseState.LicenseInGrace) || (m_LicenseState == TheLicenseState.LicenseInGracePeriodExpired)); } }
		public bool LicenseActive { get { return (m_LicenseState == TheLicenseState.LicenseValid); } }
		public bool LicenseInUse { get { return (LicenseInGrace || LicenseActive); } }
		/// <summary>
		/// Before the first update m_OEMName is empty, so this reports true. Only the default
		/// resource name set by UpdateLicenseState makes it false.
		/// </summary>
		public bool OEMInstalled { get { return (!m_OEMName.Equals(Resources.Galtarix_VRS)); } }
		public bool LicenseIsOEM { get { return m_LicenseIsOEM; } set { m_LicenseIsOEM = value; } }
		public int OldGraceDays { get { return m_OldGraceDays; } set { m_OldGraceDays = value; } }
		public bool ValidOldLicense { get { return m_ValidOldLicense; } set { m_ValidOldLicense = value; } }
		public bool Read4xLicense { get { return m_Read4xLicense; } set { m_Read4xLicense = value; } }
		public string OldLicenseLevel { get { return m_OldLicenseLevel; } set { m_OldLicenseLevel = value; } }
		public string OldScannerName { get { return m_OldScannerName; } set { m_OldScannerName = value; } }
		public bool HadDongle { get { return m_HadDongle; } set { m_HadDongle = value; } }
		public string LicenseServerAddress { set { m_LicenseServerAddress = value; } }
		public string AdminMachineAddress { set { m_AdminMachineAddress = value; } }
		public string ServerSerialNumber { set { m_ServerSerialNumber = value; } }
		public string ServerProductCode { set { m_ServerProductCode = value; } }
		public string ServerMachineID { set { m_ServerMachineID = value; } }
		#endregion

		/// <summary>
		/// Applicaiton startup - store the initial state of the license.
		/// </summary>
		public void SetInitialState()
		{
			// CheckGracePeriod compares against this snapshot to decide whether the grace reminder
			// is new, and it updates the snapshot after showing one.
			m_InitialState = m_LicenseState;
		}

		/// <summary>
		/// Update (if requested) the license state
		/// </summary>
		/// <param name="updateState"></param>
		public void UpdateLicenseState(bool updateState, bool showDialogs, IWin32Window owner)
		{
			//Get the VRS OEM name
			string OEMName = KAdminServices.GetOEMName();

            //Get the product user identification
            KAdminServices.GetUserIdent(out string userName, out string company, out string email, out bool bOldLicense);

            //Get the product identification
            KAdminServices.GetProductIdent(out string partNumber, out string serialNumber, out string productCode);
            m_License = new License(userName, company, email, partNumber, serialNumber, productCode);

			//Get the license code - no OEM check required
			m_LicenseCode = KAdminServices.GetLicenseCode();

			//Get the VRS version
			m_VrsVersion = Commons.GetVersionInfo(OEMName);

			//Check if there's a KEYMAN scanner installed and set the scanner name
			m_Scanner = Commons.GetScannerID();

			//Get the machine ID
			m_MachineID = KAdminServices.GetMachineID();

			//Get the OEM installation information
			m_OEMName = String.IsNullOrEmpty(OEMName) ? Resources.Galtarix_VRS : OEMName;
			// The Condor lookup on the next call overwrites LicenseIsOEM from the OEMLICENSE
			// setting whenever the CentralUI object is running, so this value only survives when
			// that object is unavailable. Keep this assignment before that call.
			m_LicenseIsOEM = OEMInstalled && !String.IsNullOrEmpty(OEMName);

			//Get the OEMLicense status and License level
            GetCondorLicenseLevel(null);

			//No OEM check required for registration
			//Check to see if Galtarix VRS is already registered
			m_Registered = OEMInstalled && KAdminServices.GetRegistered();

			//Check the registration grace period
			m_RegistrationGraceDaysLeft = KAdminServices.GetRegistrationState(out m_RegistrationName, out m_RegistrationCode, out m_CorporateRegistration);

			m_ProductLevel = KAdminServices.GetProductLevel();

			//Make sure the license is OK or in a grace period
			if (updateState)
			{
				//Check if the system is in grace
				m_InGracePeriod = KAdminServices.InGracePeriod();

				//Valid license exists
				if (KAdminServices.ValidLicenseExists())
				{
					m_LicenseState = TheLicenseState.LicenseValid;
					return;
				}

				//In grace period check
				if (m_InGracePeriod)
				{
					m_LicenseState = CheckGracePeriod(showDialogs, owner);
					return;
				}

				if (LicenseIsOEM)
				{
					m_LicenseState = TheLicenseState.LicenseValidOEM;
					return;
				}

				//No valid license exists, so we have to check if this is a Galtarix Capture system
				if (Commons.IsKCInstalled() && (GetCondorLicenseLevel(null) != LicenseLevel.none))
				{
					m_LicenseState = TheLicenseState.RunningOverKCm;
					return;
				}

				if (m_ProductLevel == LicenseLevel.none)
				{
					m_LicenseState = TheLicenseState.NoLicense;
					return;
				}

				//Not in a grace period and no valid license
				m_LicenseState = TheLicenseState.LicenseRequired;
			}
		}

		/// <summary>
		/// Retreive the information required to display the about box
		/// </summary>
        public string[] GetAboutBoxData(InstallationType installType, ICondorAll condorSettings)
        {
            LicenseLevel licLevel;
            bool remoteStation = false;
            // This refreshes the state without dialogs, because the about box must not raise grace
            // reminders.
            UpdateLicenseState(true, false, null);
            // Slot layout: 0 level text, 1 state text, 2 version, 3 scanner, 4 remote flag
            // ("yes"), 5 OEM name, 6 registration name, 7 "P"/"B". Slots left empty are not shown
            // as data.
            string[] data = new string[8] { string.Empty, string.Empty, m_VrsVersion, m_Scanner, string.Empty, string.Empty, string.Empty, string.Empty };
            string licenseLevel = LicenseUtils.GetEnumString(m_ProductLevel);
            string licenseState = LicenseUtils.GetEnumString(m_LicenseState);

            // The interface is resolved once here so every branch below reuses the same COM
            // object, or null.
            if (condorSettings == null) condorSettings = this.GetCondorCentralInterface();

            //Check License state
            // First check License state - determine which product is running - VRS or OEM
            if (LicenseInUse || ((installType == InstallationType.KCFull) && (!Commons.IsKCInstalled()) && (!LicenseIsOEM)))
            {
                if (LicenseInUse)
                {
                    remoteStation = true;
                }
                else //no valid license, and running in remote mode over KCm - get license info from Galtarix Capture
                {
                    licLevel = condorSettings != null ? GetCondorLicenseLevel(condorSettings) : LicenseLevel.none;
                    licenseLevel = LicenseUtils.GetEnumString(licLevel); ;
                    // Any level whose integer value is positive counts as licensed for display.
                    licenseState = (((int)licLevel > 0) ? LicenseUtils.GetEnumString(TheLicenseState.LicenseValid) : LicenseUtils.GetEnumString(TheLicenseState.LicenseRequired));

                    if (OEMInstalled && licLevel == LicenseLevel.none && licenseState == LicenseUtils.GetEnumString(TheLicenseState.LicenseRequired))
                    {
                        data[5] = m_OEMName;
                        data[6] = m_Registered ? m_RegistrationName : Resources.AboutBox_Unregistered ;//"Unregistered";
                        // This relies on LicenseLevel ordering: any level above batch is shown as
                        // "P", and batch or lower as "B".
                        data[7] = ((m_ProductLevel > LicenseLevel.batch) ? "P" : "B");
                    }
                    // A remote station is flagged only when Capture supplied no level.
                    remoteStation = (licLevel == LicenseLevel.none);
                }
            }
            else if (Commons.IsKCInstalled() && (!LicenseIsOEM))//not a remote station, but Galtarix Capture is installed on this machine
            {
                licLevel = (condorSettings != null) ? GetCondorLicenseLevel(condorSettings) : LicenseUtils.GetSecurityManagerLicense();
                licenseLevel = LicenseUtils.GetEnumString(licLevel);
            }
            else if (OEMInstalled && LicenseIsOEM)//OEM in place
            {
                // The Capture value is used only when it is not none. Otherwise the level read
                // earlier from KAdminServices stays.
                if (condorSettings != null)//get a better value from the Capture (is 4x it was not set on the Admin console level - e.g allow stations to run in batch mode)
                {
                    LicenseLevel oemLevel = this.GetCondorLicenseLevel(condorSettings);
                    if (oemLevel != LicenseLevel.none)
                    {
                        licLevel = oemLevel;
                        licenseLevel = LicenseUtils.GetEnumString(licLevel);
                    }
                }
                //About box will show OEM data
                data[5] = m_OEMName;
                data[6] = m_Registered ? m_RegistrationName : Resources.AboutBox_Unregistered;//"Unregistered";
                data[7] = ((m_ProductLevel > LicenseLevel.batch) ? "P" : "B"); 
                remoteStation = true;//No more info needed here            
            }
            else//Not OEM - look for a license - a full VRS is in place
            {
                licLevel = (condorSettings != null) ? GetCondorLicenseLevel(condorSettings) : LicenseUtils.GetSecurityManagerLicense();
                licenseLevel = LicenseUtils.GetEnumString(licLevel);
                // Here the state text is replaced by the installation type text, not the license
                // state.
                licenseState = LicenseUtils.GetEnumString(installType);
            }

            //Update strings in About Box variables (data[]) depending on license level and license state
            data[4] = remoteStation ? "yes" : string.Empty;
            data[0] = licenseLevel;
            //License has grace days left
            if (m_LicenseState == TheLicenseState.LicenseInGrace)
            {
                // In grace, the state text is a format string whose {0} receives the remaining
                // days, e.g. 12 days left gives that text with "12".
                data[1] = string.Format(licenseState, m_GraceDaysLeft.ToString());
            }
            else if (m_LicenseState == TheLicenseState.LicenseValidOEM)
            {
                // For OEM, the same slot's format string receives the OEM name instead.
                data[1] = string.Format(licenseState, m_OEMName);
                if (Commons.VRSEliteDemoMode) data[0] = String.Format("{0} {1}", licenseLevel, Resources.Galtarix_VRS_Elite_Demo);
            }
            else
            {
                data[1] = licenseState;
            }
            return data;
        }

		/// <summary>
		/// Clones a given LicenseState object into this new object.
		/// </summary>
		/// <param name="stateToClone"></param>
		public void Clone(LicenseState stateToClone)
		{
			// Values are copied into the existing License instance, so this object keeps its own
			// License and does not share the other one's.
			m_License.UserName = stateToClone.UserName;
			m_License.Email = stateToClone.Email;
			m_License.Company = stateToClone.Company;
			m_License.PartNumber = stateToClone.PartNumber;
			m_License.SerialNumber = stateToClone.SerialNumber;
			m_License.ProductCode = stateToClone.ProductCode;

			m_VrsVersion = stateToClone.VrsVersion;
			m_Scanner = stateToClone.Scanner;
			m_MachineID = stateToClone.MachineID;
			m_OEMName = stateToClone.OEMName;

			m_RegistrationName = stateToClone.RegistrationName;
			m_RegistrationCode = stateToClone.RegistrationCode;
			m_Registered = stateToClone.Registered;
			m_CorporateRegistration = stateToClone.CorporateRegistration;

			m_LicenseCode = stateToClone.LicenseCode;
			m_DeactivationCode = stateToClone.DeactivationCode;

			m_ProductLevel = stateToClone.ProductLevel;
			m_LicenseState = stateToClone.TheLicenseState;
			m_InitialState = stateToClone.InitialState;
			// The other object's remaining grace days are stored as OldGraceDays. m_GraceDaysLeft
			// itself is not copied.
			m_OldGraceDays = stateToClone.GraceDaysLeft;
			// The clone always starts with Read4xLicense cleared, whatever the source holds.
			m_Read4xLicense = false;
		}

		#region Private Methods
		// Function will check if grace license still might be valid (grace days left)
		//	or if the administrator should be notified that grace has expired
		private TheLicenseState CheckGracePeriod(bool show, IWin32Window owner)
		{
			// The result is NoLicense only when the days are used up and m_InGracePeriod is false.
			// The only caller reaches here with m_InGracePeriod already true.
			TheLicenseState state = TheLicenseState.NoLicense;
			m_GraceDaysLeft = KAdminServices.GetGraceDaysLeft();
			if (m_GraceDaysLeft > 0)
			{
				state = TheLicenseState.LicenseInGrace;

				// The reminder shows when grace state is new compared to the stored initial state,
				// or when the service asks for a reminder. Storing the state below stops repeat
				// dialogs on later refreshes unless the service asks again.
				if (show && (!state.Equals(m_InitialState) || KAdminServices.ActivateReminderNeeded()))
				{
					MsgBox.ShowInformation(owner,
					   string.Format(Resources.Info_ActivateReminder, m_GraceDaysLeft.ToString()),
					   string.Format(Resources.Caption_ActivateReminder, m_OEMName));
					m_InitialState = state;
					// This records that a reminder was shown. The expiry path below turns the
					// reminder off with (false, 0).
					KAdminServices.SetActivateReminder(true, 1);
					Commons.WriteToEventLog("Galtarix VRS Licensing",
						string.Format(Resources.Info_ActivateReminder, m_GraceDaysLeft.ToString()),
						EventLogEntryType.Information);
				}
			}
			else if (m_InGracePeriod)
			{
				// The "notified" flag is persisted only when a dialog is shown, so silent
				// refreshes keep reporting Expired until an update that shows dialogs has warned
				// once. After that warning the state becomes LicenseRequired.
				if (!KAdminServices.GetNotifiedGraceExpired())
				{
					// show once - then stop notifying
					state = TheLicenseState.LicenseInGracePeriodExpired;
					if (show)
					{
						MsgBox.ShowWarning(owner,
						   Resources.Info_GracePeriodExpired,
						   string.Format(Resources.Caption_Activate, m_OEMName));
						KAdminServices.SetNotifiedGraceExpired(true);
						KAdminServices.SetActivateReminder(false, 0);// grace period expired, we should not show the reminder anymore
						Commons.WriteToEventLog("Galtarix VRS Licensing", Resources.Info_GracePeriodExpired, EventLogEntryType.Warning);
					}
				}
				else
				{
					state = TheLicenseState.LicenseRequired;
				}
			}
			return state;
		}
		/// <summary>
		/// Gets the KC license level.
		/// </summary>
		/// <returns></returns>
		private LicenseLevel GetCondorLicenseLevel(ICondorAll condorSettings)
		{
			// A null argument means look up the running CentralUI object. If none is found, the
			// level is none and LicenseIsOEM is left unchanged.
			if (condorSettings == null) condorSettings = this.GetCondorCentralInterface();

			if (condorSettings == null) return LicenseLevel.none;

			// Only 2, 4, 8 and 16 map to a level. Any other value, including 0, gives none.
			int level = (int)condorSettings.GetSetting(eCondor_SettingID.eCondorSetting_LICENSINGCLEVEL, 0, 0);
			// This is a side effect of every level lookup: each call re-decides LicenseIsOEM,
			// including the calls made from UpdateLicenseState and GetAboutBoxData.
			LicenseIsOEM = ((int)condorSettings.GetSetting(eCondor_SettingID.eCondorSetting_OEMLICENSE, 0, 0) == 1);

			switch (level)
			{
				case 2: // batch
					return LicenseLevel.batch;
				case 4: // distributed
					return LicenseLevel.distributed;
				case 8: // enterprise
					return LicenseLevel.enterprise;
				case 16: // evolution
					return LicenseLevel.evolution;
				default:
					return LicenseLevel.none;
			}
		}

		private ICondorAll GetCondorCentralInterface()
		{
			//Return the Condor interface - central/admin
			ICondorAll cInterface = null;
            try
			{
				// The running COM object "CentralUI.CentralUI.1"; there is no COM here, so its managed
				// stand-in is created. Any failure yields null so callers fall back.
				cInterface = new CentralUIClass();
			}

			catch
			{
				cInterface = null;
			}

			return cInterface;
		}
		#endregion
	}
}
