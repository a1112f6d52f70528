/*
 * Shows substitution pairs in a grid and writes the user's edits into the AdminDataSubstitution
 * section of the ACConfig XML. SetData must run first: LoadDataGridView adds one row per item and
 * records each row's descriptions and initial new value, keyed by the trimmed current value.
 * GetSubstitutionData uses that initial-value record to return only rows the user has actually
 * changed. Save runs SaveConfig, which reads the XML through ACConfig, merges the changed rows
 * into Replace elements, and writes the XML back only if something changed. The button column
 * opens a description dialog for its row, and Help or F1 opens context help through a COM helper.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using Galtarix.KHelpFinder;

using System.Windows.Forms;
using Galtarix.AscentCapture.AdminDataSubstitution;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using System.Diagnostics;
using System.Reflection;
using Galtarix.ASBU.Configuration;
using System.Threading;
using Galtarix.ACConfiguration;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
    /// <summary>
    /// Summary description for DataSubstitution.
    /// </summary>
    public class DataSubstitutionForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Column positions match the order of Columns.AddRange in InitializeComponent:
        /// CurrentItem, NewItem, then the Description button column.
        /// </summary>
        const int cm_nCurrentItemIndex = 0;
        const int cm_nNewItemIndex = 1;
        const int cm_nButtonIndex = 2;
        const int cm_nDataSubstitutionHelpID = 135317;


        /// <summary>
        /// Initial new value for each row, keyed by its trimmed current value. GetSubstitutionData
        /// compares edited rows against it so that unchanged rows are dropped.
        /// </summary>
        Dictionary<string, string> m_oInitData = new Dictionary<string, string>();
        /// <summary>
        /// Description list for each row, keyed by its trimmed current value. The button column
        /// reads it to fill the description dialog.
        /// </summary>
        public Dictionary<string, List<SubstitutionDescription>> m_oDicDescription = new Dictionary<string, List<SubstitutionDescription>>();
        
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.DataGridView dataGridViewListPaths;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.DataGridViewTextBoxColumn CurrentItem;
        private System.Windows.Forms.DataGridViewTextBoxColumn NewItem;
        private System.Windows.Forms.DataGridViewButtonColumn Description;
        private Button btnHelp;

        public DataSubstitutionForm()
        {
            AscentInfo.SetThreadUILanguage(Thread.CurrentThread);
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // Wired here rather than in InitializeComponent.
            this.dataGridViewListPaths.KeyDown += new KeyEventHandler(dataGridViewListPaths_KeyDown);
        }

        /// <summary>
        /// Defocus the DataGrid when Tabbing from it
        /// </summary>
        private void dataGridViewListPaths_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Tab)
            {
                // Moves focus to the next control on the form instead of the grid's next cell.
                // Setting Handled keeps the grid from also acting on the Tab.
                this.ProcessDialogKey(Keys.Tab);
                e.Handled = true;
            }
        }

        private void btnSave_Click(object sender, System.EventArgs e)
        {
            SaveConfig();
            // Runs only if SaveConfig returns normally; if it throws, the dialog stays open with
            // no result set.
            this.DialogResult = DialogResult.OK;
            Close();
        }

        public List<SubstitutionItem> GetData()
        {
            return GetSubstitutionData();
        }

        public void SetData(ref Dictionary<string, SubstitutionItem> oPairItemsColl)
        {
            LoadDataGridView(oPairItemsColl);
        }

        private void LoadDataGridView(Dictionary<string, SubstitutionItem> oPairItemsColl)
        {
            foreach (SubstitutionItem oItem in oPairItemsColl.Values)
            {
                object[] oRow = { oItem.m_strCurrentItem, oItem.m_strNewItem, "..." };
                dataGridViewListPaths.Rows.Add(oRow);
                // Both are keyed by the trimmed value because the cell-click and Save lookups use
                // the trimmed cell text.
                m_oDicDescription[oItem.m_strCurrentItem.Trim()] = oItem.m_oDescriptionColl;
                // Add throws on a duplicate trimmed key, whereas the description indexer above
                // silently overwrites. Calling SetData twice with the same items therefore fails
                // here.
                m_oInitData.Add(oItem.m_strCurrentItem.Trim(), oItem.m_strNewItem);
            }
        }
        
        public List<SubstitutionItem> GetSubstitutionData()
        {
            List<SubstitutionItem> SubstitutionItemColl = new List<SubstitutionItem>();
            // The user cannot add rows, so every row came from LoadDataGridView and has an entry
            // in m_oInitData for the lookup below.
            for (int i = 0; i < dataGridViewListPaths.RowCount; ++i)
            {
                SubstitutionItem oItem = new SubstitutionItem();
                oItem.m_strCurrentItem = GetDataGridViewCellString(i, cm_nCurrentItemIndex, dataGridViewListPaths);
                oItem.m_strNewItem = GetDataGridViewCellString(i, cm_nNewItemIndex, dataGridViewListPaths);

                // A row is skipped when its new value equals the current value, is empty, or still
                // equals the value it was loaded with. For example, a row loaded as "A" to "B" is
                // returned only if the user changes "B" to something other than "A", "B" or "".
                if (oItem.m_strCurrentItem == oItem.m_strNewItem
                  || oItem.m_strNewItem == ""
                  || oItem.m_strNewItem == m_oInitData[oItem.m_strCurrentItem])
                {
                    continue;
                }

                SubstitutionItemColl.Add(oItem);
            }
            return SubstitutionItemColl;
        }

        private void dataGridViewListPaths_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // A RowIndex of -1 means the column header was clicked, which must not open the
            // dialog.
            if (e.ColumnIndex == cm_nButtonIndex && e.RowIndex != -1)
            {
                string strCurrentItem = GetDataGridViewCellString(e.RowIndex, cm_nCurrentItemIndex, dataGridViewListPaths);

                SubstitutionDesForm SubDesForm = new SubstitutionDesForm();
                // The cell text is trimmed, matching the trimmed key used when the row was loaded.
                SubDesForm.SetData(m_oDicDescription[strCurrentItem]);
                SubDesForm.ShowDialog();
            }
        }

        private void SaveConfig()
        {
            // Write new substitution settings to the configuration file

            // Create Case-Insensitive string Dictionary
            System.Collections.Hashtable oSubDic = CollectionsUtil.CreateCaseInsensitiveHashtable();

            // Load XML file
            XmlDocument configDoc = new XmlDocument();
            Galtarix.ACConfiguration.IACConfig oConfig = new Galtarix.ACConfiguration.ACConfig();
            oConfig.Initialize(null, null);
            configDoc.LoadXml(oConfig.Read());

            XmlNode configNode = configDoc.SelectSingleNode("//ACConfig");
            // Without an ACConfig root element the method returns without writing anything. The
            // caller still closes with OK.
            if (configNode == null) 
                return;


            XmlNode AdminDataSubNode = configDoc.SelectSingleNode("//ACConfig/AdminDataSubstitution");
            if (AdminDataSubNode == null)
            {
                //create a new "AdminDataSubstitution" node if it doesn't exist
                AdminDataSubNode = configDoc.CreateNode(XmlNodeType.Element, "AdminDataSubstitution", null);
                configNode.AppendChild(AdminDataSubNode);
            }
            //find replace nodes
            XmlNodeList ReplaceNodes = configDoc.SelectNodes("/ACConfig/AdminDataSubstitution/Replace[@Old != '' and @New != '']");

            //Store config data to the Dictionary
            foreach (XmlNode nodeItem in ReplaceNodes)
            {
                string strOldValue = nodeItem.Attributes["Old"].Value;
                string strNewValue = nodeItem.Attributes["New"].Value;
                // If several elements share an Old value (ignoring case), the last one read wins.
                oSubDic[strOldValue] = strNewValue;
            }
               

            //Get all of the new changes from the list.
            List<SubstitutionItem> oSubChangeColl = GetSubstitutionData();
            foreach (SubstitutionItem oItem in oSubChangeColl)
            {
                string strCurrentItemValue = oItem.m_strCurrentItem.Trim();
                string strNewItemValue = oItem.m_strNewItem.Trim();

                if (strCurrentItemValue == strNewItemValue
                    || strNewItemValue == "")
                    continue;

                //update config dictionary using new value.
                if (oSubDic.Contains(strCurrentItemValue) == true)
                {
                    oSubDic[strCurrentItemValue] = strNewItemValue;
                }
                else
                {
                    XmlNode replaceNode = configDoc.CreateElement("Replace");

                    XmlAttribute oldAttr = configDoc.CreateAttribute("Old");
                    oldAttr.Value = strCurrentItemValue;

                    XmlAttribute newAttr = configDoc.CreateAttribute("New");
                    newAttr.Value = strNewItemValue;

                    replaceNode.Attributes.Append(oldAttr);
                    replaceNode.Attributes.Append(newAttr);

                    AdminDataSubNode.AppendChild(replaceNode);
                }
            }


            // Nothing is written when no row changed. Newly appended elements also reach the file
            // only through this branch.
            if (oSubChangeColl.Count > 0)
            {
                //Replace existing values in the XML configuration document.
                foreach (XmlNode nodeItem in ReplaceNodes)
                {
                    string strOldValue = nodeItem.Attributes["Old"].Value;
                    // Worked case: an element has Old="x" New="y", and the user set "x" to "z".
                    // The dictionary now holds "z", so New becomes "z" and UseRegex is set to "0".
                    if (nodeItem.Attributes["New"].Value != oSubDic[strOldValue].ToString())
                    {
                        nodeItem.Attributes["New"].Value = oSubDic[strOldValue].ToString();

                        try
                        {
                            // The attribute indexer returns null when UseRegex is absent. The
                            // empty catch absorbs the resulting exception, so such elements keep
                            // just the updated New.
                            nodeItem.Attributes["UseRegex"].Value = "0";
                        }
                        catch
                        {
                        }
                    }
                }

                //save the modified XML document to a string
                StringWriter sw = new StringWriter();
                // The whole document, including elements created above, is serialised to a string
                // because oConfig.Write takes XML text.
                XmlTextWriter xtw = new XmlTextWriter(sw);
                configDoc.WriteTo(xtw);
                string sXML = sw.ToString();

                //save the string to the ac.config file.
                oConfig.Write(sXML);
            }
        }
        /// <summary>
        /// Handles F1. Setting Handled stops the request from passing to parent controls.
        /// </summary>
        private void DataSubstitutionForm_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            ShowHelp();
            hlpevent.Handled = true;
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            ShowHelp();
        }

        /// <summary>
        /// Calls HelpFinder for context-sensitive help
        /// </summary>
        protected void ShowHelp()
        {
            // A COM object; the finally block releases it even if the help call throws.
            KChmHlp helper = new KChmHlpClass();
            try
            {
                // Need the name of the executable in the help call
                string exeName = string.Empty;
                // GetEntryAssembly returns null when the process was started by unmanaged code.
                // The main module's file name is then used instead.
                Assembly assembly = Assembly.GetEntryAssembly();
                if (assembly == null)
                {
                    // Protection against console-mode
                    Process currentProcess = Process.GetCurrentProcess();
                    if (currentProcess != null)
                    {
                        ProcessModule mainModule = currentProcess.MainModule;
                        if (mainModule != null)
                        {
                            exeName = mainModule.FileName;
                        }
                    }
                }
                else
                {
                    exeName = assembly.Location;
                }
                ((IKChmHlp)helper).ShowHelp(exeName, cm_nDataSubstitutionHelpID);
            }
            finally
            {
                if (Marshal.IsComObject(helper)) Marshal.ReleaseComObject(helper);
            }
        }

        /// <summary>
        /// Gets a string version of the passed cell's value
        /// </summary>
        private string GetDataGridViewCellString(int nRow, int nColumn, DataGridView oDataGridView)
        {
            // A null cell becomes an empty string, and other values are trimmed. All comparisons
            // in this form therefore use trimmed text.
            object oCellValue = oDataGridView.Rows[nRow].Cells[nColumn].Value;
            if (oCellValue == null)
            {
                return "";
            }
            return oCellValue.ToString().Trim();
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// The components container is disposed only on an explicit Dispose, not from a finalizer.
        /// Base disposal then releases the child controls.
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
		
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DataSubstitutionForm));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            this.dataGridViewListPaths = new System.Windows.Forms.DataGridView();
            this.CurrentItem = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.NewItem = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Description = new System.Windows.Forms.DataGridViewButtonColumn();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewListPaths)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridViewListPaths
            // 
            this.dataGridViewListPaths.AllowUserToAddRows = false;
            this.dataGridViewListPaths.AllowUserToDeleteRows = false;
            this.dataGridViewListPaths.AllowUserToResizeRows = false;
            this.dataGridViewListPaths.BackgroundColor = System.Drawing.Color.White;
            this.dataGridViewListPaths.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            this.dataGridViewListPaths.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dataGridViewListPaths.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridViewListPaths.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.CurrentItem,
            this.NewItem,
            this.Description});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridViewListPaths.DefaultCellStyle = dataGridViewCellStyle2;
            this.dataGridViewListPaths.GridColor = System.Drawing.SystemColors.ActiveBorder;
            resources.ApplyResources(this.dataGridViewListPaths, "dataGridViewListPaths");
            this.dataGridViewListPaths.Name = "dataGridViewListPaths";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            this.dataGridViewListPaths.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dataGridViewListPaths.RowHeadersVisible = false;
            this.dataGridViewListPaths.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewListPaths_CellClick);
            // 
            // CurrentItem
            // 
            this.CurrentItem.FillWeight = 350F;
            resources.ApplyResources(this.CurrentItem, "CurrentItem");
            this.CurrentItem.Name = "CurrentItem";
            this.CurrentItem.ReadOnly = true;
            // 
            // NewItem
            // 
            this.NewItem.FillWeight = 350F;
            resources.ApplyResources(this.NewItem, "NewItem");
            this.NewItem.Name = "NewItem";
            // 
            // Description
            // 
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
            this.Description.DefaultCellStyle = dataGridViewCellStyle4;
            this.Description.FillWeight = 50F;
            resources.ApplyResources(this.Description, "Description");
            this.Description.Name = "Description";
            this.Description.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnHelp
            // 
            resources.ApplyResources(this.btnHelp, "btnHelp");
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // DataSubstitutionForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.dataGridViewListPaths);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DataSubstitutionForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.DataSubstitutionForm_HelpRequested);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewListPaths)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
