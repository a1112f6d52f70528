namespace Galtarix.Vrs.OmniPageOcr
{
    partial class AdvancedOcrSettingsDlg
    {
        private System.ComponentModel.IContainer components;
        private DevExpress.XtraEditors.GroupControl grbPerformanceAccuracy;
        private DevExpress.XtraEditors.RadioGroup rdoGroupPerformance;
        private DevExpress.XtraEditors.GroupControl grbImageSettings;
        private DevExpress.XtraEditors.GroupControl grbTextType;
        private DevExpress.XtraEditors.RadioGroup rdoGroupTextType;
        private DevExpress.XtraEditors.SimpleButton btnCancel;
        private DevExpress.XtraEditors.SimpleButton btnOK;
        private DevExpress.XtraEditors.ComboBoxEdit cboEditResolutionEnhancement;
        private DevExpress.XtraEditors.ComboBoxEdit cboEditRotation;
        private DevExpress.XtraEditors.LabelControl lblResolutionEnhancement;
        private DevExpress.XtraEditors.LabelControl lblRotation;

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AdvancedOcrSettingsDlg));
            this.grbPerformanceAccuracy = new DevExpress.XtraEditors.GroupControl();
            this.rdoGroupPerformance = new DevExpress.XtraEditors.RadioGroup();
            this.grbImageSettings = new DevExpress.XtraEditors.GroupControl();
            this.cboEditResolutionEnhancement = new DevExpress.XtraEditors.ComboBoxEdit();
            this.cboEditRotation = new DevExpress.XtraEditors.ComboBoxEdit();
            this.lblResolutionEnhancement = new DevExpress.XtraEditors.LabelControl();
            this.lblRotation = new DevExpress.XtraEditors.LabelControl();
            this.grbTextType = new DevExpress.XtraEditors.GroupControl();
            this.rdoGroupTextType = new DevExpress.XtraEditors.RadioGroup();
            this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
            this.btnOK = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.grbPerformanceAccuracy)).BeginInit();
            this.grbPerformanceAccuracy.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rdoGroupPerformance.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbImageSettings)).BeginInit();
            this.grbImageSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditResolutionEnhancement.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditRotation.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbTextType)).BeginInit();
            this.grbTextType.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rdoGroupTextType.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // grbPerformanceAccuracy
            // 
            resources.ApplyResources(this.grbPerformanceAccuracy, "grbPerformanceAccuracy");
            this.grbPerformanceAccuracy.Controls.Add(this.rdoGroupPerformance);
            this.grbPerformanceAccuracy.GroupStyle = DevExpress.Utils.GroupStyle.Light;
            this.grbPerformanceAccuracy.Name = "grbPerformanceAccuracy";
            // 
            // rdoGroupPerformance
            // 
            resources.ApplyResources(this.rdoGroupPerformance, "rdoGroupPerformance");
            this.rdoGroupPerformance.Name = "rdoGroupPerformance";
            this.rdoGroupPerformance.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.rdoGroupPerformance.Properties.Appearance.Options.UseBackColor = true;
            this.rdoGroupPerformance.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            // 
            // grbImageSettings
            // 
            resources.ApplyResources(this.grbImageSettings, "grbImageSettings");
            this.grbImageSettings.Controls.Add(this.cboEditResolutionEnhancement);
            this.grbImageSettings.Controls.Add(this.cboEditRotation);
            this.grbImageSettings.Controls.Add(this.lblResolutionEnhancement);
            this.grbImageSettings.Controls.Add(this.lblRotation);
            this.grbImageSettings.GroupStyle = DevExpress.Utils.GroupStyle.Light;
            this.grbImageSettings.Name = "grbImageSettings";
            // 
            // cboEditResolutionEnhancement
            // 
            resources.ApplyResources(this.cboEditResolutionEnhancement, "cboEditResolutionEnhancement");
            this.cboEditResolutionEnhancement.Name = "cboEditResolutionEnhancement";
            this.cboEditResolutionEnhancement.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditResolutionEnhancement.Properties.Buttons"))))});
            this.cboEditResolutionEnhancement.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            // 
            // cboEditRotation
            // 
            resources.ApplyResources(this.cboEditRotation, "cboEditRotation");
            this.cboEditRotation.Name = "cboEditRotation";
            this.cboEditRotation.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditRotation.Properties.Buttons"))))});
            this.cboEditRotation.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            // 
            // lblResolutionEnhancement
            // 
            resources.ApplyResources(this.lblResolutionEnhancement, "lblResolutionEnhancement");
            this.lblResolutionEnhancement.Name = "lblResolutionEnhancement";
            // 
            // lblRotation
            // 
            resources.ApplyResources(this.lblRotation, "lblRotation");
            this.lblRotation.Name = "lblRotation";
            // 
            // grbTextType
            // 
            resources.ApplyResources(this.grbTextType, "grbTextType");
            this.grbTextType.Controls.Add(this.rdoGroupTextType);
            this.grbTextType.GroupStyle = DevExpress.Utils.GroupStyle.Light;
            this.grbTextType.Name = "grbTextType";
            // 
            // rdoGroupTextType
            // 
            resources.ApplyResources(this.rdoGroupTextType, "rdoGroupTextType");
            this.rdoGroupTextType.Name = "rdoGroupTextType";
            this.rdoGroupTextType.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.rdoGroupTextType.Properties.Appearance.Options.UseBackColor = true;
            this.rdoGroupTextType.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.rdoGroupTextType.Properties.Columns = 2;
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Name = "btnOK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // AdvancedOcrSettingsDlg
            // 
            this.AcceptButton = this.btnOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.grbTextType);
            this.Controls.Add(this.grbImageSettings);
            this.Controls.Add(this.grbPerformanceAccuracy);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AdvancedOcrSettingsDlg";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.AdvancedOcrSettingsDlg_Load);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.AdvancedOcrSettingsDlg_HelpRequested);
            ((System.ComponentModel.ISupportInitialize)(this.grbPerformanceAccuracy)).EndInit();
            this.grbPerformanceAccuracy.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.rdoGroupPerformance.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbImageSettings)).EndInit();
            this.grbImageSettings.ResumeLayout(false);
            this.grbImageSettings.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditResolutionEnhancement.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditRotation.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbTextType)).EndInit();
            this.grbTextType.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.rdoGroupTextType.Properties)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
