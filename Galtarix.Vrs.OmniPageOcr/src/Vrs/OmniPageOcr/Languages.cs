using System;
using System.Collections.Generic;
using DevExpress.XtraEditors;
using GaltarixVRS.Common;
using Galtarix.Vrs.Ocr;
using GaltarixVRS.Utilities;
using Galtarix.Vrs.OmniPageOcr.Properties;
using DevExpress.XtraEditors.Controls;
using System.Windows.Forms;
using System.Collections;
using System.Runtime;
using DevExpress.Utils;
using Galtarix.Vrs.OmniPageOcr;
using Galtarix.Vrs;

/// @ingroup Galtarix_Vrs_OmniPageOcr
namespace Galtarix.Vrs.OmniPageOcr
{
    /// <summary>
    ///  Implements the settings dialog for the Languages tab.
    /// </summary>
    /// 
    ///  @ingroup Galtarix_Vrs_OmniPageOcr_Languages
    public partial class Languages : DevExpress.XtraEditors.XtraForm
    {
        /// <summary>
        /// The maximum number of languages the user can select.
        /// </summary>
        /// 
        private const int MAX_ENGINE_LANGUAGES = 5;

        private OcrHelpManager m_oOcrHelpManager;

        private Dictionary<int, IOcrLanguage> m_UserSelectedLanguages = new Dictionary<int, IOcrLanguage>();
        private bool m_bIsFormDataValid = true;

        private RadioGroupItem m_rdoItemHorizLTR;
        private RadioGroupItem m_rdoItemHorizRTL;
        private RadioGroupItem m_rdoItemVert;
        private bool m_bDisposed;

        /// <summary>
        ///  Gets or sets a list of IOcrLanguage objects.  The user
        ///  can select some of those languages for the OmniPage engine 
        ///  to use when recognizing documents.
        /// </summary>
        /// 
        public IList<IOcrLanguage> AvailableLanguages { get; set; } = new List<IOcrLanguage>();

        /// <summary>
        ///  Gets or sets a list of character set names (i.e. LATIN-1, LATIN-2, LATIN-4, CYRILLIC, ARABIC, GREEK, TURKISH, HEBREW)
        ///  that the user can select the character sets to use for recognition.
        /// </summary>
        /// 
        public IList<String> CodePageNames { get; set; } = new List<string>();

