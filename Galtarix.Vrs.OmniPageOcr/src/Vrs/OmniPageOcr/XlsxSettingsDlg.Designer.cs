namespace Galtarix.Vrs.OmniPageOcr
{
  partial class XlsxSettingsDlg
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
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(XlsxSettingsDlg));
      this.lblProfileName = new DevExpress.XtraEditors.LabelControl();
      this.cboEditProfileName = new DevExpress.XtraEditors.ComboBoxEdit();
      this.grbGeneral = new DevExpress.XtraEditors.GroupControl();
      this.txtEditSheetNamePrefix = new DevExpress.XtraEditors.TextEdit();
      this.txtEditOverviewSheetName = new DevExpress.XtraEditors.TextEdit();
      this.lblSheetNamePrefix = new DevExpress.XtraEditors.LabelControl();
      this.chkEditPageColor = new DevExpress.XtraEditors.CheckEdit();
      this.chkEditLineNumberingZones = new DevExpress.XtraEditors.CheckEdit();
      this.chkEditBullets = new DevExpress.XtraEditors.CheckEdit();
      this.btnAdvancedOcr = new DevExpress.XtraEditors.SimpleButton();
      this.btnSelectLanguages = new DevExpress.XtraEditors.SimpleButton();
      this.txtEditLanguages = new DevExpress.XtraEditors.TextEdit();
      this.lblOverviewSheetName = new DevExpress.XtraEditors.LabelControl();
      this.lblLanguages = new DevExpress.XtraEditors.LabelControl();
      this.btnOK = new DevExpress.XtraEditors.SimpleButton();
      this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
      this.btnSave = new DevExpress.XtraEditors.SimpleButton();
      this.btnSaveAs = new DevExpress.XtraEditors.SimpleButton();
      this.btnDelete = new DevExpress.XtraEditors.SimpleButton();
      ((System.ComponentModel.ISupportInitialize)(this.cboEditProfileName.Properties)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.grbGeneral)).BeginInit();
      this.grbGeneral.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.txtEditSheetNamePrefix.Properties)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtEditOverviewSheetName.Properties)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkEditPageColor.Properties)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkEditLineNumberingZones.Properties)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkEditBullets.Properties)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtEditLanguages.Properties)).BeginInit();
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
      this.grbGeneral.Controls.Add(this.txtEditSheetNamePrefix);
      this.grbGeneral.Controls.Add(this.txtEditOverviewSheetName);
      this.grbGeneral.Controls.Add(this.lblSheetNamePrefix);
      this.grbGeneral.Controls.Add(this.chkEditPageColor);
      this.grbGeneral.Controls.Add(this.chkEditLineNumberingZones);
      this.grbGeneral.Controls.Add(this.chkEditBullets);
      this.grbGeneral.Controls.Add(this.btnAdvancedOcr);
      this.grbGeneral.Controls.Add(this.btnSelectLanguages);
      this.grbGeneral.Controls.Add(this.txtEditLanguages);
      this.grbGeneral.Controls.Add(this.lblOverviewSheetName);
      this.grbGeneral.Controls.Add(this.lblLanguages);
      this.grbGeneral.GroupStyle = DevExpress.Utils.GroupStyle.Light;
      resources.ApplyResources(this.grbGeneral, "grbGeneral");
      this.grbGeneral.Name = "grbGeneral";
      // 
      // txtEditSheetNamePrefix
      // 
      resources.ApplyResources(this.txtEditSheetNamePrefix, "txtEditSheetNamePrefix");
      this.txtEditSheetNamePrefix.Name = "txtEditSheetNamePrefix";
      this.txtEditSheetNamePrefix.Properties.BeforeShowMenu += new DevExpress.XtraEditors.Controls.BeforeShowMenuEventHandler(this.txtEditSheetNamePrefix_Properties_BeforeShowMenu);
      this.txtEditSheetNamePrefix.EditValueChanged += new System.EventHandler(this.txtEditSheetNamePrefix_EditValueChanged);
      this.txtEditSheetNamePrefix.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEditSheetNamePrefix_KeyPress);
      // 
      // txtEditOverviewSheetName
      // 
      resources.ApplyResources(this.txtEditOverviewSheetName, "txtEditOverviewSheetName");
      this.txtEditOverviewSheetName.Name = "txtEditOverviewSheetName";
      this.txtEditOverviewSheetName.Properties.BeforeShowMenu += new DevExpress.XtraEditors.Controls.BeforeShowMenuEventHandler(this.txtEditOverviewSheetName_Properties_BeforeShowMenu);
      this.txtEditOverviewSheetName.EditValueChanged += new System.EventHandler(this.txtEditOverviewSheetName_EditValueChanged);
      this.txtEditOverviewSheetName.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEditOverviewSheetName_KeyPress);
      // 
      // lblSheetNamePrefix
      // 
      resources.ApplyResources(this.lblSheetNamePrefix, "lblSheetNamePrefix");
      this.lblSheetNamePrefix.Name = "lblSheetNamePrefix";
      // 
      // chkEditPageColor
      // 
      resources.ApplyResources(this.chkEditPageColor, "chkEditPageColor");
      this.chkEditPageColor.Name = "chkEditPageColor";
      this.chkEditPageColor.Properties.Caption = resources.GetString("chkEditPageColor.Properties.Caption");
      this.chkEditPageColor.CheckedChanged += new System.EventHandler(this.chkEditPageColor_CheckedChanged);
      // 
      // chkEditLineNumberingZones
      // 
      resources.ApplyResources(this.chkEditLineNumberingZones, "chkEditLineNumberingZones");
      this.chkEditLineNumberingZones.Name = "chkEditLineNumberingZones";
      this.chkEditLineNumberingZones.Properties.Caption = resources.GetString("chkEditLineNumberingZones.Properties.Caption");
      this.chkEditLineNumberingZones.CheckedChanged += new System.EventHandler(this.chkEditLineNumberingZones_CheckedChanged);
      // 
      // chkEditBullets
      // 
      resources.ApplyResources(this.chkEditBullets, "chkEditBullets");
      this.chkEditBullets.Name = "chkEditBullets";
      this.chkEditBullets.Properties.Caption = resources.GetString("chkEditBullets.Properties.Caption");
      this.chkEditBullets.CheckedChanged += new System.EventHandler(this.chkEditBullets_CheckedChanged);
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
      // lblOverviewSheetName
      // 
      resources.ApplyResources(this.lblOverviewSheetName, "lblOverviewSheetName");
      this.lblOverviewSheetName.Name = "lblOverviewSheetName";
      // 
      // lblLanguages
      // 
      resources.ApplyResources(this.lblLanguages, "lblLanguages");
      this.lblLanguages.Name = "lblLanguages";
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
      // XlsxSettingsDlg
      // 
      this.AcceptButton = this.btnOK;
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.CancelButton = this.btnCancel;
      this.Controls.Add(this.btnDelete);
      this.Controls.Add(this.btnSaveAs);
      this.Controls.Add(this.btnSave);
      this.Controls.Add(this.btnCancel);
      this.Controls.Add(this.btnOK);
      this.Controls.Add(this.grbGeneral);
      this.Controls.Add(this.cboEditProfileName);
      this.Controls.Add(this.lblProfileName);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "XlsxSettingsDlg";
      this.ShowInTaskbar = false;
      this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.XlsxSettingsDlg_FormClosing);
      this.Load += new System.EventHandler(this.XlsxSettingsDlg_Load);
      this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.XlsxSettingsDlg_HelpRequested);
      ((System.ComponentModel.ISupportInitialize)(this.cboEditProfileName.Properties)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.grbGeneral)).EndInit();
      this.grbGeneral.ResumeLayout(false);
      this.grbGeneral.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.txtEditSheetNamePrefix.Properties)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtEditOverviewSheetName.Properties)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkEditPageColor.Properties)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkEditLineNumberingZones.Properties)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.chkEditBullets.Properties)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.txtEditLanguages.Properties)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    #endregion

    private DevExpress.XtraEditors.LabelControl lblProfileName;
    private DevExpress.XtraEditors.ComboBoxEdit cboEditProfileName;
    private DevExpress.XtraEditors.GroupControl grbGeneral;
    private DevExpress.XtraEditors.CheckEdit chkEditPageColor;
    private DevExpress.XtraEditors.CheckEdit chkEditLineNumberingZones;
    private DevExpress.XtraEditors.CheckEdit chkEditBullets;
    private DevExpress.XtraEditors.SimpleButton btnAdvancedOcr;
    private DevExpress.XtraEditors.SimpleButton btnSelectLanguages;
    private DevExpress.XtraEditors.TextEdit txtEditLanguages;
    private DevExpress.XtraEditors.LabelControl lblOverviewSheetName;
    private DevExpress.XtraEditors.LabelControl lblLanguages;
    private DevExpress.XtraEditors.SimpleButton btnOK;
    private DevExpress.XtraEditors.SimpleButton btnCancel;
    private DevExpress.XtraEditors.TextEdit txtEditSheetNamePrefix;
    private DevExpress.XtraEditors.TextEdit txtEditOverviewSheetName;
    private DevExpress.XtraEditors.LabelControl lblSheetNamePrefix;
    private DevExpress.XtraEditors.SimpleButton btnSave;
    private DevExpress.XtraEditors.SimpleButton btnSaveAs;
    private DevExpress.XtraEditors.SimpleButton btnDelete;
  }
}
