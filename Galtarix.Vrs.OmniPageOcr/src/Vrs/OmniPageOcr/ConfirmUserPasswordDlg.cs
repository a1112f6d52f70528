using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.Vrs.OmniPageOcr.Properties;
using GaltarixVRS.Common;

namespace Galtarix.Vrs.OmniPageOcr
{
  /// <summary>
  /// This dialog confirms the password while setting user
  /// passwords for output file format. Based on the type of password passed when
  /// instantiating the dialog, this could be used for "Document open" passowrd or
  /// for "Document permissions" passowrd.
  /// </summary>
  public partial class ConfirmUserPasswordDlg : XtraForm
  {
    #region Constructor/Destructor

    /// <summary>
    /// The constructor
    /// </summary>
    /// <param name="eUserPasswordType">The password type</param>
    public ConfirmUserPasswordDlg(UserPasswordType eUserPasswordType =
      UserPasswordType.DocumentOpenPassword)
    {
      InitializeComponent();
      m_eUserPasswordType = eUserPasswordType;
      switch (m_eUserPasswordType)
      {
        // The designer resources already hold the open-password texts, so only the permissions
        // type changes the title and labels.
        case UserPasswordType.DocumentOpenPassword:
          break;

        case UserPasswordType.DocumentPermissionsPassword:
          Text = Resources.PERMISSIONS_PASSWORD_TITLE;
          lblPasswordDesc.Text = Resources.PERMISSIONS_PASSWORD_DESC;
          lblPasswordPrompt.Text = Resources.PERMISSIONS_PASSWORD_LABEL;
          break;
      }

      m_oOcrHelpManager = OcrHelpManager.GetInstance();
    }

    /// <summary>
    /// The Dispose method
    /// </summary>
    /// <param name="disposing">It specifies whether the resources need to be cleaned up or not</param>
    protected override void Dispose(bool disposing)
    {
      // This guard makes a second Dispose call do nothing, so the handlers are not removed twice
      // and base.Dispose is not called twice.
      if (m_bDisposed)
      {
        return;
      }

      if (disposing && (components != null))
      {
        components.Dispose();
      }
      btnOK.Click -= btnOK_Click;
      FormClosing -= ConfirmUserPasswordDlg_FormClosing;
      HelpRequested -= ConfirmUserPasswordDlg_HelpRequested;
      base.Dispose(disposing);
      m_bDisposed = true;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Gets/Sets the expected password.
    /// </summary>
    public string ExpectedPassword
    {
      get { return m_strExpectedPassword; }
      set { m_strExpectedPassword = value; }
    }

    #endregion

    #region methods

    /// <summary>
    /// Validates the provided document passwords.
    /// </summary>
    /// <returns>True if valid otherwise false.</returns>
    private bool ValidateSettingsDlgData()
    {
      string strMessage;
      string strMessageTitle;

      string strPassword = textEditPassword.Text;
      // Trimming means an entry of only whitespace counts as empty and is rejected.
      strPassword = strPassword.Trim();
      // key in user password cannot be empty
      if (strPassword.Length == 0)
      {
        strMessage = Resources.PASSWORD_INVALID;
        strMessageTitle = Resources.SETTINGS_ERROR;

        DorvolinDevXMessageBox msgbox = new DorvolinDevXMessageBox(strMessage,
          strMessageTitle,
          new[] { DialogResult.OK });
        // The focus and selection go back to the password box so the user can type again at once,
        // without clearing it first.
        msgbox.Show(this);
        textEditPassword.Focus();
        textEditPassword.SelectAll();
        return false;
      }

      // The comparison is ordinal, so case and culture are never ignored. The entry is trimmed but
      // ExpectedPassword is not, so an expected value with leading or trailing spaces never
      // matches. A null ExpectedPassword also never matches a non-empty entry.
      if (String.Compare(ExpectedPassword, strPassword, StringComparison.Ordinal) != 0)
      {
        strMessage = Resources.PASSWORD_CONFIRM_DOESNOT_MATCH;
        strMessageTitle = Resources.SETTINGS_ERROR;

        DorvolinDevXMessageBox msgbox = new DorvolinDevXMessageBox(strMessage,
          strMessageTitle,
          new[] { DialogResult.OK });
        msgbox.Show(this);
        textEditPassword.Focus();
        textEditPassword.SelectAll();
        return false;
      }

      return true;
    }
    #endregion

    #region Event Handlers

    /// <summary>
    /// This is an handler for the button click
    /// event for the OK button.
    /// </summary>
    /// <param name="sender">The button on which the click occured.</param>
    /// <param name="e">The EventArgs for the click event.</param>
    private void btnOK_Click(object sender, EventArgs e)
    {
      // btnOK has DialogResult.OK set in the designer, so clicking it starts a close even when
      // validation fails. m_bIsFormDataValid = false is what lets FormClosing cancel that close.
      if (!ValidateSettingsDlgData())
      {
        m_bIsFormDataValid = false;
        return;
      }

      m_bIsFormDataValid = true;

      DialogResult = DialogResult.OK;
      Close();
    }

    /// <summary>
    /// This is a handler for the form closing to enable
    /// processing the the form's validation functionality
    /// before closing the form.
    /// </summary>
    /// <param name="sender">The form being closed</param>
    /// <param name="e">The EventArgs for the form closed event</param>
    private void ConfirmUserPasswordDlg_FormClosing(object sender, FormClosingEventArgs e)
    {
      // Both UserClosing and None are checked so that clicking OK (which, through its
      // DialogResult, also starts a close) and the Close call after validation both come here.
      // Other close reasons, such as Windows shutdown or the owner closing, are never blocked.
      if ((e.CloseReason == CloseReason.UserClosing) ||
          (e.CloseReason == CloseReason.None))
      {
        //  Make sure that the form data is valid before allowing the form to close.
        if (!m_bIsFormDataValid)
        {
          // The flag is reset to true so that cancelling this one close does not trap the dialog:
          // after a failed OK, the next close (Cancel, Esc, or the title bar X) is allowed
          // through.
          m_bIsFormDataValid = true;

          e.Cancel = true;
        }
      }
    }

    /// <summary>
    /// The  method would resolve help topics for dialogs 
    /// that show up individually, without being launched from their
    /// parent All-in-one dialog.
    /// </summary>
    /// <param name="sender">Contains a reference to the control/object that raised the event.</param>
    /// <param name="hlpevent">Contains the event data.</param>
    private void ConfirmUserPasswordDlg_HelpRequested(object sender, HelpEventArgs hlpevent)
    {
      // Every help request from this dialog opens the PDF settings page, whatever control has
      // focus.
      m_oOcrHelpManager.ShowHelp(HelpID.c_pdf_settings, null);
      hlpevent.Handled = true;
    }

    #endregion

    #region Private Members

    /// <summary>
    /// This holds the process-wide help manager instance, which is shared and not owned by this
    /// dialog.
    /// </summary>
    private OcrHelpManager m_oOcrHelpManager;

    private UserPasswordType m_eUserPasswordType;

    private string m_strExpectedPassword;
    private bool m_bIsFormDataValid = true;
    // To detect redundant calls
    private bool m_bDisposed = false;
    #endregion
  }