        /// <summary>
        ///  Initializes the Language dialog.
        /// </summary>
        /// 
        public Languages()
        {
            InitializeComponent();

            RadioGroupItemCollection itemList = null;
            try
            {
                itemList = this.rdoGroupCharSet.Properties.Items;
                if (null != itemList)
                {
                    // BeginUpdate and EndUpdate bracket the rebuild so the radio group redraws
                    // once; the finally block ends the update even if adding items throws.
                    itemList.BeginUpdate();
                    itemList.Clear();
                    itemList.AddRange(new RadioGroupItem[] {
                    new RadioGroupItem( "-1", Resources.CS_SYSTEM_CODEPAGE, true),
                    new RadioGroupItem( "0", Resources.CS_CODEPAGE, true) });
                }

                this.rdoGroupCharSet.Properties.ItemsLayout = RadioGroupItemsLayout.Column;
            }
            finally
            {
                if (null != itemList)
                {
                    itemList.EndUpdate();
                }
            }

            try
            {
                // itemList is reassigned here, so the second finally ends the update on the text
                // direction items rather than the character set items.
                itemList = this.rdoGroupTextDirection.Properties.Items;
                if (null != itemList)
                {
                    itemList.BeginUpdate();
                    itemList.Clear();

                    m_rdoItemHorizLTR = new RadioGroupItem((int)TextDirection.TD_HorizontalLTR,
                            Resources.TD_HORIZONTAL_LTR, false);
                    m_rdoItemHorizRTL = new RadioGroupItem((int)TextDirection.TD_HorizontalRTL,
                            Resources.TD_HORIZONTAL_RTL, false);
                    m_rdoItemVert = new RadioGroupItem((int)TextDirection.TD_Vertical,
                            Resources.TD_VERTICAL, false);

                    itemList.AddRange(new RadioGroupItem[] { m_rdoItemHorizLTR, m_rdoItemHorizRTL, m_rdoItemVert });
                }

                this.rdoGroupTextDirection.Properties.ItemsLayout = RadioGroupItemsLayout.Column;
            }
            finally
            {
                if (null != itemList)
                {
                    itemList.EndUpdate();
                }
            }

            // The designer sets MultiSimple; this overrides it to single selection, which the add
            // and remove helpers rely on because they move only SelectedItem.
            this.lbAvailableLanguages.SelectionMode = SelectionMode.One;
            this.lbSelectedLanguages.SelectionMode = SelectionMode.One;
            this.lbAvailableLanguages.Click += new EventHandler(AvailableLanguages_Click);
            this.lbAvailableLanguages.DoubleClick += new EventHandler(AvailableLanguages_DoubleClick);
            this.lbAvailableLanguages.SelectedIndexChanged += new EventHandler(AvailableLanguages_SelectedIndexChanged);
            this.lbSelectedLanguages.Click += new EventHandler(SelectedLanguages_Click);
            this.lbSelectedLanguages.DoubleClick += new EventHandler(SelectedLanguages_DoubleClick);
            this.lbSelectedLanguages.SelectedIndexChanged += new EventHandler(SelectedLanguages_SelectedIndexChanged);

            m_oOcrHelpManager = OcrHelpManager.GetInstance();
        }

        /// <summary>
        /// The m_bDisposed flag makes a second Dispose call a no-op so handlers are not detached
        /// and base.Dispose is not run twice.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (m_bDisposed)
            {
                return;
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }

            // Handlers attached both here and in the designer are detached so the controls hold no
            // references back to this form after disposal.
            this.lbAvailableLanguages.Click -= new EventHandler(AvailableLanguages_Click);
            this.lbAvailableLanguages.DoubleClick -= new EventHandler(AvailableLanguages_DoubleClick);
            this.lbAvailableLanguages.SelectedIndexChanged -= new EventHandler(AvailableLanguages_SelectedIndexChanged);
            this.lbSelectedLanguages.Click -= new EventHandler(SelectedLanguages_Click);
            this.lbSelectedLanguages.DoubleClick -= new EventHandler(SelectedLanguages_DoubleClick);
            this.lbSelectedLanguages.SelectedIndexChanged -= new EventHandler(SelectedLanguages_SelectedIndexChanged);
            this.rdoGroupCharSet.SelectedIndexChanged -= new EventHandler(rdoGroupCharSet_SelectedIndexChanged);
            this.btnRemove.Click -= new EventHandler(btnRemove_Click);
            this.btnAdd.Click -= new EventHandler(btnAdd_Click);
            this.btnOK.Click -= new EventHandler(btnOK_Click);

            this.FormClosing -= new FormClosingEventHandler(Languages_FormClosing);
            this.Load -= new EventHandler(Languages_Load);
            this.HelpRequested -= new HelpEventHandler(Languages_HelpRequested);

            base.Dispose(disposing);

            m_bDisposed = true;
        }
        /// <summary>
        ///  Gets or sets the current IOcrEngineSettings object.
        /// </summary>
        ///
        public IOcrEngineSettings Settings { get; set; }

