using System;
using System.ComponentModel;
using System.Windows.Forms;

using DevExpress.XtraEditors;

using Galtarix.VRS.UI.Common.OEMBase;

namespace Galtarix.VRS.Administration.Console.AboutBox
{
    /// <summary>
    /// Legal notices form class
    /// </summary>
    public class LegalNoticesForm : XtraForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components;

        /// <summary>
        /// The copyright message
        /// </summary>
        private MemoEdit memoEditLegal;

        /// <summary>
        /// The button to close the dialog
        /// </summary>
        private SimpleButton simpleButtonOK;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="LegalNoticesForm"/> class.
        /// </summary>
        public LegalNoticesForm()
        {
            // Designer constructor: no OEM text is loaded, so the memo shows only what
            // InitializeComponent applies from resources.
            this.InitializeComponent();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LegalNoticesForm"/> class.
        /// </summary>
        /// <param name="oemResourceManager">OEM resource manager containing legal notices information.</param>
        public LegalNoticesForm(OEMResourceManager oemResourceManager)
        {
            this.InitializeComponent();

            // A null manager is tolerated; the memo keeps its resource text and the dialog still
            // opens.
            if (oemResourceManager != null)
            {
                this.memoEditLegal.Text = oemResourceManager.FullCopyright;
            }
        }

        #endregion

        #region Form Event Handlers

        /// <summary>
        /// Handles the Shown event of the LegalNoticesForm control.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void LegalNoticesForm_Shown(object sender, System.EventArgs e)
        {
            // Have to set after form has shown or other controls get highlighted on startup
            simpleButtonOK.Focus();
        }

        #endregion

        #region Designer Generated Code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only on explicit disposal; the finalizer path must not touch managed components.
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing); // Always call base dispose last
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LegalNoticesForm));
            this.memoEditLegal = new DevExpress.XtraEditors.MemoEdit();
            this.simpleButtonOK = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.memoEditLegal.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // memoEditLegal
            // 
            resources.ApplyResources(this.memoEditLegal, "memoEditLegal");
            this.memoEditLegal.Name = "memoEditLegal";
            this.memoEditLegal.Properties.ReadOnly = true;
            this.memoEditLegal.Properties.UseReadOnlyAppearance = false;
            // 
            // simpleButtonOK
            // 
            resources.ApplyResources(this.simpleButtonOK, "simpleButtonOK");
            this.simpleButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.simpleButtonOK.Name = "simpleButtonOK";
            // 
            // LegalNoticesForm
            // 
            this.AcceptButton = this.simpleButtonOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.simpleButtonOK;
            this.Controls.Add(this.simpleButtonOK);
            this.Controls.Add(this.memoEditLegal);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "LegalNoticesForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Shown += new System.EventHandler(this.LegalNoticesForm_Shown);
            ((System.ComponentModel.ISupportInitialize)(this.memoEditLegal.Properties)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
