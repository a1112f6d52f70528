using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;

using DevExpress.XtraEditors;

using GaltarixVRS.Common;
using Galtarix.VRS.UI.Common.OEMBase;
using Galtarix.VRS.Administration.Console.AboutBox.Properties;

namespace Galtarix.VRS.Administration.Console.AboutBox
{
    /// <summary>
    /// User control for showing 'About information.
    /// </summary>
    public class UserControlAboutBox : XtraUserControl
    {
        /// <summary>
        /// OEM resource manager
        /// </summary>
        private OEMResourceManager m_OEMResourceManager;

        /// <summary>
        /// License data
        /// </summary>
        private string[] m_LicenseData = null;

        #region UI Controls

        private System.ComponentModel.IContainer components;
        private DevExpress.XtraEditors.LabelControl labelCopyright;
        private DevExpress.XtraEditors.LabelControl labelLicenseLevel;
        private DevExpress.XtraEditors.LabelControl labelLicenseState;
        private DevExpress.XtraEditors.LabelControl labelProductVersion;
        private DevExpress.XtraEditors.LabelControl labelScanner;
        private DevExpress.XtraEditors.LabelControl labelVersionValue;
        private DevExpress.XtraEditors.LabelControl labelLevelValue;
        private DevExpress.XtraEditors.LabelControl labelStateValue;
        private DevExpress.XtraEditors.LabelControl labelScannerValue;
        private DevExpress.XtraEditors.LabelControl labelRegistration;
        private DevExpress.XtraEditors.LabelControl labelRegistrationValue;
        /// <summary>
        /// Grid with caption labels in column 0 and value labels in column 1; rows 0 to 4 hold
        /// level, state, version, scanner and registration.
        /// </summary>
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevExpress.XtraEditors.SimpleButton simpleButtonLegal;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="UserControlAboutBox"/> class.
        /// </summary>
        public UserControlAboutBox()
        {
            this.InitializeComponent();
            // The tooltip text comes from this assembly's own resources, not from the OEM manager,
            // so it is the same for every OEM.
            TooltipHelper.SetSuperTip(this.simpleButtonLegal, Resources.ToolTip_Legal_Notices);
        }

        #endregion

        /// <summary>
        /// Sets the OEM resource manager.
        /// </summary>
        /// <value>The OEM resource manager.</value>
        public OEMResourceManager OEMResourceManager
        {
            // Only stores the manager; the labels and image are refreshed on the next
            // VisibleChanged, not here.
            set { this.m_OEMResourceManager = value; }
        }

        /// <summary>
        /// Sets the license data.
        /// </summary>
        /// <value>The license data.</value>
        /// <remarks>Index  Value
        /// 0       Level
        /// 1       State
        /// 2       Version
        /// 3       Scanner
        /// 4       Is Superb
        /// 5       Registration Name
        /// 6       Registration Number
        /// 7       Registration Level</remarks>
        public string[] LicenseData
        {
            // The array is read by index 0 through 7 when the panel becomes visible, so it must
            // hold at least eight entries, and entries 4 and 7 must not be null because Equals is
            // called on them.
            set { this.m_LicenseData = value; }
        }

        #region Load/Save Settings

        /// <summary>
        /// Loads the settings.
        /// </summary>
        public void LoadSettings()
        {
            // Placeholder for settings
        }

        /// <summary>
        /// Saves the settings.
        /// </summary>
        public void SaveSettings()
        {
            // Placeholder for settings
        }

        #endregion

        #region Form event handlers

