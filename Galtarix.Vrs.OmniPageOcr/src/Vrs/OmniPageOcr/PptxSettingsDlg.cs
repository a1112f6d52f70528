/*
 * Modal settings dialog for viewing, editing and managing named OCR profiles whose settings type
 * is IPptxOcrProfileSettings. On Load it loads profiles through the profile manager, fills the
 * page-layout and picture-resolution combos, and selects the profile named by Settings.
 * SelectProfile swaps Settings for a copy of the matching stored profile, and LoadSettingsDlgData
 * pushes its values into the controls. Change handlers enable Save only when a control differs
 * from Settings and the default profile is not active, and SaveSettingsDlgData writes control
 * values back into Settings. Save, Save As and Delete each remove and re-add or remove a profile
 * in the manager, persist the store and reload the cached profile array.
 */
namespace Galtarix.Vrs.OmniPageOcr
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using DevExpress.XtraEditors;
    using Galtarix.Vrs.Ocr;
    using GaltarixVRS.Common;
    using GaltarixVRS.Utilities;

    /// <summary>
    /// This is the primary configuration dialog for the OmniPage OCR plugin. It is used to select language
    /// and other engine setting for recognition.
    /// </summary>
    public partial class PptxSettingsDlg : XtraForm
    {
        /// <summary>
        /// ProfileManager Instance
        /// </summary>
        private IOcrProfileMgr m_oOcrProfileMgr;

        /// <summary>
        /// OCR Profiles list
        /// </summary>
        private IPptxOcrProfileSettings[] m_oPptxOcrProfiles;

        /// <summary>
        /// Active Profile Name
        /// </summary>
        private string m_strActiveProfileName;

        /// <summary>
        /// Form Data Valid
        /// </summary>
        private bool m_bFormDataValid;

        /// <summary>
        /// Help Manager
        /// </summary>
        private OcrHelpManager m_oOcrHelpManager;

        /// <summary>
        /// Is Object Disposed
        /// </summary>
        private bool m_bDisposed;

        /// <summary>
        /// A pointer to the engine settings that will determine how recognition is performed.
        /// </summary>
        public IPptxOcrProfileSettings Settings { get; set; }

        /// <summary>
        /// A pointer to the array that holds all of the engine languages
        /// </summary>
        public IOcrLanguage[] EngineLanguages { get; set; }

        /// <summary>
        /// The names of the code pages supported by the engine.
        /// </summary>
        public string[] EngineCodePages { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="PptxSettingsDlg"/> class.
        /// </summary>
        public PptxSettingsDlg()
        {
            // Must run first, since it creates every control used below and wires all event
            // handlers.
            this.InitializeComponent();
            // Each dialog owns its own profile manager; no profiles are loaded until
            // InitAndLoadProfiles runs from the Load event.
            this.m_oOcrProfileMgr = new OcrProfileMgr();
            // An empty active name matches no profile name, so the first SelectProfile call with a
            // non-empty name searches the cached array.
            this.m_strActiveProfileName = string.Empty;
            // Starts true so that closing is cancelled only after OK validation fails.
            this.m_bFormDataValid = true;

            // The languages text can only change through the Languages dialog, so
            // ValidateSettingsDlgData checks text written by this class.
            this.txtEditLanguages.ReadOnly = true;

            // Disable tooltips of the control
            this.chkEditLineBreaks.ShowToolTips = false;
            this.chkEditPageBreaks.ShowToolTips = false;
            this.chkEditRemovePicture.ShowToolTips = false;
            this.chkEditTextColor.ShowToolTips = false;
            // Shared help manager, used only by the HelpRequested handler.
            this.m_oOcrHelpManager = OcrHelpManager.GetInstance();
        }

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="PptxSettingsDlg"/> class and
        /// optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">True to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // Repeated Dispose calls return here, so handlers are unhooked and the base is
            // disposed once.
            if (this.m_bDisposed)
            {
                return;
            }

            // The designer container is disposed only on the managed path; the unhooking below
            // runs on both paths.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            // Remove event handlers of the controls
            this.cboEditProfileName.SelectedIndexChanged -= new EventHandler(this.cboEditProfileName_SelectedIndexChanged);
            this.chkEditTextColor.CheckedChanged -= new EventHandler(this.chkEditTextColor_CheckedChanged);
            this.chkEditPageBreaks.CheckedChanged -= new EventHandler(this.chkEditPageBreaks_CheckedChanged);
            this.chkEditLineBreaks.CheckedChanged -= new EventHandler(this.chkEditLineBreaks_CheckedChanged);
            this.btnAdvancedOcr.Click -= new EventHandler(this.btnAdvancedOcr_Click);
            this.btnSelectLanguages.Click -= new EventHandler(this.btnSelectLanguages_Click);
            this.cboEditPageLayout.SelectedIndexChanged -= new EventHandler(this.cboEditPageLayout_SelectedIndexChanged);
            this.cboEditResolution.SelectedIndexChanged -= new EventHandler(this.cboEditResolution_SelectedIndexChanged);
            this.chkEditRemovePicture.CheckedChanged -= new EventHandler(this.chkEditRemovePicture_CheckedChanged);
            this.btnSave.Click -= new EventHandler(this.btnSave_Click);
            this.btnSaveAs.Click -= new EventHandler(this.btnSaveAs_Click);
            this.btnDelete.Click -= new EventHandler(this.btnDelete_Click);
            this.btnOK.Click -= new EventHandler(this.btnOK_Click);
            this.FormClosing -= new FormClosingEventHandler(this.PptxSettingsDlg_FormClosing);
            this.Load -= new EventHandler(this.PptxSettingsDlg_Load);
            this.HelpRequested -= new HelpEventHandler(this.PptxSettingsDlg_HelpRequested);

            // Base disposal comes after unhooking, and the flag is set last so a failure in base
            // disposal leaves a later call able to retry.
            base.Dispose(disposing);
            this.m_bDisposed = true;
        }

        #region Event Handlers

        /// <summary>
        /// Called when the profile selection is changed.
        /// </summary>
        private void cboEditProfileName_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Null when nothing is selected, for example while the combo items are being rebuilt.
            object selectedItem = this.cboEditProfileName.SelectedItem;
            if (selectedItem != null)
            {
                string profileName = selectedItem.ToString();
                // Compared case-insensitively, so when LoadSettingsDlgData selects the
                // already-active profile in the combo, the event does not start another
                // SelectProfile and reload.
                if (string.Compare(profileName, this.m_strActiveProfileName, StringComparison.OrdinalIgnoreCase) != 0)
                {
                    this.SelectProfile(profileName);
                }
            }
        }

        /// <summary>
        /// Called when the page layout selection is changed.
        /// </summary>
        private void cboEditPageLayout_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The cast yields null unless the item is one of the EngineSettingItem entries added
            // in the Load handler.
            var selItemPageLayout = this.cboEditPageLayout.SelectedItem as EngineSettingItem;
            if ((selItemPageLayout != null) && !OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName)
                && (this.Settings.OutputMode != selItemPageLayout.IntValue))
            {
                // Save is only ever enabled here, never disabled, so choosing the original layout
                // again leaves it enabled until SaveSettingsDlgData or LoadSettingsDlgData resets
                // it.
                this.btnSave.Enabled = true;
            }
        }

        /// <summary>
        /// Called when the Languages... button is clicked.
        /// </summary>
        private void btnSelectLanguages_Click(object sender, EventArgs e)
        {
            // The Languages dialog edits a copy, so cancelling it leaves Settings unchanged.
            using (var languagesDlg = new Languages())
            {
                // This is the same object as Settings and is kept only for the comparison after
                // the dialog closes.
                IOcrEngineSettings originalSettings = this.Settings;
                IPptxOcrProfileSettings clonedOrigSettings = this.Settings.MakeCopy() as IPptxOcrProfileSettings;

                languagesDlg.Settings = clonedOrigSettings;
                languagesDlg.AvailableLanguages = this.EngineLanguages;
                languagesDlg.CodePageNames = this.EngineCodePages;
                DialogResult ret = languagesDlg.ShowDialog(this);
                if (ret == DialogResult.OK)
                {
                    IOcrEngineSettings newSettings = languagesDlg.Settings;

                    bool updateSettings = false;

                    // If SettingsEquals reports the copy unchanged, neither Settings, the text box
                    // nor the Save button is touched.
                    if (!originalSettings.SettingsEquals(newSettings))
                    {
                        updateSettings = true;
                    }

                    if (updateSettings)
                    {
                        // Only these four fields are copied back; every other field of Settings
                        // keeps the value it had before the dialog opened.
                        this.Settings.SystemCodePage = newSettings.SystemCodePage;
                        this.Settings.CodePage = newSettings.CodePage;
                        this.Settings.TextDirection = newSettings.TextDirection;
                        this.Settings.Languages = newSettings.Languages;
                        // The text box is refreshed so ValidateSettingsDlgData sees the new list,
                        // for example "English; German" for two languages.
                        string languageList = this.Settings.Languages.ToDelimitedString("; ");
                        this.txtEditLanguages.Text = languageList;

                        // Changes to the default profile still update Settings but never enable
                        // Save, because that profile cannot be overwritten.
                        if (!OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName))
                        {
                            this.btnSave.Enabled = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Called when the Advanced OCR... button is clicked.
        /// </summary>
        private void btnAdvancedOcr_Click(object sender, EventArgs e)
        {
            // Same copy, compare and copy-back pattern as the Languages button, applied to the
            // advanced engine fields.
            using (var advancedOcrDlg = new AdvancedOcrSettingsDlg())
            {
                IOcrEngineSettings originalSettings = this.Settings;
                IPptxOcrProfileSettings clonedOrigSettings = this.Settings.MakeCopy() as IPptxOcrProfileSettings;
                advancedOcrDlg.Settings = clonedOrigSettings;
                DialogResult ret = advancedOcrDlg.ShowDialog(this);

                if (ret == DialogResult.OK)
                {
                    IOcrEngineSettings newSettings = advancedOcrDlg.Settings;

                    bool updateSettings = false;

                    if (!originalSettings.SettingsEquals(newSettings))
                    {
                        updateSettings = true;
                    }

                    if (updateSettings)
                    {
                        // Only performance, rotation, resolution enhancement and text type are
                        // taken from the advanced dialog.
                        this.Settings.EnginePerformance = newSettings.EnginePerformance;
                        this.Settings.ImageRotation = newSettings.ImageRotation;
                        this.Settings.ImageResolutionEnhancement = newSettings.ImageResolutionEnhancement;
                        this.Settings.TextType = newSettings.TextType;

                        if (!OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName))
                        {
                            this.btnSave.Enabled = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Called when the checked state of page breaks check edit changes.
        /// </summary>
        private void chkEditPageBreaks_CheckedChanged(object sender, EventArgs e)
        {
            // Enabled only when the box differs from the stored value, so the events raised while
            // LoadSettingsDlgData assigns Checked from Settings do not count as changes.
            if (!OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName) && (this.chkEditPageBreaks.Checked != this.Settings.PageBreaks))
            {
                this.btnSave.Enabled = true;
            }
        }

        /// <summary>
        /// Called when the checked state of line breaks check edit changes.
        /// </summary>
        private void chkEditLineBreaks_CheckedChanged(object sender, EventArgs e)
        {
            if (!OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName) && (this.chkEditLineBreaks.Checked != this.Settings.LineBreaks))
            {
                this.btnSave.Enabled = true;
            }
        }

        /// <summary>
        /// Called when the checked state of the chkEditTextColor changes.
        /// </summary>
        private void chkEditTextColor_CheckedChanged(object sender, EventArgs e)
        {
            if (!OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName) && (this.chkEditTextColor.Checked != this.Settings.CharColors))
            {
                this.btnSave.Enabled = true;
            }
        }

        /// <summary>
        /// Called when the checked state of the chkEditRemovePicture changes.
        /// </summary>
        private void chkEditRemovePicture_CheckedChanged(object sender, EventArgs e)
        {
            // Removing pictures makes the resolution meaningless, so its combo and label are
            // disabled; this runs even for the default profile.
            bool bEnabled = !this.chkEditRemovePicture.Checked;
            this.cboEditResolution.Enabled = bEnabled;
            this.lblResolution.Enabled = bEnabled;

            if (!OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName) && (this.chkEditRemovePicture.Checked != this.Settings.RemovePictures))
            {
                this.btnSave.Enabled = true;
            }
        }

        /// <summary>
        /// Called when the picture resolution selection is changed.
        /// </summary>
        private void cboEditResolution_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Resolution items hold OcrPicture values as ints, compared with Settings.Pictures.
            var selItem = this.cboEditResolution.SelectedItem as EngineSettingItem;
            if ((selItem != null) && !OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName) && (selItem.IntValue != this.Settings.Pictures))
            {
                this.btnSave.Enabled = true;
            }
        }

        /// <summary>
        /// Called when Save button is clicked.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            // The Save button is already disabled for the default profile; this guard also blocks
            // a click raised in any other way.
            if (!OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName))
            {
                // Control values must be written into Settings before it is stored, and this also
                // disables Save again.
                this.SaveSettingsDlgData();

                string profileName = this.Settings.Name;
                // Removing first makes the add replace any stored profile of the same name; a
                // positive result from AddPptxOcrProfile is treated as success.
                this.m_oOcrProfileMgr.RemovePptxOcrProfile(profileName);
                int ret = this.m_oOcrProfileMgr.AddPptxOcrProfile(this.Settings);
                if (ret > 0)
                {
                    this.m_oOcrProfileMgr.SaveProfiles();
                    // Only the cached array is reloaded; the controls already show the saved
                    // values, so they are not reloaded.
                    this.RefreshProfiles();
                }
            }
        }

        /// <summary>
        /// Called when Save As button is clicked.
        /// </summary>
        private void btnSaveAs_Click(object sender, EventArgs e)
        {
            // Save As requires a non-empty language list, and an invalid form shows a message and
            // stores nothing.
            if (this.ValidateSettingsDlgData())
            {
                this.SaveSettingsDlgData();

                using (var saveAsDlg = new SaveAsProfile())
                {
                    // Existing names go to the Save As dialog; the list is empty when no profiles
                    // have been cached.
                    var profileNames = new List<string>();
                    if (this.m_oPptxOcrProfiles != null)
                    {
                        foreach (var profileSetting in this.m_oPptxOcrProfiles)
                        {
                            profileNames.Add(profileSetting.Name);
                        }
                    }

                    saveAsDlg.ProfileNames = profileNames.ToArray();
                    if (saveAsDlg.ShowDialog(this) == DialogResult.OK)
                    {
                        string profileName = saveAsDlg.ProfileName;

                        // A copy is renamed so Settings keeps its old name until SelectProfile
                        // replaces it with the stored copy.
                        var clonedSettings = this.Settings.MakeCopy() as IPptxOcrProfileSettings;
                        // Removing the chosen name first means picking an existing name overwrites
                        // that profile.
                        this.m_oOcrProfileMgr.RemovePptxOcrProfile(profileName);
                        clonedSettings.Name = profileName;
                        int ret = this.m_oOcrProfileMgr.AddPptxOcrProfile(clonedSettings);
                        if (ret > 0)
                        {
                            this.m_oOcrProfileMgr.SaveProfiles();
                            this.RefreshProfiles();
                            // The new name differs from the active one, so SelectProfile finds it
                            // in the refreshed array and reloads the controls; if it differs only
                            // in case, the search is skipped and only the controls reload.
                            this.SelectProfile(profileName);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Called when Delete button is clicked.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            // The Delete button is disabled for the default profile; this guard also stops a click
            // raised in any other way.
            if (!OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName))
            {
                string profileName = this.Settings.Name;
                if (!string.IsNullOrEmpty(profileName))
                {
                    // The resource text is a format string that receives the profile name.
                    string strMsg = string.Format(Properties.Resources.DELETE_PROFILE_QUESTION, profileName);
                    if (XtraMessageBox.Show(this, strMsg, Properties.Resources.DELETE_PROFILE_CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        // Unlike AddPptxOcrProfile, removal reports success as a bool; nothing is
                        // saved or refreshed if it fails.
                        bool ret = this.m_oOcrProfileMgr.RemovePptxOcrProfile(profileName);
                        if (ret)
                        {
                            this.m_oOcrProfileMgr.SaveProfiles();
                            this.RefreshProfiles();
                            // After deletion the dialog falls back to the default profile; the
                            // active name is still the deleted one, so SelectProfile searches and,
                            // if the default is stored, replaces Settings with it.
                            profileName = OmniPageConstants.DEFAULT_OCR_PROFILENAME;
                            this.SelectProfile(profileName);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Called when the OK button is clicked.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // btnOK has DialogResult OK, so the dialog tries to close after this click; the false
            // flag makes the FormClosing handler cancel that close once.
            if (!this.ValidateSettingsDlgData())
            {
                this.m_bFormDataValid = false;

                return;
            }

            // Only Settings is updated; nothing is written to the profile store, so edits made
            // without Save or Save As stay unsaved.
            this.SaveSettingsDlgData();
        }

        /// <summary>
        /// Called when this form is loaded.
        /// </summary>
        private void PptxSettingsDlg_Load(object sender, EventArgs e)
        {
            // Profiles must be loaded and cached before SelectProfile below searches them.
            this.InitAndLoadProfiles();
            // Each item pairs a display name with an OcrOutputMode value, which
            // LoadSettingsDlgData matches against Settings.OutputMode.
            var pageLayouts = new List<EngineSettingItem>
                              {
                                  new EngineSettingItem(SettingType.Int) { Name = Properties.Resources.OUTPUTMODE_AUTO, IntValue = (int)OcrOutputMode.Auto },
                                  new EngineSettingItem(SettingType.Int) { Name = Properties.Resources.OUTPUTMODE_TRUEPAGE, IntValue = (int)OcrOutputMode.KeepLayout },
                              };
            this.cboEditPageLayout.AddComboBoxEditItems(pageLayouts);

            // Six resolution choices, each mapped to an OcrPicture value matched against
            // Settings.Pictures.
            var pictureResolutions = new List<EngineSettingItem>
                                     {
                                         new EngineSettingItem(SettingType.Int) { Name = Properties.Resources.DPI_ORIGINAL, IntValue = (int)OcrPicture.Original },
                                         new EngineSettingItem(SettingType.Int) { Name = Properties.Resources.DPI_72, IntValue = (int)OcrPicture.PNG_72dpi },
                                         new EngineSettingItem(SettingType.Int) { Name = Properties.Resources.DPI_100, IntValue = (int)OcrPicture.PNG_100dpi },
                                         new EngineSettingItem(SettingType.Int) { Name = Properties.Resources.DPI_150, IntValue = (int)OcrPicture.PNG_150dpi },
                                         new EngineSettingItem(SettingType.Int) { Name = Properties.Resources.DPI_200, IntValue = (int)OcrPicture.PNG_200dpi },
                                         new EngineSettingItem(SettingType.Int) { Name = Properties.Resources.DPI_300, IntValue = (int)OcrPicture.PNG_300dpi },
                                     };
            this.cboEditResolution.AddComboBoxEditItems(pictureResolutions);

            // With no Settings, nothing is selected and the controls keep their designer state.
            if (this.Settings != null)
            {
                // A named Settings was already made active by InitAndLoadProfiles, so
                // SelectProfile skips the search and shows the given values; an unnamed one was
                // renamed to the default while the active name stayed empty, so the stored default
                // copy replaces it.
                this.SelectProfile(this.Settings.Name);
            }
        }

        /// <summary>
        /// Called when this form is closing.
        /// </summary>
        private void PptxSettingsDlg_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Only user and unspecified closes are checked; other close reasons are never
            // cancelled.
            if (e.CloseReason == CloseReason.None || e.CloseReason == CloseReason.UserClosing)
            {
                if (!this.m_bFormDataValid)
                {
                    // The flag is reset before cancelling, so the next close attempt is allowed
                    // unless OK fails validation again.
                    this.m_bFormDataValid = true;

                    e.Cancel = true;
                }
            }
        }
        #endregion Event Handlers

        #region Private Methods
        /// <summary>
        /// Init And Load Profiles
        /// </summary>
        private void InitAndLoadProfiles()
        {
            // The result of LoadProfiles is not checked here; RefreshProfiles checks its own call.
            if (this.m_oOcrProfileMgr != null)
            {
                this.m_oOcrProfileMgr.LoadProfiles();

                if (this.Settings != null)
                {
                    string profileName = this.Settings.Name;
                    // Settings with no name become the default profile: they replace any stored
                    // default, and the store is saved only if the add succeeds.
                    if (string.IsNullOrEmpty(profileName))
                    {
                        profileName = OmniPageConstants.DEFAULT_OCR_PROFILENAME; 
                        this.Settings.Name = profileName;
                        this.m_oOcrProfileMgr.RemovePptxOcrProfile(profileName);
                        int ret = this.m_oOcrProfileMgr.AddPptxOcrProfile(this.Settings);
                        if (ret > 0)
                        {
                            this.m_oOcrProfileMgr.SaveProfiles();
                        }
                    }
                    else
                    {
                        // A named Settings becomes active at once, so the later SelectProfile
                        // keeps these values instead of the stored copy.
                        this.m_strActiveProfileName = profileName;
                    }
                }

                // The array is fetched here only on first use; the Save, Save As and Delete
                // handlers refresh it after each change.
                if (this.m_oPptxOcrProfiles == null)
                {
                    this.RefreshProfiles();
                }
            }
        }

        /// <summary>
        /// Refresh the profiles
        /// </summary>
        private void RefreshProfiles()
        {
            // The cached array is replaced only when LoadProfiles succeeds; on failure the old
            // array stays.
            if ((this.m_oOcrProfileMgr != null) && this.m_oOcrProfileMgr.LoadProfiles())
            {
                this.m_oPptxOcrProfiles = this.m_oOcrProfileMgr.GetPptxProfiles();
            }
        }

        /// <summary>
        /// Select Profile
        /// </summary>
        private void SelectProfile(string strProfileName)
        {
            // The search is skipped when the name equals the active one ignoring case, or when
            // nothing is cached; an unmatched name leaves Settings and the active name unchanged.
            if ((string.Compare(this.m_strActiveProfileName, strProfileName, StringComparison.OrdinalIgnoreCase) != 0)
                && (this.m_oPptxOcrProfiles != null))
            {
                foreach (var profileSetting in this.m_oPptxOcrProfiles)
                {
                    if (string.Compare(profileSetting.Name, strProfileName, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        // A copy keeps unsaved edits out of the cached array.
                        this.Settings = (profileSetting.MakeCopy() as IPptxOcrProfileSettings);
                        // The stored spelling of the name is kept, not the caller's casing.
                        this.m_strActiveProfileName = profileSetting.Name;
                        break;
                    }
                }
            }

            // Runs in every case and reads Settings, so Settings must not be null when
            // SelectProfile is called.
            this.LoadSettingsDlgData();
        }

        /// <summary>
        /// Load Settings Dlg Data
        /// </summary>
        private void LoadSettingsDlgData()
        {
            // The profile combo is rebuilt from the cache on each load, so additions and deletions
            // appear after RefreshProfiles.
            var profileNames = new List<string>();
            if (this.m_oPptxOcrProfiles != null)
            {
                foreach (var profileSetting in this.m_oPptxOcrProfiles)
                {
                    profileNames.Add(profileSetting.Name);
                }
            }

            this.cboEditProfileName.AddComboBoxEditItems(profileNames);
            // Selecting the active name raises SelectedIndexChanged, which returns early because
            // the names match.
            this.cboEditProfileName.SelectComboEditItem(this.m_strActiveProfileName);

            // Load languages
            if (this.Settings.Languages != null)
            {
                // When Languages is null, the text box keeps the list of the profile shown before.
                string languageList = this.Settings.Languages.ToDelimitedString("; ");
                this.txtEditLanguages.Text = languageList;
            }

            // Load Page Layout
            this.cboEditPageLayout.SelectComboEditItem(this.Settings.OutputMode);

            // Assigning these can raise the change handlers and enable Save; the Save reset below
            // undoes that.
            this.chkEditLineBreaks.Checked = this.Settings.LineBreaks;
            this.chkEditPageBreaks.Checked = this.Settings.PageBreaks;
            this.chkEditTextColor.Checked = this.Settings.CharColors;
            this.chkEditRemovePicture.Checked = this.Settings.RemovePictures;
            this.cboEditResolution.SelectComboEditItem(this.Settings.Pictures);
            // Keeps the resolution combo consistent with the remove-pictures box even when
            // assigning Checked raised no change event.
            this.cboEditResolution.Enabled = !this.chkEditRemovePicture.Checked;

            // The default profile can be neither saved nor deleted; any other profile can be
            // deleted, and Save waits for a change.
            if (OmniPageConstants.IsDefautlProfileActive(this.m_strActiveProfileName))
            {
                this.btnSave.Enabled = false;
                this.btnDelete.Enabled = false;
            }
            else
            {
                this.btnSave.Enabled = false;
                this.btnDelete.Enabled = true;
            }

            // Loading a profile clears any failed validation, so a pending close cancel is
            // dropped.
            this.m_bFormDataValid = true;
        }

        /// <summary>
        /// Validate Settings Dlg Data
        /// </summary>
        private bool ValidateSettingsDlgData()
        {
            // Null text passes; only text that is empty after trimming fails.
            string languages = this.txtEditLanguages.Text;
            if (languages != null)
            {
                languages = languages.Trim();
                if (string.IsNullOrEmpty(languages))
                {
                    string strMsgText = Properties.Resources.LANGUAGE_REQUIRES_FOR_OCR;
                    string strMsgCaption = Properties.Resources.SETTINGS_ERROR;

                    // Shown as information with a single OK button; the caller decides whether to
                    // stop.
                    var msgBox = new DorvolinDevXMessageBox(strMsgText, strMsgCaption, new[] { DialogResult.OK }, MsgBoxIconType.Information);
                    msgBox.Show(this);

                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Save Settings Dlg Data
        /// </summary>
        private void SaveSettingsDlgData()
        {
            // A missing selection leaves the stored layout value unchanged; the same holds for
            // resolution below.
            EngineSettingItem selItemPageLayout = this.cboEditPageLayout.SelectedItem as EngineSettingItem;
            if (selItemPageLayout != null)
            {
                this.Settings.OutputMode = selItemPageLayout.IntValue;
            }

            this.Settings.LineBreaks = this.chkEditLineBreaks.Checked;
            this.Settings.PageBreaks = this.chkEditPageBreaks.Checked;
            this.Settings.CharColors = this.chkEditTextColor.Checked;
            this.Settings.RemovePictures = this.chkEditRemovePicture.Checked;

            EngineSettingItem selItemPictures = this.cboEditResolution.SelectedItem as EngineSettingItem;
            if (selItemPictures != null)
            {
                this.Settings.Pictures = selItemPictures.IntValue;
            }

            // Settings now matches the controls, so there is nothing left to save until another
            // change.
            this.btnSave.Enabled = false;
        }

        /// <summary>
        /// Handles the HelpRequested event.
        /// </summary>
        /// <param name="sender">
        /// The source of the event.
        /// </param>
        /// <param name="hlpevent">
        /// The <see cref="System.Windows.Forms.HelpEventArgs"/> instance containing the event data.
        /// </param>
        private void PptxSettingsDlg_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            // Handled stops the help request from being passed further, after this dialog's own
            // help topic is shown.
            this.m_oOcrHelpManager.ShowHelp(HelpID.c_pptx_settings, null);
            hlpevent.Handled = true;
        }
        #endregion Private Methods
    }

    partial class PptxSettingsDlg
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PptxSettingsDlg));
            this.lblProfileName = new DevExpress.XtraEditors.LabelControl();
            this.cboEditProfileName = new DevExpress.XtraEditors.ComboBoxEdit();
            this.grbGeneral = new DevExpress.XtraEditors.GroupControl();
            this.chkEditTextColor = new DevExpress.XtraEditors.CheckEdit();
            this.chkEditPageBreaks = new DevExpress.XtraEditors.CheckEdit();
            this.chkEditLineBreaks = new DevExpress.XtraEditors.CheckEdit();
            this.btnAdvancedOcr = new DevExpress.XtraEditors.SimpleButton();
            this.btnSelectLanguages = new DevExpress.XtraEditors.SimpleButton();
            this.txtEditLanguages = new DevExpress.XtraEditors.TextEdit();
            this.lblLanguages = new DevExpress.XtraEditors.LabelControl();
            this.cboEditPageLayout = new DevExpress.XtraEditors.ComboBoxEdit();
            this.lblPageLayout = new DevExpress.XtraEditors.LabelControl();
            this.grbPictureSettings = new DevExpress.XtraEditors.GroupControl();
            this.cboEditResolution = new DevExpress.XtraEditors.ComboBoxEdit();
            this.lblResolution = new DevExpress.XtraEditors.LabelControl();
            this.chkEditRemovePicture = new DevExpress.XtraEditors.CheckEdit();
            this.btnSave = new DevExpress.XtraEditors.SimpleButton();
            this.btnSaveAs = new DevExpress.XtraEditors.SimpleButton();
            this.btnDelete = new DevExpress.XtraEditors.SimpleButton();
            this.btnOK = new DevExpress.XtraEditors.SimpleButton();
            this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditProfileName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbGeneral)).BeginInit();
            this.grbGeneral.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chkEditTextColor.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkEditPageBreaks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkEditLineBreaks.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtEditLanguages.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditPageLayout.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbPictureSettings)).BeginInit();
            this.grbPictureSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditResolution.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkEditRemovePicture.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // lblProfileName
            // 
            resources.ApplyResources(this.lblProfileName, "lblProfileName");
            this.lblProfileName.Name = "lblProfileName";
            // 
            // cboEditProfileName
            // 
            resources.ApplyResources(this.cboEditProfileName, "cboEditProfileName");
            this.cboEditProfileName.Name = "cboEditProfileName";
            this.cboEditProfileName.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditProfileName.Properties.Buttons"))))});
            this.cboEditProfileName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.cboEditProfileName.SelectedIndexChanged += new System.EventHandler(this.cboEditProfileName_SelectedIndexChanged);
            // 
            // grbGeneral
            // 
            this.grbGeneral.Controls.Add(this.chkEditTextColor);
            this.grbGeneral.Controls.Add(this.chkEditPageBreaks);
            this.grbGeneral.Controls.Add(this.chkEditLineBreaks);
            this.grbGeneral.Controls.Add(this.btnAdvancedOcr);
            this.grbGeneral.Controls.Add(this.btnSelectLanguages);
            this.grbGeneral.Controls.Add(this.txtEditLanguages);
            this.grbGeneral.Controls.Add(this.lblLanguages);
            this.grbGeneral.Controls.Add(this.cboEditPageLayout);
            this.grbGeneral.Controls.Add(this.lblPageLayout);
            this.grbGeneral.GroupStyle = DevExpress.Utils.GroupStyle.Card;
            resources.ApplyResources(this.grbGeneral, "grbGeneral");
            this.grbGeneral.Name = "grbGeneral";
            // 
            // chkEditTextColor
            // 
            resources.ApplyResources(this.chkEditTextColor, "chkEditTextColor");
            this.chkEditTextColor.Name = "chkEditTextColor";
            this.chkEditTextColor.Properties.Caption = resources.GetString("chkEditTextColor.Properties.Caption");
            this.chkEditTextColor.CheckedChanged += new System.EventHandler(this.chkEditTextColor_CheckedChanged);
            // 
            // chkEditPageBreaks
            // 
            resources.ApplyResources(this.chkEditPageBreaks, "chkEditPageBreaks");
            this.chkEditPageBreaks.Name = "chkEditPageBreaks";
            this.chkEditPageBreaks.Properties.Caption = resources.GetString("chkEditPageBreaks.Properties.Caption");
            this.chkEditPageBreaks.CheckedChanged += new System.EventHandler(this.chkEditPageBreaks_CheckedChanged);
            // 
            // chkEditLineBreaks
            // 
            resources.ApplyResources(this.chkEditLineBreaks, "chkEditLineBreaks");
            this.chkEditLineBreaks.Name = "chkEditLineBreaks";
            this.chkEditLineBreaks.Properties.Caption = resources.GetString("chkEditLineBreaks.Properties.Caption");
            this.chkEditLineBreaks.CheckedChanged += new System.EventHandler(this.chkEditLineBreaks_CheckedChanged);
            // 
            // btnAdvancedOcr
            // 
            resources.ApplyResources(this.btnAdvancedOcr, "btnAdvancedOcr");
            this.btnAdvancedOcr.Name = "btnAdvancedOcr";
            this.btnAdvancedOcr.Click += new System.EventHandler(this.btnAdvancedOcr_Click);
            // 
            // btnSelectLanguages
            // 
            resources.ApplyResources(this.btnSelectLanguages, "btnSelectLanguages");
            this.btnSelectLanguages.Name = "btnSelectLanguages";
            this.btnSelectLanguages.Click += new System.EventHandler(this.btnSelectLanguages_Click);
            // 
            // txtEditLanguages
            // 
            resources.ApplyResources(this.txtEditLanguages, "txtEditLanguages");
            this.txtEditLanguages.Name = "txtEditLanguages";
            // 
            // lblLanguages
            // 
            resources.ApplyResources(this.lblLanguages, "lblLanguages");
            this.lblLanguages.Name = "lblLanguages";
            // 
            // cboEditPageLayout
            // 
            resources.ApplyResources(this.cboEditPageLayout, "cboEditPageLayout");
            this.cboEditPageLayout.Name = "cboEditPageLayout";
            this.cboEditPageLayout.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditPageLayout.Properties.Buttons"))))});
            this.cboEditPageLayout.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.cboEditPageLayout.SelectedIndexChanged += new System.EventHandler(this.cboEditPageLayout_SelectedIndexChanged);
            // 
            // lblPageLayout
            // 
            resources.ApplyResources(this.lblPageLayout, "lblPageLayout");
            this.lblPageLayout.Name = "lblPageLayout";
            // 
            // grbPictureSettings
            // 
            this.grbPictureSettings.Controls.Add(this.cboEditResolution);
            this.grbPictureSettings.Controls.Add(this.lblResolution);
            this.grbPictureSettings.Controls.Add(this.chkEditRemovePicture);
            this.grbPictureSettings.GroupStyle = DevExpress.Utils.GroupStyle.Card;
            resources.ApplyResources(this.grbPictureSettings, "grbPictureSettings");
            this.grbPictureSettings.Name = "grbPictureSettings";
            // 
            // cboEditResolution
            // 
            resources.ApplyResources(this.cboEditResolution, "cboEditResolution");
            this.cboEditResolution.Name = "cboEditResolution";
            this.cboEditResolution.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditResolution.Properties.Buttons"))))});
            this.cboEditResolution.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.cboEditResolution.SelectedIndexChanged += new System.EventHandler(this.cboEditResolution_SelectedIndexChanged);
            // 
            // lblResolution
            // 
            resources.ApplyResources(this.lblResolution, "lblResolution");
            this.lblResolution.Name = "lblResolution";
            // 
            // chkEditRemovePicture
            // 
            resources.ApplyResources(this.chkEditRemovePicture, "chkEditRemovePicture");
            this.chkEditRemovePicture.Name = "chkEditRemovePicture";
            this.chkEditRemovePicture.Properties.Caption = resources.GetString("chkEditRemovePicture.Properties.Caption");
            this.chkEditRemovePicture.CheckedChanged += new System.EventHandler(this.chkEditRemovePicture_CheckedChanged);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnSaveAs
            // 
            resources.ApplyResources(this.btnSaveAs, "btnSaveAs");
            this.btnSaveAs.Name = "btnSaveAs";
            this.btnSaveAs.Click += new System.EventHandler(this.btnSaveAs_Click);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Name = "btnOK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            // 
            // PptxSettingsDlg
            // 
            this.AcceptButton = this.btnOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.btnSaveAs);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.grbPictureSettings);
            this.Controls.Add(this.grbGeneral);
            this.Controls.Add(this.cboEditProfileName);
            this.Controls.Add(this.lblProfileName);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PptxSettingsDlg";
            this.ShowInTaskbar = false;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PptxSettingsDlg_FormClosing);
            this.Load += new System.EventHandler(this.PptxSettingsDlg_Load);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.PptxSettingsDlg_HelpRequested);
            ((System.ComponentModel.ISupportInitialize)(this.cboEditProfileName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbGeneral)).EndInit();
            this.grbGeneral.ResumeLayout(false);
            this.grbGeneral.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chkEditTextColor.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkEditPageBreaks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkEditLineBreaks.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtEditLanguages.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditPageLayout.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbPictureSettings)).EndInit();
            this.grbPictureSettings.ResumeLayout(false);
            this.grbPictureSettings.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditResolution.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkEditRemovePicture.Properties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Controls created by InitializeComponent; the handlers wired there are unhooked again in
        /// Dispose.
        /// </summary>
        private DevExpress.XtraEditors.LabelControl lblProfileName;
        private DevExpress.XtraEditors.ComboBoxEdit cboEditProfileName;
        private DevExpress.XtraEditors.GroupControl grbGeneral;
        private DevExpress.XtraEditors.CheckEdit chkEditTextColor;
        private DevExpress.XtraEditors.CheckEdit chkEditPageBreaks;
        private DevExpress.XtraEditors.CheckEdit chkEditLineBreaks;
        private DevExpress.XtraEditors.SimpleButton btnAdvancedOcr;
        private DevExpress.XtraEditors.SimpleButton btnSelectLanguages;
        private DevExpress.XtraEditors.TextEdit txtEditLanguages;
        private DevExpress.XtraEditors.LabelControl lblLanguages;
        private DevExpress.XtraEditors.ComboBoxEdit cboEditPageLayout;
        private DevExpress.XtraEditors.LabelControl lblPageLayout;
        private DevExpress.XtraEditors.GroupControl grbPictureSettings;
        private DevExpress.XtraEditors.ComboBoxEdit cboEditResolution;
        private DevExpress.XtraEditors.LabelControl lblResolution;
        private DevExpress.XtraEditors.CheckEdit chkEditRemovePicture;
        private DevExpress.XtraEditors.SimpleButton btnSave;
        private DevExpress.XtraEditors.SimpleButton btnSaveAs;
        private DevExpress.XtraEditors.SimpleButton btnDelete;
        private DevExpress.XtraEditors.SimpleButton btnOK;
        private DevExpress.XtraEditors.SimpleButton btnCancel;
    }
}
