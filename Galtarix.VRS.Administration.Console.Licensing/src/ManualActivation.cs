/*
 * Shows a dialog for activating a license by hand, using a license code the user pastes in. It
 * fills read-only fields from the parent licensing control's current license state. The Create
 * button asks the parent to write an activation file. The Activate button sends the trimmed code
 * to the licensing service. If the service accepts it, the code is stored in the parent's license
 * state, any deactivation code is cleared, the product is marked registered and the dialog closes
 * with OK. Both button handlers call back into the parent passed to the constructor.
 */
using DevExpress.XtraEditors;
using Galtarix.ValnoRex.KLC;
using Galtarix.VRS.UI.Common.Utilities;
using System;
using System.ComponentModel;
using System.Diagnostics;
using GaltarixVRS.Common;
using Galtarix.VRS.Administration.Console.Licensing.Properties;
using System.Windows.Forms;

namespace Galtarix.VRS.Administration.Console.Licensing
{
    public class ManualActivation : DevExpress.XtraEditors.XtraForm
    {
        /// <summary>
        /// Parent control whose CurrentLicenseState fills the form and receives an accepted code;
        /// the button handlers rely on it being set by the constructor.
        /// </summary>
        private UserControlLicensing m_Parent;

        #region Control Variables...

        private System.ComponentModel.IContainer components;
        private DevExpress.XtraEditors.SimpleButton simpleButtonActivate;
        private DevExpress.XtraEditors.SimpleButton simpleButtonCancel;
        private DevExpress.XtraEditors.LabelControl labelSerialNumber;
        private DevExpress.XtraEditors.TextEdit textSerialNumber;
        private DevExpress.XtraEditors.TextEdit textProductCode;
        private DevExpress.XtraEditors.LabelControl labelProductCode;
        private DevExpress.XtraEditors.TextEdit textMachineID;
        private DevExpress.XtraEditors.LabelControl labelMachineID;
        private DevExpress.XtraEditors.LabelControl labelPaste;
        private DevExpress.XtraEditors.TextEdit textPartNumber;
        private DevExpress.XtraEditors.LabelControl labelPartNumber;
        private DevExpress.XtraEditors.TextEdit textLicenseCode;
        private DevExpress.Utils.ToolTipController toolTipManualActivation;
        private DevExpress.XtraEditors.SimpleButton simpleButtonCreate;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        #endregion

        public ManualActivation(UserControlLicensing parent)
        {
            InitializeComponent();

            //Set up the tooltips
            TooltipHelper.SetSuperTip(this.textPartNumber, Resources.MAPartNumberTooltip);
            TooltipHelper.SetSuperTip(this.textSerialNumber, Resources.MASerialNumberTooltip);
            TooltipHelper.SetSuperTip(this.textProductCode, Resources.MAProductCodeTooltip);
            TooltipHelper.SetSuperTip(this.textMachineID, Resources.MachineIDTooltip);
            TooltipHelper.SetSuperTip(this.textLicenseCode, Resources.MALicenseCodeTooltip);
            TooltipHelper.SetSuperTip(this.simpleButtonCreate, Resources.MAButtonCreateTooltip);
            TooltipHelper.SetSuperTip(this.simpleButtonActivate, Resources.MAButtonActivateTooltip);
            TooltipHelper.SetSuperTip(this.simpleButtonCancel, Resources.MAButtonCancelTooltip);
            
            //Initialize form
            this.textPartNumber.Text = parent.CurrentLicenseState.PartNumber.Length == 12 ? parent.CurrentLicenseState.PartNumber : string.Empty;
            this.textSerialNumber.Text = parent.CurrentLicenseState.SerialNumber;
            this.textProductCode.Text = parent.CurrentLicenseState.ProductCode;
            this.textMachineID.Text = parent.CurrentLicenseState.MachineID;
            this.textLicenseCode.Text = parent.CurrentLicenseState.LicenseCode;
            m_Parent = parent;
        }

        private void simpleButtonActivate_Click(object sender, System.EventArgs e)
        {
            // Trimming drops whitespace picked up when pasting, so a code of only spaces counts as
            // empty and shows the code-required message.
            string licenseCode = this.textLicenseCode.Text.Trim();

            if (string.IsNullOrEmpty(licenseCode))
            {
                MsgBox.ShowInformation((IWin32Window)this, Resources.Info_LicenseCodeRequired, Resources.Caption_LicenseCodeRequired);
            }
            else
            {
                //Special license code specifically forcing unverifying e-mail
                if (licenseCode.Equals("UNVERIFYEMAIL"))
                {
                    // This case-sensitive match skips the licensing service entirely: nothing is
                    // stored and the dialog stays open.
                    m_Parent.ResetValidEmail();
                }
                else
                {
                    // The license state is changed only after the service accepts the code, so a
                    // rejected code leaves the stored one as it was.
                    if (ValnoRex.KLC.KAdminServices.SetLicenseCode(licenseCode))
                    {
                        //Set the activation code
                        m_Parent.CurrentLicenseState.LicenseCode = licenseCode;
                        m_Parent.CurrentLicenseState.DeactivationCode = string.Empty;

                        //Make sure product is registered
                        ValnoRex.KLC.KAdminServices.SetRegistered(true);

                        // OK tells the caller of ShowDialog that activation succeeded; the Cancel
                        // button returns Cancel through its designer setting.
                        DialogResult = DialogResult.OK;
                        Close();
                    }
                    else
                    {
                        // The dialog stays open so the user can correct the code; the error is
                        // both shown, with the OEM name in the caption, and written to the event
                        // log.
                        MsgBox.ShowError((IWin32Window)this, Resources.Info_LicenseCodeInvalid, string.Format(Resources.Caption_LicenseCodeInvalid, m_Parent.CurrentLicenseState.OEMName));
                        Commons.WriteToEventLog("Galtarix VRS Licensing", Resources.Info_LicenseCodeInvalid, EventLogEntryType.Error);
                    }
                }
            }
        }