  internal class OcrHelpManager : Galtarix.VRS.UI.Common.Utilities.BaseHelpManager
  {
    private static OcrHelpManager sm_OcrHelpManager = null;
    private static object sm_oLock = new object();

    /// <summary>
    /// Creation happens under a lock, so callers on any thread always share a single instance.
    /// </summary>
    public static OcrHelpManager GetInstance()
    {
      lock (sm_oLock)
      {
        if (sm_OcrHelpManager == null)
        {
          sm_OcrHelpManager = new OcrHelpManager();
        }

        return sm_OcrHelpManager;
      }
    }

    private OcrHelpManager()
    {
    }

    protected override string GetHelpAppName()
    {
      return "VRS";
    }

    /// <summary>
    /// Each known HelpID maps to its own page, and its numeric value is used as the context ID. A
    /// null, an object that is not a HelpID, or an unlisted value falls back to the welcome page
    /// with context 25607.
    /// </summary>
    protected override string GetHelpFileUri(object helpID, out string strContextID)
    {
      strContextID = string.Empty;
      string strURI = string.Empty;

      if (helpID is HelpID)
      {
        switch ((HelpID)helpID)
        {
          case HelpID.c_pdf_settings:
            strContextID = ((int)helpID).ToString();
            strURI = @"VRS_help\c_pdf_settings.html";
            break;

          case HelpID.c_docx_settings:
            strContextID = ((int)helpID).ToString();
            strURI = @"VRS_help\c_docx_settings.html";
            break;

          case HelpID.c_xlsx_settings:
            strContextID = ((int)helpID).ToString();
            strURI = @"VRS_help\c_xlsx_settings.html";
            break;

          case HelpID.c_pptx_settings:
            strContextID = ((int)helpID).ToString();
            strURI = @"VRS_help\c_pptx_settings.html";
            break;

          case HelpID.c_recognition_lang:
            strContextID = ((int)helpID).ToString();
            strURI = @"VRS_help\c_recognition_lang.html";
            break;

          case HelpID.c_advanced_ocr_dialog:
            strContextID = ((int)helpID).ToString();
            strURI = @"VRS_help\c_advanced_ocr_dialog.html";
            break;

          case HelpID.c_save_ocr_profile:
            strContextID = ((int)helpID).ToString();
            strURI = @"VRS_help\c_save_ocr_profile.html";
            break;
        }
      }

      if (String.IsNullOrEmpty(strURI))
      {
        strContextID = ((int)HelpID.c_welcome).ToString();
        strURI = @"VRS_help\c_welcome.html";
      }

      return strURI;
    }
  }
}