        /// <summary>
        /// Handles the VisibleChanged event of the UserControlAboutBox control.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void UserControlAboutBox_VisibleChanged(object sender, EventArgs e)
        {
            // Runs on both show and hide; only a show with a manager refreshes, so hiding leaves
            // the last contents in place.
            if (this.Visible && this.m_OEMResourceManager != null)
            {
                // The elite image is the default and is replaced by AboutImage below only when a
                // registration name is present.
                this.BackgroundImage = this.m_OEMResourceManager.AboutEliteImage;
                this.BackgroundImageLayout = ImageLayout.Stretch;
                this.labelCopyright.Text = this.m_OEMResourceManager.Copyright;

                // The registration row starts hidden and empty, so a registration from an earlier
                // showing does not remain when the new data has none.
                this.labelRegistration.Visible = false;
                this.labelRegistrationValue.Text = string.Empty;
                
                if (this.m_LicenseData != null)
                {
                    this.labelLicenseState.Visible = true;
                    this.labelProductVersion.Visible = true;
                    this.labelScanner.Visible = true;

                    this.labelStateValue.Text = this.m_LicenseData[1];
                    this.labelVersionValue.Text = this.m_LicenseData[2];
                    this.labelScannerValue.Text = this.m_LicenseData[3];

                    // Case-sensitive match on "yes": "Yes" or "YES" counts as false, which hides
                    // the level caption and blanks its value.
                    bool isSuperb = this.m_LicenseData[4].Equals("yes");
                    this.labelLicenseLevel.Visible = isSuperb;
                    this.labelLevelValue.Text = isSuperb ? this.m_LicenseData[0] : string.Empty;

                    // A non-empty name at index 5 only selects this branch; the value label then
                    // shows index 6. This branch also overrides the level set above: with entry 4
                    // "no" and entry 7 "P", labelLevelValue still reads "Professional" while its
                    // caption stays hidden. Any entry 7 other than "P" gives "Basic".
                    if (!string.IsNullOrEmpty(this.m_LicenseData[5]))
                    {
                        this.BackgroundImage = this.m_OEMResourceManager.AboutImage;
                        this.labelRegistration.Visible = true;
                        this.labelRegistrationValue.Text = this.m_LicenseData[6];
                        this.labelLevelValue.Text = this.m_LicenseData[7].Equals("P") ? "Professional" : "Basic";
                    }
                }
                else
                {
                    // With no license data, all four captions are hidden and their values blanked
                    // so text from an earlier showing does not remain.
                    this.labelLicenseLevel.Visible = false;
                    this.labelLicenseState.Visible = false;
                    this.labelProductVersion.Visible = false;
                    this.labelScanner.Visible = false;

                    this.labelLevelValue.Text = string.Empty;
                    this.labelStateValue.Text = string.Empty;
                    this.labelVersionValue.Text = string.Empty;
                    this.labelScannerValue.Text = string.Empty;
                }

                // AboutForeColor is applied to every label on each showing, replacing the black
                // set in InitializeComponent, so the text colour matches the OEM's background
                // image.
                this.labelCopyright.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelLicenseLevel.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelLicenseState.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelProductVersion.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelScanner.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelRegistration.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelLevelValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelStateValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelVersionValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelScannerValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
                this.labelRegistrationValue.ForeColor = this.m_OEMResourceManager.AboutForeColor;
            }
        }