        private void simpleButtonCreate_Click(object sender, EventArgs e)
        {
            // The message reads ActivateFile from the license state after the parent has generated
            // the file.
            m_Parent.GenerateActivateFile();
            MsgBox.ShowInformation((IWin32Window)this, string.Format(Resources.Info_FileCreated, m_Parent.CurrentLicenseState.ActivateFile), Resources.Caption_FileCreated);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Disposing the container also disposes the tooltip controller, which was created inside
        /// it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if(disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The read-only identity fields sit in a four-row table, and the license code box is the
        /// only editable text. Activate is the AcceptButton, so Enter triggers it, and Escape
        /// triggers Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ManualActivation));
            this.simpleButtonActivate = new DevExpress.XtraEditors.SimpleButton();
            this.toolTipManualActivation = new DevExpress.Utils.ToolTipController(this.components);
            this.simpleButtonCancel = new DevExpress.XtraEditors.SimpleButton();
            this.labelSerialNumber = new DevExpress.XtraEditors.LabelControl();
            this.textSerialNumber = new DevExpress.XtraEditors.TextEdit();
            this.textProductCode = new DevExpress.XtraEditors.TextEdit();
            this.labelProductCode = new DevExpress.XtraEditors.LabelControl();
            this.textMachineID = new DevExpress.XtraEditors.TextEdit();
            this.labelMachineID = new DevExpress.XtraEditors.LabelControl();
            this.labelPaste = new DevExpress.XtraEditors.LabelControl();
            this.textPartNumber = new DevExpress.XtraEditors.TextEdit();
            this.labelPartNumber = new DevExpress.XtraEditors.LabelControl();
            this.textLicenseCode = new DevExpress.XtraEditors.TextEdit();
            this.simpleButtonCreate = new DevExpress.XtraEditors.SimpleButton();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.textSerialNumber.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textProductCode.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textMachineID.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textPartNumber.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textLicenseCode.Properties)).BeginInit();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // simpleButtonActivate
            // 
            resources.ApplyResources(this.simpleButtonActivate, "simpleButtonActivate");
            this.simpleButtonActivate.Name = "simpleButtonActivate";
            this.simpleButtonActivate.ToolTipController = this.toolTipManualActivation;
            this.simpleButtonActivate.Click += new System.EventHandler(this.simpleButtonActivate_Click);
            // 
            // toolTipManualActivation
            // 
            this.toolTipManualActivation.Rounded = true;
            this.toolTipManualActivation.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
            // 
            // simpleButtonCancel
            // 
            resources.ApplyResources(this.simpleButtonCancel, "simpleButtonCancel");
            this.simpleButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.simpleButtonCancel.Name = "simpleButtonCancel";
            this.simpleButtonCancel.ToolTipController = this.toolTipManualActivation;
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
            this.textSerialNumber.ToolTipController = this.toolTipManualActivation;
            // 
            // textProductCode
            // 
            resources.ApplyResources(this.textProductCode, "textProductCode");
            this.textProductCode.Name = "textProductCode";
            this.textProductCode.Properties.MaxLength = 9;
            this.textProductCode.Properties.ReadOnly = true;
            this.textProductCode.ToolTipController = this.toolTipManualActivation;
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
            this.textMachineID.Properties.ReadOnly = true;
            this.textMachineID.ToolTipController = this.toolTipManualActivation;
            // 
            // labelMachineID
            // 
            resources.ApplyResources(this.labelMachineID, "labelMachineID");
            this.labelMachineID.Name = "labelMachineID";
            // 
            // labelPaste
            // 
            resources.ApplyResources(this.labelPaste, "labelPaste");
            this.labelPaste.Name = "labelPaste";
            // 
            // textPartNumber
            // 
            resources.ApplyResources(this.textPartNumber, "textPartNumber");
            this.textPartNumber.Name = "textPartNumber";
            this.textPartNumber.Properties.MaxLength = 50;
            this.textPartNumber.Properties.ReadOnly = true;
            this.textPartNumber.ToolTipController = this.toolTipManualActivation;
            // 
            // labelPartNumber
            // 
            resources.ApplyResources(this.labelPartNumber, "labelPartNumber");
            this.labelPartNumber.Name = "labelPartNumber";
            // 
            // textLicenseCode
            // 
            resources.ApplyResources(this.textLicenseCode, "textLicenseCode");
            this.textLicenseCode.Name = "textLicenseCode";
            this.textLicenseCode.ToolTipController = this.toolTipManualActivation;
            // 
            // simpleButtonCreate
            // 
            resources.ApplyResources(this.simpleButtonCreate, "simpleButtonCreate");
            this.simpleButtonCreate.Name = "simpleButtonCreate";
            this.simpleButtonCreate.ToolTipController = this.toolTipManualActivation;
            this.simpleButtonCreate.Click += new System.EventHandler(this.simpleButtonCreate_Click);
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.labelPartNumber, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.textPartNumber, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.textSerialNumber, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelSerialNumber, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelMachineID, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.textMachineID, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.textProductCode, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelProductCode, 0, 2);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // ManualActivation
            // 
            this.AcceptButton = this.simpleButtonActivate;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.simpleButtonCancel;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.simpleButtonCreate);
            this.Controls.Add(this.textLicenseCode);
            this.Controls.Add(this.labelPaste);
            this.Controls.Add(this.simpleButtonCancel);
            this.Controls.Add(this.simpleButtonActivate);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ManualActivation";
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.textSerialNumber.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textProductCode.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textMachineID.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textPartNumber.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textLicenseCode.Properties)).EndInit();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
