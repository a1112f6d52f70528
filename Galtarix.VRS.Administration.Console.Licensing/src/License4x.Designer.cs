namespace Galtarix.VRS.Administration.Console.Licensing
{
	partial class License4x
	{
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(License4x));
			this.simpleButtonOK = new DevExpress.XtraEditors.SimpleButton();
			this.toolTipMgr = new DevExpress.Utils.ToolTipController(this.components);
			this.simpleButtonCancel = new DevExpress.XtraEditors.SimpleButton();
			this.lblSerialNumber = new DevExpress.XtraEditors.LabelControl();
			this.txtSerialNumber = new DevExpress.XtraEditors.TextEdit();
			this.txtProductCode = new DevExpress.XtraEditors.TextEdit();
			this.lblProductCode = new DevExpress.XtraEditors.LabelControl();
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.txtLicenseCode = new DevExpress.XtraEditors.TextEdit();
			this.lblLicenseCode = new DevExpress.XtraEditors.LabelControl();
			this.txtPartNumber3 = new DevExpress.XtraEditors.TextEdit();
			this.labelControl2 = new DevExpress.XtraEditors.LabelControl();
			this.txtPartNumber2 = new DevExpress.XtraEditors.TextEdit();
			this.lblPartNumber = new DevExpress.XtraEditors.LabelControl();
			this.txtPartNumber1 = new DevExpress.XtraEditors.TextEdit();
			this.labelControl1 = new DevExpress.XtraEditors.LabelControl();
			((System.ComponentModel.ISupportInitialize)(this.txtSerialNumber.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtProductCode.Properties)).BeginInit();
			this.tableLayoutPanel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.txtLicenseCode.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtPartNumber3.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtPartNumber2.Properties)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtPartNumber1.Properties)).BeginInit();
			this.SuspendLayout();
			// 
			// simpleButtonOK
			// 
			resources.ApplyResources(this.simpleButtonOK, "simpleButtonOK");
			this.simpleButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.simpleButtonOK.Name = "simpleButtonOK";
			this.simpleButtonOK.ToolTipController = this.toolTipMgr;
			this.simpleButtonOK.Click += new System.EventHandler(this.simpleButtonOK_Click);
			// 
			// toolTipMgr
			// 
			this.toolTipMgr.Rounded = true;
			this.toolTipMgr.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
			// 
			// simpleButtonCancel
			// 
			resources.ApplyResources(this.simpleButtonCancel, "simpleButtonCancel");
			this.simpleButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.simpleButtonCancel.Name = "simpleButtonCancel";
			this.simpleButtonCancel.ToolTipController = this.toolTipMgr;
			// 
			// lblSerialNumber
			// 
			resources.ApplyResources(this.lblSerialNumber, "lblSerialNumber");
			this.lblSerialNumber.Name = "lblSerialNumber";
			// 
			// txtSerialNumber
			// 
			this.tableLayoutPanel1.SetColumnSpan(this.txtSerialNumber, 5);
			resources.ApplyResources(this.txtSerialNumber, "txtSerialNumber");
			this.txtSerialNumber.Name = "txtSerialNumber";
			this.txtSerialNumber.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtSerialNumber.Properties.MaxLength = 50;
			this.txtSerialNumber.ToolTipController = this.toolTipMgr;
			// 
			// txtProductCode
			// 
			this.tableLayoutPanel1.SetColumnSpan(this.txtProductCode, 5);
			resources.ApplyResources(this.txtProductCode, "txtProductCode");
			this.txtProductCode.Name = "txtProductCode";
			this.txtProductCode.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtProductCode.Properties.MaxLength = 9;
			this.txtProductCode.ToolTipController = this.toolTipMgr;
			// 
			// lblProductCode
			// 
			resources.ApplyResources(this.lblProductCode, "lblProductCode");
			this.lblProductCode.Name = "lblProductCode";
			// 
			// tableLayoutPanel1
			// 
			resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
			this.tableLayoutPanel1.Controls.Add(this.txtLicenseCode, 1, 3);
			this.tableLayoutPanel1.Controls.Add(this.lblLicenseCode, 0, 3);
			this.tableLayoutPanel1.Controls.Add(this.txtPartNumber3, 5, 0);
			this.tableLayoutPanel1.Controls.Add(this.labelControl2, 4, 0);
			this.tableLayoutPanel1.Controls.Add(this.txtPartNumber2, 3, 0);
			this.tableLayoutPanel1.Controls.Add(this.lblPartNumber, 0, 0);
			this.tableLayoutPanel1.Controls.Add(this.txtPartNumber1, 1, 0);
			this.tableLayoutPanel1.Controls.Add(this.lblProductCode, 0, 2);
			this.tableLayoutPanel1.Controls.Add(this.lblSerialNumber, 0, 1);
			this.tableLayoutPanel1.Controls.Add(this.txtProductCode, 1, 2);
			this.tableLayoutPanel1.Controls.Add(this.txtSerialNumber, 1, 1);
			this.tableLayoutPanel1.Controls.Add(this.labelControl1, 2, 0);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			// 
			// txtLicenseCode
			// 
			this.tableLayoutPanel1.SetColumnSpan(this.txtLicenseCode, 5);
			resources.ApplyResources(this.txtLicenseCode, "txtLicenseCode");
			this.txtLicenseCode.Name = "txtLicenseCode";
			this.txtLicenseCode.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtLicenseCode.ToolTipController = this.toolTipMgr;
			// 
			// lblLicenseCode
			// 
			resources.ApplyResources(this.lblLicenseCode, "lblLicenseCode");
			this.lblLicenseCode.Name = "lblLicenseCode";
			// 
			// txtPartNumber3
			// 
			resources.ApplyResources(this.txtPartNumber3, "txtPartNumber3");
			this.txtPartNumber3.Name = "txtPartNumber3";
			this.txtPartNumber3.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtPartNumber3.Properties.MaxLength = 4;
			this.txtPartNumber3.ToolTipController = this.toolTipMgr;
			this.txtPartNumber3.EditValueChanged += new System.EventHandler(this.txtPartNumber3_EditValueChanged);
			// 
			// labelControl2
			// 
			resources.ApplyResources(this.labelControl2, "labelControl2");
			this.labelControl2.Name = "labelControl2";
			// 
			// txtPartNumber2
			// 
			resources.ApplyResources(this.txtPartNumber2, "txtPartNumber2");
			this.txtPartNumber2.Name = "txtPartNumber2";
			this.txtPartNumber2.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtPartNumber2.Properties.MaxLength = 4;
			this.txtPartNumber2.ToolTipController = this.toolTipMgr;
			this.txtPartNumber2.EditValueChanged += new System.EventHandler(this.txtPartNumber2_EditValueChanged);
			// 
			// lblPartNumber
			// 
			resources.ApplyResources(this.lblPartNumber, "lblPartNumber");
			this.lblPartNumber.Name = "lblPartNumber";
			// 
			// txtPartNumber1
			// 
			resources.ApplyResources(this.txtPartNumber1, "txtPartNumber1");
			this.txtPartNumber1.Name = "txtPartNumber1";
			this.txtPartNumber1.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtPartNumber1.Properties.MaxLength = 2;
			this.txtPartNumber1.ToolTipController = this.toolTipMgr;
			this.txtPartNumber1.EditValueChanged += new System.EventHandler(this.txtPartNumber1_EditValueChanged);
			// 
			// labelControl1
			// 
			resources.ApplyResources(this.labelControl1, "labelControl1");
			this.labelControl1.Name = "labelControl1";
			// 
			// License4x
			// 
			this.AcceptButton = this.simpleButtonOK;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.simpleButtonCancel;
			this.Controls.Add(this.tableLayoutPanel1);
			this.Controls.Add(this.simpleButtonCancel);
			this.Controls.Add(this.simpleButtonOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "License4x";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			((System.ComponentModel.ISupportInitialize)(this.txtSerialNumber.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtProductCode.Properties)).EndInit();
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.txtLicenseCode.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtPartNumber3.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtPartNumber2.Properties)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtPartNumber1.Properties)).EndInit();
			this.ResumeLayout(false);
		}

		private DevExpress.XtraEditors.SimpleButton simpleButtonOK;
		private DevExpress.XtraEditors.SimpleButton simpleButtonCancel;
		private DevExpress.XtraEditors.LabelControl lblSerialNumber;
		private DevExpress.XtraEditors.TextEdit txtSerialNumber;
		private DevExpress.XtraEditors.TextEdit txtProductCode;
		private DevExpress.XtraEditors.LabelControl lblProductCode;
		private DevExpress.Utils.ToolTipController toolTipMgr;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		private DevExpress.XtraEditors.LabelControl lblPartNumber;
		private DevExpress.XtraEditors.TextEdit txtPartNumber1;
		private DevExpress.XtraEditors.TextEdit txtPartNumber3;
		private DevExpress.XtraEditors.LabelControl labelControl2;
		private DevExpress.XtraEditors.TextEdit txtPartNumber2;
		private DevExpress.XtraEditors.LabelControl labelControl1;
		private DevExpress.XtraEditors.LabelControl lblLicenseCode;
		private DevExpress.XtraEditors.TextEdit txtLicenseCode;
	}
}