        /// <summary>
        /// Handles the Click event of the simpleButtonLegal control.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void simpleButtonLegal_Click(object sender, EventArgs e)
        {
            // Passes the manager even when it is null; LegalNoticesForm then keeps its designer
            // text. The dialog is modal, with this control as its owner.
            new LegalNoticesForm(this.m_OEMResourceManager).ShowDialog(this);
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // The designer container is released only on an explicit dispose. base.Dispose runs
            // last, after the container is released.
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Designer Generated Code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserControlAboutBox));
            this.labelCopyright = new DevExpress.XtraEditors.LabelControl();
            this.labelLicenseLevel = new DevExpress.XtraEditors.LabelControl();
            this.labelLicenseState = new DevExpress.XtraEditors.LabelControl();
            this.labelProductVersion = new DevExpress.XtraEditors.LabelControl();
            this.labelScanner = new DevExpress.XtraEditors.LabelControl();
            this.labelVersionValue = new DevExpress.XtraEditors.LabelControl();
            this.labelLevelValue = new DevExpress.XtraEditors.LabelControl();
            this.labelStateValue = new DevExpress.XtraEditors.LabelControl();
            this.labelScannerValue = new DevExpress.XtraEditors.LabelControl();
            this.labelRegistration = new DevExpress.XtraEditors.LabelControl();
            this.labelRegistrationValue = new DevExpress.XtraEditors.LabelControl();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.simpleButtonLegal = new DevExpress.XtraEditors.SimpleButton();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // labelCopyright
            // 
            this.labelCopyright.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelCopyright.Appearance.Font = ((System.Drawing.Font)(resources.GetObject("labelCopyright.Appearance.Font")));
            this.labelCopyright.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelCopyright.Appearance.Options.UseBackColor = true;
            this.labelCopyright.Appearance.Options.UseFont = true;
            this.labelCopyright.Appearance.Options.UseForeColor = true;
            this.labelCopyright.Appearance.Options.UseTextOptions = true;
            this.labelCopyright.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom;
            resources.ApplyResources(this.labelCopyright, "labelCopyright");
            this.labelCopyright.Name = "labelCopyright";
            // 
            // labelLicenseLevel
            // 
            this.labelLicenseLevel.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelLicenseLevel.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelLicenseLevel.Appearance.Options.UseBackColor = true;
            this.labelLicenseLevel.Appearance.Options.UseFont = true;
            this.labelLicenseLevel.Appearance.Options.UseForeColor = true;
            resources.ApplyResources(this.labelLicenseLevel, "labelLicenseLevel");
            this.labelLicenseLevel.Name = "labelLicenseLevel";
            // 
            // labelLicenseState
            // 
            this.labelLicenseState.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelLicenseState.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelLicenseState.Appearance.Options.UseBackColor = true;
            this.labelLicenseState.Appearance.Options.UseFont = true;
            this.labelLicenseState.Appearance.Options.UseForeColor = true;
            resources.ApplyResources(this.labelLicenseState, "labelLicenseState");
            this.labelLicenseState.Name = "labelLicenseState";
            // 
            // labelProductVersion
            // 
            this.labelProductVersion.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelProductVersion.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelProductVersion.Appearance.Options.UseBackColor = true;
            this.labelProductVersion.Appearance.Options.UseFont = true;
            this.labelProductVersion.Appearance.Options.UseForeColor = true;
            resources.ApplyResources(this.labelProductVersion, "labelProductVersion");
            this.labelProductVersion.Name = "labelProductVersion";
            // 
            // labelScanner
            // 
            this.labelScanner.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelScanner.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelScanner.Appearance.Options.UseBackColor = true;
            this.labelScanner.Appearance.Options.UseFont = true;
            this.labelScanner.Appearance.Options.UseForeColor = true;
            resources.ApplyResources(this.labelScanner, "labelScanner");
            this.labelScanner.Name = "labelScanner";
            // 
            // labelVersionValue
            // 
            this.labelVersionValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelVersionValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelVersionValue.Appearance.Options.UseBackColor = true;
            this.labelVersionValue.Appearance.Options.UseFont = true;
            this.labelVersionValue.Appearance.Options.UseForeColor = true;
            resources.ApplyResources(this.labelVersionValue, "labelVersionValue");
            this.labelVersionValue.Name = "labelVersionValue";
            // 
            // labelLevelValue
            // 
            this.labelLevelValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelLevelValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelLevelValue.Appearance.Options.UseBackColor = true;
            this.labelLevelValue.Appearance.Options.UseFont = true;
            this.labelLevelValue.Appearance.Options.UseForeColor = true;
            resources.ApplyResources(this.labelLevelValue, "labelLevelValue");
            this.labelLevelValue.Name = "labelLevelValue";
            // 
            // labelStateValue
            // 
            this.labelStateValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelStateValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelStateValue.Appearance.Options.UseBackColor = true;
            this.labelStateValue.Appearance.Options.UseFont = true;
            this.labelStateValue.Appearance.Options.UseForeColor = true;
            resources.ApplyResources(this.labelStateValue, "labelStateValue");
            this.labelStateValue.Name = "labelStateValue";
            // 
            // labelScannerValue
            // 
            this.labelScannerValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelScannerValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelScannerValue.Appearance.Options.UseBackColor = true;
            this.labelScannerValue.Appearance.Options.UseFont = true;
            this.labelScannerValue.Appearance.Options.UseForeColor = true;
            resources.ApplyResources(this.labelScannerValue, "labelScannerValue");
            this.labelScannerValue.Name = "labelScannerValue";
            // 
            // labelRegistration
            // 
            this.labelRegistration.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelRegistration.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelRegistration.Appearance.Options.UseBackColor = true;
            this.labelRegistration.Appearance.Options.UseFont = true;
            this.labelRegistration.Appearance.Options.UseForeColor = true;
            resources.ApplyResources(this.labelRegistration, "labelRegistration");
            this.labelRegistration.Name = "labelRegistration";
            // 
            // labelRegistrationValue
            // 
            this.labelRegistrationValue.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.labelRegistrationValue.Appearance.ForeColor = System.Drawing.Color.Black;
            this.labelRegistrationValue.Appearance.Options.UseBackColor = true;
            this.labelRegistrationValue.Appearance.Options.UseFont = true;
            this.labelRegistrationValue.Appearance.Options.UseForeColor = true;
            this.labelRegistrationValue.AutoEllipsis = true;
            resources.ApplyResources(this.labelRegistrationValue, "labelRegistrationValue");
            this.labelRegistrationValue.Name = "labelRegistrationValue";
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanel1.Controls.Add(this.labelLicenseLevel, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelRegistrationValue, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelLevelValue, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelRegistration, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelLicenseState, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelScannerValue, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelStateValue, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelScanner, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelVersionValue, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelProductVersion, 0, 2);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // simpleButtonLegal
            // 
            resources.ApplyResources(this.simpleButtonLegal, "simpleButtonLegal");
            this.simpleButtonLegal.Name = "simpleButtonLegal";
            this.simpleButtonLegal.Click += new System.EventHandler(this.simpleButtonLegal_Click);
            // 
            // UserControlAboutBox
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.simpleButtonLegal);
            this.Controls.Add(this.labelCopyright);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "UserControlAboutBox";
            this.VisibleChanged += new System.EventHandler(this.UserControlAboutBox_VisibleChanged);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
