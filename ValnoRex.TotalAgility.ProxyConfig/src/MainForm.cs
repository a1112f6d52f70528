using System;
using System.Diagnostics;
using System.Globalization;
using System.Windows.Forms;
using ValnoRex.TotalAgility.ProxyConfig.Properties;

namespace ValnoRex.TotalAgility.ProxyConfig
{
    /// <summary>
    /// Main config form.
    /// </summary>
    public partial class MainForm : Form
    {
        /// <summary>
        /// Configuration connector instance.
        /// </summary>
        private LicProxyConfigConnector _configConnector;
        /// <summary>
        /// Whether the configuration error occured that means we can't read current settings.
        /// </summary>
        private bool _configurationErrorOccured;

        /// <summary>
        /// Instantiate new <see cref="MainForm"/>
        /// </summary>
        public MainForm()
        {
            // Order matters: resource strings overwrite the designer texts, and UpdateButtons runs
            // last so OK and Test start disabled while both text boxes are empty.
            InitializeComponent();
            SetStringsFromResources();
            UpdateButtons();
        }

        /// <summary>
        /// Configures localizable control strings from Resources.
        /// </summary>
        /// <remarks>Using string literals rather than property bindings so that enter key binding continue to work.</remarks>
        private void SetStringsFromResources()
        {
            Text = Resources.MainWindowTitle;
            lblTotalAgilityUrl.Text = Resources.TotalAgilityUrlLabel;
            lblSystemSessionId.Text = Resources.SystemSessionIdLabel;
            btnTest.Text = Resources.TestButtonText;
            btnCancel.Text = Resources.CancelButtonText;
            btnOK.Text = Resources.OkButtonText;
            btnGetSettings.Text = Resources.GetSettingsButtonText;
        }

        /// <summary>
        /// Tries to create new instance of the configuration connector.
        /// </summary>
        private void InitializeConnector()
        {
            try
            {
                // The connector is created once and reused by all button handlers.
                if (_configConnector == null)
                {
                    _configConnector = new LicProxyConfigConnector();
                }
            }
            catch (Exception ex)
            {
                // if any exception occurs while connecting to the configuration service,
                // we suppose that configuration application cannot work properly
                // and display error message, and close the app.
                _configurationErrorOccured = true;
                // _configurationErrorOccured is already set here. The FormClosing raised by
                // Application.Exit below therefore skips the exit prompt.
                WriteErrorToEventLog("Cannot connect to License Proxy", ex);
                MessageBox.Show(this, Resources.CannotConnectToProxy, Resources.ErrorMesageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error);
                // we could use Close() method as well, but Application.Exit() is cleaner
                Application.Exit();
            }

        }

        /// <summary>
        /// Writes an error message containing ex and message to the the Windows application event log.
        /// </summary>
        /// <param name="message">Message to be written to the log.</param>
        /// <param name="ex">Exception to be written to the log.</param>
        private void WriteErrorToEventLog(string message, Exception ex)
        {
            // Formatting ex through {0} uses ex.ToString(), so the type, message and stack trace
            // all reach the log. The separator is a bare \n.
            string errorMsg = string.Format(CultureInfo.InvariantCulture, "{0}\nError was: {1}", message, ex);
            // If the "License Proxy Config" source is not registered, WriteEntry tries to create
            // it, which needs administrative rights.
            EventLog.WriteEntry("License Proxy Config", errorMsg, EventLogEntryType.Error);
        }
        
        /// <summary>
        /// Updates controls depending on TotalAgility Url and Seesion ID is entered or not.
        /// </summary>
        private void UpdateButtons()
        {
            // Whitespace-only input counts as empty here. The connector rejects only null or empty
            // strings. Get Settings is never disabled by this check.
            Boolean enabled = !String.IsNullOrWhiteSpace(tbTotalAgilityUrl.Text) && !String.IsNullOrWhiteSpace(tbSystemSessionId.Text);
            btnOK.Enabled = enabled;
            btnTest.Enabled = enabled;
        }

