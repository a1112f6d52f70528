namespace Galtarix.Vrs.OmniPageOcr
{
	partial class DocxSettingsDlg
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DocxSettingsDlg));
			this.grbGeneral = new DevExpress.XtraEditors.GroupControl();
			this.chkEditRetainTextColor = new DevExpress.XtraEditors.CheckEdit();
			this.chkEditPageBreakAsPageSep = new DevExpress.XtraEditors.CheckEdit();
			this.chkEditRetainLineBreaks = new DevExpress.XtraEditors.CheckEdit();
			this.cboEditPageLayout = new DevExpress.XtraEditors.ComboBoxEdit();
			this.lblPageLayout = new DevExpress.XtraEditors.LabelControl();
			this.lblLanguages = new DevExpress.XtraEditors.LabelControl();
			this.btnAdvancedOcr = new DevExpress.XtraEditors.SimpleButton();
			this.btnSelectLanguages = new DevExpress.XtraEditors.SimpleButton();
			this.txtEditLanguages = new DevExpress.XtraEditors.TextEdit();
			this.grbPictureSettings = new DevExpress.XtraEditors.GroupControl();
			this.chkEditRemovePictures = new DevExpress.XtraEditors.CheckEdit();
			this.cboEditResolution = new DevExpress.XtraEditors.ComboBoxEdit();
			this.lblResolution = new DevExpress.XtraEditors.LabelControl();
			this.btnSave = new DevExpress.XtraEditors.SimpleButton();
			this.btnSaveAs = new DevExpress.XtraEditors.SimpleButton();
			this.btnDelete = new DevExpress.XtraEditors.SimpleButton();
			this.btnOK = new DevExpress.XtraEditors.SimpleButton();
			this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
			this.lblProfileName = new DevExpress.XtraEditors.LabelControl();
			this.cboEditProfileName = new DevExpress.XtraEditors.ComboBoxEdit();
			((System.ComponentModel.ISupportInitialize)(this.grbGeneral)).BeginInit();
			this.grbGeneral.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkEditRetainTextColor.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditPageBreakAsPageSep.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditRetainLineBreaks.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditPageLayout.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtEditLanguages.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grbPictureSettings)).BeginInit();
			this.grbPictureSettings.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkEditRemovePictures.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditResolution.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditProfileName.Properties)).BeginInit();
			this.SuspendLayout();
			// 
			// grbGeneral
			// 
			this.grbGeneral.Controls.Add(this.chkEditRetainTextColor);
			this.grbGeneral.Controls.Add(this.chkEditPageBreakAsPageSep);
			this.grbGeneral.Controls.Add(this.chkEditRetainLineBreaks);
			this.grbGeneral.Controls.Add(this.cboEditPageLayout);
			this.grbGeneral.Controls.Add(this.lblPageLayout);
			this.grbGeneral.Controls.Add(this.lblLanguages);
			this.grbGeneral.Controls.Add(this.btnAdvancedOcr);
			this.grbGeneral.Controls.Add(this.btnSelectLanguages);
			this.grbGeneral.Controls.Add(this.txtEditLanguages);
			this.grbGeneral.GroupStyle = DevExpress.Utils.GroupStyle.Card;
			resources.ApplyResources(this.grbGeneral, "grbGeneral");
			this.grbGeneral.Name = "grbGeneral";
			// 
			// chkEditRetainTextColor
			// 
			resources.ApplyResources(this.chkEditRetainTextColor, "chkEditRetainTextColor");
			this.chkEditRetainTextColor.Name = "chkEditRetainTextColor";
			this.chkEditRetainTextColor.Properties.Caption = resources.GetString("chkEditRetainTextColor.Properties.Caption");
			this.chkEditRetainTextColor.CheckedChanged += new System.EventHandler(this.chkEditRetainTextColor_CheckedChanged);
			// 
			// chkEditPageBreakAsPageSep
			// 
			resources.ApplyResources(this.chkEditPageBreakAsPageSep, "chkEditPageBreakAsPageSep");
			this.chkEditPageBreakAsPageSep.Name = "chkEditPageBreakAsPageSep";
			this.chkEditPageBreakAsPageSep.Properties.Caption = resources.GetString("chkEditPageBreakAsPageSep.Properties.Caption");
			this.chkEditPageBreakAsPageSep.CheckedChanged += new System.EventHandler(this.chkEditPageBreakAsPageSep_CheckedChanged);
			// 
			// chkEditRetainLineBreaks
			// 
			resources.ApplyResources(this.chkEditRetainLineBreaks, "chkEditRetainLineBreaks");
			this.chkEditRetainLineBreaks.Name = "chkEditRetainLineBreaks";
			this.chkEditRetainLineBreaks.Properties.Caption = resources.GetString("chkEditRetainLineBreaks.Properties.Caption");
			this.chkEditRetainLineBreaks.CheckedChanged += new System.EventHandler(this.chkEditRetainLineBreaks_CheckedChanged);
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
			// lblLanguages
			// 
			resources.ApplyResources(this.lblLanguages, "lblLanguages");
			this.lblLanguages.Name = "lblLanguages";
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
			this.txtEditLanguages.Properties.ReadOnly = true;
			// 
			// grbPictureSettings
			// 
			this.grbPictureSettings.Controls.Add(this.chkEditRemovePictures);
			this.grbPictureSettings.Controls.Add(this.cboEditResolution);
			this.grbPictureSettings.Controls.Add(this.lblResolution);
			this.grbPictureSettings.GroupStyle = DevExpress.Utils.GroupStyle.Card;
			resources.ApplyResources(this.grbPictureSettings, "grbPictureSettings");
			this.grbPictureSettings.Name = "grbPictureSettings";
			// 
			// chkEditRemovePictures
			// 
			resources.ApplyResources(this.chkEditRemovePictures, "chkEditRemovePictures");
			this.chkEditRemovePictures.Name = "chkEditRemovePictures";
			this.chkEditRemovePictures.Properties.Caption = resources.GetString("chkEditRemovePictures.Properties.Caption");
			this.chkEditRemovePictures.CheckedChanged += new System.EventHandler(this.chkEditRemovePictures_CheckedChanged);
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
			// DocxSettingsDlg
			// 
			this.AcceptButton = this.btnOK;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.Controls.Add(this.cboEditProfileName);
			this.Controls.Add(this.lblProfileName);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnSaveAs);
			this.Controls.Add(this.btnSave);
			this.Controls.Add(this.grbPictureSettings);
			this.Controls.Add(this.grbGeneral);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DocxSettingsDlg";
			this.ShowInTaskbar = false;
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.DocxSettingsDlg_FormClosing);
			this.Load += new System.EventHandler(this.DocxSettingsDlg_Load);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.DocxSettingsDlg_HelpRequested);
			((System.ComponentModel.ISupportInitialize)(this.grbGeneral)).EndInit();
			this.grbGeneral.ResumeLayout(false);
			this.grbGeneral.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkEditRetainTextColor.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditPageBreakAsPageSep.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkEditRetainLineBreaks.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditPageLayout.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtEditLanguages.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grbPictureSettings)).EndInit();
			this.grbPictureSettings.ResumeLayout(false);
			this.grbPictureSettings.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkEditRemovePictures.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditResolution.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEditProfileName.Properties)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion

		private DevExpress.XtraEditors.GroupControl grbGeneral;
		private DevExpress.XtraEditors.GroupControl grbPictureSettings;
		private DevExpress.XtraEditors.SimpleButton btnSave;
		private DevExpress.XtraEditors.SimpleButton btnAdvancedOcr;
		private DevExpress.XtraEditors.SimpleButton btnSelectLanguages;
		private DevExpress.XtraEditors.SimpleButton btnSaveAs;
		private DevExpress.XtraEditors.SimpleButton btnDelete;
		private DevExpress.XtraEditors.SimpleButton btnOK;
		private DevExpress.XtraEditors.SimpleButton btnCancel;
		private DevExpress.XtraEditors.LabelControl lblResolution;
		private DevExpress.XtraEditors.TextEdit txtEditLanguages;
		private DevExpress.XtraEditors.LabelControl lblLanguages;
		private DevExpress.XtraEditors.LabelControl lblPageLayout;
		private DevExpress.XtraEditors.LabelControl lblProfileName;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditPageLayout;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditProfileName;
		private DevExpress.XtraEditors.ComboBoxEdit cboEditResolution;
		private DevExpress.XtraEditors.CheckEdit chkEditRetainTextColor;
		private DevExpress.XtraEditors.CheckEdit chkEditPageBreakAsPageSep;
		private DevExpress.XtraEditors.CheckEdit chkEditRetainLineBreaks;
		private DevExpress.XtraEditors.CheckEdit chkEditRemovePictures;
	}
}
