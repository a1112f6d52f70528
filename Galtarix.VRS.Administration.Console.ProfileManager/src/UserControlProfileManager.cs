/*
 * A DevExpress user control that shows a list of scanner profiles and lets the user reorder, load,
 * save, save as, delete and publish them. Initialize must run before any button is used: it stores
 * the settings object, building its own CentralUIClass when given null, and fills the list from
 * the Profiles object created in the constructor. The Up, Down, Save and Delete handlers pass a
 * profile name to m_CondorSettings.SetSetting, then refresh m_ProfileList and rebuild the list
 * box, and the rebuild refreshes the button states. Download, publish and shared delete go through
 * the VRSRepositoryServiceProxy instance, and each RepositoryActionResult is turned into a message
 * box, with exception errors also written to the event log.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Collections;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using DevExpress.XtraEditors;
using Galtarix.VRS.UI.Common.Utilities;
using Galtarix.VRS.Administration.Console.VRSRepository;
using GaltarixVRS.Common;


namespace Galtarix.VRS.Administration.Console.ProfileManager
{
    /// <summary>
    /// User control for Profile Manager
    /// </summary>
    public class UserControlProfileManager : DevExpress.XtraEditors.XtraUserControl
    {
        /// <summary>
        /// Designer container, disposed in Dispose when disposing is true.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private DevExpress.XtraEditors.ListBoxControl listBoxProfiles;
        private DevExpress.XtraEditors.SimpleButton simpleButtonSaveAs;
        private DevExpress.XtraEditors.SimpleButton simpleButtonLoad;
        private DevExpress.XtraEditors.SimpleButton simpleButtonSave;
        private DevExpress.XtraEditors.SimpleButton simpleButtonDelete;
        private DevExpress.XtraEditors.SimpleButton simpleButtonUp;
        private DevExpress.XtraEditors.SimpleButton simpleButtonDown;

        private DevExpress.XtraEditors.SimpleButton simpleButtonPublish;
        /// <summary>
        /// Created in the constructor with a reference to this control. It supplies the list
        /// contents, the active index, default-profile checks and name conversions.
        /// </summary>
        private Profiles m_ProfileList;
        /// <summary>
        /// Either the object passed to Initialize or a CentralUIClass built here. Every profile
        /// read, write and serialize in this control goes through it, and it is null until
        /// Initialize runs.
        /// </summary>
        private CondorCentral.ICondorAll m_CondorSettings;
        /// <summary>
        /// Set by Initialize. When true, Publish stays disabled whatever is selected.
        /// </summary>
        private bool m_DisablePublishButton;
        /// <summary>
        /// OEM flag. It turns on the disabled-Publish hint on mouse move and, together with the
        /// Kiosk type, the Publish tooltip text update.
        /// </summary>
        private bool m_OEMInstall;
        /// <summary>
        /// Stored by Initialize and exposed through SettingsUpdateMethod.
        /// </summary>
        private Galtarix.VRS.UI.Common.Utilities.Commons.SettingsUpdateDelegate m_SettingsUpdateMethod;
        /// <summary>
        /// True when Initialize received null and created its own settings object. Terminate clears
        /// the reference only in that case.
        /// </summary>
        private bool m_LocalCondorSettings = true;
        /// <summary>
        /// Cached scanner name used as the server folder key in every repository call. An empty
        /// value makes CurrentDefaultScanner query the native library again.
        /// </summary>
        private string m_CurrentDefaultScanner = String.Empty;
        /// <summary>
        /// Used as both the capacity and the maximum capacity of the native name buffer. The native
        /// call is told one less so the terminator fits.
        /// </summary>
        private const int c_nameMax = 100;   //Duplicate of value in ScannerConfig.dll
        /// <summary>
        /// Kiosk until Initialize sets it. Kiosk skips server deletion of shared profiles and, like
        /// OEM, gets the Publish tooltip text update.
        /// </summary>
        private InstallationType m_InstallType = InstallationType.Kiosk;
        /// <summary>
        /// One controller shared by the list box and all seven buttons, and also used to show the
        /// disabled-button hint.
        /// </summary>
        private DevExpress.Utils.ToolTipController toolTipProfile;
        /// <summary>
        /// Key object of the hint currently shown. It stays the same while the pointer moves over
        /// the button and is replaced with a new Guid whenever the hint is hidden.
        /// </summary>
        private object m_oToolTipActiveObject = Guid.NewGuid();

        /// <summary>
        /// Native export, cdecl, looked up only in the assembly's directory. It writes the default
        /// scanner name into the buffer, and a return of 0 is treated as success.
        /// </summary>
        [DllImport("ScannerConfig.dll", CallingConvention = CallingConvention.Cdecl,
            EntryPoint = "ScannerConfig_GetDefaultScanner")]
        [DefaultDllImportSearchPaths(DllImportSearchPath.AssemblyDirectory)]
        static extern int ScannerConfig_GetDefaultScanner(StringBuilder defaultScannerName, int sz);

        /// <summary>
        /// Constructor
        /// </summary>
        public UserControlProfileManager()
        {
            // Must run first, because the tooltip calls below use the buttons it creates.
            InitializeComponent();
            TooltipHelper.SetSuperTip(simpleButtonUp, Properties.Resources.ButtonUpTooltip);
            TooltipHelper.SetSuperTip(simpleButtonDown, Properties.Resources.ButtonDownTooltip);
            TooltipHelper.SetSuperTip(simpleButtonLoad, Properties.Resources.ButtonLoadTooltip);
            TooltipHelper.SetSuperTip(simpleButtonSave, Properties.Resources.ButtonSaveTooltip);
            TooltipHelper.SetSuperTip(simpleButtonSaveAs, Properties.Resources.ButtonSaveAsTooltip);
            TooltipHelper.SetSuperTip(simpleButtonDelete, Properties.Resources.ButtonDeleteTooltip);
            TooltipHelper.SetSuperTip(simpleButtonPublish, Properties.Resources.ButtonPublishTooltip);
            // Created last and given this control, so it exists before Initialize calls
            // m_ProfileList.Initialize.
            this.m_ProfileList = new Profiles(this);
        }
        public Profiles ProfileList
        {
            get { return m_ProfileList; }
        }
        /// <summary>
        /// Null until Initialize has run.
        /// </summary>
        public CondorCentral.ICondorAll CondorSettings
        {
            get { return m_CondorSettings; }
        }
        public Galtarix.VRS.UI.Common.Utilities.Commons.SettingsUpdateDelegate SettingsUpdateMethod
        {
            get { return m_SettingsUpdateMethod; }
        }

        /// <summary>
        /// Return the name of the default scanner 
        /// </summary>
        public string CurrentDefaultScanner
        {
            get
            {
                // Reads the native default only while the cache is empty, for example when
                // Initialize was not called or the setting gave an empty name.
                if (String.IsNullOrEmpty(m_CurrentDefaultScanner))
                {
                    // Capacity and max capacity are both 100, so the buffer cannot grow past that.
                    StringBuilder sbDefaultScanner = new StringBuilder(c_nameMax, c_nameMax);
                    // Passes 99 as the size. A zero return yields the buffer text, for example
                    // "Scanner A", and any other return yields an empty string.
                    string str = (ScannerConfig_GetDefaultScanner(sbDefaultScanner, c_nameMax-1) == 0 ? sbDefaultScanner.ToString(0, sbDefaultScanner.Length) : string.Empty);
                    // Strips characters not allowed in file names, because the name must match the
                    // server's shared profile directory. The result is cached.
                    m_CurrentDefaultScanner = UI.Common.Utilities.Commons.RemoveInvalidFileNameChars(ref str);
                }
                // If the name is still empty, the next access queries the native library again.
                return m_CurrentDefaultScanner;
            }
        }

        /// <summary>
        /// Initialize list box and default button states.
        /// </summary>
        public void Initialize(CondorCentral.ICondorAll condorSettings, Galtarix.VRS.UI.Common.Utilities.Commons.SettingsUpdateDelegate settingsUpdateDelegate, Galtarix.VRS.Administration.Console.VRSRepository.InstallationType installType, bool disablePublishButton, bool oemInstall)
        {
            // store data values provided by parent form
            m_LocalCondorSettings = (condorSettings == null);
            // These flags are stored before InitializeProfileList runs, because
            // EnableDisableButtons, reached from it, reads m_DisablePublishButton, m_OEMInstall
            // and m_InstallType.
            m_DisablePublishButton = disablePublishButton;
            m_OEMInstall = oemInstall;
            // A null argument means this control owns a new CentralUIClass. Otherwise the caller's
            // object is used as is.
            m_CondorSettings = (m_LocalCondorSettings ? new CondorCentral.CentralUIClass() : condorSettings);
            m_SettingsUpdateMethod = settingsUpdateDelegate;
            m_InstallType = installType;

            // initialized profile list
            m_ProfileList.Initialize();

            // init gui 
            InitializeProfileList(true);

            // Get the default scanner name and truncate it so that it never exceeds c_nameMax characters
            // (including the \0) so it matches the name of the server's shared profile directory.
            m_CurrentDefaultScanner = (string)m_CondorSettings.GetSetting((Galtarix.CondorCentral.eCondor_SettingID)16875525, 0, 0);
            // Overwrites any cached name with the settings value after removing invalid file-name
            // characters. The repository calls use this field directly, not the
            // CurrentDefaultScanner property.
            m_CurrentDefaultScanner = UI.Common.Utilities.Commons.RemoveInvalidFileNameChars(ref m_CurrentDefaultScanner);
        }


        /// <summary>
        /// Explicit disposal of resources
        /// </summary>
        public void Terminate()
        {
            // dispose object reference
            if (m_LocalCondorSettings)
            {
                // Only a settings object this control created is released; one supplied by the
                // caller is left untouched.
                m_CondorSettings = null;
            }
        }
 



        /// <summary>
        /// Download profiles.
        /// </summary>
        public void DownloadProfiles()
        {
            // Filled by the proxy and shown only when the result is ExceptionError.
            string strExceptionMessage;

            // call web service to get profiles
            RepositoryActionResult action_result = VRSRepositoryServiceProxy.
                GetInstance().DownloadProfiles(m_CurrentDefaultScanner, out strExceptionMessage);

            // Each known result gets its own message. Only ExceptionError is also logged, and any
            // other value is shown with its enum name.
            switch (action_result)
            {
                case RepositoryActionResult.SharedProfilesNotFoundServer:
                    MsgBox.ShowWarning(this, Properties.Resources.Warning_SharedProfilesNotFoundServer,
                        Properties.Resources.Caption_DownloadProfiles);
                    break;
                case RepositoryActionResult.ProfileFolderNotFound:
                    MsgBox.ShowWarning(this, Properties.Resources.Warning_ProfileFolderNotFound,
                        Properties.Resources.Caption_DownloadProfiles);
                    break;
                case RepositoryActionResult.NoFilesDownloaded:
                    MsgBox.ShowWarning(this, Properties.Resources.Warning_NoFilesDownloaded,
                        Properties.Resources.Caption_DownloadProfiles);
                    break;
                case RepositoryActionResult.ExceptionError:
                    string str = string.Format(Properties.Resources.Error_ServerDownloadException, strExceptionMessage);
                    MsgBox.ShowError(this, str, Properties.Resources.Caption_DownloadProfiles);
                    Commons.WriteToEventLog("Galtarix VRS Repository", str, EventLogEntryType.Error);
                    break;
                case RepositoryActionResult.Success:
                    MsgBox.ShowInformation(this, Properties.Resources.Info_SuccessProfileServerDownload,
                        Properties.Resources.Caption_DownloadProfiles);
                    break;
                default:
                    MsgBox.ShowWarning(this, string.Format(Properties.Resources.Warning_IncorrectDownloadResult, action_result.ToString()),
                        Properties.Resources.Caption_DownloadProfiles);
                    break;
            }
        }


        /// <summary>
        /// Update list displayed in the list box
        /// </summary>
        /// <param name="selectItem"></param>
        private void InitializeProfileList(bool selectItem)
        {
            // update profile names in list box
            listBoxProfiles.BeginUpdate();
            // BeginUpdate and EndUpdate batch the clear and refill into one redraw.
            listBoxProfiles.Items.Clear();

            // Items are added in Profiles order, so list indices match ActiveProfileIndex.
            for (int index = 0; index < m_ProfileList.ListCount; index++)
            {
                listBoxProfiles.Items.Add(m_ProfileList.GetProfile(index));
            }
            listBoxProfiles.EndUpdate();

            // clear selected items
            listBoxProfiles.UnSelectAll();

            // Selecting the active profile raises SelectedIndexChanged, which updates the buttons.
            // With no selection, the else branch calls EnableDisableButtons directly. With
            // selectItem false or an active index of -1, nothing stays selected.
            if (selectItem && (m_ProfileList.ActiveProfileIndex >= 0))
            {
                // set active profile selected
                listBoxProfiles.SetSelected(m_ProfileList.ActiveProfileIndex, true);
            }
            else
            {
                // update GUI
                EnableDisableButtons();
            }
        }

        /// <summary>
        /// Update GUI.
        /// </summary>
        private void EnableDisableButtons()
        {
            // Button states are computed from the current list and selection. With nothing
            // selected, all seven buttons end up disabled.
            int listCount = listBoxProfiles.Items.Count;
            int selectedCount = listBoxProfiles.SelectedIndices.Count;

            // default buttons to false
            bool enableUp = false;
            bool enableDown = false;
            bool enableSaveAs = false;
            bool enablePublish = false;
            bool enableLoad = false;
            bool enableSave = false;
            bool enableDelete = false;

            if (selectedCount > 0)
            {
                // don't allow deletion of default profile (one of selected profiles is default)
                if (selectedCount < listCount)
                {
                    // Delete needs at least one item left unselected and no default profile among
                    // the selection. For example, with 3 items and all 3 selected, Delete stays
                    // off.
                    bool noDefaultSelected = true; 
                    foreach (string item in listBoxProfiles.SelectedItems)
                    {
                        if (m_ProfileList.IsDefaultProfile(item))
                        {
                            noDefaultSelected = false;
                            break;
                        }
                    }

                    if (noDefaultSelected)
                        enableDelete = true;
                }

                // set indices 
                int firstSelectedIndex = listBoxProfiles.SelectedIndices[0];
                // With a single selection, the first and last indices are the same item.
                int lastSelectedIndex = listBoxProfiles.SelectedIndices[selectedCount - 1];

                // enable up and down arrow buttons only one item is selected 
                enableUp = (selectedCount == 1 && firstSelectedIndex > 0);
                // Up and Down need exactly one selected item that is not already at that end. For
                // example, with 4 items, index 0 disables Up and index 3 disables Down.
                enableDown = (selectedCount == 1 && lastSelectedIndex < (listCount - 1));

                // Save, Load and Save As work on exactly one profile. Save is also off for the
                // default profile.
                if (selectedCount == 1)
                {
                    string profileName = (string)listBoxProfiles.SelectedItem;

                    // save button is disabled for the default profile
                    enableSave = !m_ProfileList.IsDefaultProfile(profileName); 

                    // load button depends on selection only
                    enableLoad = true;

                    // set-as button depends on selection only
                    enableSaveAs = true;
                }

                // publish depends on selection AND number of items in list
                enablePublish = (!m_DisablePublishButton && (listCount > 1));
            }

            // enable/disable buttons
            simpleButtonSaveAs.Enabled = enableSaveAs;
            // Publish needs a selection, the publish flag not set, and more than one item in the
            // list. A list holding only one item never enables it.
            simpleButtonLoad.Enabled = enableLoad;
            simpleButtonSave.Enabled = enableSave;
            simpleButtonDelete.Enabled = enableDelete;
            simpleButtonUp.Enabled = enableUp;
            simpleButtonDown.Enabled = enableDown;
            simpleButtonPublish.Enabled = enablePublish;

            // Only OEM and Kiosk installs get the enabled or disabled Publish text. Other installs
            // keep the tooltip set in the constructor.
            if (m_OEMInstall || m_InstallType == InstallationType.Kiosk)
            {
                // Update tooltip
                string condition = (enablePublish == true ?
                    Properties.Resources.Tooltip_PublishButtonEnabled :
                    Properties.Resources.Tooltip_PublishButtonDisabled);

                TooltipHelper.SetSuperTip(simpleButtonPublish, condition);
            }
        }

        /// <summary>
        /// Publish only profiles that need to be publish. This method iterates through the items in the list and calls ProfileList with the assigned item.
        /// </summary>
        private void PublishProfiles()
        {
            ArrayList arlProfiles = new ArrayList();
            string strExceptionMessage = string.Empty;
            string strAssignedProfileItem = string.Empty;

            // The setting's string value is passed unchanged to PublishProfile.
            string strPersistNextTimeUse = (string)m_CondorSettings.GetSetting((Galtarix.CondorCentral.eCondor_SettingID)16867334, 0, 0);
                      
            foreach (string profileItem in listBoxProfiles.Items)
            {           
                // Every listed item is mapped, not just the selected ones.
                strAssignedProfileItem = m_ProfileList.GetProfileToPublish(profileItem);

                // Items whose publish name is exactly "Default settings" are left out.
                if (!strAssignedProfileItem.Equals("Default settings"))
                {
                    arlProfiles.Add(strAssignedProfileItem);
                }                  
            }

            // If no names remain, NoFilesDownloaded is used as a local result and the service is
            // not called.
            RepositoryActionResult action_result = (
                arlProfiles.Count == 0 ? RepositoryActionResult.NoFilesDownloaded :
                VRSRepositoryServiceProxy.GetInstance().PublishProfile(arlProfiles, strPersistNextTimeUse,
                m_CurrentDefaultScanner, out strExceptionMessage)
                );

            switch (action_result)
            {
                case RepositoryActionResult.NoFilesDownloaded:
                    // The message names the selected item, even though the publish covered the
                    // whole list.
                    MsgBox.ShowError(this, string.Format(Properties.Resources.Error_ProfileNotFound,
                        (string)listBoxProfiles.SelectedItem), Properties.Resources.Caption_PublishProfile);
                    break;
                case RepositoryActionResult.ExceptionError:
                    string str = string.Format(Properties.Resources.Error_ServerPublishException,
                        strExceptionMessage);
                    MsgBox.ShowError(this, str, Properties.Resources.Caption_PublishProfile);
                    Commons.WriteToEventLog("Galtarix VRS Repository", str, EventLogEntryType.Error);
                    break;
                case RepositoryActionResult.Success:
                    MsgBox.ShowInformation(this, Properties.Resources.Info_SuccessProfileServerPublish,
                        Properties.Resources.Caption_PublishProfile);
                    break;
                default:
                    MsgBox.ShowWarning(this, string.Format(Properties.Resources.Warning_IncorrectPublishResult, action_result.ToString()),
                        Properties.Resources.Caption_PublishProfile);
                    break;
            }
        }
        private void PublishTrainingData()
        {
            string strExceptionMessage;

            // Publish Training data to ProcessClientBiometric\{scanner name} folder
            RepositoryActionResult action_result_training_data = VRSRepositoryServiceProxy.
                GetInstance().PublishTrainingData(m_CurrentDefaultScanner,
                out strExceptionMessage);

            // Each result shows a message. PartialTrainingFolderMissing and ExceptionError are
            // also logged, and the first logs the fixed resource text.
            switch (action_result_training_data)
            {
                case RepositoryActionResult.NoFilesDownloaded:
                    MsgBox.ShowWarning(this, Properties.Resources.Warning_TrainingDataNotFound,
                        Properties.Resources.Caption_PublishAutoProfile);
                    break;
                case RepositoryActionResult.PartialTrainingFolderMissing:
                    MsgBox.ShowError(this, Properties.Resources.Error_PublishFailed,
                        Properties.Resources.Caption_PublishAutoProfile);
                    Commons.WriteToEventLog("Galtarix VRS Repository", Properties.Resources.Error_PublishFailed,
                        EventLogEntryType.Error);
                    break;
                case RepositoryActionResult.ExceptionError:
                    string str = string.Format(Properties.Resources.Error_ServerDownloadException,
                        strExceptionMessage);
                    MsgBox.ShowError(this, str, Properties.Resources.Caption_PublishAutoProfile);
                    Commons.WriteToEventLog("Galtarix VRS Repository", str, EventLogEntryType.Error);
                    break;
                case RepositoryActionResult.Success:
                    MsgBox.ShowInformation(this, Properties.Resources.Info_SuccessPublishServer,
                        Properties.Resources.Caption_PublishAutoProfile);
                    break;
                default:
                    MsgBox.ShowWarning(this, string.Format(Properties.Resources.Warning_IncorrectPublishResult,
                        action_result_training_data.ToString()), Properties.Resources.Caption_PublishAutoProfile);
                    break;
            }

        }

        #region Tooltips for disabled buttons

        private void ShowTooltipForDisabledButton(SimpleButton button)
        {
            // Builds a SuperTip from the button's own SuperTip, placed at the pointer's screen
            // position and shown after 500 ms.
            DevExpress.Utils.ToolTipControlInfo info = new DevExpress.Utils.ToolTipControlInfo();
            info.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
            info.SuperTip = button.SuperTip;
            info.ToolTipPosition = Control.MousePosition;
            // The same key object is used across mouse moves, so the controller treats repeated
            // calls as the same hint.
            info.Object = m_oToolTipActiveObject;
            info.Interval = 500;
            toolTipProfile.ShowHint(info);
        }

        private void HideTooltipForDisabledButton()
        {
            toolTipProfile.HideHint();
            // A new key makes the next show a different hint from the one just hidden.
            m_oToolTipActiveObject = Guid.NewGuid();
        }

        #endregion

 

        #region Button click handlers


        private void simpleButtonUp_Click(object sender, EventArgs e)
        {
            // Moving only makes sense for a single selection. With several items selected, the
            // handler does nothing.
            if (listBoxProfiles.SelectedIndices.Count == 1)
            {
                int selectedIndex = listBoxProfiles.SelectedIndex;
                if (selectedIndex > 0)
                {
                    // The settings object is given the name without the shared tag, boxed because
                    // SetSetting takes it by ref.
                    object strSelectedProfileName = m_ProfileList.RemoveSharedTag((string)listBoxProfiles.SelectedItem);
                    // Passing c_MoveUp with this setting moves the named profile one place up; the list
                    // is then reread and the moved item reselected at its new index.
                    m_CondorSettings.SetSetting(Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Global_Settings_Profile_Name, ref strSelectedProfileName, Profiles.c_MoveUp, 0); 
                    m_ProfileList.Refresh();
                    InitializeProfileList(false);
                    // The list is rebuilt without selecting the active profile, then the moved
                    // item is selected at its new index, which updates the buttons.
                    listBoxProfiles.SetSelected(selectedIndex - 1, true);
                }
            }
        }

        private void simpleButtonDown_Click(object sender, EventArgs e)
        {
            if (listBoxProfiles.SelectedIndices.Count == 1)
            {
                int selectedIndex = listBoxProfiles.SelectedIndex;
                // The last item cannot move further down.
                if (selectedIndex < (listBoxProfiles.Items.Count - 1))
                {
                    object strSelectedProfileName = m_ProfileList.RemoveSharedTag((string)listBoxProfiles.SelectedItem);
                    // Passing c_MoveDown with the same setting used by the Up button moves the profile one
                    // place down.
                    m_CondorSettings.SetSetting(Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Global_Settings_Profile_Name, ref strSelectedProfileName, Profiles.c_MoveDown, 0); 
                    m_ProfileList.Refresh();
                    InitializeProfileList(false);
                    listBoxProfiles.SetSelected(selectedIndex + 1, true); 
                }
            }
        }

        private void simpleButtonLoad_Click(object sender, EventArgs e)
        {
            if (listBoxProfiles.SelectedIndices.Count == 1)
            {
                // The displayed name, tag included, is handed to LoadProfile.
                m_ProfileList.LoadProfile((string)listBoxProfiles.SelectedItem);
            }
        }

        private void simpleButtonSave_Click(object sender, EventArgs e)
        {
            // Note: Data is non-persisted data. Explicitly write to Registry in order
            // to save with the rest of scanner settings.
            if ((listBoxProfiles.SelectedIndices.Count == 1) && (listBoxProfiles.SelectedIndex < listBoxProfiles.Items.Count))
            {
                // The settings call gets the untagged name, while LoadProfile below gets the
                // displayed name, as in the Load handler.
                object strSelectedProfileName = m_ProfileList.RemoveSharedTag((string) listBoxProfiles.SelectedItem);
                // This setting only changes data that is not persisted; Serialize writes it so
                // it is saved with the rest of the scanner settings.
                m_CondorSettings.SetSetting(Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Name, ref strSelectedProfileName, 0, 0); 

                // Explicitly write to Registry
                m_CondorSettings.Serialize(0);

                // Reload profile.
                m_ProfileList.LoadProfile((string)listBoxProfiles.SelectedItem);
            }
        }

        private void simpleButtonSaveAs_Click(object sender, EventArgs e)
        {
            // The dialog gets the profile list. On OK the list is rebuilt with the active profile
            // selected, and cancel leaves it unchanged.
            NewProfile newProfileDlg = new NewProfile(m_ProfileList);
            if (newProfileDlg.ShowDialog(this) == DialogResult.OK)
            {
                InitializeProfileList(true);
            }
        }

        private void simpleButtonDelete_Click(object sender, System.EventArgs e)
        {
            // These lines are to prevent a corner case when a scanner-specific profile is deleted,
            // then the corresponding General profile is active and the corresponding General profile 
            // is to be deleted -- which switches the scanner-specific profile, going active.
            int numberSelected = listBoxProfiles.SelectedIndices.Count;
            // The active index is captured before any deletion, because the deletions can change
            // it.
            int activeProfileIndex = m_ProfileList.ActiveProfileIndex;
            bool bWasActiveIndexDeleted = false;

            if (numberSelected > 0)
            {
                string strCaption = (numberSelected > 1 ? Properties.Resources.Confirm_BeforeDeletingProfilesCaption :
                    Properties.Resources.Confirm_BeforeDeletingProfileCaption);
                string strText = (numberSelected > 1 ? Properties.Resources.Confirm_BeforeDeletingProfiles :
                    Properties.Resources.Confirm_BeforeDeletingProfile);

                // Only an explicit No aborts; any other answer goes on to delete.
                if (MsgBox.AskQuestion(this, strText, strCaption, MessageBoxDefaultButton.Button1) == DialogResult.No)
                    return;

                // Must iterate in reverse order because RemoveProfile() will cause the indices to shift.
                for (int index = numberSelected - 1; index >= 0; index--)
                {
                    // Indices come from the list box selection, which stays unchanged until the
                    // loop ends.
                    int iSharedProfileIndex = listBoxProfiles.SelectedIndices[index];
                    if (iSharedProfileIndex == activeProfileIndex)
                    {
                        // The active profile is about to be deleted
                        bWasActiveIndexDeleted = true;
                    }

                    // The settings call gets the untagged name, while the server delete gets
                    // GetProfileToPublish's form of it.
                    string strProfileName = m_ProfileList.RemoveSharedTag(
                    (string)listBoxProfiles.Items[iSharedProfileIndex]);

                    string strProfileNoShareTag = m_ProfileList.GetProfileToPublish(strProfileName);

                    // Set object to match profile.
                    object strSelectedProfileName = strProfileName;
                    // Passing c_Delete with this setting deletes the named profile; the list box itself
                    // is not rebuilt until the loop ends.
                    m_CondorSettings.SetSetting(Galtarix.CondorCentral.eCondor_SettingID.SETTING_VRSMainSettings_Profile_Global_Settings_Profile_Name, ref strSelectedProfileName, Profiles.c_Delete, 0);                    

                    // Delete and re-initialize profile list
                    //KiosK shouldn't delete shared profiles
                    if ((m_InstallType == InstallationType.FullServer) || (m_InstallType == InstallationType.Workstation))
                        DeleteServerSharedProfile(strProfileNoShareTag);
                }
            }
            // This runs even when nothing was selected, so the list is always reread.
            m_ProfileList.Refresh();
            
            // If active profile or a shared profile was deleted then the default
            //  profile needs to be loaded to prevent inconsistencies.
            bool wasProfileChanged = ((bWasActiveIndexDeleted || m_ProfileList.ActiveProfileIndex == -1) ?
                m_ProfileList.TryToSetProfileToDefault() : true );

            InitializeProfileList(wasProfileChanged);
        }

        private void DeleteServerSharedProfile(string strProfileName)
        {
            string strExceptionMessage;

            // call web service to delete published profile
            RepositoryActionResult action_result = VRSRepositoryServiceProxy.
                GetInstance().DeletePublishedProfile(m_CurrentDefaultScanner, strProfileName,
                out strExceptionMessage);

            // Called once per deleted profile, so deleting n profiles on a server or workstation
            // install can show n messages.
            switch (action_result)
            {
                case RepositoryActionResult.NoFilesDownloaded:
                    MsgBox.ShowWarning(this, Properties.Resources.Warning_SharedProfilesNotFoundServer,
                        Properties.Resources.Caption_PublishProfile);
                    break;
                case RepositoryActionResult.ExceptionError:
                    string str = string.Format(Properties.Resources.Error_ServerDownloadException, strExceptionMessage);
                    MsgBox.ShowError(this, str, Properties.Resources.Caption_PublishProfile);
                    Commons.WriteToEventLog("Galtarix VRS Repository", str, EventLogEntryType.Error);
                    break;
                case RepositoryActionResult.Success:
                    MsgBox.ShowInformation(this, Properties.Resources.Info_SuccessPublishServer,
                        Properties.Resources.Caption_PublishProfile);                    
                    break;
                default:
                    MsgBox.ShowWarning(this, string.Format(Properties.Resources.Warning_IncorrectPublishResult, action_result.ToString()),
                        Properties.Resources.Caption_PublishProfile);
                    break;
            }
        }

        private void simpleButtonPublish_Click(object sender, System.EventArgs e)
        {
            // Training data is published even when the profile publish reported an error, and each
            // step shows its own message.
            PublishProfiles();
            PublishTrainingData();
        }
        #endregion

        #region Event handlers

        private void listBoxProfiles_SelectedIndexChanged(object sender, EventArgs e)
        {
            EnableDisableButtons();
        }

        /// <summary>
        /// Load acts only when exactly one item is selected, so a double click during
        /// multi-selection does nothing.
        /// </summary>
        private void listBoxProfiles_DoubleClick(object sender, EventArgs e)
        {
            // perform load operation
            simpleButtonLoad_Click(sender, e);
        }

        /// <summary>
        /// A disabled button raises no mouse events of its own, so the pointer over it is tracked
        /// here. This happens only for OEM installs.
        /// </summary>
        private void UserControlProfileManager_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_OEMInstall)
            {
                // Mouse coordinates are client coordinates of this control, as GetChildAtPoint
                // expects.
                SimpleButton button = GetChildAtPoint(new Point(e.X, e.Y)) as SimpleButton;

                // The button is matched by the Name set in InitializeComponent, and the hint shows
                // only while Publish is visible and disabled.
                if (button != null && button.Name.Equals("simpleButtonPublish") && button.Visible &&
                    !button.Enabled)
                {
                    ShowTooltipForDisabledButton(button);
                }
                else
                {
                    HideTooltipForDisabledButton();
                }
            }
        }

        private void UserControlProfileManager_MouseLeave(object sender, EventArgs e)
        {
            HideTooltipForDisabledButton();
        }

        private void UserControlProfileManager_VisibleChanged(object sender, EventArgs e)
        {
            HideTooltipForDisabledButton();
        }

        #endregion

        /// <summary>
        /// Kept empty, because the profile state lives in the settings object.
        /// </summary>
        public void LoadSettings()
        {
            // nothing to persist
        }
        public void SaveSettings()
        {
            // nothing to persist
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container only on explicit disposal, then the base class.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Sets the list to MultiExtended selection, which the multi-delete and Delete enable rules
        /// depend on. Every control is wired to toolTipProfile and its handler here.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserControlProfileManager));
            this.listBoxProfiles = new DevExpress.XtraEditors.ListBoxControl();
            this.toolTipProfile = new DevExpress.Utils.ToolTipController();
            this.simpleButtonSaveAs = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonLoad = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonSave = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonDelete = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonUp = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonDown = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonPublish = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.listBoxProfiles)).BeginInit();
            this.SuspendLayout();
            // 
            // listBoxProfiles
            // 
            resources.ApplyResources(this.listBoxProfiles, "listBoxProfiles");
            this.listBoxProfiles.Name = "listBoxProfiles";
            this.listBoxProfiles.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.listBoxProfiles.ToolTipController = this.toolTipProfile;
            this.listBoxProfiles.SelectedIndexChanged += new System.EventHandler(this.listBoxProfiles_SelectedIndexChanged);
            this.listBoxProfiles.DoubleClick += new System.EventHandler(this.listBoxProfiles_DoubleClick);
            // 
            // toolTipProfile
            // 
            this.toolTipProfile.Rounded = true;
            this.toolTipProfile.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
            // 
            // simpleButtonSaveAs
            // 
            this.simpleButtonSaveAs.Appearance.Options.UseTextOptions = true;
            this.simpleButtonSaveAs.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            resources.ApplyResources(this.simpleButtonSaveAs, "simpleButtonSaveAs");
            this.simpleButtonSaveAs.Name = "simpleButtonSaveAs";
            this.simpleButtonSaveAs.ToolTipController = this.toolTipProfile;
            this.simpleButtonSaveAs.Click += new System.EventHandler(this.simpleButtonSaveAs_Click);
            // 
            // simpleButtonLoad
            // 
            resources.ApplyResources(this.simpleButtonLoad, "simpleButtonLoad");
            this.simpleButtonLoad.Name = "simpleButtonLoad";
            this.simpleButtonLoad.ToolTipController = this.toolTipProfile;
            this.simpleButtonLoad.Click += new System.EventHandler(this.simpleButtonLoad_Click);
            // 
            // simpleButtonSave
            // 
            resources.ApplyResources(this.simpleButtonSave, "simpleButtonSave");
            this.simpleButtonSave.Name = "simpleButtonSave";
            this.simpleButtonSave.ToolTipController = this.toolTipProfile;
            this.simpleButtonSave.Click += new System.EventHandler(this.simpleButtonSave_Click);
            // 
            // simpleButtonDelete
            // 
            resources.ApplyResources(this.simpleButtonDelete, "simpleButtonDelete");
            this.simpleButtonDelete.Name = "simpleButtonDelete";
            this.simpleButtonDelete.ToolTipController = this.toolTipProfile;
            this.simpleButtonDelete.Click += new System.EventHandler(this.simpleButtonDelete_Click);
            // 
            // simpleButtonUp
            // 
            resources.ApplyResources(this.simpleButtonUp, "simpleButtonUp");
            this.simpleButtonUp.Name = "simpleButtonUp";
            this.simpleButtonUp.ToolTipController = this.toolTipProfile;
            this.simpleButtonUp.Click += new System.EventHandler(this.simpleButtonUp_Click);
            // 
            // simpleButtonDown
            // 
            resources.ApplyResources(this.simpleButtonDown, "simpleButtonDown");
            this.simpleButtonDown.Name = "simpleButtonDown";
            this.simpleButtonDown.ToolTipController = this.toolTipProfile;
            this.simpleButtonDown.Click += new System.EventHandler(this.simpleButtonDown_Click);
            // 
            // simpleButtonPublish
            // 
            resources.ApplyResources(this.simpleButtonPublish, "simpleButtonPublish");
            this.simpleButtonPublish.Name = "simpleButtonPublish";
            this.simpleButtonPublish.ToolTipController = this.toolTipProfile;
            this.simpleButtonPublish.Click += new System.EventHandler(this.simpleButtonPublish_Click);
            // 
            // UserControlProfileManager
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.simpleButtonPublish);
            this.Controls.Add(this.simpleButtonDown);
            this.Controls.Add(this.simpleButtonUp);
            this.Controls.Add(this.simpleButtonDelete);
            this.Controls.Add(this.simpleButtonSave);
            this.Controls.Add(this.simpleButtonLoad);
            this.Controls.Add(this.simpleButtonSaveAs);
            this.Controls.Add(this.listBoxProfiles);
            this.Name = "UserControlProfileManager";
            this.VisibleChanged += new System.EventHandler(this.UserControlProfileManager_VisibleChanged);
            this.MouseLeave += new System.EventHandler(this.UserControlProfileManager_MouseLeave);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.UserControlProfileManager_MouseMove);
            ((System.ComponentModel.ISupportInitialize)(this.listBoxProfiles)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
