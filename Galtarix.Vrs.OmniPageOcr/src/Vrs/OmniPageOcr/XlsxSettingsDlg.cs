/*
 * Lets the user edit OCR settings for Excel output and keep them as named profiles through an
 * IOcrProfileMgr. On load, the stored profiles are read and cached, and the profile that matches
 * Settings.Name is shown. Choosing another name in the combo box replaces Settings with a copy of
 * that cached profile and refills the controls. Edits to check boxes and text fields are compared
 * against Settings to enable Save, while the language and advanced sub-dialogs write straight into
 * Settings. Save, Save As and Delete rewrite the stored profiles and reload the cache; OK only
 * validates the controls and copies them into Settings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;

using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;

using GaltarixVRS.Common;
using GaltarixVRS.Utilities;
using Galtarix.Vrs.Ocr;
using Galtarix.Vrs.OmniPageOcr.Properties;

namespace Galtarix.Vrs.OmniPageOcr
{
  /// <summary>
  /// Represents OCR settings dialog for Excel documents.
  /// </summary>
  public partial class XlsxSettingsDlg : XtraForm
  {
    /// <summary>
    /// Defines characters that cannot be entered in corresponding text fields.
    /// </summary>
    private static readonly string sm_strFilterOutChars = "?:/\\*[]\"";

    private IOcrProfileMgr m_oOcrProfileMgr;
    /// <summary>
    /// Cached profiles from the manager: null until first read, and reloaded after every save or
    /// delete. Profiles picked from it are copied into Settings, so edits do not touch the cached
    /// objects until they are saved.
    /// </summary>
    private IXlsxOcrProfileSettings[] m_oXlsxOcrProfiles;
    /// <summary>
    /// Name of the profile on display, empty until one is chosen and always compared ignoring case.
    /// It also decides whether the default-profile rules apply, under which Save and Delete are
    /// blocked.
    /// </summary>
    private string m_strActiveProfileName;
    /// <summary>
    /// While this is false, the next close by the user or with no stated reason is cancelled once.
    /// btnOK_Click clears it when validation fails, and LoadSettingsDlgData sets it again.
    /// </summary>
    private bool m_bFormDataValid;
    private OcrHelpManager m_oOcrHelpManager;
    /// <summary>
    /// Set at the end of Dispose so that a second call returns at once.
    /// </summary>
    private bool m_bDisposed;

    /// <summary>
    /// Creates a XlsxSettingsDlg object.
    /// </summary>
    public XlsxSettingsDlg()
    {
      InitializeComponent();

      txtEditLanguages.ReadOnly = true;
      // Shortcuts are turned off here and the BeforeShowMenu handlers empty the context menus, so
      // pasting cannot get around the KeyPress filters. The lengths cap the overview sheet name at
      // 30 characters and the prefix at 20.
      txtEditOverviewSheetName.MaskBox.ShortcutsEnabled = false;
      txtEditOverviewSheetName.MaskBox.MaxLength = 30;
      txtEditSheetNamePrefix.MaskBox.ShortcutsEnabled = false;
      txtEditSheetNamePrefix.MaskBox.MaxLength = 20;

      // Load reads the stored profiles through this manager; later, every Save, Save As and Delete
      // writes through it too.
      m_oOcrProfileMgr = new OcrProfileMgr();
      m_strActiveProfileName = String.Empty;

      chkEditBullets.ShowToolTips = false;
      chkEditLineNumberingZones.ShowToolTips = false;
      chkEditPageColor.ShowToolTips = false;

      m_oOcrHelpManager = OcrHelpManager.GetInstance();
    }

    #region Properties

    /// <summary>
    /// Gets or sets an OCR Xlsx settings object.
    /// </summary>
    public IXlsxOcrProfileSettings Settings { get; set; }

    /// <summary>
    /// Gets or sets available engine languages.
    /// </summary>
    public IOcrLanguage[] EngineLanguages { get; set; }

    /// <summary>
    /// Gets or sets available engine code pages.
    /// </summary>
    public string[] EngineCodePages { get; set; }

    #endregion

    #region Dispose

    /// <summary>
    /// Releases the unmanaged resources used by the <see cref="XlsxSettingsDlg"/> and optionally releases the managed resources.
    /// </summary>
    /// <param name="bDisposing">True to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
    protected override void Dispose(bool bDisposing)
    {
      // Ignore, if the object has already been disposed
      if (m_bDisposed)
        return;

      if (bDisposing && (components != null))
      {
        // Release the managed resources you added in the derived class here.
        components.Dispose();
      }

      // Each handler wired in InitializeComponent is detached before base disposal runs and before
      // the flag that blocks a second run is set.
      cboEditProfileName.SelectedIndexChanged -= cboEditProfileName_SelectedIndexChanged;
      txtEditSheetNamePrefix.Properties.BeforeShowMenu -= txtEditSheetNamePrefix_Properties_BeforeShowMenu;
      txtEditSheetNamePrefix.EditValueChanged -= txtEditSheetNamePrefix_EditValueChanged;
      txtEditSheetNamePrefix.KeyPress -= txtEditSheetNamePrefix_KeyPress;
      txtEditOverviewSheetName.Properties.BeforeShowMenu -= txtEditOverviewSheetName_Properties_BeforeShowMenu;
      txtEditOverviewSheetName.EditValueChanged -= txtEditOverviewSheetName_EditValueChanged;
      txtEditOverviewSheetName.KeyPress -= txtEditOverviewSheetName_KeyPress;
      chkEditPageColor.CheckedChanged -= chkEditPageColor_CheckedChanged;
      chkEditLineNumberingZones.CheckedChanged -= chkEditLineNumberingZones_CheckedChanged;
      chkEditBullets.CheckedChanged -= chkEditBullets_CheckedChanged;
      btnAdvancedOcr.Click -= btnAdvancedOcr_Click;
      btnSelectLanguages.Click -= btnSelectLanguages_Click;
      btnOK.Click -= btnOK_Click;
      btnSave.Click -= btnSave_Click;
      btnSaveAs.Click -= btnSaveAs_Click;
      btnDelete.Click -= btnDelete_Click;
      FormClosing -= XlsxSettingsDlg_FormClosing;
      Load -= XlsxSettingsDlg_Load;
      HelpRequested -= XlsxSettingsDlg_HelpRequested;
      base.Dispose(bDisposing);
      m_bDisposed = true;
    }
    #endregion

    #region Event Handlers

    /// <summary>
    /// InitAndLoadProfiles must run first, because it fills the profile cache that SelectProfile
    /// searches. When Settings came with an empty name, InitAndLoadProfiles stores it as the
    /// default profile but leaves the active name empty, so this call switches to the stored copy.
    /// </summary>
    private void XlsxSettingsDlg_Load(object sender, EventArgs e)
    {
      InitAndLoadProfiles();

      if (Settings != null)
        SelectProfile(Settings.Name);
    }

    /// <summary>
    /// Cancelling here keeps the dialog open after a failed OK. The flag is reset first, so the
    /// next close, such as Cancel, goes through.
    /// </summary>
    private void XlsxSettingsDlg_FormClosing(object sender, FormClosingEventArgs e)
    {
      if (e.CloseReason == CloseReason.None || e.CloseReason == CloseReason.UserClosing)
      {
        if (!m_bFormDataValid)
        {
          m_bFormDataValid = true;
          e.Cancel = true;
        }
      }
    }

    /// <summary>
    /// The name check stops the combo from reloading the profile already on display. This covers
    /// the case where LoadSettingsDlgData selecting the active item raises this event.
    /// </summary>
    private void cboEditProfileName_SelectedIndexChanged(object sender, EventArgs e)
    {
      object oItem = cboEditProfileName.SelectedItem;

      if (oItem != null)
      {
        string strProfileName = oItem.ToString();

        if (String.Compare(strProfileName, m_strActiveProfileName, StringComparison.OrdinalIgnoreCase) != 0)
          SelectProfile(strProfileName);
      }
    }

    private void btnSelectLanguages_Click(object sender, EventArgs e)
    {
      using (Languages dlg = new Languages())
      {
        // The sub-dialog edits a copy, so cancelling it leaves Settings untouched. Only the code
        // pages, text direction and languages are taken back from it.
        IOcrEngineSettings oOldSettings = Settings;
        IOcrEngineSettings oNewSettings = Settings.MakeCopy() as IXlsxOcrProfileSettings;

        dlg.Settings = oNewSettings;
        dlg.AvailableLanguages = EngineLanguages;
        dlg.CodePageNames = EngineCodePages;

        if (dlg.ShowDialog(this) == DialogResult.OK)
        {
          IOcrEngineSettings oUpdSettings = dlg.Settings;
          bool applyUpdates = false;

          if (!EngineSettingsExtensions.SettingsEquals(oOldSettings, oUpdSettings))
            applyUpdates = true;

          if (applyUpdates)
          {
            Settings.SystemCodePage = oUpdSettings.SystemCodePage;
            Settings.CodePage = oUpdSettings.CodePage;
            Settings.TextDirection = oUpdSettings.TextDirection;
            Settings.Languages = oUpdSettings.Languages;

            // Settings now holds the new values, so later checks against it see them as the stored
            // state. Save is enabled explicitly instead.
            string strLanguages = Settings.Languages.ToDelimitedString("; ");
            txtEditLanguages.Text = strLanguages;

            if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
              btnSave.Enabled = true;
          }
        }
      }
    }

    private void btnAdvancedOcr_Click(object sender, EventArgs e)
    {
      using (AdvancedOcrSettingsDlg dlg = new AdvancedOcrSettingsDlg())
      {
        // Same copy-and-compare pattern as the language dialog. Here only the performance,
        // rotation, resolution enhancement and text type values are copied back.
        IOcrEngineSettings oOldSettings = Settings;
        IOcrEngineSettings oNewSettings = Settings.MakeCopy() as IXlsxOcrProfileSettings;

        dlg.Settings = oNewSettings;

        if (dlg.ShowDialog(this) == DialogResult.OK)
        {
          IOcrEngineSettings oUpdSettings = dlg.Settings;
          bool applyUpdates = false;

          if (!EngineSettingsExtensions.SettingsEquals(oOldSettings, oUpdSettings))
            applyUpdates = true;

          if (applyUpdates)
          {
            Settings.EnginePerformance = oUpdSettings.EnginePerformance;
            Settings.ImageRotation = oUpdSettings.ImageRotation;
            Settings.ImageResolutionEnhancement = oUpdSettings.ImageResolutionEnhancement;
            Settings.TextType = oUpdSettings.TextType;

            if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
              btnSave.Enabled = true;
          }
        }
      }
    }

    /// <summary>
    /// Settings is only updated on save, so this compares the box against the values last loaded or
    /// saved. Checking the box back to its old value does not disable Save again.
    /// </summary>
    private void chkEditBullets_CheckedChanged(object sender, EventArgs e)
    {
      if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
      {
        if (Settings.Bullets != chkEditBullets.Checked)
          btnSave.Enabled = true;
      }
    }

    private void chkEditLineNumberingZones_CheckedChanged(object sender, EventArgs e)
    {
      if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
      {
        if (Settings.LineNumberingZones != chkEditLineNumberingZones.Checked)
          btnSave.Enabled = true;
      }
    }

    private void chkEditPageColor_CheckedChanged(object sender, EventArgs e)
    {
      if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
      {
        if (Settings.PageColor != chkEditPageColor.Checked)
          btnSave.Enabled = true;
      }
    }

    /// <summary>
    /// The filtered set covers the characters Excel does not allow in worksheet names, plus the
    /// double quote. Marking the key handled drops it from the text.
    /// </summary>
    private void txtEditOverviewSheetName_KeyPress(object sender, KeyPressEventArgs e)
    {
      // Check, if text typed is one of filter out characters
      if (sm_strFilterOutChars.Contains(e.KeyChar))
        e.Handled = true;
    }

    /// <summary>
    /// The comparison trims the text and ignores case, so changing "Overview" to "overview " does
    /// not enable Save.
    /// </summary>
    private void txtEditOverviewSheetName_EditValueChanged(object sender, EventArgs e)
    {
      if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
      {
        string strText = txtEditOverviewSheetName.Text.Trim();

        if (String.Compare(strText, Settings.OverviewSheetName, StringComparison.OrdinalIgnoreCase) != 0)
          btnSave.Enabled = true;
      }
    }

    /// <summary>
    /// Removing every item leaves no menu entry through which text could be pasted or replaced past
    /// the key filter.
    /// </summary>
    private void txtEditOverviewSheetName_Properties_BeforeShowMenu(object sender, BeforeShowMenuEventArgs e)
    {
      // Clear menu items to ignore "Replace" option
      e.Menu.Items.Clear();
    }

    private void txtEditSheetNamePrefix_KeyPress(object sender, KeyPressEventArgs e)
    {
      // Check, if text typed is one of filter out characters
      if (sm_strFilterOutChars.Contains(e.KeyChar))
        e.Handled = true;
    }

    private void txtEditSheetNamePrefix_EditValueChanged(object sender, EventArgs e)
    {
      if (!OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
      {
        string strText = txtEditSheetNamePrefix.Text.Trim();

        if (String.Compare(strText, Settings.SheetNamePrefix, StringComparison.OrdinalIgnoreCase) != 0)
          btnSave.Enabled = true;
      }
    }

    private void txtEditSheetNamePrefix_Properties_BeforeShowMenu(object sender, BeforeShowMenuEventArgs e)
    {
      // Clear menu items to ignore "Replace" option
      e.Menu.Items.Clear();
    }

    /// <summary>
    /// Save is refused for the default profile. The dialog data is written into Settings before the
    /// stored profile with the same name is replaced.
    /// </summary>
    private void btnSave_Click(object sender, EventArgs e)
    {
      if (OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
        return;

      // Validate currently displayed data
      if (!ValidateSettingsDlgData())
        return;

      SaveSettingsDlgData();

      string strProfileName = Settings.Name;

      // Removing first makes Add act as a replace. A return value of zero or below from Add is
      // treated as failure, and then nothing is written to disk.
      m_oOcrProfileMgr.RemoveXlsxOcrProfile(strProfileName);

      int iIndex = m_oOcrProfileMgr.AddXlsxOcrProfile(Settings);

      if (iIndex <= 0)
        return;

      m_oOcrProfileMgr.SaveProfiles();
      // This reloads the cache so that the combo box and Save As see the stored state. Settings
      // stays a separate object.
      RefreshProfiles();
    }

    /// <summary>
    /// Unlike Save, this is allowed on the default profile. The current controls are written into
    /// the shown profile's Settings even if the name dialog is cancelled.
    /// </summary>
    private void btnSaveAs_Click(object sender, EventArgs e)
    {
      // Validate currently displayed data
      if (!ValidateSettingsDlgData())
        return;

      SaveSettingsDlgData();

      using (SaveAsProfile dlg = new SaveAsProfile())
      {
        List<string> listProfileNames = new List<string>();

        if (m_oXlsxOcrProfiles != null)
        {
          // Build profile names list
          foreach (IXlsxOcrProfileSettings oProfile in m_oXlsxOcrProfiles)
          {
            listProfileNames.Add(oProfile.Name);
          }
        }

        // The existing names are passed to the name dialog. If an existing name is chosen, the
        // removal below overwrites that profile.
        dlg.ProfileNames = listProfileNames.ToArray();

        if (dlg.ShowDialog(this) != DialogResult.OK)
          return;

        string strProfileName = dlg.ProfileName;
        // A copy is renamed and stored, so the Settings object of the profile currently shown
        // keeps its own name.
        IXlsxOcrProfileSettings oSettings = Settings.MakeCopy() as IXlsxOcrProfileSettings;

        m_oOcrProfileMgr.RemoveXlsxOcrProfile(strProfileName);

        oSettings.Name = strProfileName;

        int iIndex = m_oOcrProfileMgr.AddXlsxOcrProfile(oSettings);

        if (iIndex <= 0)
          return;

        m_oOcrProfileMgr.SaveProfiles();
        RefreshProfiles();
        // The new name differs from the active one, so SelectProfile switches to the freshly
        // cached copy of the saved profile.
        SelectProfile(strProfileName);
      }
    }

    /// <summary>
    /// The default profile and unnamed settings cannot be deleted, and the user must confirm with
    /// Yes before anything is removed.
    /// </summary>
    private void btnDelete_Click(object sender, EventArgs e)
    {
      if (OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
        return;

      string strProfileName = Settings.Name;

      if (String.IsNullOrEmpty(strProfileName))
        return;

      // Ask if user wants to delete profile
      string strText = String.Format(Resources.DELETE_PROFILE_QUESTION, strProfileName);
      if (XtraMessageBox.Show(this, strText, Resources.DELETE_PROFILE_CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
        return;

      bool bRet = m_oOcrProfileMgr.RemoveXlsxOcrProfile(strProfileName);

      if (!bRet)
        return;

      m_oOcrProfileMgr.SaveProfiles();
      RefreshProfiles();

      // Profile is removed select default one
      strProfileName = OmniPageConstants.DEFAULT_OCR_PROFILENAME;
      // The active name still holds the deleted profile's name, so this comparison differs and the
      // dialog switches to the cached default profile.
      SelectProfile(strProfileName);
    }

    /// <summary>
    /// This writes only the controls into Settings for the caller and does not store any profile. A
    /// validation failure clears the flag so that FormClosing keeps the dialog open.
    /// </summary>
    private void btnOK_Click(object sender, EventArgs e)
    {
      // Validate currently displayed data
      if (!ValidateSettingsDlgData())
      {
        m_bFormDataValid = false;
        return;
      }

      SaveSettingsDlgData();
    }
    #endregion

    #region Private Methods

    /// <summary>
    /// The stored profiles are read once here, and the cache is filled only when it is still null.
    /// </summary>
    private void InitAndLoadProfiles()
    {
      // Load the profiles
      if (m_oOcrProfileMgr != null)
      {
        m_oOcrProfileMgr.LoadProfiles();

        if (Settings != null)
        {
          string strProfileName = Settings.Name;

          // Define the profile name, in case settings are used for the custom OCR
          if (String.IsNullOrEmpty(strProfileName))
          {
            // Unnamed settings are stored as the default profile, replacing any earlier one, and
            // are written to disk only when Add returns an index above zero.
            strProfileName = OmniPageConstants.DEFAULT_OCR_PROFILENAME;
            Settings.Name = strProfileName;
            m_oOcrProfileMgr.RemoveXlsxOcrProfile(strProfileName);

            int iIndex = m_oOcrProfileMgr.AddXlsxOcrProfile(Settings);

            if (iIndex > 0)
              m_oOcrProfileMgr.SaveProfiles();
          }
          else
          {
            // With the active name already equal to Settings.Name, the SelectProfile call in Load
            // keeps the caller's object rather than swapping it for the stored copy.
            m_strActiveProfileName = strProfileName;
          }
        }

        // Refresh profiles only when reading is done for the first time.
        if (m_oXlsxOcrProfiles == null)
          RefreshProfiles();
      }
    }

    /// <summary>
    /// If LoadProfiles returns false, the old cache, or null, is kept.
    /// </summary>
    private void RefreshProfiles()
    {
      // Reload all profiles
      if (m_oOcrProfileMgr != null && m_oOcrProfileMgr.LoadProfiles())
        m_oXlsxOcrProfiles = m_oOcrProfileMgr.GetXlsxProfiles();
    }

    /// <summary>
    /// The first cached profile whose name matches, ignoring case, becomes a copy in Settings. If
    /// no profile matches, Settings and the active name stay as they were. The controls are
    /// reloaded in every case.
    /// </summary>
    private void SelectProfile(string strProfileName)
    {
      // Switch the settings only when another profile is requested
      if (String.Compare(m_strActiveProfileName, strProfileName, StringComparison.OrdinalIgnoreCase) != 0)
      {
        // Find the profile with a given name
        if (m_oXlsxOcrProfiles != null)
        {
          foreach (IXlsxOcrProfileSettings oProfile in m_oXlsxOcrProfiles)
          {
            if (String.Compare(oProfile.Name, strProfileName, StringComparison.OrdinalIgnoreCase) == 0)
            {
              // Setting the active name before LoadSettingsDlgData lets the combo handler see a
              // matching name and do nothing.
              Settings = oProfile.MakeCopy() as IXlsxOcrProfileSettings;
              m_strActiveProfileName = oProfile.Name;
              break;
            }
          }
        }
      }

      LoadSettingsDlgData();
    }

    /// <summary>
    /// The controls are filled from Settings, Save is disabled, and the close flag is reset.
    /// Setting the check boxes raises their handlers, but the values equal Settings, so Save stays
    /// off.
    /// </summary>
    private void LoadSettingsDlgData()
    {
      // Add names to the profiles combo box
      List<string> listProfileNames = new List<string>();

      if (m_oXlsxOcrProfiles != null)
      {
        foreach (IXlsxOcrProfileSettings oProfile in m_oXlsxOcrProfiles)
        {
          listProfileNames.Add(oProfile.Name);
        }
      }

      cboEditProfileName.AddComboBoxEditItems(listProfileNames);
      cboEditProfileName.SelectComboEditItem(m_strActiveProfileName);

      // Languages
      if (Settings.Languages != null)
      {
        string strLanguages = Settings.Languages.ToDelimitedString("; ");
        txtEditLanguages.Text = strLanguages;
      }

      // Process document flags
      chkEditBullets.Checked = Settings.Bullets;
      chkEditLineNumberingZones.Checked = Settings.LineNumberingZones;
      chkEditPageColor.Checked = Settings.PageColor;

      // Excel specific settings
      txtEditOverviewSheetName.Text = Settings.OverviewSheetName;
      txtEditSheetNamePrefix.Text = Settings.SheetNamePrefix;

      // The default profile can only be changed through Save As, so Delete is disabled for it as
      // well as Save.
      if (OmniPageConstants.IsDefautlProfileActive(m_strActiveProfileName))
      {
        // When default profile is displayed
        // Save and delete are disabled
        btnSave.Enabled = false;
        btnDelete.Enabled = false;
      }
      else
      {
        // When custom profile is displayed
        // Save stays disabled until a change is made, delete is enabled
        btnSave.Enabled = false;
        btnDelete.Enabled = true;
      }

      m_bFormDataValid = true;
    }

    /// <summary>
    /// The checks run in this order: languages, overview sheet name, then sheet name prefix. Only
    /// the first failure is reported. The languages box is read-only, so unlike the other fields it
    /// is not focused.
    /// </summary>
    private bool ValidateSettingsDlgData()
    {
      string strError, strCaption;
      string strLanguages = txtEditLanguages.Text;

      if (strLanguages != null)
      {
        strLanguages = strLanguages.Trim();

        if (String.IsNullOrEmpty(strLanguages))
        {
          // Language must be selected.
          strError = Resources.LANGUAGE_REQUIRES_FOR_OCR;
          strCaption = Resources.SETTINGS_ERROR;
          DorvolinDevXMessageBox devXMsgBox = new DorvolinDevXMessageBox(strError, strCaption, new DialogResult[] { DialogResult.OK }, MsgBoxIconType.Error);
          devXMsgBox.Show(this);
          return false;
        }
      }

      string strText = txtEditOverviewSheetName.Text;
      strText = strText.Trim();

      if (String.IsNullOrEmpty(strText))
      {
        // Overview sheet name must not be empty
        strError = Resources.EXCEL_OVERVIEW_SHEETNAME_EMPTY;
        strCaption = Resources.SETTINGS_ERROR;
        DorvolinDevXMessageBox devXMsgBox = new DorvolinDevXMessageBox(strError, strCaption, new DialogResult[] { System.Windows.Forms.DialogResult.OK }, MsgBoxIconType.Error);
        devXMsgBox.Show(this);
        txtEditOverviewSheetName.Focus();
        txtEditOverviewSheetName.SelectAll();
        return false;
      }

      strText = txtEditSheetNamePrefix.Text;
      strText = strText.Trim();

      if (String.IsNullOrEmpty(strText))
      {
        // Sheet name prefix must not be empty
        strError = Resources.EXCEL_SHEETNAME_PREFIX_EMPTY;
        strCaption = Resources.SETTINGS_ERROR;
        DorvolinDevXMessageBox devXMsgBox = new DorvolinDevXMessageBox(strError, strCaption, new DialogResult[] { DialogResult.OK }, MsgBoxIconType.Error);
        devXMsgBox.Show(this);
        txtEditSheetNamePrefix.Focus();
        txtEditSheetNamePrefix.SelectAll();
        return false;
      }

      return true;
    }

    /// <summary>
    /// Languages and advanced options are not copied here, because their sub-dialogs already wrote
    /// them into Settings. Text is trimmed to match what the change handlers compare against.
    /// </summary>
    private void SaveSettingsDlgData()
    {
      // Process document flags
      Settings.Bullets = chkEditBullets.Checked;
      Settings.LineNumberingZones = chkEditLineNumberingZones.Checked;
      Settings.PageColor = chkEditPageColor.Checked;

      Settings.OverviewSheetName = txtEditOverviewSheetName.Text.Trim();
      Settings.SheetNamePrefix = txtEditSheetNamePrefix.Text.Trim();

      btnSave.Enabled = false;
    }

    #endregion

    #region Help

    /// <summary>
    /// Marking the event handled stops the help request from being passed on after the Excel
    /// settings topic is shown.
    /// </summary>
    private void XlsxSettingsDlg_HelpRequested(object sender, HelpEventArgs hlpevent)
    {
      m_oOcrHelpManager.ShowHelp(HelpID.c_xlsx_settings, null);
      hlpevent.Handled = true;
    }

    #endregion
  }
}
