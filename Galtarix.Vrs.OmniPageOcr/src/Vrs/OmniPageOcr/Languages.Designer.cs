namespace Galtarix.Vrs.OmniPageOcr
{
    partial class Languages
    {
        private System.ComponentModel.IContainer components;

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Languages));
            this.grbCharacterSet = new DevExpress.XtraEditors.GroupControl();
            this.rdoGroupCharSet = new DevExpress.XtraEditors.RadioGroup();
            this.cboEditCodePage = new DevExpress.XtraEditors.ComboBoxEdit();
            this.grbTextDirection = new DevExpress.XtraEditors.GroupControl();
            this.rdoGroupTextDirection = new DevExpress.XtraEditors.RadioGroup();
            this.grbLanguages = new DevExpress.XtraEditors.GroupControl();
            this.labelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.lblAvailable = new DevExpress.XtraEditors.LabelControl();
            this.lbSelectedLanguages = new DevExpress.XtraEditors.ListBoxControl();
            this.lbAvailableLanguages = new DevExpress.XtraEditors.ListBoxControl();
            this.btnRemove = new DevExpress.XtraEditors.SimpleButton();
            this.btnAdd = new DevExpress.XtraEditors.SimpleButton();
            this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
            this.btnOK = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.grbCharacterSet)).BeginInit();
            this.grbCharacterSet.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rdoGroupCharSet.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditCodePage.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbTextDirection)).BeginInit();
            this.grbTextDirection.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rdoGroupTextDirection.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbLanguages)).BeginInit();
            this.grbLanguages.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.lbSelectedLanguages)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.lbAvailableLanguages)).BeginInit();
            this.SuspendLayout();
            // 
            // grbCharacterSet
            // 
            this.grbCharacterSet.Controls.Add(this.rdoGroupCharSet);
            this.grbCharacterSet.Controls.Add(this.cboEditCodePage);
            this.grbCharacterSet.GroupStyle = DevExpress.Utils.GroupStyle.Light;
            resources.ApplyResources(this.grbCharacterSet, "grbCharacterSet");
            this.grbCharacterSet.Name = "grbCharacterSet";
            // 
            // rdoGroupCharSet
            // 
            resources.ApplyResources(this.rdoGroupCharSet, "rdoGroupCharSet");
            this.rdoGroupCharSet.Name = "rdoGroupCharSet";
            this.rdoGroupCharSet.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.rdoGroupCharSet.Properties.Appearance.Options.UseBackColor = true;
            this.rdoGroupCharSet.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.rdoGroupCharSet.SelectedIndexChanged += new System.EventHandler(this.rdoGroupCharSet_SelectedIndexChanged);
            // 
            // cboEditCodePage
            // 
            resources.ApplyResources(this.cboEditCodePage, "cboEditCodePage");
            this.cboEditCodePage.Name = "cboEditCodePage";
            this.cboEditCodePage.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("cboEditCodePage.Properties.Buttons"))))});
            this.cboEditCodePage.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            // 
            // grbTextDirection
            // 
            this.grbTextDirection.Controls.Add(this.rdoGroupTextDirection);
            this.grbTextDirection.GroupStyle = DevExpress.Utils.GroupStyle.Light;
            resources.ApplyResources(this.grbTextDirection, "grbTextDirection");
            this.grbTextDirection.Name = "grbTextDirection";
            // 
            // rdoGroupTextDirection
            // 
            resources.ApplyResources(this.rdoGroupTextDirection, "rdoGroupTextDirection");
            this.rdoGroupTextDirection.Name = "rdoGroupTextDirection";
            this.rdoGroupTextDirection.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.rdoGroupTextDirection.Properties.Appearance.Options.UseBackColor = true;
            this.rdoGroupTextDirection.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            // 
            // grbLanguages
            // 
            this.grbLanguages.Controls.Add(this.labelControl1);
            this.grbLanguages.Controls.Add(this.lblAvailable);
            this.grbLanguages.Controls.Add(this.lbSelectedLanguages);
            this.grbLanguages.Controls.Add(this.lbAvailableLanguages);
            this.grbLanguages.Controls.Add(this.btnRemove);
            this.grbLanguages.Controls.Add(this.btnAdd);
            this.grbLanguages.GroupStyle = DevExpress.Utils.GroupStyle.Light;
            resources.ApplyResources(this.grbLanguages, "grbLanguages");
            this.grbLanguages.Name = "grbLanguages";
            // 
            // labelControl1
            // 
            resources.ApplyResources(this.labelControl1, "labelControl1");
            this.labelControl1.Name = "labelControl1";
            // 
            // lblAvailable
            // 
            resources.ApplyResources(this.lblAvailable, "lblAvailable");
            this.lblAvailable.Name = "lblAvailable";
            // 
            // lbSelectedLanguages
            // 
            this.lbSelectedLanguages.HorizontalScrollbar = true;
            resources.ApplyResources(this.lbSelectedLanguages, "lbSelectedLanguages");
            this.lbSelectedLanguages.Name = "lbSelectedLanguages";
            this.lbSelectedLanguages.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.lbSelectedLanguages.SortOrder = System.Windows.Forms.SortOrder.Ascending;
            // 
            // lbAvailableLanguages
            // 
            this.lbAvailableLanguages.HorizontalScrollbar = true;
            resources.ApplyResources(this.lbAvailableLanguages, "lbAvailableLanguages");
            this.lbAvailableLanguages.Name = "lbAvailableLanguages";
            this.lbAvailableLanguages.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.lbAvailableLanguages.SortOrder = System.Windows.Forms.SortOrder.Ascending;
            // 
            // btnRemove
            // 
            resources.ApplyResources(this.btnRemove, "btnRemove");
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // Languages
            // 
            this.AcceptButton = this.btnOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.grbLanguages);
            this.Controls.Add(this.grbTextDirection);
            this.Controls.Add(this.grbCharacterSet);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Languages";
            this.ShowInTaskbar = false;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Languages_FormClosing);
            this.Load += new System.EventHandler(this.Languages_Load);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.Languages_HelpRequested);
            ((System.ComponentModel.ISupportInitialize)(this.grbCharacterSet)).EndInit();
            this.grbCharacterSet.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.rdoGroupCharSet.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEditCodePage.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbTextDirection)).EndInit();
            this.grbTextDirection.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.rdoGroupTextDirection.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grbLanguages)).EndInit();
            this.grbLanguages.ResumeLayout(false);
            this.grbLanguages.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.lbSelectedLanguages)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.lbAvailableLanguages)).EndInit();
            this.ResumeLayout(false);
        }

        private DevExpress.XtraEditors.GroupControl grbCharacterSet;
        private DevExpress.XtraEditors.RadioGroup rdoGroupCharSet;
        private DevExpress.XtraEditors.GroupControl grbTextDirection;
        private DevExpress.XtraEditors.RadioGroup rdoGroupTextDirection;
        private DevExpress.XtraEditors.GroupControl grbLanguages;
        private DevExpress.XtraEditors.ComboBoxEdit cboEditCodePage;
        private DevExpress.XtraEditors.SimpleButton btnRemove;
        private DevExpress.XtraEditors.SimpleButton btnAdd;
        private DevExpress.XtraEditors.SimpleButton btnCancel;
        private DevExpress.XtraEditors.SimpleButton btnOK;
        private DevExpress.XtraEditors.ListBoxControl lbAvailableLanguages;
        private DevExpress.XtraEditors.LabelControl lblAvailable;
        private DevExpress.XtraEditors.LabelControl labelControl1;
        private DevExpress.XtraEditors.ListBoxControl lbSelectedLanguages;
    }
}
