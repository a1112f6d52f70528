using System;
using System.ComponentModel;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.VRS.Administration.Console.ProfileManager.Properties;
using GaltarixVRS.Common;

namespace Galtarix.VRS.Administration.Console.ProfileManager
{
  /// <summary>  
  /// Summary description for NewProfile.  
  /// </summary>  
  public class NewProfile : XtraForm
  {
    #region Constants
    /// <summary>  
    /// The maximum profile length  
    /// </summary>  
    private const int cm_iMaximumProfileLength = 120;
    #endregion

    #region Members
    /// <summary>  
    /// The profile list  
    /// </summary>  
    private Profiles m_ProfList;
    #endregion

    #region Constructor
    /// <summary>  
    /// Initializes a new instance of the <see cref="NewProfile" /> class.  
    /// </summary>  
    /// <param name="profList">The profile list.</param>  
    public NewProfile(Profiles profList)
    {
      // The dialog adds or replaces profiles through this list once OK passes validation.
      InitializeComponent();
      // Store the profile list.  
      m_ProfList = profList;
    }
    #endregion

    #region Protected Constructor (used by Windows Form Designer)
    /// <summary>  
    /// Initializes a new instance of the <see cref="NewProfile" /> class.  
    /// This constructor is used by the Windows Forms Designer.  
    /// </summary>  
    protected NewProfile()
    {
      // This leaves m_ProfList null, so OnNewProfileNameValidated cannot run on an instance built
      // this way.
      InitializeComponent();
    }
    #endregion

    #region NewProfileName
    /// <summary>  
    /// Gets the new name of the profile.  
    /// </summary>  
    public string NewProfileName
    {
      get
      {
        // The name is trimmed, so every check and the stored name ignore leading and trailing
        // spaces, and a name of only spaces counts as empty.
        return textProfileName.Text.Trim();
      }
    }
    #endregion

    #region Private/Protected Methods

    /// <summary>  
    /// Founds the invalid character.  
    /// </summary>  
    /// <param name="name">The name.</param>  
    /// <returns>Whether invalid character found.</returns>  
    protected bool FoundInvalidCharacter(string name)
    {
      // Define invalid characters.  
      char[] invChars = { ':', '\\', '/', ';', '|', '&', '?', '*', '.', '^', '<', '>', '\'', '"' };

      // Did we find an invalid char?  
      if (name.LastIndexOfAny(invChars) >= 0)
      {
        // Show the warning message.  
        MsgBox.ShowError(this, Resources.Error_InvalidProfileName, Text);
        // The error is shown here, so the caller only has to keep the dialog open.
        return true;
      }

      return false;
    }

    /// <summary>  
    /// Prompts for existing profile.  
    /// </summary>  
    /// <param name="profileName">Name of the profile.</param>  
    /// <returns>Whether to prompt for the profile name.</returns>  
    protected bool PromptForExistingProfile(string profileName)
    {
      // Only Yes counts as consent to replace; any other answer returns false.
      return MsgBox.AskQuestion(this,
        String.Format(Resources.Error_ProfileNameExists, profileName),
        Resources.Error_ProfileNameExistsCaption,
        MessageBoxDefaultButton.Button1) == DialogResult.Yes;
    }

    /// <summary>  
    /// Called when [new profile name validated].  
    /// </summary>  
    /// <returns>False when the user declines to replace an existing profile.</returns>
    protected virtual bool OnNewProfileNameValidated()
    {
      // Did the user enter an existing profile name?  
      if (m_ProfList.IsExistingProfile(NewProfileName))
      {
        // Prompt for the user to decide whether to replace the existing one.  
        // Yes: Replace it and load the new one.  
        if (PromptForExistingProfile(NewProfileName))
        {
          // ReplaceProfile selects the existing profile, serializes and refreshes; on No nothing
          // is changed.
          m_ProfList.ReplaceProfile(NewProfileName);
        }
        else
        {
          return false;
        }
      }
      else
      {
        // Add new profile.  
        m_ProfList.AddProfile(NewProfileName);
      }
      return true;
    }

    #endregion

    #region Event Handlers