        /// <summary>
        ///  Handler for the form's Load event.  Loads the current settings 
        ///  and displays them.
        /// </summary>
        /// 
        private void Languages_Load(object sender, EventArgs e)
        {
            LoadSettingsDlgData();
            EnableAddOrRemoveCommand();
        }
        /// <summary>
        ///  Handler for the lbSelectedLanguages' Click event.
        /// </summary>
        /// 
        private void SelectedLanguages_Click(object sender, EventArgs e)
        {
            // Clearing the other list's selection keeps only one list with a selected item, so Add
            // and Remove never act at the same time.
            this.lbAvailableLanguages.SelectedIndex = -1;
            this.EnableAddOrRemoveCommand();
        }
        /// <summary>
        ///  Handler for the lbAvailableLanguages's Click event.
        /// </summary>
        /// 
        private void AvailableLanguages_Click(object sender, EventArgs e)
        {
            this.lbSelectedLanguages.SelectedIndex = -1;
            this.EnableAddOrRemoveCommand();
        }
        /// <summary>
        ///  Handler for the lbAvailableLanguages's SelectedIndexChanged event.
        /// </summary>
        /// 
        private void AvailableLanguages_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.EnableAddOrRemoveCommand();
        }
        /// <summary>
        ///  Handler for the lbSelectedLanguages' DoubleClick event.
        /// </summary>
        /// 
        private void SelectedLanguages_DoubleClick(object sender, EventArgs e)
        {
            RemoveOneLanguageItem();
            EnableAddOrRemoveCommand();
            EnableTextDirectionControls();
        }
        /// <summary>
        ///  Handler for the lbAvailableLanguages' DoubleClick event.
        /// </summary>
        /// 
        private void AvailableLanguages_DoubleClick(object sender, EventArgs e)
        {
            AddOneLanguageItem();
            this.EnableAddOrRemoveCommand();
            this.EnableTextDirectionControls();
        }
        /// <summary>
        ///  Handler for the lbSelectedLanguages's SelectedIndexChanged event.
        /// </summary>
        /// 
        private void SelectedLanguages_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.EnableAddOrRemoveCommand();
        }
        /// <summary>
        /// Enables or disables the Add or Remove buttons, based on if they can be used from the specified field.
        /// </summary>
        /// 
        private void EnableAddOrRemoveCommand()
        {
            // Both buttons start disabled and at most one is re-enabled, chosen by which list has
            // focus; with neither list focused, both stay disabled.
            this.btnAdd.Enabled = false;
            this.btnRemove.Enabled = false;
            if (this.lbAvailableLanguages.Focused)
            {
                this.btnAdd.Enabled = (this.lbAvailableLanguages.SelectedIndex != -1);
            }
            else if (this.lbSelectedLanguages.Focused)
            {
                this.btnRemove.Enabled = (this.lbSelectedLanguages.SelectedIndex != -1);
            }
        }
        /// <summary>
        /// Handler for the Add button's click event.   Invokes AddOneLanguageItem to move the item into Selected Langugages list box.
        /// </summary>
        /// 
        private void btnAdd_Click(object sender, EventArgs e)
        {
            AddOneLanguageItem();
            this.EnableAddOrRemoveCommand();
            this.EnableTextDirectionControls();
        }
        /// <summary>
        /// Handler for the Remove button's click event.  Invokes RemoveOneLanguageItem to move the item back to Available Langugages list box.
        /// </summary>
        /// 
        private void btnRemove_Click(object sender, EventArgs e)
        {
            RemoveOneLanguageItem();
            this.EnableAddOrRemoveCommand();
            this.EnableTextDirectionControls();
        }
        /// <summary>
        ///  Handler for the OnOK method. This method is invoked when the user clicks the dialog box's OK button, 
        ///   saves the settings at the dialog into OCR engine settings object.  
        /// </summary>
        /// 
        private void btnOK_Click(object sender, EventArgs e)
        {
            // On failure the flag tells Languages_FormClosing to cancel the close that the OK
            // button's DialogResult would otherwise trigger.
            if (!ValidateSettingsDlgData())
            {
                m_bIsFormDataValid = false;
                return;
            }
            SaveSettingsDlgData();
        }

        /// <summary>
        /// Checks the languages list to see if TextDirection is applicable after language has been added or 
        /// removed from the selected language list box
        /// </summary>
        /// <returns></returns>
        private bool IsTextDirectionAllowed()
        {
            ListBoxItemCollection itemList = this.lbSelectedLanguages.Items;
            bool textDirSupported = false;
            foreach (object item in itemList)
            {
                IOcrLanguage ocrLang = item as IOcrLanguage;
                if (null != ocrLang)
                {
                    // different languages get different text
                    // directions, so check each language ID.
                    switch (ocrLang.LangID)
                    {
                        // These language IDs are the only ones that unlock the text direction
                        // group; a language outside this list leaves the group disabled and the
                        // direction forced back to the first choice.
                        case 124:
                        case 125:
                        case 119:
                        case 120:
                        case 121:
                        case 122:
                            textDirSupported = true;
                            break;
                    }
                }
            }

            return textDirSupported;
        }
        private void EnableTextDirectionControls()
        {
            bool textDirSupported = IsTextDirectionAllowed();

            this.grbTextDirection.Enabled = textDirSupported;
            m_rdoItemHorizLTR.Enabled = textDirSupported;
            m_rdoItemHorizRTL.Enabled = textDirSupported;
            m_rdoItemVert.Enabled = textDirSupported;

            if (!textDirSupported)
            {
                // Resetting to index 0 keeps a hidden right-to-left or vertical choice from
                // surviving once no listed language remains.
                rdoGroupTextDirection.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Moves one language from Available Languages List Box to Selected Languages List Box.   
        /// </summary>
        /// 
        private void AddOneLanguageItem()
        {
            // The cap is checked before anything is removed from the available list, so a rejected
            // add leaves both lists and the selection dictionary unchanged.
            if (lbSelectedLanguages.Items.Count >= MAX_ENGINE_LANGUAGES)
            {
                string strMsg = String.Format(Resources.ENGINE_MAX_LANGUAGES, MAX_ENGINE_LANGUAGES);
                string strTitle = Resources.SETTINGS_ERROR;
                DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMsg, strTitle, new DialogResult[] { DialogResult.OK },
                                MsgBoxIconType.Error);
                oMsgBox.Show(this);
            }
            else
            {
                Object selectedItem = this.lbAvailableLanguages.SelectedItem;
                if (selectedItem != null)
                {
                    this.lbAvailableLanguages.BeginUpdate();
                    lbAvailableLanguages.Items.Remove(selectedItem);
                    this.lbAvailableLanguages.SelectedIndex = -1;
                    this.lbAvailableLanguages.EndUpdate();

                    IOcrLanguage ocrLang = selectedItem as IOcrLanguage;

                    // The dictionary keyed by LangID mirrors the Selected list; the item is always
                    // removed from the Available list first, so if its ID is already selected it
                    // disappears from Available without reappearing in Selected.
                    if ((null != ocrLang) && !m_UserSelectedLanguages.ContainsKey(ocrLang.LangID))
                    {
                        // Focusing the Selected list before selecting the new item makes
                        // EnableAddOrRemoveCommand, which checks focus, enable Remove rather than
                        // Add afterwards.
                        this.lbSelectedLanguages.Focus();
                        this.lbSelectedLanguages.BeginUpdate();

                        m_UserSelectedLanguages.Add(ocrLang.LangID, ocrLang);
                        int index = lbSelectedLanguages.Items.Add(ocrLang);
                        this.lbSelectedLanguages.SetSelected(index, true);

                        this.lbSelectedLanguages.EndUpdate();
                    }
                }
            }
        }
        /// <summary>
        /// Moves one language from Selected Languages List Box to Available Languages List Box.
        /// </summary>
        /// 
        private void RemoveOneLanguageItem()
        {
            Object selectedItem = this.lbSelectedLanguages.SelectedItem;
            if (selectedItem != null)
            {
                this.lbSelectedLanguages.BeginUpdate();
                lbSelectedLanguages.Items.Remove(selectedItem);
                this.lbSelectedLanguages.SelectedIndex = -1;
                this.lbSelectedLanguages.EndUpdate();

                IOcrLanguage ocrLang = selectedItem as IOcrLanguage;

                // Only items that were tracked in the dictionary are returned to the Available
                // list; an untracked item is dropped from Selected without going anywhere else.
                if ((null != ocrLang) && m_UserSelectedLanguages.ContainsKey(ocrLang.LangID))
                {
                    // Focus moves to the Available list so the follow-up EnableAddOrRemoveCommand
                    // enables Add for the item just returned.
                    this.lbAvailableLanguages.Focus();
                    this.lbAvailableLanguages.BeginUpdate();

                    m_UserSelectedLanguages.Remove(ocrLang.LangID);
                    int index = lbAvailableLanguages.Items.Add(ocrLang);
                    this.lbAvailableLanguages.SetSelected(index, true);

                    this.lbAvailableLanguages.EndUpdate();
                }
            }
        }

        /// <summary>
        ///  Loads the OCR engine's current settings into the Available Languages and Selected Languages settings dialog.
        /// </summary>
        /// 
        private void LoadSettingsDlgData()
        {
            cboEditCodePage.AddComboBoxEditItems(this.CodePageNames);

            // The dictionary is rebuilt from Settings on every load, so a reload cannot carry over
            // choices from an earlier showing of the dialog.
            m_UserSelectedLanguages.Clear();

            if (null != this.Settings)
            {
                bool sysCodePage = this.Settings.SystemCodePage;
                // Index 0 is the system code page item and index 1 the named code page item,
                // matching the order the constructor adds them in.
                this.rdoGroupCharSet.SelectedIndex = (sysCodePage ? 0 : 1);
                int codePageIndex = this.cboEditCodePage.SelectComboEditItem(this.Settings.CodePage);
                // A code page missing from CodePageNames falls back to the Unicode code page
                // rather than leaving the combo empty.
                if (codePageIndex == -1)
                {
                    this.cboEditCodePage.SelectComboEditItem(OmniPageConstants.UNICODE_CODEPAGE);
                }
                this.cboEditCodePage.Enabled = !sysCodePage;

                int txtDir = this.Settings.TextDirection;
                // TextDirection is used directly as a radio index: 0 horizontal left-to-right, 1
                // horizontal right-to-left, 2 vertical, as added in the constructor.
                this.rdoGroupTextDirection.SelectedIndex = txtDir;

                IList<IOcrLanguage> settingsSelectedLangs = this.Settings.Languages;
                if (null != settingsSelectedLangs)
                {
                    foreach (IOcrLanguage ocrLang in settingsSelectedLangs)
                    {
                        // Duplicate LangIDs in the saved settings keep only the first occurrence.
                        if (!m_UserSelectedLanguages.ContainsKey(ocrLang.LangID))
                        {
                            m_UserSelectedLanguages.Add(ocrLang.LangID, ocrLang);
                        }
                    }
                }

                IList<IOcrLanguage> ocrLangs = this.AvailableLanguages;
                if (null != ocrLangs)
                {
                    List<IOcrLanguage> unselectedLangs = new List<IOcrLanguage>();

                    foreach (IOcrLanguage ocrLang in ocrLangs)
                    {
                        // Languages already selected are left out of the Available list so a
                        // language never appears in both lists; null entries are skipped.
                        if ((null != ocrLang) && !m_UserSelectedLanguages.ContainsKey(ocrLang.LangID))
                        {
                            unselectedLangs.Add(ocrLang);
                        }
                    }

                    lbAvailableLanguages.AddListBoxControlLanguageItems(unselectedLangs);
                }

                List<IOcrLanguage> selectedLangs = new List<IOcrLanguage>();
                foreach (IOcrLanguage ocrLang in m_UserSelectedLanguages.Values)
                {
                    if (null != ocrLang)
                    {
                        selectedLangs.Add(ocrLang);
                    }
                }
                lbSelectedLanguages.AddListBoxControlLanguageItems(selectedLangs);
            }

            // This runs even when Settings is null, so the text direction group always starts in a
            // state consistent with the Selected list.
            EnableTextDirectionControls();
        }

        /// <summary>
        ///  Validates the data the user has entered in the Languages dialog.  If all data is valid, returns true; Otherwise, returns false.
        /// </summary>
        ///
        /// <returns>
        ///  True if validation succeeds.  False, otherwise.
        /// </returns>
        /// 
        private bool ValidateSettingsDlgData()
        {
            if (lbSelectedLanguages.Items.Count == 0)
            {
                string strMsg = Resources.LANGUAGE_REQUIRES_FOR_OCR;
                string strTitle = Resources.SETTINGS_ERROR;
                DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMsg, strTitle, new DialogResult[] { DialogResult.OK },
                                MsgBoxIconType.Error);
                oMsgBox.Show(this);
                return false;
            }
            else if (lbSelectedLanguages.Items.Count > MAX_ENGINE_LANGUAGES)
            {
                string strMsg = String.Format(Resources.ENGINE_MAX_LANGUAGES, MAX_ENGINE_LANGUAGES);
                string strTitle = Resources.SETTINGS_ERROR;
                DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMsg, strTitle, new DialogResult[] { DialogResult.OK },
                                MsgBoxIconType.Error);
                oMsgBox.Show(this);
                return false;
            }

            return true;
        }
        /// <summary>
        ///  Saves the settings in the Available Languages and Selected Languages settings dialog into the OCR engine's settings object.
        /// </summary>
        /// 
        private void SaveSettingsDlgData()
        {
            // SaveSettingsDlgData is called only after validation, and it dereferences Settings
            // without a null check.
            this.Settings.SystemCodePage = (this.rdoGroupCharSet.SelectedIndex == 0);
            this.Settings.CodePage = this.cboEditCodePage.SelectedItem as string;

            // Only set Text Direction if applicable
            if (IsTextDirectionAllowed())
            {
                this.Settings.TextDirection = rdoGroupTextDirection.SelectedIndex;
            }
            else
            {
                this.Settings.TextDirection = (int)TextDirection.TD_HorizontalLTR;
            }

            List<IOcrLanguage> selectedLangs = new List<IOcrLanguage>();
            ListBoxItemCollection itemList = lbSelectedLanguages.Items;
            foreach (object item in itemList)
            {
                IOcrLanguage ocrLang = item as IOcrLanguage;
                if (null != ocrLang)
                {
                    selectedLangs.Add(ocrLang);
                    // The saved list is capped at MAX_ENGINE_LANGUAGES even if the list box holds
                    // more, for example six items gives the first five in display order.
                    if (selectedLangs.Count >= MAX_ENGINE_LANGUAGES)
                    {
                        break;
                    }
                }
            }

            this.Settings.Languages = selectedLangs.ToArray();
        }

        private void Languages_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.None ||
                e.CloseReason == CloseReason.UserClosing)
            {
                // The flag is reset before cancelling so only the one close caused by a failed OK
                // is blocked; a later close or Cancel goes through.
                if (!m_bIsFormDataValid)
                {
                    m_bIsFormDataValid = true;
                    e.Cancel = true;
                }
            }
        }

        private void rdoGroupCharSet_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The code page combo is usable only when the named code page item at index 1 is
            // chosen.
            bool enableEditCodePage = (this.rdoGroupCharSet.SelectedIndex == 1);
            this.cboEditCodePage.Enabled = enableEditCodePage;
        }

        private void Languages_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            m_oOcrHelpManager.ShowHelp(HelpID.c_recognition_lang, null);
            hlpevent.Handled = true;
        }
    }
}
