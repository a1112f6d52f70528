/*
 * Shows five check boxes, one per add-in registry key. When Save is pressed, it writes a DWORD
 * LoadBehavior of 3 (checked) or 2 (unchecked) under HKEY_CURRENT_USER. The constructor builds one
 * AddInSetting per check box, named after that box's Name. ResetMembers reads each key, sets the
 * boxes, and stores a text snapshot of all box states as the baseline. Each toggle passes the new
 * value to the matching AddInSetting and enables Save only while the live snapshot differs from
 * that baseline. Saving asks every AddInSetting to write its pending value, then calls
 * ResetMembers again so the written values become the new baseline.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using GaltarixVRS.Common;
using Microsoft.Win32;
using Galtarix.VRS.Administration.Console.Productivity.Properties;



namespace Galtarix.VRS.Administration.Console.Productivity
{
    /// <summary>
    /// User Control for the Vrs Administration Console to set configurations for integrations with Microsoft Office and Windows
    /// </summary>
    /// <remarks><para>Office Add-Ins</para>
    /// <para>Windows File Explorer Add-Ins</para>
    /// </remarks>
    public class AdminConsoleProductivity : XtraUserControl {

        #region Construction/New/Load/Dispose
        /// <summary>
        /// Default constructor
        /// </summary>
        public AdminConsoleProductivity ( ) {

            // InitializeComponent has to run first: it creates the check boxes, gives them the
            // Name values that the AddInSetting array below uses as keys, and attaches the
            // CheckedChanged handlers.
            InitializeComponent ( );

            VacUtility.AdminLogMethodEnter ( "AdminConsoleProductivity()" );

            // Attaches tooltip texts from the project resources to each check box and to the save
            // button.
            TooltipHelper.SetSuperTip ( this.chkMsExcel , Galtarix.VRS.Administration.Console.Productivity.Properties.Resources.MsOffice_Excel_Tooltip );
            TooltipHelper.SetSuperTip ( this.chkMsOutlook , Galtarix.VRS.Administration.Console.Productivity.Properties.Resources.MsOffice_Outlook_Tooltip );
            TooltipHelper.SetSuperTip ( this.chkMsPowerPoint , Galtarix.VRS.Administration.Console.Productivity.Properties.Resources.MsOffice_PowerPoint_Tooltip );
            TooltipHelper.SetSuperTip ( this.chkMsWord , Galtarix.VRS.Administration.Console.Productivity.Properties.Resources.MsOffice_Word_Tooltip );
            TooltipHelper.SetSuperTip ( this.chkMsFileExplorer , Galtarix.VRS.Administration.Console.Productivity.Properties.Resources.WindowsFileExplorer_Tooltip );
            TooltipHelper.SetSuperTip ( this.btnSave , Galtarix.VRS.Administration.Console.Productivity.Properties.Resources.ButtonSave_Tooltip );

            // Builds one setting per check box, named after the box so handlers can find it by
            // Name. Office keys come from the format string: "Word" gives
            // Software\Microsoft\Office\Word\Addins\VrsProductivity.Addin.Connect. The File
            // Explorer entry uses a fixed path. AddInSetting opens all of them under
            // HKEY_CURRENT_USER.
            m_oAddins = new AddInSetting[] {
                new AddInSetting ( chkMsExcel.Name , string.Format ( cm_strAddIn , m_strExcelApplication ) ),
                new AddInSetting ( chkMsOutlook.Name , string.Format ( cm_strAddIn , m_strOutlookApplication ) ),
                new AddInSetting ( chkMsPowerPoint.Name , string.Format ( cm_strAddIn , m_strPowerPointApplication ) ),
                new AddInSetting ( chkMsWord.Name , string.Format ( cm_strAddIn , m_strWordApplication ) ),
                new AddInSetting ( chkMsFileExplorer.Name , cm_strExplorerAddIn ) };

            // Has to follow the array creation, because ResetMembers and the CheckedChanged events
            // it can raise both look settings up in m_oAddins.
            ResetMembers ( );

            VacUtility.AdminLogMethodExit ( "AdminConsoleProductivity()" );
            
        }

        /// <summary>
        /// Free all unmanged object and members
        /// </summary>
        /// <param name="disposing">
        /// <b>True</b>, dispose all unmanged objects.
        /// <b>False</b>, do not dispose unmanged objects.
        /// </param>
        protected override void Dispose ( bool disposing ) {
            if ( disposing && ( components != null ) ) {
                components.Dispose ( );
            }
            
            // Removes the handler that InitializeComponent attached to every check box. A new
            // delegate to the same method on the same instance compares equal, so -= finds and
            // removes the original.
            chkMsWord.CheckedChanged -= new System.EventHandler ( CheckEdit_CheckedChanged );
            chkMsPowerPoint.CheckedChanged -= new System.EventHandler ( CheckEdit_CheckedChanged );
            chkMsOutlook.CheckedChanged -= new System.EventHandler ( CheckEdit_CheckedChanged );
            chkMsExcel.CheckedChanged -= new System.EventHandler ( CheckEdit_CheckedChanged );
            chkMsFileExplorer.CheckedChanged -= new System.EventHandler ( CheckEdit_CheckedChanged );

            base.Dispose ( disposing );
        }
        #endregion



        #region Member functions
        /// <summary>
        /// Initialize members variables to their current states
        /// from the environment.
        /// </summary>
        private void ResetMembers ( ) {

            // Check the registry for the current load behavior state
            foreach ( AddInSetting oSetting in m_oAddins ) {
                // Refresh has to come before GetLoadBehavior: it loads the registry value and
                // records it as the read value that SetLoadBehavior compares against. If the key
                // is absent, nothing is loaded; on first load the value stays 0 and the box stays
                // unchecked.
                oSetting.Refresh ( );
                // Settings are matched to boxes by ordinal name comparison. Only a value of
                // exactly 3 checks a box; 2, 0 or any other number shows it unchecked. If the
                // assignment flips a box, CheckedChanged runs and stores 3 or 2 in the same
                // setting. A flip to checked stores 3, which equals the value just read, so it is
                // not counted as a change.
                if ( string.CompareOrdinal ( oSetting.Name , chkMsExcel.Name ) == 0 ) {
                    chkMsExcel.Checked = ( oSetting.GetLoadBehavior ( ) == cm_LoadBehaviorEnabled );
                } else if ( string.CompareOrdinal ( oSetting.Name , chkMsOutlook.Name ) == 0 ) {
                    chkMsOutlook.Checked = ( oSetting.GetLoadBehavior ( ) == cm_LoadBehaviorEnabled );
                } else if ( string.CompareOrdinal ( oSetting.Name , chkMsPowerPoint.Name ) == 0 ) {
                    chkMsPowerPoint.Checked = ( oSetting.GetLoadBehavior ( ) == cm_LoadBehaviorEnabled );
                } else if ( string.CompareOrdinal ( oSetting.Name , chkMsWord.Name ) == 0 ) {
                    chkMsWord.Checked = ( oSetting.GetLoadBehavior ( ) == cm_LoadBehaviorEnabled );
                } else if ( string.CompareOrdinal ( oSetting.Name , chkMsFileExplorer.Name ) == 0 ) {
                    chkMsFileExplorer.Checked = ( oSetting.GetLoadBehavior ( ) == cm_LoadBehaviorEnabled );
                }
            }
            
            // Check all controls to see if any changes are made
            m_strSettings = this.GetCheckControlStates ( );
            // Baseline snapshot: m_strSettings holds the joined text and m_CheckStates its
            // separate "name=0" or "name=1" entries. An empty snapshot yields an empty array.
            m_CheckStates = m_strSettings.Split ( new string[] { ";" } , StringSplitOptions.RemoveEmptyEntries );
            // Set last because the Checked assignments above may have raised CheckedChanged, which
            // compared against the older snapshot and could have enabled the button. After
            // rebaselining, nothing differs.
            this.btnSave.Enabled = false;

        }

        /// <summary>
        /// Get the states of all "check" controls
        /// </summary>
        /// <returns>
        /// A concatenated string of all "check" controls.
        /// </returns>
        private string GetCheckControlStates ( ) {
            string strValue = string.Empty;
            // Walks only direct children whose type is exactly GroupControl, and inside them only
            // children whose type is exactly CheckEdit. Subclasses, or boxes placed outside a
            // group, are not included. Order follows the Controls collections; with the Add order
            // in InitializeComponent the result looks like
            // "chkMsFileExplorer=0;chkMsWord=1;chkMsPowerPoint=0;chkMsOutlook=0;chkMsExcel=1".
            foreach ( Control oControl in this.Controls ) {
                if ( oControl.GetType ( ) == typeof ( GroupControl ) ) {
                    GroupControl oGroupControl = oControl as GroupControl;
                    foreach ( Control oGroupChild in oGroupControl.Controls ) {
                        if ( oGroupChild.GetType ( ) == typeof ( CheckEdit ) ) {
                            CheckEdit oCheckEdit = oGroupChild as CheckEdit;
                            strValue += oCheckEdit.Name + "=";
                            strValue += oCheckEdit.Checked ? "1;" : "0;";
                        }
                    }
                }
            }
            // Strips the trailing semicolon and any edge spaces, so two snapshots of the same
            // states compare equal. With no check boxes found, the result is an empty string.
            strValue = strValue.Trim ( " ;".ToCharArray() );
            return strValue;
        }
        #endregion



        #region Helper functions
        /// <summary>
        /// Get the Addin object according to the name 
        /// </summary>
        /// <param name="strName">Name of Addin</param>
        /// <returns>
        /// An Addin object
        /// </returns>
        private AddInSetting GetAddIn ( string strName ) {
            // Linear search by ordinal name. It returns null when nothing matches, and the handler
            // then does nothing.
            foreach ( AddInSetting oSetting in this.m_oAddins ) {
                if ( string.CompareOrdinal ( oSetting.Name , strName ) == 0 )
                    return oSetting;
            }
            return null;
        }
        #endregion



        #region Event handlers
        /// <summary>
        /// Respond to changes to the check box control
        /// </summary>
        /// <param name="sender">Ignored</param>
        /// <param name="e">Ignored</param>
        private void CheckEdit_CheckedChanged ( object sender , EventArgs e ) {
            // One handler is shared by all five boxes; the sender tells which box changed.
            CheckEdit oCheck = sender as CheckEdit;
            if ( oCheck != null ) {
                int nValue = 0;
                AddInSetting oAddIn = this.GetAddIn ( oCheck.Name );
                if ( oAddIn != null ) {
                    // Checked maps to 3 (automatic) and unchecked to 2 (manual). SetLoadBehavior
                    // stores the value and marks the setting changed only when it differs from
                    // what was read. Example: read 3, uncheck gives 2 and changed; check again
                    // gives 3 and not changed.
                    nValue = ( oCheck.Checked ) ? cm_LoadBehaviorEnabled : cm_LoadBehaviorDisabled;
                    oAddIn.SetLoadBehavior ( nValue );
                    string strSettings = this.GetCheckControlStates ( );
                    // Save is enabled only while the live snapshot differs from the baseline, so
                    // toggling a box and then toggling it back disables the button again.
                    this.btnSave.Enabled = string.CompareOrdinal ( strSettings , m_strSettings ) != 0;
                }
            }
        }

        /// <summary>
        /// Write changes to the registry
        /// </summary>
        /// <param name="sender">Ignored</param>
        /// <param name="e">Ignored</param>
        private void btnSave_Click ( object sender , EventArgs e ) {
            // SaveChange writes only settings marked as changed, creating the key under
            // HKEY_CURRENT_USER if it is absent, and stores the value as a DWORD. Its return value
            // is not used here.
            foreach ( AddInSetting oAddin in this.m_oAddins ) {
                oAddin.SaveChange ( );
            }
            // Re-reads the registry and rebaselines the snapshot, which also leaves the save
            // button disabled.
            this.ResetMembers ( );
        }

        /// <summary>
        /// Responds to visibility changes
        /// </summary>
        /// <param name="sender">Ignored</param>
        /// <param name="e">Ignored</param>
        private void AdminConsoleProductivity_VisibleChanged ( object sender , EventArgs e ) {
            // Works only when the control becomes visible; hiding it does nothing.
            if ( this.Visible ) {
                VacUtility.AdminLogMethodEnter ( "AdminConsoleProductivity_VisibleChanged" );
                VacUtility.AdminLog ( "Size {0}x{1}" , this.Size.Width , this.Size.Height );
                // The layout adjustment happens once, on the first showing. Example: a control 600
                // wide with a 75-wide button gives groups 599 wide and puts the button's left edge
                // at 521, leaving a 4-pixel right margin.
                if ( m_bResizerOnce == false ) {
                    // Stretch the groups to the control's width and align the save button to the right
                    this.grpAddinOfficeControl.Size = new Size ( this.Size.Width - 1 , this.grpAddinOfficeControl.Size.Height);
                    this.grpAddinWindowsControl.Size = new Size ( this.Size.Width -1 , this.grpAddinWindowsControl.Size.Height );
                    this.btnSave.Left = this.Width - this.btnSave.Width -4 ;
                    m_bResizerOnce = true;
                }
                VacUtility.AdminLogMethodExit ( "AdminConsoleProductivity_VisibleChanged" );
            }
        }
        #endregion



        #region InitializeComponent
        /// <summary>
        /// Initialize the WinForms environment
        /// </summary>
        private void InitializeComponent ( ) {
            // The resource manager is keyed on this type, so the ApplyResources calls below read
            // locations, sizes and texts from this control's own resources.
            System.ComponentModel.ComponentResourceManager resources = new ComponentResourceManager(typeof(AdminConsoleProductivity));

            this.grpAddinOfficeControl = new DevExpress.XtraEditors.GroupControl();
            this.chkMsWord = new DevExpress.XtraEditors.CheckEdit();
            this.chkMsPowerPoint = new DevExpress.XtraEditors.CheckEdit();
            this.chkMsOutlook = new DevExpress.XtraEditors.CheckEdit();
            this.chkMsExcel = new DevExpress.XtraEditors.CheckEdit();
            this.grpAddinWindowsControl = new DevExpress.XtraEditors.GroupControl();
            this.chkMsFileExplorer = new DevExpress.XtraEditors.CheckEdit();
            this.btnSave = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.grpAddinOfficeControl)).BeginInit();
            // Layout and initialization are suspended while children are added and configured; the
            // matching EndInit and ResumeLayout calls close them at the end.
            this.grpAddinOfficeControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chkMsWord.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkMsPowerPoint.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkMsOutlook.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkMsExcel.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpAddinWindowsControl)).BeginInit();
            this.grpAddinWindowsControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chkMsFileExplorer.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // grpAddinOfficeControl
            // 
            this.grpAddinOfficeControl.Controls.Add(this.chkMsWord);
            this.grpAddinOfficeControl.Controls.Add(this.chkMsPowerPoint);
            this.grpAddinOfficeControl.Controls.Add(this.chkMsOutlook);
            this.grpAddinOfficeControl.Controls.Add(this.chkMsExcel);
            resources.ApplyResources(this.grpAddinOfficeControl, "grpAddinOfficeControl");
            this.grpAddinOfficeControl.Name = "grpAddinOfficeControl";
            // 
            // chkMsWord
            // 
            resources.ApplyResources(this.chkMsWord, "chkMsWord");
            // This Name is the key shared by the AddInSetting and by the snapshot string. Both
            // read it from the control, so renaming a box here changes both together.
            this.chkMsWord.Name = "chkMsWord";
            this.chkMsWord.Properties.Caption = resources.GetString("chkMsWord.Properties.Caption");
            // The same handler is attached to every box, and Dispose removes it again.
            this.chkMsWord.CheckedChanged += new System.EventHandler(this.CheckEdit_CheckedChanged);
            // 
            // chkMsPowerPoint
            // 
            resources.ApplyResources(this.chkMsPowerPoint, "chkMsPowerPoint");
            this.chkMsPowerPoint.Name = "chkMsPowerPoint";
            this.chkMsPowerPoint.Properties.Caption = resources.GetString("chkMsPowerPoint.Properties.Caption");
            this.chkMsPowerPoint.CheckedChanged += new System.EventHandler(this.CheckEdit_CheckedChanged);
            // 
            // chkMsOutlook
            // 
            resources.ApplyResources(this.chkMsOutlook, "chkMsOutlook");
            this.chkMsOutlook.Name = "chkMsOutlook";
            this.chkMsOutlook.Properties.Caption = resources.GetString("chkMsOutlook.Properties.Caption");
            this.chkMsOutlook.CheckedChanged += new System.EventHandler(this.CheckEdit_CheckedChanged);
            // 
            // chkMsExcel
            // 
            resources.ApplyResources(this.chkMsExcel, "chkMsExcel");
            this.chkMsExcel.Name = "chkMsExcel";
            this.chkMsExcel.Properties.Caption = resources.GetString("chkMsExcel.Properties.Caption");
            this.chkMsExcel.CheckedChanged += new System.EventHandler(this.CheckEdit_CheckedChanged);
            // 
            // grpAddinWindowsControl
            // 
            this.grpAddinWindowsControl.Controls.Add(this.chkMsFileExplorer);
            resources.ApplyResources(this.grpAddinWindowsControl, "grpAddinWindowsControl");
            this.grpAddinWindowsControl.Name = "grpAddinWindowsControl";
            // 
            // chkMsFileExplorer
            // 
            resources.ApplyResources(this.chkMsFileExplorer, "chkMsFileExplorer");
            this.chkMsFileExplorer.Name = "chkMsFileExplorer";
            this.chkMsFileExplorer.Properties.Caption = resources.GetString("chkMsFileExplorer.Properties.Caption");
            this.chkMsFileExplorer.CheckedChanged += new System.EventHandler(this.CheckEdit_CheckedChanged);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // AdminConsoleProductivity
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            // The Add order fixes the order of this.Controls, which in turn fixes the order of
            // entries in GetCheckControlStates.
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.grpAddinWindowsControl);
            this.Controls.Add(this.grpAddinOfficeControl);
            this.Name = "AdminConsoleProductivity";
            // VisibleChanged triggers the one-time stretch of the groups and repositioning of the
            // button.
            this.VisibleChanged += new System.EventHandler(this.AdminConsoleProductivity_VisibleChanged);
            ((System.ComponentModel.ISupportInitialize)(this.grpAddinOfficeControl)).EndInit();
            this.grpAddinOfficeControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.chkMsWord.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkMsPowerPoint.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkMsOutlook.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.chkMsExcel.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpAddinWindowsControl)).EndInit();
            this.grpAddinWindowsControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.chkMsFileExplorer.Properties)).EndInit();
            // Resumes layout without forcing an immediate layout pass.
            this.ResumeLayout(false);

        }
        #endregion



        #region Members

        /// <summary>
        /// Container holding the VrsProductivityAddin state for each application.
        /// </summary>
        private string[] m_CheckStates;

        /// <summary>
        /// Container holding the VrsProductivityAddin state for each application.
        /// </summary>
        private AddInSetting[] m_oAddins;

        /// <summary>
        /// Whether the user control was re-sized 
        /// </summary>
        private bool m_bResizerOnce;

        /// <summary>
        /// Container of components
        /// </summary>
        private System.ComponentModel.IContainer components;

        private DevExpress.XtraEditors.GroupControl grpAddinOfficeControl;
        private DevExpress.XtraEditors.GroupControl grpAddinWindowsControl;
        private DevExpress.XtraEditors.SimpleButton btnSave;
        /// <summary>
        /// The five check boxes; their Name values double as AddInSetting names and as keys in the
        /// snapshot text.
        /// </summary>
        private DevExpress.XtraEditors.CheckEdit chkMsExcel;
        private DevExpress.XtraEditors.CheckEdit chkMsWord;
        private DevExpress.XtraEditors.CheckEdit chkMsPowerPoint;
        private DevExpress.XtraEditors.CheckEdit chkMsOutlook;
        private DevExpress.XtraEditors.CheckEdit chkMsFileExplorer;

        #endregion



        #region Constants
        /// <summary>
        /// Constant denoting the Excel application
        /// </summary>

        readonly string m_strExcelApplication = "Excel";
        /// <summary>
        /// Constant denoting the Outlook application
        /// </summary>
        readonly string m_strOutlookApplication = "Outlook";
        /// <summary>
        /// Constant denoting the PowerPoint application
        /// </summary>
        readonly string m_strPowerPointApplication = "PowerPoint";
        /// <summary>
        /// Constant denoting the Word application
        /// </summary>
        readonly string m_strWordApplication = "Word";

        /// <summary>
        /// Constant denoting the key for the Windows Explorer Addin
        /// </summary>
        readonly string cm_strExplorerAddIn = @"Software\Galtarix\Condor\1.0\Settings\VrsProductivity.Addin";

        /// <summary>
        /// Constant denoting the key for the Microsoft Office applications Addin
        /// </summary>
        readonly string cm_strAddIn = @"Software\Microsoft\Office\{0}\Addins\VrsProductivity.Addin.Connect";

        /// <summary>
        /// Constant denoting the automatic load behavior
        /// </summary>
        readonly int cm_LoadBehaviorEnabled = 3;
        /// <summary>
        /// Constant denoting the manual load behavior
        /// </summary>
        readonly int cm_LoadBehaviorDisabled = 2;

        #endregion



        /// <summary>
        /// container storaging current settings
        /// </summary>
        private string m_strSettings = String.Empty;
    }
}
