/*
 * Read-only dialog that lists substitution descriptions. SetData turns each one into a grid row:
 * the property name, plus a context string joined from its non-empty fields. The constructor calls
 * AscentInfo.SetThreadUILanguage before InitializeComponent, so any culture it sets is already in
 * effect when ApplyResources loads the form's texts.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using System.Collections.Generic;
using Galtarix.ASBU.Configuration;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
	/// <summary>
	/// Summary description for SubstitutionDesForm.
	/// </summary>
	public class SubstitutionDesForm : Form
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private Container components = null;
		private DataGridView dataGridViewDescriptions;
		/// <summary>
		/// First column gets m_strProperty; the Description column gets the joined context string,
		/// with three times the fill weight.
		/// </summary>
		private DataGridViewTextBoxColumn PropertyName;
		private DataGridViewTextBoxColumn Description;
        /// <summary>
        /// Also the form's CancelButton, so Esc closes the dialog with DialogResult.OK.
        /// </summary>
        private Button btnOK;

		public SubstitutionDesForm()
		{
            AscentInfo.SetThreadUILanguage(Thread.CurrentThread);
			InitializeComponent();
			dataGridViewDescriptions.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dataGridViewDescriptions_KeyDown);
		}

		private void dataGridViewDescriptions_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Tab)
			{
				// Hands Tab to the form's dialog-key handling so focus moves to the next control,
				// then marks the key handled so the grid does not act on it too.
				this.ProcessDialogKey(Keys.Tab);
				e.Handled = true;
			}

		}

		/// <summary>
		/// Rows are appended and never cleared, so a second call adds duplicate rows.
		/// </summary>
		public void SetData(List<SubstitutionDescription> oDescriptionColl)
		{
			foreach(SubstitutionDescription oDes in oDescriptionColl)
			{
				string strBTCLS = "";
				string strDoccls = "";
				string strConnectorType = "";
				string strConnectorName = "";
				string strType="";
				if (oDes.m_strBatchClass != "")
				{
					strBTCLS = "Batch Class: " + oDes.m_strBatchClass + " | ";
				}
				if (oDes.m_strDocClass != "")
				{
					strDoccls = "Document: " + oDes.m_strDocClass + " | ";
				}
				if (oDes.m_strConnectorType != "")
				{
					strConnectorType = "Connector Type: " + oDes.m_strConnectorType + " | ";
				}
				if (oDes.m_strConnectorName != "")
				{
					strConnectorName = "Connector Name: " + oDes.m_strConnectorName + " | ";
				}
				if (oDes.m_strType != "")
				{
					strType="Type: "+oDes.m_strType+" | ";				}
				string strContent = strType+strBTCLS+strDoccls+strConnectorType+strConnectorName;
				// The check stops Substring from running on an empty string when every field is
				// blank, which leaves that row's description empty.
				if (strContent != "")
				{
					// Strips the trailing " | ". For example, "Type: T | Batch Class: B | "
					// becomes "Type: T | Batch Class: B".
					strContent = strContent.Substring(0,strContent.Length-3);
				}
				string[] strRows = {oDes.m_strProperty , strContent};
                this.dataGridViewDescriptions.Rows.Add(strRows);

			}
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            ComponentResourceManager resources = new ComponentResourceManager(typeof(SubstitutionDesForm));
            this.dataGridViewDescriptions = new System.Windows.Forms.DataGridView();
            this.PropertyName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Description = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnOK = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewDescriptions)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridViewDescriptions
            // 
            this.dataGridViewDescriptions.AllowUserToAddRows = false;
            this.dataGridViewDescriptions.AllowUserToDeleteRows = false;
            this.dataGridViewDescriptions.AllowUserToResizeRows = false;
            this.dataGridViewDescriptions.BackgroundColor = System.Drawing.Color.White;
            this.dataGridViewDescriptions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.dataGridViewDescriptions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewDescriptions.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.PropertyName,
            this.Description});
            this.dataGridViewDescriptions.GridColor = System.Drawing.SystemColors.ActiveBorder;
            resources.ApplyResources(this.dataGridViewDescriptions, "dataGridViewDescriptions");
            this.dataGridViewDescriptions.Name = "dataGridViewDescriptions";
            this.dataGridViewDescriptions.ReadOnly = true;
            this.dataGridViewDescriptions.RowHeadersVisible = false;
            // 
            // PropertyName
            // 
            this.PropertyName.FillWeight = 200F;
            resources.ApplyResources(this.PropertyName, "PropertyName");
            this.PropertyName.Name = "PropertyName";
            this.PropertyName.ReadOnly = true;
            // 
            // Description
            // 
            this.Description.FillWeight = 600F;
            resources.ApplyResources(this.Description, "Description");
            this.Description.Name = "Description";
            this.Description.ReadOnly = true;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            // 
            // SubstitutionDesForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnOK;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.dataGridViewDescriptions);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SubstitutionDesForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewDescriptions)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
		#endregion
	}
}