    /// <summary>  
    /// Handles the Click event of the simpleButtonOK control.  
    /// </summary>  
    /// <param name="sender">The source of the event.</param>  
    /// <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>  
    private void simpleButtonOK_Click(object sender, EventArgs e)
    {
      // Assume all goes well.  
      DialogResult dr = DialogResult.OK;

      // Did the user supply a profile name?  
      if (NewProfileName.Length == 0)
      {
        // Checks run in order: empty, too long, invalid characters, reserved name. The first
        // failure shows one message and stops.
        MsgBox.ShowWarning(this, Resources.Info_EmptyProfileName, Resources.Info_EmptyProfileNameCaption);

        // Do not allow the dialog to be closed.  
        dr = DialogResult.None;

        // Put the focus in the text box.  
        textProfileName.Focus();
      }
      else if (NewProfileName.Length > cm_iMaximumProfileLength)
      {
        // The limit counts trimmed characters, so 120 passes and 121 is rejected.
        String strMsg = String.Format(Resources.Warning_ProfileNameTooLong, cm_iMaximumProfileLength);
        MsgBox.ShowWarning(this, strMsg, Resources.Warning_ProfileNameTooLongCaption);

        // Do not allow the dialog to be closed.  
        dr = DialogResult.None;

        // Put the focus in the text box.  
        textProfileName.Focus();
      }
      else if (FoundInvalidCharacter(NewProfileName))
      {
        // Do not allow the dialog to be closed.  
        dr = DialogResult.None;

        // Put the focus in the text box.  
        textProfileName.Focus();
      }
      else if (String.Equals(NewProfileName, Profiles.c_DefaultSettings,
        StringComparison.InvariantCultureIgnoreCase))
      {
        // The reserved name is matched ignoring case, so "DEFAULT SETTINGS" is refused too.
        MsgBox.ShowWarning(this,
          String.Format(Resources.Warning_CannotChangeProfile, Profiles.c_DefaultSettings),
          Resources.Warning_CannotChangeProfileCaption);

        // Do not allow the dialog to be closed.  
        dr = DialogResult.None;

        // Put the focus in the text box.  
        textProfileName.Focus();
      }
      else
      {
        // Only this branch can leave the result at OK. Declining to replace an existing profile
        // keeps the dialog open for another name.
        if (!OnNewProfileNameValidated())
        {
          dr = DialogResult.None;
          textProfileName.Focus();
        }
      }

      // None keeps the modal dialog open for another try; OK closes it.
      DialogResult = dr;
    }
    #endregion
    #region Disposed

    /// <summary>  
    /// Releases unmanaged and - optionally - managed resources  
    /// </summary>  
    /// <param name="disposing"><c>true</c> to release both managed and unmanaged   
    /// resources; <c>false</c> to release only unmanaged resources.</param>  
    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        // components is never assigned in InitializeComponent, so it can be null here.
        if (components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose(disposing);
    }

    #endregion
    #region Windows Form Designer generated code
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NewProfile));
      this.labelEnterProfileName = new DevExpress.XtraEditors.LabelControl();
      this.simpleButtonOK = new DevExpress.XtraEditors.SimpleButton();
      this.textProfileName = new DevExpress.XtraEditors.TextEdit();
      this.simpleButtonCancel = new DevExpress.XtraEditors.SimpleButton();
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      ((System.ComponentModel.ISupportInitialize)(this.textProfileName.Properties)).BeginInit();
      this.tableLayoutPanel1.SuspendLayout();
      this.SuspendLayout();
      // 
      // labelEnterProfileName
      // 
      resources.ApplyResources(this.labelEnterProfileName, "labelEnterProfileName");
      this.labelEnterProfileName.Name = "labelEnterProfileName";
      // 
      // simpleButtonOK
      // 
      resources.ApplyResources(this.simpleButtonOK, "simpleButtonOK");
      this.simpleButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.simpleButtonOK.Name = "simpleButtonOK";
      this.simpleButtonOK.Click += new System.EventHandler(this.simpleButtonOK_Click);
      // 
      // textProfileName
      // 
      resources.ApplyResources(this.textProfileName, "textProfileName");
      this.textProfileName.Name = "textProfileName";
      // 
      // simpleButtonCancel
      // 
      resources.ApplyResources(this.simpleButtonCancel, "simpleButtonCancel");
      this.simpleButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.simpleButtonCancel.Name = "simpleButtonCancel";
      // 
      // tableLayoutPanel1
      // 
      resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
      this.tableLayoutPanel1.Controls.Add(this.labelEnterProfileName, 0, 0);
      this.tableLayoutPanel1.Controls.Add(this.textProfileName, 0, 1);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      // 
      // NewProfile
      // 
      this.AcceptButton = this.simpleButtonOK;
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.CancelButton = this.simpleButtonCancel;
      this.Controls.Add(this.tableLayoutPanel1);
      this.Controls.Add(this.simpleButtonCancel);
      this.Controls.Add(this.simpleButtonOK);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "NewProfile";
      this.ShowIcon = false;
      this.ShowInTaskbar = false;
      ((System.ComponentModel.ISupportInitialize)(this.textProfileName.Properties)).EndInit();
      this.tableLayoutPanel1.ResumeLayout(false);
      this.tableLayoutPanel1.PerformLayout();
      this.ResumeLayout(false);

    }

    private System.ComponentModel.IContainer components;
    private DevExpress.XtraEditors.LabelControl labelEnterProfileName;
    private DevExpress.XtraEditors.SimpleButton simpleButtonOK;
    private DevExpress.XtraEditors.TextEdit textProfileName;
    private DevExpress.XtraEditors.SimpleButton simpleButtonCancel;
    private TableLayoutPanel tableLayoutPanel1;
    #endregion
  }
}
