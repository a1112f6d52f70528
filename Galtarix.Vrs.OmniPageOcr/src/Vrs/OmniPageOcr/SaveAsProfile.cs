/*
 * Asks for the name of a new OCR profile and keeps the dialog open until the name is usable. The
 * caller fills ProfileNames with the existing names, then shows the dialog. OK, or Enter through
 * the accept button, runs btnOK_Click. An empty name or one already in use brings up an error box
 * and leaves the dialog open. Any other name sets DialogResult to OK, and the caller then reads
 * ProfileName. Cancel and Esc close it with Cancel, and F1 opens the save-profile help topic.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using GaltarixVRS.Common;
using Galtarix.Vrs.OmniPageOcr.Properties;

namespace Galtarix.Vrs.OmniPageOcr
{
	/// <summary>
	/// Asks for the name of a new OCR profile. The name may not be empty nor one of ProfileNames
	/// (in any case); the dialog stays open until a valid name is given or it is cancelled.
	/// </summary>
	public class SaveAsProfile : XtraForm
	{
		public SaveAsProfile()
		{
			InitializeComponent();

			Text = Resources.PROFILE_SAVE_AS;
			// An empty array rather than null, so Array.Exists in btnOK_Click does not throw when
			// the caller sets no names.
			ProfileNames = new string[0];
			m_oOcrHelpManager = OcrHelpManager.GetInstance();
		}

		/// <summary>
		/// The names of the profiles that exist already.
		/// </summary>
		public string[] ProfileNames { get; set; }

		/// <summary>
		/// The name entered, without leading and trailing blanks.
		/// </summary>
		public string ProfileName
		{
			get { return txtEditProfileName.Text.Trim(); }
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			string strMessage = null;
			// ProfileName is trimmed, so a name of only blanks counts as empty.
			if (ProfileName.Length == 0)
			{
				strMessage = Resources.PROFILE_NAME_EMPTY;
			}
			else if (Array.Exists(ProfileNames, strName => string.Equals(strName, ProfileName, StringComparison.OrdinalIgnoreCase)))
			{
				strMessage = string.Format(Resources.PROFILE_NAME_EXIST, ProfileName);
			}

			if (strMessage != null)
			{
				DorvolinDevXMessageBox oMsgBox = new DorvolinDevXMessageBox(strMessage, Resources.PROFILE_SAVE_AS, new[] { DialogResult.OK }, MsgBoxIconType.Error);
				oMsgBox.Show(this);
				// Focus and selection go back to the name so it can be retyped at once. Returning
				// leaves DialogResult unset, so the form stays open.
				txtEditProfileName.Focus();
				txtEditProfileName.SelectAll();
				return;
			}

			// Setting DialogResult on a modal form closes it.
			DialogResult = DialogResult.OK;
		}

		private void SaveAsProfile_HelpRequested(object sender, HelpEventArgs hlpevent)
		{
			m_oOcrHelpManager.ShowHelp(HelpID.c_save_ocr_profile, null);
			hlpevent.Handled = true;
		}

		#region Windows Forms Designer generated code

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SaveAsProfile));
			this.lblProfileName = new DevExpress.XtraEditors.LabelControl();
			this.txtEditProfileName = new DevExpress.XtraEditors.TextEdit();
			this.btnOK = new DevExpress.XtraEditors.SimpleButton();
			this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
			((System.ComponentModel.ISupportInitialize)(this.txtEditProfileName.Properties)).BeginInit();
			this.SuspendLayout();
			resources.ApplyResources(this.lblProfileName, "lblProfileName");
			this.lblProfileName.Name = "lblProfileName";
			resources.ApplyResources(this.txtEditProfileName, "txtEditProfileName");
			this.txtEditProfileName.Name = "txtEditProfileName";
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Name = "btnOK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Name = "btnCancel";
			this.AcceptButton = this.btnOK;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtEditProfileName);
			this.Controls.Add(this.lblProfileName);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SaveAsProfile";
			this.ShowInTaskbar = false;
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.SaveAsProfile_HelpRequested);
			((System.ComponentModel.ISupportInitialize)(this.txtEditProfileName.Properties)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		private DevExpress.XtraEditors.LabelControl lblProfileName;
		private DevExpress.XtraEditors.TextEdit txtEditProfileName;
		private DevExpress.XtraEditors.SimpleButton btnOK;
		private DevExpress.XtraEditors.SimpleButton btnCancel;
		private OcrHelpManager m_oOcrHelpManager;

		#endregion
	}
}
