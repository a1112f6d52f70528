namespace Galtarix.AdminDialogs
{
    partial class CredentialManagementDetailsForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.DataGridView dataGridViewDescription;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnApply;
        private System.Windows.Forms.DataGridViewTextBoxColumn BatchClass;
        private System.Windows.Forms.DataGridViewTextBoxColumn DocClass;
        private System.Windows.Forms.DataGridViewTextBoxColumn ConnectorName;
        private System.Windows.Forms.DataGridViewTextBoxColumn ConnectorType;
        private System.Windows.Forms.DataGridViewTextBoxColumn UserName;
        private System.Windows.Forms.DataGridViewTextBoxColumn Password;
        private System.Windows.Forms.DataGridViewTextBoxColumn ConfirmPassword;
        private System.Windows.Forms.DataGridViewTextBoxColumn RelSetupID;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CredentialManagementDetailsForm));
            this.dataGridViewDescription = new System.Windows.Forms.DataGridView();
            this.BatchClass = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DocClass = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ConnectorName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ConnectorType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.UserName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Password = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ConfirmPassword = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.RelSetupID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnApply = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewDescription)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridViewDescription
            // 
            this.dataGridViewDescription.AllowUserToAddRows = false;
            this.dataGridViewDescription.AllowUserToDeleteRows = false;
            this.dataGridViewDescription.AllowUserToResizeRows = false;
            this.dataGridViewDescription.BackgroundColor = System.Drawing.Color.White;
            this.dataGridViewDescription.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.dataGridViewDescription.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewDescription.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.BatchClass,
            this.DocClass,
            this.ConnectorName,
            this.ConnectorType,
            this.UserName,
            this.Password,
            this.ConfirmPassword,
            this.RelSetupID});
            this.dataGridViewDescription.GridColor = System.Drawing.SystemColors.ActiveBorder;
            resources.ApplyResources(this.dataGridViewDescription, "dataGridViewDescription");
            this.dataGridViewDescription.Name = "dataGridViewDescription";
            this.dataGridViewDescription.RowHeadersVisible = false;
            this.dataGridViewDescription.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dataGridViewDescription_CellFormatting);
            this.dataGridViewDescription.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dataGridViewDescription_EditingControlShowing);
            // 
            // BatchClass
            // 
            this.BatchClass.FillWeight = 150F;
            resources.ApplyResources(this.BatchClass, "BatchClass");
            this.BatchClass.Name = "BatchClass";
            this.BatchClass.ReadOnly = true;
            // 
            // DocClass
            // 
            this.DocClass.FillWeight = 150F;
            resources.ApplyResources(this.DocClass, "DocClass");
            this.DocClass.Name = "DocClass";
            this.DocClass.ReadOnly = true;
            // 
            // ConnectorName
            // 
            this.ConnectorName.FillWeight = 150F;
            resources.ApplyResources(this.ConnectorName, "ConnectorName");
            this.ConnectorName.Name = "ConnectorName";
            this.ConnectorName.ReadOnly = true;
            // 
            // ConnectorType
            // 
            this.ConnectorType.FillWeight = 150F;
            resources.ApplyResources(this.ConnectorType, "ConnectorType");
            this.ConnectorType.Name = "ConnectorType";
            this.ConnectorType.ReadOnly = true;
            // 
            // UserName
            // 
            resources.ApplyResources(this.UserName, "UserName");
            this.UserName.Name = "UserName";
            // 
            // Password
            // 
            resources.ApplyResources(this.Password, "Password");
            this.Password.Name = "Password";
            // 
            // ConfirmPassword
            // 
            this.ConfirmPassword.FillWeight = 120F;
            resources.ApplyResources(this.ConfirmPassword, "ConfirmPassword");
            this.ConfirmPassword.Name = "ConfirmPassword";
            // 
            // RelSetupID
            // 
            resources.ApplyResources(this.RelSetupID, "RelSetupID");
            this.RelSetupID.Name = "RelSetupID";
            this.RelSetupID.ReadOnly = true;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnApply
            // 
            resources.ApplyResources(this.btnApply, "btnApply");
            this.btnApply.Name = "btnApply";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // CredentialManagementDetailsForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnApply);
            this.Controls.Add(this.dataGridViewDescription);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CredentialManagementDetailsForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewDescription)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
