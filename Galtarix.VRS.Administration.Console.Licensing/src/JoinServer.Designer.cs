namespace Galtarix.VRS.Administration.Console.Licensing
{
    partial class JoinServer
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(JoinServer));
            this.simpleButtonJoin = new DevExpress.XtraEditors.SimpleButton();
            this.toolTipJoinServer = new DevExpress.Utils.ToolTipController();
            this.simpleButtonCancel = new DevExpress.XtraEditors.SimpleButton();
            this.labelSerialNumber = new DevExpress.XtraEditors.LabelControl();
            this.textSerialNumber = new DevExpress.XtraEditors.TextEdit();
            this.textProductCode = new DevExpress.XtraEditors.TextEdit();
            this.labelProductCode = new DevExpress.XtraEditors.LabelControl();
            this.textMachineID = new DevExpress.XtraEditors.TextEdit();
            this.labelMachineID = new DevExpress.XtraEditors.LabelControl();
            this.labelEnterLicenseServer = new DevExpress.XtraEditors.LabelControl();
            this.textServerName = new DevExpress.XtraEditors.TextEdit();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.textSerialNumber.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textProductCode.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textMachineID.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textServerName.Properties)).BeginInit();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            //
            // simpleButtonJoin
            //
            resources.ApplyResources(this.simpleButtonJoin, "simpleButtonJoin");
            this.simpleButtonJoin.Name = "simpleButtonJoin";
            this.simpleButtonJoin.ToolTipController = this.toolTipJoinServer;
            this.simpleButtonJoin.Click += new System.EventHandler(this.simpleButtonJoin_Click);
            //
            // toolTipJoinServer
            //
            this.toolTipJoinServer.Rounded = true;
            this.toolTipJoinServer.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
            //
            // simpleButtonCancel
            //
            resources.ApplyResources(this.simpleButtonCancel, "simpleButtonCancel");
            this.simpleButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.simpleButtonCancel.Name = "simpleButtonCancel";
            this.simpleButtonCancel.ToolTipController = this.toolTipJoinServer;
            //
            // labelSerialNumber
            //
            resources.ApplyResources(this.labelSerialNumber, "labelSerialNumber");
            this.labelSerialNumber.Name = "labelSerialNumber";
            //
            // textSerialNumber
            //
            resources.ApplyResources(this.textSerialNumber, "textSerialNumber");
            this.textSerialNumber.Name = "textSerialNumber";
            this.textSerialNumber.Properties.MaxLength = 50;
            this.textSerialNumber.Properties.ReadOnly = true;
            this.textSerialNumber.ToolTipController = this.toolTipJoinServer;
            //
            // textProductCode
            //
            resources.ApplyResources(this.textProductCode, "textProductCode");
            this.textProductCode.Name = "textProductCode";
            this.textProductCode.Properties.MaxLength = 9;
            this.textProductCode.Properties.ReadOnly = true;
            this.textProductCode.ToolTipController = this.toolTipJoinServer;
            //
            // labelProductCode
            //
            resources.ApplyResources(this.labelProductCode, "labelProductCode");
            this.labelProductCode.Name = "labelProductCode";
            //
            // textMachineID
            //
            resources.ApplyResources(this.textMachineID, "textMachineID");
            this.textMachineID.Name = "textMachineID";
            this.textMachineID.Properties.MaxLength = 100;
            this.textMachineID.Properties.ReadOnly = true;
            this.textMachineID.ToolTipController = this.toolTipJoinServer;
            //
            // labelMachineID
            //
            resources.ApplyResources(this.labelMachineID, "labelMachineID");
            this.labelMachineID.Name = "labelMachineID";
            //
            // labelEnterLicenseServer
            //
            resources.ApplyResources(this.labelEnterLicenseServer, "labelEnterLicenseServer");
            this.labelEnterLicenseServer.Name = "labelEnterLicenseServer";
            //
            // textServerName
            //
            resources.ApplyResources(this.textServerName, "textServerName");
            this.textServerName.Name = "textServerName";
            this.textServerName.Properties.MaxLength = 50;
            this.textServerName.ToolTipController = this.toolTipJoinServer;
            //
            // tableLayoutPanel1
            //
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.textSerialNumber, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelSerialNumber, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.textProductCode, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelMachineID, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.textMachineID, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelProductCode, 0, 1);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            //
            // JoinServer
            //
            resources.ApplyResources(this, "$this");
            this.AcceptButton = this.simpleButtonJoin;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.simpleButtonCancel;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.textServerName);
            this.Controls.Add(this.labelEnterLicenseServer);
            this.Controls.Add(this.simpleButtonCancel);
            this.Controls.Add(this.simpleButtonJoin);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "JoinServer";
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.textSerialNumber.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textProductCode.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textMachineID.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textServerName.Properties)).EndInit();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private DevExpress.XtraEditors.SimpleButton simpleButtonJoin;
        private DevExpress.XtraEditors.SimpleButton simpleButtonCancel;
        private DevExpress.XtraEditors.LabelControl labelSerialNumber;
        private DevExpress.XtraEditors.TextEdit textSerialNumber;
        private DevExpress.XtraEditors.TextEdit textProductCode;
        private DevExpress.XtraEditors.LabelControl labelProductCode;
        private DevExpress.XtraEditors.TextEdit textMachineID;
        private DevExpress.XtraEditors.LabelControl labelMachineID;
        private DevExpress.XtraEditors.LabelControl labelEnterLicenseServer;
        private DevExpress.XtraEditors.TextEdit textServerName;
        private DevExpress.Utils.ToolTipController toolTipJoinServer;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
    }
}
