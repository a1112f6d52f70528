namespace Galtarix.Vrs.OmniPageOcr
{
  partial class ConfirmUserPasswordDlg
  {
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConfirmUserPasswordDlg));
      this.lblPasswordDesc = new DevExpress.XtraEditors.LabelControl();
      this.lblPasswordPrompt = new DevExpress.XtraEditors.LabelControl();
      this.textEditPassword = new DevExpress.XtraEditors.TextEdit();
      this.btnOK = new DevExpress.XtraEditors.SimpleButton();
      this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
      ((System.ComponentModel.ISupportInitialize)(this.textEditPassword.Properties)).BeginInit();
      this.SuspendLayout();
      // 
      // lblPasswordDesc
      // 
      resources.ApplyResources(this.lblPasswordDesc, "lblPasswordDesc");
      this.lblPasswordDesc.Name = "lblPasswordDesc";
      // 
      // lblPasswordPrompt
      // 
      resources.ApplyResources(this.lblPasswordPrompt, "lblPasswordPrompt");
      this.lblPasswordPrompt.Name = "lblPasswordPrompt";
      // 
      // textEditPassword
      // 
      resources.ApplyResources(this.textEditPassword, "textEditPassword");
      this.textEditPassword.Name = "textEditPassword";
      this.textEditPassword.Properties.PasswordChar = '*';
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
      // ConfirmUserPasswordDlg
      // 
      this.AcceptButton = this.btnOK;
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.CancelButton = this.btnCancel;
      this.Controls.Add(this.btnCancel);
      this.Controls.Add(this.btnOK);
      this.Controls.Add(this.textEditPassword);
      this.Controls.Add(this.lblPasswordPrompt);
      this.Controls.Add(this.lblPasswordDesc);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "ConfirmUserPasswordDlg";
      this.ShowInTaskbar = false;
      this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ConfirmUserPasswordDlg_FormClosing);
      this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.ConfirmUserPasswordDlg_HelpRequested);
      ((System.ComponentModel.ISupportInitialize)(this.textEditPassword.Properties)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    #endregion

    private DevExpress.XtraEditors.LabelControl lblPasswordDesc;
    private DevExpress.XtraEditors.LabelControl lblPasswordPrompt;
    private DevExpress.XtraEditors.TextEdit textEditPassword;
    private DevExpress.XtraEditors.SimpleButton btnOK;
    private DevExpress.XtraEditors.SimpleButton btnCancel;
  }
}
