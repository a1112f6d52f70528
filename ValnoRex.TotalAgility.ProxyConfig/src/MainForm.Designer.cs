namespace ValnoRex.TotalAgility.ProxyConfig
{
    partial class MainForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.lblTotalAgilityUrl = new System.Windows.Forms.Label();
            this.lblSystemSessionId = new System.Windows.Forms.Label();
            this.tbTotalAgilityUrl = new System.Windows.Forms.TextBox();
            this.tbSystemSessionId = new System.Windows.Forms.TextBox();
            this.btnTest = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnGetSettings = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblTotalAgilityUrl
            // 
            this.lblTotalAgilityUrl.AutoSize = true;
            this.lblTotalAgilityUrl.Location = new System.Drawing.Point(13, 22);
            this.lblTotalAgilityUrl.Name = "lblTotalAgilityUrl";
            this.lblTotalAgilityUrl.Size = new System.Drawing.Size(86, 13);
            this.lblTotalAgilityUrl.TabIndex = 0;
            this.lblTotalAgilityUrl.Text = "TotalAgility &URL:";
            // 
            // lblSystemSessionId
            // 
            this.lblSystemSessionId.AutoSize = true;
            this.lblSystemSessionId.Location = new System.Drawing.Point(16, 56);
            this.lblSystemSessionId.Name = "lblSystemSessionId";
            this.lblSystemSessionId.Size = new System.Drawing.Size(96, 13);
            this.lblSystemSessionId.TabIndex = 2;
            this.lblSystemSessionId.Text = "&System Session Id:";
            // 
            // tbTotalAgilityUrl
            // 
            this.tbTotalAgilityUrl.Location = new System.Drawing.Point(118, 19);
            this.tbTotalAgilityUrl.Name = "tbTotalAgilityUrl";
            this.tbTotalAgilityUrl.Size = new System.Drawing.Size(316, 20);
            this.tbTotalAgilityUrl.TabIndex = 1;
            this.tbTotalAgilityUrl.TextChanged += new System.EventHandler(this.tbTotalAgilityUrl_TextChanged);
            // 
            // tbSystemSessionId
            // 
            this.tbSystemSessionId.Location = new System.Drawing.Point(118, 53);
            this.tbSystemSessionId.Name = "tbSystemSessionId";
            this.tbSystemSessionId.Size = new System.Drawing.Size(316, 20);
            this.tbSystemSessionId.TabIndex = 3;
            this.tbSystemSessionId.TextChanged += new System.EventHandler(this.tbSystemSessionId_TextChanged);
            // 
            // btnTest
            // 
            this.btnTest.Location = new System.Drawing.Point(199, 90);
            this.btnTest.Name = "btnTest";
            this.btnTest.Size = new System.Drawing.Size(75, 23);
            this.btnTest.TabIndex = 6;
            this.btnTest.Text = "&Test";
            this.btnTest.UseVisualStyleBackColor = true;
            this.btnTest.Click += new System.EventHandler(this.btnTest_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(280, 90);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(361, 90);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnGetSettings
            // 
            this.btnGetSettings.Location = new System.Drawing.Point(118, 90);
            this.btnGetSettings.Name = "btnGetSettings";
            this.btnGetSettings.Size = new System.Drawing.Size(75, 23);
            this.btnGetSettings.TabIndex = 7;
            this.btnGetSettings.Text = "&Get Settings";
            this.btnGetSettings.UseVisualStyleBackColor = true;
            this.btnGetSettings.Click += new System.EventHandler(this.btnGetSettings_Click);
            // 
            // MainForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(446, 123);
            this.Controls.Add(this.btnGetSettings);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnTest);
            this.Controls.Add(this.tbSystemSessionId);
            this.Controls.Add(this.tbTotalAgilityUrl);
            this.Controls.Add(this.lblSystemSessionId);
            this.Controls.Add(this.lblTotalAgilityUrl);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Galtarix TotalAgility License Proxy Configuration";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Shown += new System.EventHandler(this.MainForm_Shown);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblTotalAgilityUrl;
        private System.Windows.Forms.Label lblSystemSessionId;
        private System.Windows.Forms.TextBox tbTotalAgilityUrl;
        private System.Windows.Forms.TextBox tbSystemSessionId;
        private System.Windows.Forms.Button btnTest;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnGetSettings;
    }
}