        /// <summary>
        /// Display "exit application?" prompt.
        /// </summary>
        /// <returns>Users respond.</returns>
        private DialogResult PromptForExit()
        {
            return MessageBox.Show(
                this, Resources.ExitMessageBoxPrompt,
                Resources.ExitMessageBoxCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question);
        }

        #region Event handlers

        // ReSharper disable InconsistentNaming

        /// <summary>
        /// Sets connection data.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            try
            {
                // The values are sent exactly as typed; nothing is trimmed.
                _configConnector.SetConnectionData(tbTotalAgilityUrl.Text, tbSystemSessionId.Text, LicProxyConfigConnector.DefaultRetrySpan);
                MessageBox.Show(this, Resources.ProxyConfiguredSuccess, Resources.SuccessMessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                WriteErrorToEventLog("Error occured while configuring License Proxy", ex);
                MessageBox.Show(this, Resources.ErrorConfigureProxy, Resources.ErrorMesageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Tests the entered connection data through the License Proxy.
        /// </summary>
        private void btnTest_Click(object sender, EventArgs e)
        {
            try
            {
                // Test uses the text box values, not the settings currently stored in the License
                // Proxy.
                _configConnector.Test(tbTotalAgilityUrl.Text, tbSystemSessionId.Text);
                MessageBox.Show(this, Resources.TestConnectionSuccess, Resources.SuccessMessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                WriteErrorToEventLog("Error occured while testing TotalAgility service", ex);
                MessageBox.Show(this, Resources.ErrorTestTotalAgility, Resources.ErrorMesageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Closes this window.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Application.Exit raises FormClosing, so the exit prompt still appears. Answering No
            // cancels the exit. btnCancel is also the form's CancelButton, so Escape ends up here.
            Application.Exit();
        }

        /// <summary>
        /// Updates related controls depending on TotalAgility Url field changed or not.
        /// </summary>
        private void tbTotalAgilityUrl_TextChanged(object sender, EventArgs e)
        {
            UpdateButtons();
        }

        /// <summary>
        /// Updates related controls depending on System Session ID field changed or not.
        /// </summary>
        private void tbSystemSessionId_TextChanged(object sender, EventArgs e)
        {
            UpdateButtons();
        }

        /// <summary>
        /// Prompts users before closing main form.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // After a connector failure the form closes without asking.
            if (_configurationErrorOccured)
            {
                return;
            }

            if (PromptForExit() == DialogResult.No)
            {
                // Cancelling here keeps the form open and also stops a pending Application.Exit.
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Initializes connector after form is shown.
        /// </summary>
        private void MainForm_Shown(object sender, EventArgs e)
        {
            // Runs on Shown rather than in the constructor. The error box then has a visible
            // owner, and Application.Exit runs inside the message loop.
            InitializeConnector();
        }

        /// <summary>
        /// Retrieves proxy settings from the License Proxy.
        /// </summary>
        private void btnGetSettings_Click(object sender, EventArgs e)
        {
            try
            {
                LicenseProxyService.ProxySettings proxySettings = _configConnector.GetProxySettings();
                // Assigning the text raises TextChanged, so UpdateButtons re-evaluates OK and
                // Test. A null value shows as an empty box.
                tbTotalAgilityUrl.Text = proxySettings.TotalAgilityUrl;
                tbSystemSessionId.Text = proxySettings.SystemSessionId;
            }
            catch (Exception ex)
            {
                WriteErrorToEventLog("Error occured while getting proxy settings", ex);
                MessageBox.Show(this, Resources.ErrorGetProxySettings, Resources.ErrorMesageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        #endregion


        /// <summary>
        /// Tears down this form's resources before disposing.
        /// </summary>
        /// <param name="disposing"><b>True</b> if managed resources should be disposed; otherwise, <b>false</b>.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            // Close swallows WCF errors, so disposing the form does not throw from the connector.
            if (disposing && _configConnector != null)
            {
                _configConnector.Close();
            }
            base.Dispose(disposing);
        }
    }
}
