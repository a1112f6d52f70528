/*
 * A licensing panel for an administration console that collects user and license details,
 * validates them locally, and activates or deactivates the product through an activation server.
 * When the server cannot be reached, it falls back to writing activation or deactivation files.
 * Entered text is gathered into a License object and checked by AllFieldsEntered and
 * ValidProductCode, and upgrade part numbers also go through CheckForValidUpgrade. The accepted
 * values are then written through KAdminServices before the server is called. The shared
 * m_LicenseState is refreshed with UpdateLicenseState around each step, while m_OldLicenseState
 * holds migration data from an earlier installation. The two constructors with an out array never
 * call InitializeComponent and only produce about-box strings.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

using DevExpress.Utils;
using DevExpress.XtraEditors;

using Galtarix;
using Galtarix.VRS.UI.Common.Utilities;
using GaltarixVRS.Common;
using Galtarix.ValnoRex.KLC;
using Galtarix.ValnoRex.KLC.com.galtarix.activate;
using GaltarixVRS.AdminConsoleTools;
using Galtarix.ValnoRex;
using ICondorAll = Galtarix.CondorCentral.ICondorAll;


namespace Galtarix.VRS.Administration.Console.Licensing
{
	/// <summary>
	/// Summary description for UserControlLicensing.
	/// </summary>
	public class UserControlLicensing : DevExpress.XtraEditors.XtraUserControl
	{
		/// <summary>
		/// Callback the host assigns. It is invoked, when not null, at the end of the Activate,
		/// Deactivate and manual activation handlers so the host can react to the changed license
		/// state.
		/// </summary>
		public SetPanelAccess setPanelAccess;

        /// <summary>
        /// Current license state shared by every handler. It is refreshed with UpdateLicenseState
        /// before and after each server action, and it supplies the values loaded into the text
        /// boxes when the control becomes visible.
        /// </summary>
        private LicenseState m_LicenseState = new LicenseState();
        /// <summary>
        /// License data from an earlier installation, filled by ReadOldLicenseInfo either from the
        /// migration data file or as a copy of m_LicenseState. Its Read4xLicense flag keeps the
        /// file from being read twice, and the activation handlers clear it once an upgrade level
        /// has been written.
        /// </summary>
        private LicenseState m_OldLicenseState = new LicenseState();

        /// <summary>
        /// Created only by the default constructor in running mode outside the designer, so every
        /// method that calls the server relies on that constructor having run in that mode.
        /// </summary>
        private VRSActivationServerInterface m_ActivationServer;
        /// <summary>
        /// Obtained through getInstance, so all instances of this control share the same manager.
        /// </summary>
        private LicenseMgr m_LicenseMgr = LicenseMgr.getInstance();

        private InstallationType m_InstallType;

        /// <summary>
        /// Cleared whenever the success message is shown or a license is deactivated. While it is
        /// still set, closing the dialog with an active license shows the success message, and
        /// DoActivate skips its confirmation for the same serial number.
        /// </summary>
        private bool m_ShowSuccessOnExit;

        private const int MIN_ASCII = 32;
        private const int MAX_ASCII = 126;

        /// <summary>
        /// On build 4571 resizing control with on VisibleChanged caused double resizing
        /// </summary>
        bool m_bResizerOnce = false;

        /// <summary>
        /// Win32 INI reader used only by GetIniString.
        /// </summary>
        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);

		/// <summary>
		/// Designer container that owns the tooltip controller; Dispose releases it.
		/// </summary>
		private System.ComponentModel.IContainer components;
        private DevExpress.XtraEditors.GroupControl groupUserIdentification;
        private DevExpress.XtraEditors.LabelControl labelEmail;
        private DevExpress.XtraEditors.LabelControl labelCompany;
        private DevExpress.XtraEditors.LabelControl labelName;
        private DevExpress.XtraEditors.TextEdit textCompany;
        private DevExpress.XtraEditors.TextEdit textEmail;
        private DevExpress.XtraEditors.TextEdit textName;
        private DevExpress.XtraEditors.GroupControl groupLicenseInformation;
        private DevExpress.XtraEditors.TextEdit textProductCode;
        private DevExpress.XtraEditors.TextEdit textSerialNumber;
        private DevExpress.XtraEditors.LabelControl labelProductCode;
        private DevExpress.XtraEditors.LabelControl labelSerialNumber;
        private DevExpress.XtraEditors.SimpleButton simpleButtonManual;
        private DevExpress.XtraEditors.SimpleButton simpleButtonActivate;
        private DevExpress.XtraEditors.GroupControl groupProductIdent;
        private DevExpress.XtraEditors.TextEdit textMachineID;
        private DevExpress.XtraEditors.TextEdit textVrsVersion;
        private DevExpress.XtraEditors.TextEdit textScanner;
        private DevExpress.XtraEditors.LabelControl labelMachineID;
        private DevExpress.XtraEditors.LabelControl labelScanner;
        private DevExpress.XtraEditors.LabelControl labelVrsVersion;
        private DevExpress.XtraEditors.SimpleButton simpleButtonDeactivate;
        private DevExpress.XtraEditors.TextEdit textPartNumber1;
        private DevExpress.XtraEditors.LabelControl labelPartNumber;
        private DevExpress.XtraEditors.SimpleButton simpleButtonServer;
        private ToolTipController toolTipLicensing;
        private TextEdit textPartNumber3;
        private TextEdit textPartNumber2;
        private LabelControl labelControlPartNumberHyphen2;
        private LabelControl labelControlPartNumberHyphen1;

        /// <summary>
        /// Default constructor called by Admin Console.
        /// </summary>
        public UserControlLicensing()
		{
			// InitializeComponent must run first because the tooltip calls below attach to
			// controls it creates; the size is logged before and after setup.
			InitializeComponent();
            VacUtility.AdminLogMethodEnter("UserControlLicensing()");
            VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);

            // The server object and the license state are set up only at run time, so the designer
            // can host the control without touching licensing services; tooltips are applied
            // either way.
            if (VacUtility.IsAdminConsoleInRunningMode() && !this.DesignMode)
            {
                m_ActivationServer = new VRSActivationServerInterface();
                // The public machine ID is handed to KAdminServices before the license state is
                // read, so the state reflects this machine.
                KAdminServices.SetMachineID(m_LicenseMgr.GetPublicMachineId());
                Commons.IsKCInstalled();
                m_LicenseState.UpdateLicenseState(true, false, this);
                // UpdateLicenseState fills the state first, and SetInitialState then works from
                // those values.
                m_LicenseState.SetInitialState();
            }
            // Each editor and button gets a super tip from resources, which works because the
            // designer assigned toolTipLicensing to each of them.
            TooltipHelper.SetSuperTip(textName, Properties.Resources.UINameTooltip);
            TooltipHelper.SetSuperTip(textCompany, Properties.Resources.UICompanyTooltip);
            TooltipHelper.SetSuperTip(textEmail, Properties.Resources.UIEmailTooltip);

            TooltipHelper.SetSuperTip(textVrsVersion, Properties.Resources.PIVrsVersionTooltip);
            TooltipHelper.SetSuperTip(textScanner, Properties.Resources.PIScannerTooltip);
            TooltipHelper.SetSuperTip(textMachineID, Properties.Resources.PIMachineIDTooltip);

            TooltipHelper.SetSuperTip(textPartNumber1, Properties.Resources.LIPart1Tooltip);
            TooltipHelper.SetSuperTip(textPartNumber2, Properties.Resources.LIPart2Tooltip);
            TooltipHelper.SetSuperTip(textPartNumber3, Properties.Resources.LIPart3Tooltip);
            TooltipHelper.SetSuperTip(textSerialNumber, Properties.Resources.LISerialNumberTooltip);
            TooltipHelper.SetSuperTip(textProductCode, Properties.Resources.LIProductCodeTooltip);

            TooltipHelper.SetSuperTip(simpleButtonActivate, Properties.Resources.ActivateTooltip);
            TooltipHelper.SetSuperTip(simpleButtonDeactivate, Properties.Resources.DeActivateTooltip);
            TooltipHelper.SetSuperTip(simpleButtonManual, Properties.Resources.ManualActivateTooltip);
            TooltipHelper.SetSuperTip(simpleButtonServer, Properties.Resources.ServerTooltip);
            VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
            VacUtility.AdminLogMethodExit("UserControlLicensing()");
        }

        /// <summary>
        /// Temporary constructor for getting the about box info
        /// </summary>
        public UserControlLicensing(out string[] aboutBoxData)
        {
            // No InitializeComponent call is made here, so the instance has no child controls and
            // exists only to return about-box strings. Unlike the other about-box constructor,
            // IsKCInstalled runs outside the running-mode check, and the settings argument is
            // passed as null.
            if (VacUtility.IsAdminConsoleInRunningMode() && !this.DesignMode)
            {
                KAdminServices.SetMachineID(m_LicenseMgr.GetPublicMachineId());
            }
            Commons.IsKCInstalled();
            aboutBoxData = m_LicenseState.GetAboutBoxData(Commons.GetInstallationType(), null);
        }

        /// <summary>
        /// Constructor for getting the about box info with the given settings
        /// </summary>
        public UserControlLicensing(out string[] aboutBoxData, ICondorAll condorSettings)
        {
            // Outside running mode, or under the designer, the out array is empty rather than
            // null, so callers can loop over it without a null check.
            if (VacUtility.IsAdminConsoleInRunningMode() && !this.DesignMode)
            {
                KAdminServices.SetMachineID(m_LicenseMgr.GetPublicMachineId());
                Commons.IsKCInstalled();
                aboutBoxData = m_LicenseState.GetAboutBoxData(Commons.GetInstallationType(), condorSettings);
                return;
            }
            aboutBoxData = new string[0];
        }

        #region Public Properties

        /// <summary>
        /// CurrentLicenseState
        /// </summary>
        public LicenseState CurrentLicenseState { get { return m_LicenseState; } }

        /// <summary>
        /// LicenseManager
        /// </summary>
        public LicenseMgr LicenseManager { get { return m_LicenseMgr; } }

        /// <summary>
        /// InstallType
        /// </summary>
        public InstallationType InstallType { get { return m_InstallType; } set { m_InstallType = value; } }

        /// <summary>
        /// ShowSuccessOnExit
        /// </summary>
        public bool ShowSuccessOnExit { get { return m_ShowSuccessOnExit; } }

        /// <summary>
        /// OEMOnlyInstall
        /// </summary>
        public bool OEMOnlyInstall
        {
            // True when an OEM edition is installed but no license is in use; for example,
            // OEMInstalled true with LicenseInUse false gives true. CheckForValidUpgrade uses it
            // to require a recognised OEM name.
            get { return (m_LicenseState.OEMInstalled && !m_LicenseState.LicenseInUse); }
        }

        /// <summary>
        /// OEMUpgrade
        /// </summary>
        public bool OEMUpgrade
        {
            // True when an OEM edition is installed and either the license is active or
            // KAdminServices reports a grace period. It switches messages to upgrade wording and
            // makes ShowActivationSuccess run device health registration.
            get { return (m_LicenseState.OEMInstalled && (m_LicenseState.LicenseActive || KAdminServices.InGracePeriod())); }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// ResetIsValidEmail
        /// </summary>
        public void ResetValidEmail()
        {
            // Asks the server to reset email verification for the current serial number and email.
            // On failure, the server's error text is shown when present; otherwise the enum name
            // is shown.
            string errString = String.Empty;
            ValnoRex.KLC.com.galtarix.activate.LicError err = m_ActivationServer.ResetIsValidEmail(m_LicenseState.SerialNumber, m_LicenseState.Email, out errString);
            if (err == LicError.LERR_SUCCESS)
            {
                MsgBox.ShowInformation(this, "Email verification reset", "ResetValidEmail");
            }
            else if (!String.IsNullOrEmpty(errString))
            {
                MsgBox.ShowError(this, "Email verification not reset: " + errString, "ResetValidEmail");
            }
            else
            {
                MsgBox.ShowError(this, "Email verification not reset: " + err.ToString(), "ResetValidEmail");
            }
        }

        /// <summary>
        /// Deactivate this computer
        /// </summary>
        public int DeactivateNow()
        {
            // Returns 0 on success or when there is nothing to deactivate, and -1 when the server
            // reports an error or any step throws. No dialogs are shown here, unlike
            // DoLicenseDeactivation.
            int deactivate = 0;
            if (KAdminServices.ValidLicenseExists())
            {
                try
                {
                    // Must update state here to be sure the deactivation file is correct
                    m_LicenseState.UpdateLicenseState(false, false, this);
                    // The deactivation code is derived from the current license code and stored in
                    // state before the file is written, so the file and the server request carry
                    // the same code.
                    m_LicenseState.DeactivationCode = KAdminServices.GetDeactivationCode(m_LicenseState.LicenseCode);
                    GenerateDeactivateFile(true);
                    string licError = String.Empty;
                    ValnoRex.KLC.com.galtarix.activate.LicError err = m_ActivationServer.DectivateLicense(m_LicenseState.SerialNumber,
                        m_LicenseState.DeactivationCode, m_LicenseState.OEMName, out licError);
                    // A server error only changes the return value; the local license is still
                    // removed by the next step.
                    if (err != LicError.LERR_SUCCESS)
                    {
                        deactivate = -1;
                    }
                    KAdminServices.DeactivateLicense();
                    // The state is refreshed after local removal so callers see the license as
                    // gone.
                    m_LicenseState.UpdateLicenseState(true, false, this);
                }
                catch (Exception)
                {
                    deactivate = -1;
                }
            }
            else if (!String.IsNullOrEmpty(KAdminServices.GetOEMName()))
            {
                // With no valid license but an OEM name still stored, the name is cleared and 0 is
                // returned.
                KAdminServices.SetOEMName(String.Empty);
            }
            return deactivate;
        }

        /// <summary>
        /// DoLicenseDeactivation
        /// </summary>
        public void DoLicenseDeactivation()
        {
            // There are three outcomes. An active license is removed on the server and then
            // locally. If the connection fails, a deactivation file is written and the user may
            // remove the license locally. Any license that is not active is removed locally at
            // once, without a server call.
            if (m_LicenseState.LicenseActive)
            {
                string errString = String.Empty;
                m_LicenseState.DeactivationCode = KAdminServices.GetDeactivationCode(m_LicenseState.LicenseCode);
                ValnoRex.KLC.com.galtarix.activate.LicError err = m_ActivationServer.DectivateLicense(m_LicenseState.SerialNumber,
                    m_LicenseState.DeactivationCode, m_LicenseState.OEMName, out errString);
                if (err == LicError.LERR_SUCCESS)
                {
                    KAdminServices.DeactivateLicense();
                    // The cached license code is cleared to match the local removal, and the
                    // pending-success flag is dropped so closing the dialog shows no activation
                    // message.
                    m_LicenseState.LicenseCode = String.Empty;
                    m_ShowSuccessOnExit = false;
                    // OEM installs report the upgrade as removed, using a fixed product name from
                    // resources, while other installs name the product level; the same choice
                    // picks the caption.
                    String bodyText = m_LicenseState.OEMInstalled ? 
                        String.Format(Properties.Resources.Info_UpgradeDeactivated, Properties.Resources.Galtarix_VRS_Elite) :
                        String.Format(Properties.Resources.Info_LicenseDeactivated, LicenseUtils.GetEnumString(m_LicenseState.ProductLevel));
                    String badyCaption = m_LicenseState.OEMInstalled ?
                        String.Format(Properties.Resources.Caption_Deactivation, Properties.Resources.Galtarix_VRS_Elite) :
                        String.Format(Properties.Resources.Caption_Deactivation, m_LicenseState.OEMName);
                    MsgBox.ShowInformation(this, bodyText, badyCaption);
                    // Every outcome shown to the user is also written to the application event log
                    // with a matching entry type.
                    Commons.WriteToEventLog("Galtarix VRS Licensing", bodyText, EventLogEntryType.Information);
                }
                else
                {
                    string errMessage = string.Empty;
                    string errMessageCaption = string.Empty;
                    // Connection failures get their own caption and message. Other errors show the
                    // enum name plus, when the server sent text, a newline and that text;
                    // otherwise two empty strings fill those slots.
                    if (err == LicError.LERR_FAIL_CONNECTION)
                    {
                        errMessageCaption = String.Format(Properties.Resources.Caption_DeactivateConnectionFailed, m_LicenseState.OEMName);
                        errMessage = String.Format(Properties.Resources.Error_LicenseServerNoConnection, errString);
                    }
                    else
                    {
                        errMessageCaption = String.Format(Properties.Resources.Caption_DeactivateFailed, m_LicenseState.OEMName);
                        errMessage = String.IsNullOrEmpty(errString) ? String.Format(Properties.Resources.Error_LicenseServer, LicenseUtils.GetEnumString(err), String.Empty, String.Empty) :
                            String.Format(Properties.Resources.Error_LicenseServer, LicenseUtils.GetEnumString(err), Environment.NewLine, errString);
                    }
                    MsgBox.ShowError(this, errMessage, errMessageCaption);
                    Commons.WriteToEventLog("Galtarix VRS Licensing", errMessage, EventLogEntryType.Error);
                    // Cannot connect to the server
                    if (err == LicError.LERR_FAIL_CONNECTION)
                    {
                        // The deactivation file is written before the prompt so its path can
                        // appear in it. Only OK removes the license locally; Cancel leaves it
                        // installed.
                        GenerateDeactivateFile(false);
                        if (MsgBox.ShowWarningWithCancel(this,
                            String.Format(Properties.Resources.Message_DeactivateNoInternetConnection, m_LicenseState.DeactivateFile),
                            String.Format(Properties.Resources.Caption_DeactivateNoInternetConnection, m_LicenseState.OEMName)) == DialogResult.OK)
                        {
                            // Same local cleanup as the success path, with wording that says the
                            // removal happened locally.
                            KAdminServices.DeactivateLicense();
                            m_LicenseState.LicenseCode = String.Empty;
                            m_ShowSuccessOnExit = false;
                            String bodyText = m_LicenseState.OEMInstalled ? 
                                String.Format(Properties.Resources.Info_UpgradeDeactivatedLocally, Properties.Resources.Galtarix_VRS_Elite) :
                                String.Format(Properties.Resources.Info_LicenseDeactivatedLocally, LicenseUtils.GetEnumString(m_LicenseState.ProductLevel));
                            String badyCaption = m_LicenseState.OEMInstalled ?
                                String.Format(Properties.Resources.Caption_Deactivation, Properties.Resources.Galtarix_VRS_Elite) :
                                String.Format(Properties.Resources.Caption_Deactivation, m_LicenseState.OEMName);
                            MsgBox.ShowInformation(this, bodyText, badyCaption);
                            Commons.WriteToEventLog("Galtarix VRS Licensing", bodyText, EventLogEntryType.Information);
                        }
                    }
                }
            }
            else
            {
                KAdminServices.DeactivateLicense();
                // Turns off the activation reminder, passing 0 with the false flag.
                KAdminServices.SetActivateReminder(false, 0);
                string bodyText = m_LicenseState.OEMInstalled ? 
                    String.Format(Properties.Resources.Info_DeactivateUpgradeGracePeriod, Properties.Resources.Galtarix_VRS_Elite) :
                    String.Format(Properties.Resources.Info_DeactivateGracePeriod, LicenseUtils.GetEnumString(m_LicenseState.ProductLevel));
                String badyCaption = m_LicenseState.OEMInstalled ? 
                    String.Format(Properties.Resources.Caption_Deactivate, Properties.Resources.Galtarix_VRS_Elite) :
                    String.Format(Properties.Resources.Caption_Deactivate, m_LicenseState.OEMName);
                MsgBox.ShowInformation(this, bodyText, badyCaption);
                Commons.WriteToEventLog("Galtarix VRS Licensing", bodyText, EventLogEntryType.Information);
            }
        }

        /// <summary>
        /// ShowActivationSuccess
        /// </summary>
        public void ShowActivationSuccess(IWin32Window owner)
        {
            // The pending-success flag is cleared first so the message appears once. Message and
            // caption include the license code and product level, so the state should already hold
            // the new license before this is called.
            m_ShowSuccessOnExit = false;
            string message = OEMUpgrade ?
                String.Format(Properties.Resources.Info_OEMUpgradeSuccessful, Properties.Resources.Galtarix_VRS_Elite, LicenseUtils.GetEnumString(m_LicenseState.ProductLevel),
                    m_LicenseState.LicenseCode) :
                String.Format(Properties.Resources.Info_ActivationSuccessful, m_LicenseState.OEMName, LicenseUtils.GetEnumString(m_LicenseState.ProductLevel),
                    m_LicenseState.LicenseCode);
            string msgTitle = OEMUpgrade ?
                String.Format(Properties.Resources.Caption_UpgradeSuccessful, Properties.Resources.Galtarix_VRS) :
                String.Format(Properties.Resources.Caption_ActivationSuccessful, m_LicenseState.OEMName);
            MsgBox.ShowInformation(owner, message, msgTitle);
            Commons.WriteToEventLog("Galtarix VRS Licensing", message, EventLogEntryType.Information);
            // Device health registration runs only after the message, and only for an OEM upgrade.
            if (OEMUpgrade)
            {
                RegisterDeviceHealth();
            }
        }

        /// <summary>
        /// AllowLicenseDialogClose
        /// </summary>
        public bool AllowLicenseDialogClose()
        {
            // Closing is allowed at once when every entry box is empty. With any text entered, an
            // active license allows closing and shows a pending success message first, while an
            // inactive one asks the user and allows closing only when the answer is No.
            bool allowLicenseDialogClose = false;

            if (String.IsNullOrEmpty(textName.Text) && String.IsNullOrEmpty(textCompany.Text) &&
                String.IsNullOrEmpty(textEmail.Text) && String.IsNullOrEmpty(textPartNumber1.Text) &&
                String.IsNullOrEmpty(textPartNumber2.Text) && String.IsNullOrEmpty(textPartNumber3.Text) &&
                String.IsNullOrEmpty(textSerialNumber.Text) && String.IsNullOrEmpty(textProductCode.Text))
            {
                allowLicenseDialogClose = true;
            }
            else
            {
                if (m_LicenseState.LicenseActive)
                {
                    if (m_ShowSuccessOnExit)
                        ShowActivationSuccess(this);
                    allowLicenseDialogClose = true;
                }
                else
                {
                    // The question's default button is the first one; a No answer means the user
                    // accepts closing without activation.
                    allowLicenseDialogClose = MsgBox.AskQuestion(this, Properties.Resources.Question_LicenseNotActivated, Properties.Resources.ApplicationName, MessageBoxDefaultButton.Button1) == DialogResult.No;
                }
            }
            return allowLicenseDialogClose;
        }

        /// <summary>
        /// TryLicenseActivate
        /// </summary>
        public bool TryLicenseActivate(object sender, EventArgs e)
        {
            // Runs the same path as the Activate button, then reports whether the refreshed state
            // shows an active license. Failures show their own messages and return false.
            simpleButtonActivate_Click(sender, e);
            return m_LicenseState.LicenseActive;
        }

        /// <summary>
        /// GenerateActivateFile
        /// </summary>
        public void GenerateActivateFile()
        {
            // The file path is built only once, as Activate.txt in a fixed subfolder of the common
            // application data folder, and cached in state; later calls reuse the cached path.
            if (String.IsNullOrEmpty(m_LicenseState.ActivateFile))
            {
                string folder = Path.Combine(@"Galtarix\VRS");
                string datapath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                string fullPath = Path.Combine(datapath, folder);
                string filename = String.Format("{0}.txt", "Activate");
                string fileName = Path.Combine(fullPath, filename);
                m_LicenseState.ActivateFile = fileName;
            }
            // KAdminServices writes the file content from its own license data.
            KAdminServices.GenerateActivateFile(m_LicenseState.ActivateFile);
        }

        /// <summary>
        /// Always returns 0. If an OEM upgrade is already in place, demo mode is left alone and the
        /// user is told so. Otherwise the user confirms, the flag is flipped, and the new setting
        /// is reported and logged.
        /// </summary>
        public int ToggleDemoMode()
        {
            string msgString = String.Empty;
            if (OEMUpgrade)
            {
                msgString = String.Format(Properties.Resources.Info_OEMAlreadyUpgraded, Properties.Resources.Galtarix_VRS_Elite, LicenseUtils.GetEnumString(m_LicenseState.ProductLevel));
                MsgBox.ShowInformation(msgString, Properties.Resources.Caption_VrsEliteDemoMode);
                Commons.WriteToEventLog("Galtarix VRS Licensing", msgString, EventLogEntryType.Information);
            }
            else
            {
                // The current flag is read once, so the question matches the mode being left.
                bool demoModeOn = Commons.VRSEliteDemoMode;
                if (MsgBox.AskQuestion(demoModeOn ? Properties.Resources.Question_ToggleDemoMode_Off : Properties.Resources.Question_ToggleDemoMode_On,
                    Properties.Resources.Caption_VrsEliteDemoMode, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                {
                    Commons.VRSEliteDemoMode = !demoModeOn;
                    msgString = Commons.VRSEliteDemoMode ? Properties.Resources.Info_DemoModeOn : Properties.Resources.Info_DemoModeOff;
                    MsgBox.ShowInformation(msgString, Properties.Resources.Caption_VrsEliteDemoMode);
                    Commons.WriteToEventLog("Galtarix VRS Licensing", msgString, EventLogEntryType.Information);
                }
            }
            return 0;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// AllFieldsEntered
        /// </summary>
        private bool AllFieldsEntered(License newLicense, bool checkUserInfo)
        {
            // userinfo tab (name, company, email)
            if (checkUserInfo)
            {
                // User name, company and email are required only when checkUserInfo is true; the
                // manual activation handler passes false.
                if (String.IsNullOrEmpty(newLicense.UserName) || String.IsNullOrEmpty(newLicense.Company) || String.IsNullOrEmpty(newLicense.Email))
                {
                    MsgBox.ShowError(this, Properties.Resources.Error_UserIdentificationIncomplete,
                        String.Format(Properties.Resources.Caption_Activate, m_LicenseState.OEMName));
                    return false;
                }
            }

            // part 1, 2, 3, serial number and product code
            if (newLicense.PartNumber.Length != 12 || String.IsNullOrEmpty(newLicense.ProductCode) || String.IsNullOrEmpty(newLicense.SerialNumber))
            {
                // A part number counts as complete only at 12 characters. GetEnteredData joins the
                // three boxes with hyphens, and their limits of 2, 4 and 4 give 2+1+4+1+4 = 12,
                // while three empty boxes give just "--". The product code and serial number must
                // also be non-empty.
                MsgBox.ShowError(this, Properties.Resources.Error_LicenseInformationIncomplete,
                    String.Format(Properties.Resources.Caption_Activate, m_LicenseState.OEMName));
                return false;
            }

            return true;
        }

        /// <summary>
        /// GetEnteredData
        /// </summary>
        private License GetEnteredData()
        {
            // Every field is trimmed. The part number is rebuilt from its three boxes with
            // hyphens; for example, "VP", "P000" and "0000" become "VP-P000-0000".
            string userName = textName.Text.Trim();
            string company = textCompany.Text.Trim();
            string email = textEmail.Text.Trim();
            string partNumber = textPartNumber1.Text.Trim() + '-' + textPartNumber2.Text.Trim() + '-' + textPartNumber3.Text.Trim();
            string serialNumber = textSerialNumber.Text.Trim();
            string productCode = textProductCode.Text.Trim();

            return new License(userName, company, email, partNumber, serialNumber, productCode);
        }

        /// <summary>
        /// ValidProductCode
        /// </summary>
        private bool ValidProductCode(License license)
        {
            bool validCode = true;
            // Index 6 is the last character of the middle group in a 12-character part number, so
            // "VP-P000-0000" yields "0" and fails here. Callers run AllFieldsEntered first, which
            // makes sure that index exists.
            if (!license.PartNumber.Substring(6, 1).Equals("5"))
            {
                MsgBox.ShowError(this, String.Format(Properties.Resources.Error_PartNumberNot50, Properties.Resources.Galtarix_VRS_Elite),
                    String.Format(Properties.Resources.Caption_Activate, m_LicenseState.OEMName));
                validCode = false;
            }
            else if (!license.ProductCode.Equals(KAdminServices.GetProductCode(license.PartNumber, license.SerialNumber)))
            {
                MsgBox.ShowError(this, Properties.Resources.Error_ProductCodeInvalid, String.Format(Properties.Resources.Caption_Activate, m_LicenseState.OEMName));
                validCode = false;
            }
            return validCode;
        }

        /// <summary>
        /// DoLicenseActivation
        /// </summary>
        private void DoLicenseActivation()
        {
            string licError = string.Empty;
            string licenseCode = string.Empty;
            // All identification fields are sent to the server, which returns a license code and
            // error text through out parameters.
            ValnoRex.KLC.com.galtarix.activate.LicError err = m_ActivationServer.ActivateLicense(m_LicenseState.UserName, m_LicenseState.Email,
                m_LicenseState.Company, m_LicenseState.PartNumber, m_LicenseState.SerialNumber, m_LicenseState.ProductCode,
                m_LicenseState.MachineID, m_LicenseState.VrsVersion, m_LicenseState.Scanner, m_LicenseState.OEMName, out licenseCode, out licError);
            if (err == LicError.LERR_SUCCESS)
            {
                // A license code that KAdminServices refuses to store undoes the activation
                // locally and stops here, so the product is never marked registered with a
                // rejected code.
                if (!KAdminServices.SetLicenseCode(licenseCode))
                {
                    KAdminServices.DeactivateLicense();
                    MsgBox.ShowError(this, Properties.Resources.Info_LicenseCodeInvalid,
                        String.Format(Properties.Resources.Caption_LicenseCodeInvalid, m_LicenseState.OEMName));
                    Commons.WriteToEventLog("Galtarix VRS Licensing", Properties.Resources.Info_LicenseCodeInvalid, EventLogEntryType.Error);
                    return;
                }

                // The product is marked registered before the state refresh, so the refreshed
                // state can report the license as active.
                KAdminServices.SetRegistered(true);
                m_LicenseState.UpdateLicenseState(true, true, this);

                // The out variables are reset so values from the activation call cannot leak into
                // the results of the validation call.
                licError = String.Empty;
                licenseCode = String.Empty;
                err = m_ActivationServer.ValidateEmail(m_LicenseState.SerialNumber, m_LicenseState.Email, m_LicenseState.ProductCode, out licError, out licenseCode);
                if (err == LicError.LERR_SUCCESS)
                {
                    // The success message is shown after the email validation request, whatever
                    // the reply.
                    if (licError.Equals("yes", StringComparison.OrdinalIgnoreCase))
                    {
                        ShowActivationSuccess(this);
                    }
                    else
                    {
                        ShowActivationSuccess(this);
                    }
                }
                else
                {
                    ShowActivationSuccess(this);
                }
            }
            else
            {
                string errMessage = string.Empty;
                string errMessageCaption = string.Empty;
                // Three kinds of error wording are used: connection failure, machine changed
                // (which shows a license-in-use message), and a generic message with the enum name
                // and optional server text.
                if (err == LicError.LERR_FAIL_CONNECTION)
                {
                    errMessageCaption = String.Format(Properties.Resources.Caption_ActivateConnectionFailed, m_LicenseState.OEMName);
                    errMessage = String.Format(Properties.Resources.Error_LicenseServerNoConnection, licError);
                }
                else
                {
                    if (err == LicError.LERR_MACHINE_CHANGED)
                    {
                        errMessageCaption = String.Format(Properties.Resources.Caption_ActivateFailed, m_LicenseState.OEMName);
                        errMessage = Properties.Resources.Error_LicenseInUse;
                    }
                    else
                    {
                        errMessageCaption = String.Format(Properties.Resources.Caption_ActivateFailed, m_LicenseState.OEMName);
                        errMessage = String.IsNullOrEmpty(licError) ? String.Format(Properties.Resources.Error_LicenseServer, LicenseUtils.GetEnumString(err), String.Empty, String.Empty) :
                                                  String.Format(Properties.Resources.Error_LicenseServer, LicenseUtils.GetEnumString(err), Environment.NewLine, licError);
                    }
                }
                MsgBox.ShowError(this, errMessage, errMessageCaption);
                Commons.WriteToEventLog("Galtarix VRS Licensing", errMessage, EventLogEntryType.Error);
                // Cannot connect to the server
                if (err == LicError.LERR_FAIL_CONNECTION)
                {
                    // Only a connection failure writes an activation file and names its path in a
                    // warning; other errors stop after the error message.
                    GenerateActivateFile();

                    String iniNoConnection = String.Format(Properties.Resources.Message_ActivateNoInternetConnection, m_LicenseState.ActivateFile);
                    MsgBox.ShowWarning(this, iniNoConnection,
                        String.Format(Properties.Resources.Caption_ActivateNoInternetConnection, m_LicenseState.OEMName));
                    Commons.WriteToEventLog("Galtarix VRS Licensing", iniNoConnection, EventLogEntryType.Warning);
                }
            }
        }

        /// <summary>
        /// DoActivate
        /// </summary>
        private bool DoActivate(License newLicense)
        {
            // Returns true when activation may go ahead, and with no license in use it does so at
            // once. With a license in use, the same serial number goes ahead without a question
            // when a success message is pending; otherwise it needs a Yes. A different serial
            // number must then pass the field and product-code checks, and unless its part number
            // starts with "UP" the user must also accept replacing the current license.
            bool doActivate = false;
            if (m_LicenseState.LicenseInUse)
            {
                // Question wording depends on whether the license in use is active or not yet
                // active, naming the current product level.
                string msg = m_LicenseState.LicenseActive ? String.Format(Properties.Resources.Question_LicenseAlreadyActivated,
                        LicenseUtils.GetEnumString(m_LicenseState.ProductLevel)) :
                        String.Format(Properties.Resources.Question_LicenseInGracePeriod, LicenseUtils.GetEnumString(m_LicenseState.ProductLevel));
                if (m_ShowSuccessOnExit && newLicense.SerialNumber.Equals(m_LicenseState.SerialNumber))
                {
                    doActivate = true;
                }
                else if (MsgBox.AskQuestion(msg, String.Format(Properties.Resources.Caption_Activate, m_LicenseState.OEMName),
                    MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                {
                    if (!newLicense.SerialNumber.Equals(m_LicenseState.SerialNumber))
                    {
                        if (AllFieldsEntered(newLicense, true))
                        {
                            if (ValidProductCode(newLicense))
                            {
                                // Skip this check for update product because we don't care about the level
                                if (newLicense.PartNumber.Substring(0, 2) != "UP")
                                {
                                    // The level from KAdminServices.GetPartNumLevel is compared
                                    // with the current level to choose higher, lower or same-level
                                    // wording. OK deactivates the current license before true is
                                    // returned; Cancel leaves doActivate false.
                                    string licLevelStatus;
                                    if (KAdminServices.GetPartNumLevel(newLicense.PartNumber) > m_LicenseState.ProductLevel)
                                        licLevelStatus = Properties.Resources.Warning_LicenseHigherLevel;
                                    else if (KAdminServices.GetPartNumLevel(newLicense.PartNumber) < m_LicenseState.ProductLevel)
                                        licLevelStatus = Properties.Resources.Warning_LicenseLowerLevel;
                                    else
                                        licLevelStatus = Properties.Resources.Warning_LicenseSameLevel;
                                    string logMessage = String.Format(Properties.Resources.Warning_LicenseAlreadyActivated, licLevelStatus);
                                    if (MsgBox.ShowWarningWithCancel(this, logMessage,
                                        String.Format(Properties.Resources.Caption_Activate, m_LicenseState.OEMName)) == DialogResult.OK)
                                    {
                                        Commons.WriteToEventLog("Galtarix VRS Licensing", logMessage, EventLogEntryType.Information);
                                        DoLicenseDeactivation();
                                        doActivate = true;
                                    }
                                }
                                else
                                    doActivate = true;
                            }
                        }
                    }
                    else
                        doActivate = true;
                }
            }
            else
                doActivate = true;

            return doActivate;
        }

        /// <summary>
        /// GenerateDeactivateFile
        /// </summary>
        private void GenerateDeactivateFile(bool bUninstall)
        {
            // Follows the same scheme as GenerateActivateFile, using Deactivate.txt. The path is
            // cached in state, and KAdminServices writes the content. The flag parameter does not
            // affect what is written here.
            if (String.IsNullOrEmpty(m_LicenseState.DeactivateFile))
            {
                string folder = Path.Combine(@"Galtarix\VRS");
                string datapath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                string fullPath = Path.Combine(datapath, folder);
                string filename = String.Format("{0}.txt", "Deactivate");
                string fileName = Path.Combine(fullPath, filename);
                m_LicenseState.DeactivateFile = fileName;
            }
            KAdminServices.GenerateDeactivateFile(m_LicenseState.DeactivateFile);
        }

        /// <summary>
        /// RegisterDeviceHealth
        /// </summary>
        private void RegisterDeviceHealth()
        {
            // Starts the install utility with the register switch, without a window and without
            // the shell, and shows a wait cursor. Each pass waits up to 10000 ms; when a pass
            // times out, the user is asked whether to keep waiting, and No kills the process.
            // Negative exit codes are logged to the event log, while zero and positive codes log
            // nothing.
            ProcessStartInfo startInfo = new ProcessStartInfo("VRSInstallUtil.exe", "-RegisterDevHealth");
            startInfo.CreateNoWindow = true;
            startInfo.UseShellExecute = false;
            // The previous cursor is saved so every exit path can restore it.
            Cursor cursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                // Process.Start can return null; then only an event log error is written.
                Process devProcess = Process.Start(startInfo);
                if (devProcess == null)
                {
                    Cursor.Current = cursor;
                    Commons.WriteToEventLog("Galtarix VRS Device Health", Properties.Resources.Error_RegProcessNotStarted, EventLogEntryType.Error);
                }
                else
                {
                    // Stays true unless the process exits within a wait, which decides whether the
                    // kill block below runs.
                    bool killProcess = true;
                    do
                    {
                        Cursor.Current = Cursors.WaitCursor;
                        // Exit codes -4, -5, -6 and -7 map to specific messages; any other
                        // negative code is formatted into a generic message that includes the
                        // number.
                        if (devProcess.WaitForExit(10000))
                        {
                            Cursor.Current = cursor;
                            int exitCode = devProcess.ExitCode;
                            if (exitCode < 0)
                            {
                                String message = String.Empty;
                                switch (exitCode)
                                {
                                    case -4:
                                        message = Properties.Resources.Error_SNMPNotInstalledReg;
                                        break;
                                    case -5:
                                        message = Properties.Resources.Error_SNMPServiceNotStopped;
                                        break;
                                    case -6:
                                        message = Properties.Resources.Error_SNMPServiceNoRestart;
                                        break;
                                    case -7:
                                        message = Properties.Resources.Error_DevHealthKeyReg;
                                        break;
                                    default:
                                        message = String.Format(Properties.Resources.Error_RegDevHealthUnknown, exitCode.ToString());
                                        break;
                                }
                                Commons.WriteToEventLog("Galtarix VRS Device Health", message, EventLogEntryType.Error);
                            }
                            killProcess = false;
                            break;
                        }
                        // The cursor is restored before the question so the user is not shown a
                        // wait cursor while answering.
                        Cursor.Current = cursor;
                        // Some dialog shown in process, so ask for continue
                    } while (MsgBox.AskQuestion(this, Properties.Resources.Question_RegProcessNotFinished,
                                                         Properties.Resources.Caption_RegisterDeviceHealth, MessageBoxDefaultButton.Button1) != DialogResult.No);

                    if (killProcess)
                    {
                        // Kill can throw if the process ended in the meantime; that exception is
                        // ignored, and Close always releases the process handle.
                        try
                        {
                            devProcess.Kill();
                        }
                        catch (Exception)
                        {
                        }
                        finally
                        {
                            devProcess.Close();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Any exception from starting or waiting is logged with its message instead of
                // being passed to the caller.
                Cursor.Current = cursor;
                string message = String.Format(Properties.Resources.Exception_InstallUtilRegister, e.Message);
                Commons.WriteToEventLog("Galtarix VRS Device Health", message, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// UnregisterDeviceHealth
        /// </summary>
        private void UnregisterDeviceHealth()
        {
            // Mirrors RegisterDeviceHealth with the unregister switch. Only -4 and -7 have
            // specific messages here; other negative codes get the generic unregister message.
            ProcessStartInfo startInfo = new ProcessStartInfo("VRSInstallUtil.exe", "-UnregisterDevHealth");
            startInfo.CreateNoWindow = true;
            startInfo.UseShellExecute = false;
            Cursor cursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                Process devProcess = Process.Start(startInfo);
                if (devProcess == null)
                {
                    Cursor.Current = cursor;
                    Commons.WriteToEventLog("Galtarix VRS Device Health", Properties.Resources.Error_UnregProcessNotStarted, EventLogEntryType.Error);
                }
                else
                {
                    bool killProcess = true;
                    do
                    {
                        Cursor.Current = Cursors.WaitCursor;
                        if (devProcess.WaitForExit(10000))
                        {
                            Cursor.Current = cursor;
                            int exitCode = devProcess.ExitCode;
                            if (exitCode < 0)
                            {
                                string message = string.Empty;
                                if (exitCode == -4)
                                {
                                    message = Properties.Resources.Error_SNMPNotInstalledUnreg;
                                }
                                else if (exitCode == -7)
                                {
                                    message = Properties.Resources.Error_DevHealthKeyUnreg;
                                }
                                else
                                {
                                    message = String.Format(Properties.Resources.Error_UnregDevHealthUnknown, exitCode.ToString());
                                }
                                Commons.WriteToEventLog("Galtarix VRS Device Health", message, EventLogEntryType.Error);
                            }
                            killProcess = false;
                            break;
                        }
                        Cursor.Current = cursor;
                        // Some dialog shown in process, so ask for continue
                    } while (MsgBox.AskQuestion(this, Properties.Resources.Question_UnregProcessNotFinished,
                                                         Properties.Resources.Caption_UnregisterDeviceHealth, MessageBoxDefaultButton.Button1) != DialogResult.No);

                    if (killProcess)
                    {
                        try
                        {
                            devProcess.Kill();
                        }
                        catch (Exception)
                        {
                        }
                        finally
                        {
                            devProcess.Close();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Cursor.Current = cursor;
                string message = String.Format(Properties.Resources.Exception_InstallUtilUnregister, e.Message);
                Commons.WriteToEventLog("Galtarix VRS Device Health", message, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// IsVersionUpgrade
        /// </summary>
        private bool IsVersionUpgrade(License upgradeLicense)
        {
            // An upgrade part number starts with "UP" or "UO" and has "5" at index 6, so
            // "UP-P005-1234" gives true while "UP-P000-1234" gives false. Callers check for a
            // length of 12 beforehand.
            if (upgradeLicense.PartNumber.Length >= 2)
            {
                if (upgradeLicense.PartNumber.Substring(0, 2).Equals("UP") || upgradeLicense.PartNumber.Substring(0, 2).Equals("UO"))
                {
                    return upgradeLicense.PartNumber.Substring(6, 1).Equals("5");
                }
            }
            return false;
        }

        /// <summary>
        /// CheckForValidUpgrade
        /// </summary>
        private bool CheckForValidUpgrade(License upgradeLicense)
        {
            // ! Has old license but no new license is active
            // ! OR
            // ! OEM Only install but not active
            // ! OR
            // ! Has new license active but no old license
            // SO!
            // 1. Read old license from old Uninstaller
            // 2. Check license level from old license with new license
            //    a. old level is doc or workgroup, new level must be doc or workgroup or professional
            //    b. old level is VS, it does not depend on license level
            //    c. new level is update license, it does not depend on license level
            //    d. not OK, show error and exit
            // 3. Validate old license (server call)
            //    a. check OEM with old license OEM
            //    b. Has old license in data file but not valid on server
            //       1) show SSR ini error message, terminate
            //       2) else allow upgrading
            // 4. If old license valid, continue as upgrade

            // Read previous license data from migration data file
            ReadOldLicenseInfo();

            // Check license level with new one
            if (m_OldLicenseState.Read4xLicense)
            {
                // With migration data read, the checks run in order. A recognised OEM name accepts
                // at once. An old part number shorter than 4 characters is accepted when a dongle
                // was recorded; when a scanner name was recorded instead, the new part number is
                // compared as if the old one were "VP-P000-0000". Otherwise the old level must
                // permit the new one unless the new part number starts with "UP".
                if (!String.IsNullOrEmpty(m_OldLicenseState.OEMName) && ValidOEM(m_OldLicenseState.OEMName.ToLower()))
                {
                    // It is OEM license, so we don't check anything except old license
                    return true;
                }
                else if (m_OldLicenseState.PartNumber.Length < 4 && m_OldLicenseState.HadDongle)
                {
                    // It was dongle install or new dongle upgrade from old dongle
                    return true;
                }
                else if (m_OldLicenseState.PartNumber.Length < 4 && !String.IsNullOrEmpty(m_OldLicenseState.OldScannerName))
                {
                    // It is upgrade from trial scanner
                    if (!ValidLevelUpgrade("VP-P000-0000", upgradeLicense.PartNumber))
                    {
                        MsgBox.ShowError(this, Properties.Resources.Error_UpgradeInvalid_LicenseLevelMismatch,
                            Properties.Resources.Caption_UpgradeFailed);
                        Commons.WriteToEventLog("Galtarix VRS Licensing", Properties.Resources.Error_UpgradeInvalid_LicenseLevelMismatch, EventLogEntryType.Error);
                        return false;
                    }
                    return true;
                }
                else if (m_OldLicenseState.PartNumber.Length < 4 || !ValidLevelUpgrade(m_OldLicenseState.PartNumber, upgradeLicense.PartNumber))
                {
                    // Do not stop for update license
                    if (!upgradeLicense.PartNumber.Substring(0, 2).Equals("UP"))
                    {
                        MsgBox.ShowError(this, Properties.Resources.Error_UpgradeInvalid_LicenseLevelMismatch,
                            Properties.Resources.Caption_UpgradeFailed);
                        Commons.WriteToEventLog("Galtarix VRS Licensing", Properties.Resources.Error_UpgradeInvalid_LicenseLevelMismatch, EventLogEntryType.Error);
                        return false;
                    }
                }

                // Validate old license on server
                if (m_OldLicenseState.PartNumber.Length > 4 &&
                    !KAdminServices.ValidateOldLicense(m_OldLicenseState.PartNumber, m_OldLicenseState.SerialNumber, m_OldLicenseState.ProductCode,
                    m_OldLicenseState.MachineID, m_OldLicenseState.LicenseCode))
                {
                    // Only old part numbers longer than 4 characters are checked on the server,
                    // together with the serial number, product code, machine ID and license code;
                    // a rejection blocks the upgrade.
                    MsgBox.ShowError(this, Properties.Resources.Error_UpgradeInvalid_OldLicenseNotValid, Properties.Resources.Caption_UpgradeFailed);
                    Commons.WriteToEventLog("Galtarix VRS Licensing", Properties.Resources.Error_UpgradeInvalid_OldLicenseNotValid, EventLogEntryType.Error);
                    return false;
                }
            }
            else if (OEMOnlyInstall)
            {
                // Without migration data, an OEM-only install needs the OEM name held in
                // m_OldLicenseState to be recognised, compared in lower case.
                if (!ValidOEM(m_OldLicenseState.OEMName.ToLower()))
                {
                    MsgBox.ShowError(this, Properties.Resources.Error_UpgradeInvalid_OEMMismatch, Properties.Resources.Caption_UpgradeFailed);
                    Commons.WriteToEventLog("Galtarix VRS Licensing", Properties.Resources.Error_UpgradeInvalid_OEMMismatch, EventLogEntryType.Error);
                    return false;
                }
            }
            else
            {
                // In the remaining case, the old part number's level must permit the new one;
                // ValidLevelUpgrade returns false for an empty old part number.
                if (!ValidLevelUpgrade(m_OldLicenseState.PartNumber, upgradeLicense.PartNumber))
                {
                    MsgBox.ShowError(this, Properties.Resources.Error_UpgradeInvalid_LicenseLevelMismatch,
                        Properties.Resources.Caption_UpgradeFailed);
                    Commons.WriteToEventLog("Galtarix VRS Licensing", Properties.Resources.Error_UpgradeInvalid_LicenseLevelMismatch, EventLogEntryType.Error);
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// ReadOldLicenseInfo
        /// </summary>
        private void ReadOldLicenseInfo()
        {
            // The file is licinfo.txt in a MigrationInfo folder under the common application data
            // folder. It is read only while no license is active and only once, guarded by
            // Read4xLicense. With an active license or no file, the current state is copied into
            // m_OldLicenseState instead.
            string folder = Path.Combine(@"Galtarix\VRS5");
            string datapath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            string fullPath = Path.Combine(datapath, folder);
            fullPath = Path.Combine(fullPath, "MigrationInfo");
            fullPath = Path.Combine(fullPath, "licinfo.txt");
            if (!m_LicenseState.LicenseActive && File.Exists(fullPath))
            {
                if (!m_OldLicenseState.Read4xLicense)
                {
                    using (StreamReader sReader = File.OpenText(fullPath))
                    {
                        if (null != sReader)
                        {
                            // An optional "[OldInfo]" header line is skipped. The next fourteen
                            // lines are decoded in a fixed order: grace days, machine ID, user
                            // name, company, email, part number, serial number, product code,
                            // old-license flag, level, license code, OEM name, scanner name and
                            // dongle flag. Changing that order shifts every later field.
                            string line = sReader.ReadLine();
                            if (line == "[OldInfo]")
                            {
                                line = sReader.ReadLine();
                            }
                            // TryParse leaves 0 when the decoded grace-day text is not a number.
                            int graceDays = 0;
                            // Using TryParse as it's safer than int to string conversions.
                            Int32.TryParse(decrypt(line), out graceDays);
                            m_OldLicenseState.OldGraceDays = graceDays;
                            m_OldLicenseState.MachineID = decrypt(sReader.ReadLine());
                            m_OldLicenseState.UserName = decrypt(sReader.ReadLine());
                            m_OldLicenseState.Company = decrypt(sReader.ReadLine());
                            m_OldLicenseState.Email = decrypt(sReader.ReadLine());
                            m_OldLicenseState.PartNumber = decrypt(sReader.ReadLine());
                            m_OldLicenseState.SerialNumber = decrypt(sReader.ReadLine());
                            m_OldLicenseState.ProductCode = decrypt(sReader.ReadLine());
                            // Flag lines count as true only when the decoded text is exactly
                            // "true", with case significant.
                            m_OldLicenseState.ValidOldLicense = decrypt(sReader.ReadLine()) == "true";
                            m_OldLicenseState.OldLicenseLevel = decrypt(sReader.ReadLine());
                            m_OldLicenseState.LicenseCode = decrypt(sReader.ReadLine());
                            m_OldLicenseState.OEMName = decrypt(sReader.ReadLine());
                            m_OldLicenseState.OldScannerName = decrypt(sReader.ReadLine());
                            m_OldLicenseState.HadDongle = (decrypt(sReader.ReadLine()) == "true");
                            // Setting this flag prevents the file from being read again until an
                            // activation handler clears it.
                            m_OldLicenseState.Read4xLicense = true;
                            sReader.Close();
                        }
                    }
                }
            }
            else
            {
                // Copying the current state means later upgrade checks compare against the license
                // already on this machine.
                m_OldLicenseState.Clone(m_LicenseState);
            }
        }

        /// <summary>
        /// Check if parameter is one of knows OEM customers.
        /// </summary>
        private bool ValidOEM(string lcOEMName)
        {
            // Names are first matched against the lines of a bin\vrs5uo.tmp file in the
            // installation directory, when it exists, and then against fifteen built-in lowercase
            // names. Matching is exact and case sensitive, so callers lowercase the name, and file
            // lines are used as read, without trimming.
            string uoFile = Path.Combine(Commons.InstallationDirectory, @"bin\vrs5uo.tmp");
            if (File.Exists(uoFile))
            {
                string[] oems = File.ReadAllLines(uoFile);
                foreach (string one in oems)
                {
                    if (lcOEMName.Equals(one))
                    {
                        return true;
                    }
                }
            }
            return lcOEMName.Equals("canon")
                || lcOEMName.Equals("canoncga")
                || lcOEMName.Equals("hppro")
                || lcOEMName.Equals("onetouch")
                || lcOEMName.Equals("visioneer")
                || lcOEMName.Equals("walgreens")
                || lcOEMName.Equals("vrs4des")
                || lcOEMName.Equals("bbh")
                || lcOEMName.Equals("avision")
                || lcOEMName.Equals("fedex")
                || lcOEMName.Equals("pfupro")
                || lcOEMName.Equals("pfucga")
                || lcOEMName.Equals("kodak")
                || lcOEMName.Equals("pfu")
                || lcOEMName.Equals("hp");
        }

        /// <summary>
        /// ValidLevelUpgrade
        /// </summary>
        private bool ValidLevelUpgrade(string oldPartNumber, string upgradePartNumber)
        {
            // Old part numbers starting with "VS" or "EH" allow any upgrade. Otherwise the
            // character at index 3 of each part number is the level: D allows D, W or P; W allows
            // W or P; P allows only P. Any other old letter, an empty new part number, or an empty
            // old one returns false. For example, an old "VP-W000-0000" with a new "VP-P000-0000"
            // goes from W to P and returns true.
            bool validUpgrade = false;
            if (!String.IsNullOrEmpty(oldPartNumber))
            {
                if (oldPartNumber.Substring(0, 2).Equals("VS") || oldPartNumber.Substring(0, 2).Equals("EH"))
                {
                    validUpgrade = true;
                }
                else if (!String.IsNullOrEmpty(upgradePartNumber))
                {
                    string oldLevel = oldPartNumber.Substring(3, 1);
                    string newLevel = upgradePartNumber.Substring(3, 1);
                    if (oldLevel == "D")    // Document Level
                    {
                        validUpgrade = ((newLevel == "D") || (newLevel == "W") || (newLevel == "P"));
                    }
                    else if (oldLevel == "W")   // Workgroup Level
                    {
                        validUpgrade = ((newLevel == "W") || (newLevel == "P"));
                    }
                    else if (oldLevel == "P")   // Professionsl Level
                    {
                        validUpgrade = (newLevel == "P");
                    }
                }
            }
            return validUpgrade;
        }

        #endregion

        /// <summary>
        /// Use to load any saved settings to the form.
        /// </summary>
        public void LoadSettings()
        {
        }

        /// <summary>
        /// Use to save any saved settings to the form.
        /// </summary>
        public void SaveSettings()
        {
        }

		#region Control Events

        /// <summary>
        /// Releases the designer container and its components, such as the tooltip controller,
        /// before the base class finishes disposal.
        /// </summary>
        protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Designer generated code
		
		/// <summary>
		/// Designer-built layout. The part number boxes are limited to 2, 4 and 4 upper-case
		/// characters and the product code to 9; AllFieldsEntered and the auto-advance handlers
		/// depend on these limits. The machine ID, version and scanner boxes are read-only, and the
		/// server button's Click is wired to simpleButtonJoin_Click.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserControlLicensing));
            this.groupUserIdentification = new DevExpress.XtraEditors.GroupControl();
            this.textEmail = new DevExpress.XtraEditors.TextEdit();
            this.toolTipLicensing = new DevExpress.Utils.ToolTipController(this.components);
            this.textName = new DevExpress.XtraEditors.TextEdit();
            this.textCompany = new DevExpress.XtraEditors.TextEdit();
            this.labelEmail = new DevExpress.XtraEditors.LabelControl();
            this.labelCompany = new DevExpress.XtraEditors.LabelControl();
            this.labelName = new DevExpress.XtraEditors.LabelControl();
            this.groupLicenseInformation = new DevExpress.XtraEditors.GroupControl();
            this.labelControlPartNumberHyphen2 = new DevExpress.XtraEditors.LabelControl();
            this.labelControlPartNumberHyphen1 = new DevExpress.XtraEditors.LabelControl();
            this.textPartNumber3 = new DevExpress.XtraEditors.TextEdit();
            this.textPartNumber2 = new DevExpress.XtraEditors.TextEdit();
            this.textPartNumber1 = new DevExpress.XtraEditors.TextEdit();
            this.labelPartNumber = new DevExpress.XtraEditors.LabelControl();
            this.textProductCode = new DevExpress.XtraEditors.TextEdit();
            this.textSerialNumber = new DevExpress.XtraEditors.TextEdit();
            this.labelProductCode = new DevExpress.XtraEditors.LabelControl();
            this.labelSerialNumber = new DevExpress.XtraEditors.LabelControl();
            this.simpleButtonDeactivate = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonManual = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonActivate = new DevExpress.XtraEditors.SimpleButton();
            this.groupProductIdent = new DevExpress.XtraEditors.GroupControl();
            this.textMachineID = new DevExpress.XtraEditors.TextEdit();
            this.textVrsVersion = new DevExpress.XtraEditors.TextEdit();
            this.textScanner = new DevExpress.XtraEditors.TextEdit();
            this.labelMachineID = new DevExpress.XtraEditors.LabelControl();
            this.labelScanner = new DevExpress.XtraEditors.LabelControl();
            this.labelVrsVersion = new DevExpress.XtraEditors.LabelControl();
            this.simpleButtonServer = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.groupUserIdentification)).BeginInit();
            this.groupUserIdentification.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.textEmail.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textCompany.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupLicenseInformation)).BeginInit();
            this.groupLicenseInformation.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.textPartNumber3.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textPartNumber2.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textPartNumber1.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textProductCode.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textSerialNumber.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupProductIdent)).BeginInit();
            this.groupProductIdent.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.textMachineID.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textVrsVersion.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textScanner.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // groupUserIdentification
            // 
            resources.ApplyResources(this.groupUserIdentification, "groupUserIdentification");
            this.groupUserIdentification.Controls.Add(this.textEmail);
            this.groupUserIdentification.Controls.Add(this.textName);
            this.groupUserIdentification.Controls.Add(this.textCompany);
            this.groupUserIdentification.Controls.Add(this.labelEmail);
            this.groupUserIdentification.Controls.Add(this.labelCompany);
            this.groupUserIdentification.Controls.Add(this.labelName);
            this.groupUserIdentification.Name = "groupUserIdentification";
            // 
            // textEmail
            // 
            resources.ApplyResources(this.textEmail, "textEmail");
            this.textEmail.Name = "textEmail";
            this.textEmail.Properties.MaxLength = 200;
            this.textEmail.ToolTipController = this.toolTipLicensing;
            // 
            // toolTipLicensing
            // 
            this.toolTipLicensing.Rounded = true;
            this.toolTipLicensing.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
            // 
            // textName
            // 
            resources.ApplyResources(this.textName, "textName");
            this.textName.Name = "textName";
            this.textName.Properties.MaxLength = 100;
            this.textName.ToolTipController = this.toolTipLicensing;
            // 
            // textCompany
            // 
            resources.ApplyResources(this.textCompany, "textCompany");
            this.textCompany.Name = "textCompany";
            this.textCompany.Properties.MaxLength = 100;
            this.textCompany.ToolTipController = this.toolTipLicensing;
            // 
            // labelEmail
            // 
            resources.ApplyResources(this.labelEmail, "labelEmail");
            this.labelEmail.Name = "labelEmail";
            // 
            // labelCompany
            // 
            resources.ApplyResources(this.labelCompany, "labelCompany");
            this.labelCompany.Name = "labelCompany";
            // 
            // labelName
            // 
            resources.ApplyResources(this.labelName, "labelName");
            this.labelName.Name = "labelName";
            // 
            // groupLicenseInformation
            // 
            resources.ApplyResources(this.groupLicenseInformation, "groupLicenseInformation");
            this.groupLicenseInformation.Controls.Add(this.labelControlPartNumberHyphen2);
            this.groupLicenseInformation.Controls.Add(this.labelControlPartNumberHyphen1);
            this.groupLicenseInformation.Controls.Add(this.textPartNumber3);
            this.groupLicenseInformation.Controls.Add(this.textPartNumber2);
            this.groupLicenseInformation.Controls.Add(this.textPartNumber1);
            this.groupLicenseInformation.Controls.Add(this.labelPartNumber);
            this.groupLicenseInformation.Controls.Add(this.textProductCode);
            this.groupLicenseInformation.Controls.Add(this.textSerialNumber);
            this.groupLicenseInformation.Controls.Add(this.labelProductCode);
            this.groupLicenseInformation.Controls.Add(this.labelSerialNumber);
            this.groupLicenseInformation.Name = "groupLicenseInformation";
            // 
            // labelControlPartNumberHyphen2
            // 
            resources.ApplyResources(this.labelControlPartNumberHyphen2, "labelControlPartNumberHyphen2");
            this.labelControlPartNumberHyphen2.Name = "labelControlPartNumberHyphen2";
            // 
            // labelControlPartNumberHyphen1
            // 
            resources.ApplyResources(this.labelControlPartNumberHyphen1, "labelControlPartNumberHyphen1");
            this.labelControlPartNumberHyphen1.Name = "labelControlPartNumberHyphen1";
            // 
            // textPartNumber3
            // 
            resources.ApplyResources(this.textPartNumber3, "textPartNumber3");
            this.textPartNumber3.Name = "textPartNumber3";
            this.textPartNumber3.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.textPartNumber3.Properties.MaxLength = 4;
            this.textPartNumber3.ToolTipController = this.toolTipLicensing;
            this.textPartNumber3.EditValueChanged += new System.EventHandler(this.textPartNumber3_EditValueChanged);
            // 
            // textPartNumber2
            // 
            resources.ApplyResources(this.textPartNumber2, "textPartNumber2");
            this.textPartNumber2.Name = "textPartNumber2";
            this.textPartNumber2.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.textPartNumber2.Properties.MaxLength = 4;
            this.textPartNumber2.ToolTipController = this.toolTipLicensing;
            this.textPartNumber2.EditValueChanged += new System.EventHandler(this.textPartNumber2_EditValueChanged);
            // 
            // textPartNumber1
            // 
            resources.ApplyResources(this.textPartNumber1, "textPartNumber1");
            this.textPartNumber1.Name = "textPartNumber1";
            this.textPartNumber1.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.textPartNumber1.Properties.MaxLength = 2;
            this.textPartNumber1.ToolTipController = this.toolTipLicensing;
            this.textPartNumber1.EditValueChanged += new System.EventHandler(this.textPartNumber1_EditValueChanged);
            // 
            // labelPartNumber
            // 
            resources.ApplyResources(this.labelPartNumber, "labelPartNumber");
            this.labelPartNumber.Name = "labelPartNumber";
            // 
            // textProductCode
            // 
            resources.ApplyResources(this.textProductCode, "textProductCode");
            this.textProductCode.Name = "textProductCode";
            this.textProductCode.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.textProductCode.Properties.MaxLength = 9;
            this.textProductCode.ToolTipController = this.toolTipLicensing;
            // 
            // textSerialNumber
            // 
            resources.ApplyResources(this.textSerialNumber, "textSerialNumber");
            this.textSerialNumber.Name = "textSerialNumber";
            this.textSerialNumber.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.textSerialNumber.Properties.MaxLength = 50;
            this.textSerialNumber.ToolTipController = this.toolTipLicensing;
            // 
            // labelProductCode
            // 
            resources.ApplyResources(this.labelProductCode, "labelProductCode");
            this.labelProductCode.Name = "labelProductCode";
            // 
            // labelSerialNumber
            // 
            resources.ApplyResources(this.labelSerialNumber, "labelSerialNumber");
            this.labelSerialNumber.Name = "labelSerialNumber";
            // 
            // simpleButtonDeactivate
            // 
            this.simpleButtonDeactivate.Appearance.Options.UseTextOptions = true;
            this.simpleButtonDeactivate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            resources.ApplyResources(this.simpleButtonDeactivate, "simpleButtonDeactivate");
            this.simpleButtonDeactivate.Name = "simpleButtonDeactivate";
            this.simpleButtonDeactivate.ToolTipController = this.toolTipLicensing;
            this.simpleButtonDeactivate.Click += new System.EventHandler(this.simpleButtonDeactivate_Click);
            // 
            // simpleButtonManual
            // 
            this.simpleButtonManual.Appearance.Options.UseTextOptions = true;
            this.simpleButtonManual.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            resources.ApplyResources(this.simpleButtonManual, "simpleButtonManual");
            this.simpleButtonManual.Name = "simpleButtonManual";
            this.simpleButtonManual.ToolTipController = this.toolTipLicensing;
            this.simpleButtonManual.Click += new System.EventHandler(this.simpleButtonManual_Click);
            // 
            // simpleButtonActivate
            // 
            this.simpleButtonActivate.Appearance.Options.UseTextOptions = true;
            this.simpleButtonActivate.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            resources.ApplyResources(this.simpleButtonActivate, "simpleButtonActivate");
            this.simpleButtonActivate.Name = "simpleButtonActivate";
            this.simpleButtonActivate.ToolTipController = this.toolTipLicensing;
            this.simpleButtonActivate.Click += new System.EventHandler(this.simpleButtonActivate_Click);
            // 
            // groupProductIdent
            // 
            resources.ApplyResources(this.groupProductIdent, "groupProductIdent");
            this.groupProductIdent.Controls.Add(this.textMachineID);
            this.groupProductIdent.Controls.Add(this.textVrsVersion);
            this.groupProductIdent.Controls.Add(this.textScanner);
            this.groupProductIdent.Controls.Add(this.labelMachineID);
            this.groupProductIdent.Controls.Add(this.labelScanner);
            this.groupProductIdent.Controls.Add(this.labelVrsVersion);
            this.groupProductIdent.Name = "groupProductIdent";
            // 
            // textMachineID
            // 
            resources.ApplyResources(this.textMachineID, "textMachineID");
            this.textMachineID.Name = "textMachineID";
            this.textMachineID.Properties.MaxLength = 100;
            this.textMachineID.Properties.ReadOnly = true;
            this.textMachineID.ToolTipController = this.toolTipLicensing;
            // 
            // textVrsVersion
            // 
            resources.ApplyResources(this.textVrsVersion, "textVrsVersion");
            this.textVrsVersion.Name = "textVrsVersion";
            this.textVrsVersion.Properties.MaxLength = 100;
            this.textVrsVersion.Properties.ReadOnly = true;
            this.textVrsVersion.ToolTipController = this.toolTipLicensing;
            // 
            // textScanner
            // 
            resources.ApplyResources(this.textScanner, "textScanner");
            this.textScanner.Name = "textScanner";
            this.textScanner.Properties.MaxLength = 100;
            this.textScanner.Properties.ReadOnly = true;
            this.textScanner.ToolTipController = this.toolTipLicensing;
            // 
            // labelMachineID
            // 
            resources.ApplyResources(this.labelMachineID, "labelMachineID");
            this.labelMachineID.Name = "labelMachineID";
            // 
            // labelScanner
            // 
            resources.ApplyResources(this.labelScanner, "labelScanner");
            this.labelScanner.Name = "labelScanner";
            // 
            // labelVrsVersion
            // 
            resources.ApplyResources(this.labelVrsVersion, "labelVrsVersion");
            this.labelVrsVersion.Name = "labelVrsVersion";
            // 
            // simpleButtonServer
            // 
            resources.ApplyResources(this.simpleButtonServer, "simpleButtonServer");
            this.simpleButtonServer.Name = "simpleButtonServer";
            this.simpleButtonServer.ToolTipController = this.toolTipLicensing;
            this.simpleButtonServer.Click += new System.EventHandler(this.simpleButtonJoin_Click);
            // 
            // UserControlLicensing
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupProductIdent);
            this.Controls.Add(this.simpleButtonDeactivate);
            this.Controls.Add(this.groupLicenseInformation);
            this.Controls.Add(this.groupUserIdentification);
            this.Controls.Add(this.simpleButtonActivate);
            this.Controls.Add(this.simpleButtonManual);
            this.Controls.Add(this.simpleButtonServer);
            this.Name = "UserControlLicensing";
            this.VisibleChanged += new System.EventHandler(this.UserControlLicensing_VisibleChanged);
            ((System.ComponentModel.ISupportInitialize)(this.groupUserIdentification)).EndInit();
            this.groupUserIdentification.ResumeLayout(false);
            this.groupUserIdentification.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.textEmail.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textCompany.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupLicenseInformation)).EndInit();
            this.groupLicenseInformation.ResumeLayout(false);
            this.groupLicenseInformation.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.textPartNumber3.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textPartNumber2.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textPartNumber1.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textProductCode.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textSerialNumber.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupProductIdent)).EndInit();
            this.groupProductIdent.ResumeLayout(false);
            this.groupProductIdent.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.textMachineID.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textVrsVersion.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textScanner.Properties)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

        /// <summary>
        /// VisibleChanged
        /// </summary>
        private void UserControlLicensing_VisibleChanged(object sender, System.EventArgs e)
        {
            // Runs only when the control becomes visible in running mode. Group widths are fitted
            // once, the state is refreshed, migration data fills any empty user name, company or
            // email, and all boxes are loaded from state before a final refresh.
            if (Visible && VacUtility.IsAdminConsoleInRunningMode())
            {
                VacUtility.AdminLogMethodEnter("UserControlLicensing_VisibleChanged()");
                VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);

                if (!m_bResizerOnce)
                {
                    // Each group is made one pixel narrower than the control and keeps its height;
                    // m_bResizerOnce limits this to the first showing.
                    groupUserIdentification.Size = new Size(Size.Width - 1, groupUserIdentification.Size.Height);
                    groupLicenseInformation.Size = new Size(Size.Width - 1, groupLicenseInformation.Size.Height);
                    groupProductIdent.Size = new Size(Size.Width - 1, groupProductIdent.Size.Height);
                    m_bResizerOnce = true;
                }
                // A refresh before the migration read lets ReadOldLicenseInfo see whether a
                // license is already active.
                m_LicenseState.UpdateLicenseState(false, false, this);

                // Populate user identification and license info from old uninstaller required for upgrade scenario.
                ReadOldLicenseInfo();

                // Migration values fill a field only when the current one is empty, so stored data
                // is never overwritten.
                if (string.IsNullOrEmpty(m_LicenseState.UserName) && !string.IsNullOrEmpty(m_OldLicenseState.UserName))
                {
                    m_LicenseState.UserName = m_OldLicenseState.UserName;
                }

                if (string.IsNullOrEmpty(m_LicenseState.Company) && !string.IsNullOrEmpty(m_OldLicenseState.Company))
                {
                    m_LicenseState.Company = m_OldLicenseState.Company;
                }

                if (string.IsNullOrEmpty(m_LicenseState.Email) && !string.IsNullOrEmpty(m_OldLicenseState.Email))
                {
                    m_LicenseState.Email = m_OldLicenseState.Email;
                }

                textName.Text = m_LicenseState.UserName;
                textCompany.Text = m_LicenseState.Company;
                textEmail.Text = m_LicenseState.Email;
                textVrsVersion.Text = m_LicenseState.VrsVersion;
                textScanner.Text = m_LicenseState.Scanner;
                textMachineID.Text = m_LicenseState.MachineID;
                // A 12-character part number is split at its two hyphens. For "VP-P000-0000" the
                // hyphens are at 2 and 7, so the boxes get "VP", "P000", and the substring from 8
                // of length 12-7-1 = 4, "0000". Any other length clears all three boxes.
                if (m_LicenseState.PartNumber.Length == 12)
                {
                    int iPartNumIndex1 = m_LicenseState.PartNumber.IndexOf("-");
                    int iPartNumIndex2 = m_LicenseState.PartNumber.IndexOf("-",iPartNumIndex1 + 1);

                    textPartNumber1.Text = m_LicenseState.PartNumber.Substring(0, iPartNumIndex1);
                    textPartNumber2.Text = m_LicenseState.PartNumber.Substring(iPartNumIndex1 + 1, iPartNumIndex2 - iPartNumIndex1 - 1);
                    textPartNumber3.Text = m_LicenseState.PartNumber.Substring(iPartNumIndex2 + 1, m_LicenseState.PartNumber.Length - iPartNumIndex2 - 1);
                }
                else
                {
                    textPartNumber1.Text = string.Empty;
                    textPartNumber2.Text = string.Empty;
                    textPartNumber3.Text = string.Empty;
                }
                textSerialNumber.Text = m_LicenseState.SerialNumber;
                textProductCode.Text = m_LicenseState.ProductCode;

                // The refresh after loading the boxes lets the state see the displayed values.
                m_LicenseState.UpdateLicenseState(true, true, this);

                VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
                VacUtility.AdminLogMethodExit("UserControlLicensing_VisibleChanged()");
            }
        }

        /// <summary>
        /// simpleButtonActivate_Click
        /// </summary>
        private void simpleButtonActivate_Click(object sender, System.EventArgs e)
        {
            // The order matters. DoActivate may ask questions and deactivate an existing license
            // before the fields, email format, product code and upgrade rules are checked. Only
            // then is the entered identity written to KAdminServices and the server called, with
            // the state refreshed on both sides of the call and the host callback run last.
            License newLicense = GetEnteredData();
            if (DoActivate(newLicense) && AllFieldsEntered(newLicense, true))
            {
                // license email address problem
                if (!LicenseUtils.ValidEmailAddress(newLicense.Email))
                {
                    MsgBox.ShowError(this, Properties.Resources.Error_EmailAddressInvalid,
                        String.Format(Properties.Resources.Caption_Activate, m_LicenseState.OEMName));
                    return;
                }

                // license part number, serail number problem
                if (!ValidProductCode(newLicense))
                    return;

                // Upgrade part numbers must pass the migration checks; other part numbers skip
                // them.
                if (IsVersionUpgrade(newLicense) && !CheckForValidUpgrade(newLicense))
                    return;

                // Identity and product data are written locally before activation, because
                // DoLicenseActivation sends the values from the refreshed state rather than from
                // the boxes.
                KAdminServices.SetUserIdent(newLicense.UserName, newLicense.Company, newLicense.Email, true);
                KAdminServices.SetProductIdent(newLicense.PartNumber, newLicense.SerialNumber, newLicense.ProductCode);
                if (IsVersionUpgrade(newLicense))
                {
                    // For an upgrade, the level taken from the part number is saved, and
                    // Read4xLicense is cleared so the migration file can be read again later.
                    KAdminServices.SetUpgradeLevel(LicenseUtils.GetPartNumberLevel(newLicense.PartNumber));
                    m_OldLicenseState.Read4xLicense = false;
                }
                m_LicenseState.UpdateLicenseState(false, false, this);
                DoLicenseActivation();
                m_LicenseState.UpdateLicenseState(true, true, this);
                if (null != setPanelAccess)
                    setPanelAccess();
            }
        }

        /// <summary>
        /// simpleButtonDeactivate_Click
        /// </summary>
        private void simpleButtonDeactivate_Click(object sender, System.EventArgs e)
        {
            // Deactivation runs only when a license is in use; otherwise an information message is
            // shown. The state is refreshed and the host callback runs in both cases.
            if (m_LicenseState.LicenseInUse)
            {
                DoLicenseDeactivation();
            }
            else
            {
                MsgBox.ShowInformation(this, Properties.Resources.Info_DeactivateNotActivated,
                    String.Format(Properties.Resources.Caption_Deactivate, m_LicenseState.OEMName));
            }
            m_LicenseState.UpdateLicenseState(true, true, this);
            if (null != setPanelAccess)
                setPanelAccess();
        }

        /// <summary>
        /// simpleButtonManual_Click
        /// </summary>
        private void simpleButtonManual_Click(object sender, System.EventArgs e)
        {
            // Manual activation skips the user-information check and the email format check but
            // applies the product-code and upgrade checks.
            License newLicense = GetEnteredData();
            if (AllFieldsEntered(newLicense, false))
            {
                // license part number, serail number problem
                if (!ValidProductCode(newLicense))
                {
                    return;
                }

                if (IsVersionUpgrade(newLicense) && !CheckForValidUpgrade(newLicense))
                    return;

                // The current state is cloned before anything is written. If the ManualActivation
                // dialog is cancelled while a license was in use, the earlier identity and product
                // data are restored, along with the license code and registration when that
                // license was active.
                LicenseState oldLicenseState = new LicenseState();
                oldLicenseState.Clone(m_LicenseState);

                KAdminServices.SetUserIdent(newLicense.UserName, newLicense.Company, newLicense.Email, true);
                KAdminServices.SetProductIdent(newLicense.PartNumber, newLicense.SerialNumber, newLicense.ProductCode);
                if (IsVersionUpgrade(newLicense))
                {
                    KAdminServices.SetUpgradeLevel(LicenseUtils.GetPartNumberLevel(newLicense.PartNumber));
                    m_OldLicenseState.Read4xLicense = false;
                }
                m_LicenseState.UpdateLicenseState(false, false, this);
                if (new ManualActivation(this).ShowDialog(this) == DialogResult.Cancel && oldLicenseState.LicenseInUse)
                {
                    KAdminServices.SetUserIdent(oldLicenseState.UserName, oldLicenseState.Company,
                        oldLicenseState.Email, true);
                    KAdminServices.SetProductIdent(oldLicenseState.PartNumber,
                        oldLicenseState.SerialNumber, oldLicenseState.ProductCode);
                    if (oldLicenseState.LicenseActive)
                    {
                        KAdminServices.SetLicenseCode(oldLicenseState.LicenseCode);
                        KAdminServices.SetRegistered(true);
                    }
                    // After a restore, the state is refreshed so the control shows the earlier
                    // license again.
                    m_LicenseState.UpdateLicenseState(true, false, this);
                }
                else
                {
                    // When the dialog was not cancelled, or no license was in use before, the
                    // state is refreshed, and the success message appears only if the license is
                    // now active.
                    m_LicenseState.UpdateLicenseState(true, true, this);
                    if (m_LicenseState.LicenseActive)
                        ShowActivationSuccess(this);
                }
                if (null != setPanelAccess)
                    setPanelAccess();
            }
        }

        /// <summary>
        /// simpleButtonJoin_Click
        /// </summary>
        private void simpleButtonJoin_Click(object sender, System.EventArgs e)
        {
            // Opens the JoinServer dialog modally, passing this control both to its constructor
            // and as owner.
            JoinServer joinServer = new JoinServer(this);
            joinServer.ShowDialog(this);
        }

        /// <summary>
        /// textPartNumber1_EditValueChanged
        /// </summary>
        private void textPartNumber1_EditValueChanged(object sender, System.EventArgs e)
        {
            // Moves focus to the next box once the caret reaches the box's MaxLength; in the first
            // box, that happens after the second character.
            if (textPartNumber1.SelectionStart >= textPartNumber1.Properties.MaxLength)
            {
                textPartNumber2.Focus();
            }
        }

        /// <summary>
        /// textPartNumber2_EditValueChanged
        /// </summary>
        private void textPartNumber2_EditValueChanged(object sender, System.EventArgs e)
        {
            // Moves focus to the third box once four characters have been typed here.
            if (textPartNumber2.SelectionStart >= textPartNumber2.Properties.MaxLength)
            {
                textPartNumber3.Focus();
            }
        }

        /// <summary>
        /// textPartNumber3_EditValueChanged
        /// </summary>
        private void textPartNumber3_EditValueChanged(object sender, System.EventArgs e)
        {
            // Moves focus to the serial number once the third box holds four characters.
            if (textPartNumber3.SelectionStart >= textPartNumber3.Properties.MaxLength)
            {
                textSerialNumber.Focus();
            }
        }

		#endregion

        #region Private Members

        /// <summary>
        /// decrypt
        /// </summary>
        private string decrypt(string encryptedstring)
        {
            // Two formats are accepted. Text of at least 3 characters that starts with "**" has a
            // key character at index ((length - 3) / 2) + 2; for length 9 that is index 5. The
            // characters between the prefix and the key, and those after the key, are decoded,
            // while the key itself is dropped. Any other text returns the part after the first
            // "=", or the whole text when there is no "="; for example, "Email=x" gives "x".
            string decryptedstring = string.Empty;
            if (encryptedstring.Length >= 3 && encryptedstring.Substring(0, 2) == "**")
            {
                int length = encryptedstring.Length;
                int keypoint = ((length - 3) / 2) + 2;
                char key = encryptedstring[keypoint];
                char dchar;
                for (int i = 2; i < keypoint; i++)
                {
                    dchar = encryptedstring[i];
                    // A character whose code is below 32 plus the key's code becomes that code
                    // minus 32 plus 126 minus the key's code; other characters are copied
                    // unchanged.
                    if (encryptedstring[i] < 32 + key)
                    {
                        dchar = (char)(encryptedstring[i] - 32 + 126 - key);
                    }
                    decryptedstring += dchar.ToString();
                }
                for (int i = keypoint + 1; i < length; i++)
                {
                    dchar = encryptedstring[i];
                    if (encryptedstring[i] < 32 + key)
                    {
                        dchar = (char)(encryptedstring[i] - 32 + 126 - key);
                    }
                    decryptedstring += dchar.ToString();
                }
            }
            else
            {
                int idx = encryptedstring.IndexOf("=");
                decryptedstring = idx < 0 ? encryptedstring : encryptedstring.Substring(idx + 1);
            }
            return decryptedstring;
        }

        /// <summary>
        /// Read string from Initialization File
        /// </summary>
        public static string GetIniString(string file, string Section, string Key)
        {
            // Reads Key from Section of the given INI file into a 255-character buffer with an
            // empty default, so a missing key or file yields an empty string and longer values are
            // cut off.
            StringBuilder sb = new StringBuilder(255);
            GetPrivateProfileString(Section, Key, "", sb, 255, file);
            return sb.ToString();
        }
        #endregion

        /// <summary>
        /// For testing! Not enable on release
        /// </summary>
        private void simpleButton4xLicense_Click(object sender, EventArgs e)
        {
        }
    }
}
