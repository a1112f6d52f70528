/*
 * Shows a dialog that either creates a new source on the current scanner or edits the stored
 * properties of an existing one. The constructor picks the mode from sourceName, and
 * simpleButtonOk_Click repeats that check through m_SourceNameGiven, so the two stay in step. In
 * create mode the source-type list is filled from the scanner's driver type, and OK runs
 * ValidSourceName and then DoSourceCreation. In edit mode DisplaySourceProperties reads the stored
 * values through ScannerConfigUtils, and OK writes them back with SaveSourceProperties. The
 * padding choice is kept as a 1-based integer, while the TIFF/JPEG style is translated between
 * radio index and ScannerConstants by SetTiffJpegStyleToUI and GetTiffJpegStyleFromUI.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.Utils;

using GaltarixVRS.Utilities;
using GaltarixVRS.Common;

namespace Galtarix.VRS.Administration.Console.ScannerConfiguration
{
	/// <summary>
    /// Dialog to create a new source or to edit the properties of an existing source.
	/// </summary>
    public class SourceProperties : DevExpress.XtraEditors.XtraForm
	{
		#region Constructors
		/// <summary>
		/// Constructor for dialog box to create new source
		/// </summary>
		public SourceProperties(ConfigureSources cs, string sourceName)
		{
			//
			// Required for Windows Form Designer support
			//
            InitializeComponent();

            // Anchors the name/type table to all four edges so it stretches with the form; set
            // after InitializeComponent so it overrides whatever anchor the designer resources
            // applied.
            this.tableLayoutPanel1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
                | System.Windows.Forms.AnchorStyles.Left
                | System.Windows.Forms.AnchorStyles.Right
                | System.Windows.Forms.AnchorStyles.Top;

            // Shown fires after the form is first displayed, which is where the column widths of
            // tableLayoutPanel1 are fixed.
            this.Shown += new System.EventHandler(SourceProperties_Shown);

            // These super tooltips show through toolTipSourceProperties, whose ToolTipType is set
            // to SuperTip in InitializeComponent.
            this.textSourceName.SetSuperTip(Properties.Resources.SPSourceNameTooltip);
            this.comboBoxSourceType.SetSuperTip(Properties.Resources.SPSourceTypeTooltip);
            this.checkEditShowTwain.SetSuperTip(Properties.Resources.SPShowTwainTooltip);
            this.checkEditWidthAlignment.SetSuperTip(Properties.Resources.SPWidthAlignmentTooltip);
            // The radio group and the spin edit share the same tooltip text.
            this.radioGroupTIFFJPEGStyle.SetSuperTip(Properties.Resources.SPJpegQualityTooltip);
            this.spinEditCompressionQuality.SetSuperTip(Properties.Resources.SPJpegQualityTooltip);
            this.simpleButtonOk.SetSuperTip(Properties.Resources.SPButtonOKTooltip);
            this.simpleButtonCancel.SetSuperTip(Properties.Resources.SPButtonCancelTooltip);
            this.simpleButtonHelp.SetSuperTip(Properties.Resources.SPButtonHelpTooltip);

            // Both fields must be set before the branch below, because AddAllApplicableSourceTypes
            // and DisplaySourceProperties read them.
            m_ConfigureSources = cs;
            m_SourceNameGiven = sourceName;

            // select 8 as the default for width alignment
            this.comboBoxWidthAlignment.SelectedIndex = 0;

            // Null or empty means create mode; simpleButtonOk_Click makes the same test on
            // m_SourceNameGiven, so changing one test without the other would mix the modes.
            if (string.IsNullOrEmpty(sourceName))
            {
                // it's a create source dialog
                this.Text = string.Format(Properties.Resources.UI_CreateSourceFor, m_ConfigureSources.ScannerInfo.Name);
                // Fills and preselects the source-type combo; the name box stays empty for the
                // user to type into.
                AddAllApplicableSourceTypes();
            }
            else
            {
                //Get the current source properties
                this.Text = string.Format(Properties.Resources.UI_SourcePropertiesFor, sourceName);
                // Runs after the default padding index of 0 was set, so the stored padding
                // replaces that default.
                DisplaySourceProperties();
                
                // Name and type are locked in edit mode because SaveSourceProperties identifies
                // the source by the text in textSourceName.
                this.textSourceName.Text = sourceName;
                this.textSourceName.Properties.ReadOnly = true;
                this.comboBoxSourceType.Properties.ReadOnly = true;

            }

            // Only show the TWAIN option for a TWAIN scanner
            if (m_ConfigureSources.ScannerInfo.VrsSupportType != (int)ScannerConfigUtils.ScannerDriverType.TWAIN
                && m_ConfigureSources.ScannerInfo.VrsSupportType != (int)ScannerConfigUtils.ScannerDriverType.INFOLOB)
            {
                // Hiding the checkbox also makes SaveSourceProperties skip the TWAIN call, since
                // that method tests this Visible flag.
                this.checkEditShowTwain.Visible = false;
            }
		}

        /// <summary>
        /// Note, set the column widths AFTER the form has completely loaded.
        /// </summary>
        void SourceProperties_Shown(object sender, EventArgs e)
        {
            // The column styles come from the designer resources applied in InitializeComponent.
            var colStyleCol = this.tableLayoutPanel1.ColumnStyles;

            // With fewer than two column styles nothing is changed and the designer widths stay.
            if (colStyleCol.Count >= 2)
            {
                // Manually make the first column 29% and the second column 71%.
                colStyleCol[0].SizeType = SizeType.Percent;
                // Widths are percentages of the table's width: 29 plus 71 gives the full 100.
                colStyleCol[0].Width = 29;

                colStyleCol[1].SizeType = SizeType.Percent;
                colStyleCol[1].Width = 71;
            }
        }
        #endregion

        #region Properties

        /// <summary>
        /// Becomes true only in DoSourceCreation after the create call returned 0; it stays false
        /// in edit mode, on cancel and when creation fails.
        /// </summary>
        public bool NewSourceCreated
        {
            get { return m_NewSourceCreated; }
        }

        public string SourceName
        {
            get
            {
                // Reads the text box directly; after a successful ValidSourceName it holds the
                // trimmed name.
                return this.textSourceName.Text;
            }
        }

        /// <summary>
        /// Source type we want
        /// </summary>
        public string SourceType
        {
            get
            {
                // Returns the display string, not the integer code; DoSourceCreation converts it
                // with SourceTypeString2Int.
                return this.comboBoxSourceType.Text;
            }
        }

        private bool SupportTypeIsTwain
        {
            get
            {
                // TWAIN and INFOLOB drivers both count as TWAIN here, matching the constructor's
                // test for showing checkEditShowTwain.
                return (m_ConfigureSources.ScannerInfo.VrsSupportType == (int)ScannerConfigUtils.ScannerDriverType.TWAIN
                    || m_ConfigureSources.ScannerInfo.VrsSupportType == (int)ScannerConfigUtils.ScannerDriverType.INFOLOB);
            }
        }
        #endregion

        #region Logic
        /// <summary>
        /// Add appropriate "SourceType"s for this <ScannerInfo>
        /// </summary>
        void AddAllApplicableSourceTypes()
        {
            string sourceTypeToShow;

            // For each driver type the first entry added is also made the selected text, and any
            // later entries are only offered. A driver type with no case leaves the combo empty.
            // Example: an ISIS scanner gets two entries, ISIS and ISIS_QC_LATER, with ISIS
            // selected.
            switch (m_ConfigureSources.ScannerInfo.VrsSupportType)
            {
                case (int)ScannerConfigUtils.ScannerDriverType.SANE: //SANE
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.SANE);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    this.comboBoxSourceType.Text = sourceTypeToShow;

                    // The remaining SANE entries are added without changing the selection.
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.VRS_QC_NOW);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.VRS_QC_LATER);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.SANE_SCAN_LOG_FILE);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                break;
                
                case (int)ScannerConfigUtils.ScannerDriverType.TWAIN: //TWAIN
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.TWAIN);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    this.comboBoxSourceType.Text = sourceTypeToShow;

                    // The extra TWAIN entries are offered but not selected.
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.TWAINEXTERN);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.TWAIN_QC_LATER);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.TWAIN_QC_NOW);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                break;

                case (int)ScannerConfigUtils.ScannerDriverType.ISIS: //ISIS
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.ISIS);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    this.comboBoxSourceType.Text = sourceTypeToShow;
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.ISIS_QC_LATER);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                break;

                case (int)ScannerConfigUtils.ScannerDriverType.INFOLOB: //INFOLOB
                    // INFOLOB scanners are offered the TWAIN source types, but only TWAIN and
                    // TWAINEXTERN.
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.TWAIN);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    this.comboBoxSourceType.Text = sourceTypeToShow;

                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.TWAINEXTERN);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                break;

                // Only one choice exists here, so the combo has a single entry.
                case (int)ScannerConfigUtils.ScannerDriverType.NO_HARDWARE_DRIVER: //NO_HARDWARE_DRIVER
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.VRS_QC_LATER);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    this.comboBoxSourceType.Text = sourceTypeToShow;
                break;

                case (int)ScannerConfigUtils.ScannerDriverType.SCSI: //SCSI
                    // SCSI scanners default to VRS_QC_NOW and may alternatively pick
                    // SANE_SCAN_LOG_FILE.
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.VRS_QC_NOW);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    this.comboBoxSourceType.Text = sourceTypeToShow;

                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.SANE_SCAN_LOG_FILE);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                break;

                case (int)ScannerConfigUtils.ScannerDriverType.X100: //X100
                    // X100 scanners default to X100, with X100_SCAN_LOG_FILE as the alternative.
                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.X100);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                    this.comboBoxSourceType.Text = sourceTypeToShow;

                    sourceTypeToShow = m_ConfigureSources.SourceTypeInt2String((int)ScannerConfigUtils.SourceType.X100_SCAN_LOG_FILE);
                    comboBoxSourceType.Properties.Items.Add(sourceTypeToShow);
                break;
            } // switch
        } // AddAllApplicableSourceTypes

        /// <summary>
        /// Display existing source properties using
        /// <ScannerConfigUtils.ScannerConfig_GetSourceProperties>
        /// </summary>
        void DisplaySourceProperties()
        {
            int sourceType;
            int widthAlignment;
            int pad;
            int compressionQuality;
            int tiffJpegStyle;

            ScannerData.ScannerInfo scanner = m_ConfigureSources.ScannerInfo;
            // Fills all five values for the named scanner and source through out parameters; a
            // nonzero return is an error code.
            int retVal = ScannerConfigUtils.ScannerConfig_GetSourceProperties(
                scanner.Name, 
                m_SourceNameGiven, 
                out sourceType,
                out widthAlignment,
                out pad,
                out compressionQuality,
                out tiffJpegStyle);

            if ( 0 != retVal )
            {
                // The code is shown to the user, and the method then carries on filling the
                // controls from the out values.
                MessageBox.Show(string.Format(Properties.Resources.Error_RetrieveSourceProperties, retVal.ToString()),
                                    Properties.Resources.DialogTitle_DeleteSource,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Stop);
            }

            // Only the stored type is added, so the read-only combo holds exactly one entry in
            // edit mode.
            string t = m_ConfigureSources.SourceTypeInt2String(sourceType);
            comboBoxSourceType.Properties.Items.Add(t);
            this.comboBoxSourceType.Text = t;

            // A stored value of 1 means alignment is on; any other value leaves the box unchecked.
            this.checkEditWidthAlignment.Checked = (widthAlignment == 1);
            // Padding is stored 1-based and the combo is 0-based. Example: pad 2 selects index 1,
            // which the tooltip handler labels 16, and SaveSourceProperties writes index 1 + 1 = 2
            // back. A pad of 0 gives index -1, which the tooltip handler ignores.
            this.comboBoxWidthAlignment.SelectedIndex = pad - 1;

            //Display the transfer formatting
            SetTiffJpegStyleToUI(tiffJpegStyle);
            // The spin edit is limited to a maximum of 100 in InitializeComponent.
            this.spinEditCompressionQuality.Value = compressionQuality;

            //Twain
            int showUI;
            // The show-TWAIN flag is read per driver, not per source, and the checkbox only
            // changes when that read returns 0.
            if(SupportTypeIsTwain)
            {
                if (ScannerConfigUtils.ScannerConfig_GetSourceProperty_TwainSourceEnable(scanner.Driver, out showUI) == 0)
                {
                    checkEditShowTwain.Checked = (showUI == 1);
                }
            }
        } // DisplaySourceProperties

        /// <summary>
        /// Maps a stored style to the radio index: TIFF to 2, JPEG_JFIF to 1, and JPEG_TIFFW or any
        /// unknown value to 0.
        /// </summary>
        private void SetTiffJpegStyleToUI(int nTIFF_JPEG_Style)
        {
            switch(nTIFF_JPEG_Style)
            {
                case (int) ScannerData.ScannerConstants.TIFF:
                    radioGroupTIFFJPEGStyle.SelectedIndex = 2; //TIFF
                    break;
                case (int) ScannerData.ScannerConstants.JPEG_JFIF:
                    radioGroupTIFFJPEGStyle.SelectedIndex = 1; //JFIF - JPEG
                    break;
                case (int) ScannerData.ScannerConstants.JPEG_TIFFW:
                default:
                    radioGroupTIFFJPEGStyle.SelectedIndex = 0; //TIFF-JPEG
                    break;
            }
        }

        /// <summary>
        /// Returns the ScannerConstants value defined in ScannerData for TIFF_JPEG_STYLE based on the UI
        /// </summary>
        private int GetTiffJpegStyleFromUI()
        {
            // This is the inverse of SetTiffJpegStyleToUI. Index 0, -1 or any other value gives
            // JPEG_TIFFW, so an unknown stored style is written back as JPEG_TIFFW on save.
            switch(radioGroupTIFFJPEGStyle.SelectedIndex)
            {
                case 2: //TIFF
                    return (int) ScannerData.ScannerConstants.TIFF;
                case 1: //JPEG-JFIF
                    return (int) ScannerData.ScannerConstants.JPEG_JFIF;
                case 0: //TIFF-JPEG
                default:
                    return (int) ScannerData.ScannerConstants.JPEG_TIFFW;
            }
        }

        /// <summary>
        /// Check to see if user typed in a valid source name
        /// </summary>
        bool ValidSourceName()
        {
            // validate Source Name
			// Not allowing a source name to start or end with a blank character.
			// refer to the VrsScanDialog, where when a source is getting created and set as
			// the default, the leading and trailing white space is removed from the source name.
			// This causes the scanner name and the source name mapping to break when the source
			// name has white space in it. 
			// Due to this we are restricting the source name to not have a white space 
			// at the start or at the end.
			string sourceName = textSourceName.Text.Trim();

            // Because of the Trim above, a name made only of blanks counts as empty here.
            if ( string.IsNullOrEmpty(sourceName) )
            {
                MessageBox.Show(Properties.Resources.Error_BlankSourceName,
                                Properties.Resources.DialogTitle_InvalidSourceName,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Stop);
                return false;
            }

            //Make sure source name isn't "VRS QC Later"
            if ( sourceName.Equals("VRS QC Later") )    // "VRS QC Later" is reserved!!!
            {
                // Reached only on an exact, case-sensitive match after trimming.
                MessageBox.Show(string.Format(Properties.Resources.Error_CannotUseSourceName, "VRS QC Later"),
                                Properties.Resources.DialogTitle_InvalidSourceName,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Stop);
                return false;
            }

            //Characters not allowed: '[', ']', '|', '=', ';'
            if ( sourceName.IndexOfAny(new char[]{'[', ']', '|', '=', ';'}) != -1 )
            {
                // Catches any one of the five listed characters anywhere in the trimmed name.
                MessageBox.Show(Properties.Resources.Error_InvalidCharsInSourceName,
                            Properties.Resources.DialogTitle_InvalidSourceName,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Stop);
                return false;
            }

            // Capacity and maximum capacity are both 100, and 100 is also the size passed to the
            // lookup, which writes into this buffer the name of the scanner that already has the
            // source.
            StringBuilder scanner = new StringBuilder(100, 100);
            //check to make sure source doesn't already exist...
            int vrsRetVal = ScannerConfigUtils.ScannerConfig_SourceExists(sourceName, scanner, 100);
            // Only a return of 1 rejects the name; 0 or any other code lets validation continue.
            if(1 == vrsRetVal) //Source already exists
            {
                string strSrc = "";
                // When a scanner name came back, the message names that device; otherwise the
                // generic duplicate message is used.
                if(scanner.Length > 0) strSrc = scanner.ToString(0, scanner.Length);
                MessageBox.Show(
                            (scanner.Length > 0) ? string.Format(Properties.Resources.Error_SourceExistsDevice, strSrc) : Properties.Resources.Error_SourceExists, 
                            Properties.Resources.DialogTitle_DuplicateSourceName,
                            MessageBoxButtons.OK, 
                            MessageBoxIcon.Stop);

                return false;
            }

            //delete leading and trailing blanks from source name
            this.textSourceName.Text = sourceName;
            // The trimmed name was written back into the text box just before this, so
            // DoSourceCreation and SourceName use it without blanks.
            return true;
        }

        private void DoSourceCreation()
        {
            ScannerData.ScannerInfo scanner = m_ConfigureSources.ScannerInfo;

            // Convert the string representation of the source type into
            // an int representation, which is the required format of
            // ScannerConfig_CreateSource.

            int iSourceType = m_ConfigureSources.SourceTypeString2Int ( comboBoxSourceType.Text );

            // The certified flag goes in as 1 or 0, and the source type as the integer converted
            // above.
            int vrsRetVal = ScannerConfigUtils.ScannerConfig_CreateSource(scanner.Name,
                                            textSourceName.Text,
                                            scanner.Driver,
                                            iSourceType,
                                            scanner.VRSCertified ? 1 : 0);
            if(vrsRetVal == 0)
            {
                // Extra properties are written only when any control differs from the defaults:
                // alignment unchecked, padding index 0, style JPEG_TIFFW and quality 82. Example:
                // changing only the quality to 90 makes this call, while leaving all four
                // untouched skips it.
                if(checkEditWidthAlignment.Checked || comboBoxWidthAlignment.SelectedIndex != 0 ||
                    GetTiffJpegStyleFromUI() != (int) ScannerData.ScannerConstants.JPEG_TIFFW ||
                    spinEditCompressionQuality.Value != (decimal) 82) // Any setting other than the default
                {
                    vrsRetVal = ScannerConfigUtils.ScannerConfig_SetSourceProperties(
                                scanner.Name,
                                textSourceName.Text,
                                checkEditWidthAlignment.Checked ? 1 : 0,
                                comboBoxWidthAlignment.SelectedIndex + 1,
                                (int) spinEditCompressionQuality.Value,
                                GetTiffJpegStyleFromUI());
                }
                //Twain
                if(SupportTypeIsTwain)
                {
                    // Only a checked box triggers the call, so the value passed here is always 1.
                    if(checkEditShowTwain.Checked)
                        ScannerConfigUtils.ScannerConfig_SetSourceProperty_TwainSourceEnable(scanner.Driver, checkEditShowTwain.Checked ? 1 : 0 );
                }
                // DialogResult and m_NewSourceCreated are set before Close so the caller sees both
                // after ShowDialog returns.
                this.DialogResult = DialogResult.OK;
                m_NewSourceCreated = true;
                Close();
            }
            else
            {
                // The error text includes the code returned by the create call.
                MessageBox.Show(string.Format(Properties.Resources.Error_CreateSource, vrsRetVal.ToString()),
                                Properties.Resources.DialogTitle_ConfigurationError,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Stop);
            }
        }

        /// <summary>
        /// Save the source properties using
        /// <ScannerConfigUtils.ScannerConfig_SetSourceProperties>
        /// </summary>
        void SaveSourceProperties()
        {
            ScannerData.ScannerInfo scanner = m_ConfigureSources.ScannerInfo;
            // Edit mode writes all settings every time, unlike creation, which skips them when
            // they are all at their defaults.
            int vrsRetVal = ScannerConfigUtils.ScannerConfig_SetSourceProperties(
                scanner.Name,
                textSourceName.Text,
                checkEditWidthAlignment.Checked ? 1 : 0,
                comboBoxWidthAlignment.SelectedIndex + 1,
                (int) spinEditCompressionQuality.Value,
                GetTiffJpegStyleFromUI());

            int vrsTwainRetVal = 0;
            // The checkbox is visible only for TWAIN and INFOLOB scanners, as set in the
            // constructor.
            if (this.checkEditShowTwain.Visible)
            {
                vrsTwainRetVal = ScannerConfigUtils.ScannerConfig_SetSourceProperty_TwainSourceEnable(
                                        scanner.Driver, 
                                        this.checkEditShowTwain.Checked ? 1 : 0);
            }

            if ( 0 != vrsRetVal || 0 != vrsTwainRetVal)
            {
                // A single message is shown: the properties error code when it is nonzero,
                // otherwise the TWAIN code.
                MessageBox.Show(string.Format(Properties.Resources.Error_SaveSourceProperties, ((0 != vrsRetVal) ? vrsRetVal.ToString() : vrsTwainRetVal.ToString())),
                                Properties.Resources.DialogTitle_ConfigurationError,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Stop);

            }

            // The dialog closes with OK even after an error message.
            this.DialogResult = DialogResult.OK;
            Close();
        }
        #endregion

        #region UI
        /// <summary>
        /// Click the "Save" button (on source name properties popup)
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void simpleButtonOk_Click(object sender, EventArgs e)
        {
            // Same mode test as in the constructor; an empty given name means the dialog is
            // creating a source.
            if(string.IsNullOrEmpty(m_SourceNameGiven))
            {
                //Validate source name first
                if(!ValidSourceName())
                {
                    // The OK button's designer DialogResult is OK, which would close a modal
                    // dialog after this handler; resetting it to None keeps the form open so the
                    // name can be corrected.
                    DialogResult = DialogResult.None;  // don't close dialog yet
                    return;
                }
                //Try to create new source
                DoSourceCreation();
            }
            else
            {
                //save source properties
                SaveSourceProperties();
            }
        }

        /// <summary>
        /// Click the "Cancel" button (on source properties dialog box)
        /// </summary>
        void simpleButtonCancel_Click(object sender, EventArgs e)
        {
            // The Cancel button's DialogResult is Cancel, so the caller gets Cancel and
            // NewSourceCreated stays false.
            Close();
        }

        private void checkEditWidthAlignment_CheckedChanged(object sender, EventArgs e)
        {
            // The padding combo starts read-only in the designer and becomes editable only while
            // alignment is checked; setting Checked in DisplaySourceProperties also runs this when
            // the value changes.
            this.comboBoxWidthAlignment.Properties.ReadOnly = ! this.checkEditWidthAlignment.Checked;
        }

        private void simpleButtonHelp_Click(object sender, EventArgs e)
        {
            // Help is available only when a ConfigureSources object was passed to the constructor.
            if (null != m_ConfigureSources)
            {
                // Show the help for the current dialog box
                m_ConfigureSources.ScannerConfiguration.ShowScannerConfigurationHelp("SourceProperties");
            }
            else
            {
                MessageBox.Show(Properties.Resources.DialogTitle_Error,
                                Properties.Resources.Error_NoHelp,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Stop);
            }
        }

        private void SourceProperties_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            // This is to prevent multiple pop ups because F1 (help) behaviour is programmed already
            // However for clicking on the "?" button no behavior is defined, so it behave the same like F1
            // Right clicking on cursor will cause multiple text document windows to appear
            simpleButtonHelp_Click(sender, hlpevent);
            // Marking the event handled stops the default help processing from opening another
            // window.
            hlpevent.Handled = true;
        }

        private void comboBoxWidthAlignment_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedIndex is -1 when nothing is selected, in which case the tooltip is left
            // unchanged.
            if(this.comboBoxWidthAlignment.SelectedIndex > -1)
            {
                // super tooltip causes flickering of the combo box
                // when the mouse cursor exits from the control. 
                // User reported that tooltip inside width aligment 
                // changes after scanner config open save/cancel. because its same 
                // set again for another sources
                DevExpress.Utils.SuperToolTip superToolTip = new DevExpress.Utils.SuperToolTip();
                DevExpress.Utils.ToolTipItem tooltipItem = new DevExpress.Utils.ToolTipItem();

                // Index 0 is labeled 8 and any other index 16, matching the 1-based pad values 1
                // and 2.
                string bytesPad = this.comboBoxWidthAlignment.SelectedIndex == 0 ? "8" : "16";

                tooltipItem.Text = string.Format(Properties.Resources.Tooltip_PadWidth, bytesPad);

                superToolTip.Items.Add(tooltipItem);
                // A new tooltip object is built on each change, so the text always reflects the
                // current index; the constructor's SelectedIndex = 0 sets the first one.
                this.comboBoxWidthAlignment.SuperTip = superToolTip;
            }
        }
        #endregion

        #region Dispose & Generated Code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Managed components are released only when disposing is true, that is, on an explicit
            // Dispose call.
            if( disposing )
            {
                if(components != null)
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
            this.components = new System.ComponentModel.Container();

            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SourceProperties));
            this.toolTipSourceProperties = new DevExpress.Utils.ToolTipController(this.components);
            this.labelSourceName = new DevExpress.XtraEditors.LabelControl();
            this.labelSourceType = new DevExpress.XtraEditors.LabelControl();
            this.textSourceName = new DevExpress.XtraEditors.TextEdit();
            this.comboBoxSourceType = new DevExpress.XtraEditors.ComboBoxEdit();
            this.checkEditShowTwain = new DevExpress.XtraEditors.CheckEdit();
            this.simpleButtonOk = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonCancel = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonHelp = new DevExpress.XtraEditors.SimpleButton();
            this.groupControlFormatting = new DevExpress.XtraEditors.GroupControl();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.labelCompressionQuality = new DevExpress.XtraEditors.LabelControl();
            this.radioGroupTIFFJPEGStyle = new DevExpress.XtraEditors.RadioGroup();
            this.spinEditCompressionQuality = new DevExpress.XtraEditors.SpinEdit();
            this.labelTIFFJPEGStyle = new DevExpress.XtraEditors.LabelControl();
            this.comboBoxWidthAlignment = new DevExpress.XtraEditors.ComboBoxEdit();
            this.checkEditWidthAlignment = new DevExpress.XtraEditors.CheckEdit();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.textSourceName.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxSourceType.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkEditShowTwain.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControlFormatting)).BeginInit();
            this.groupControlFormatting.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.radioGroupTIFFJPEGStyle.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEditCompressionQuality.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxWidthAlignment.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkEditWidthAlignment.Properties)).BeginInit();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolTipSourceProperties
            // 
            this.toolTipSourceProperties.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
            // 
            // labelSourceName
            // 
            resources.ApplyResources(this.labelSourceName, "labelSourceName");
            this.labelSourceName.Name = "labelSourceName";
            // 
            // labelSourceType
            // 
            resources.ApplyResources(this.labelSourceType, "labelSourceType");
            this.labelSourceType.Name = "labelSourceType";
            // 
            // textSourceName
            // 
            resources.ApplyResources(this.textSourceName, "textSourceName");
            this.textSourceName.Name = "textSourceName";
            this.textSourceName.Properties.MaxLength = 78;
            this.textSourceName.ToolTipController = this.toolTipSourceProperties;
            // 
            // comboBoxSourceType
            // 
            resources.ApplyResources(this.comboBoxSourceType, "comboBoxSourceType");
            this.comboBoxSourceType.Name = "comboBoxSourceType";
            this.comboBoxSourceType.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("comboBoxSourceType.Properties.Buttons"))))});
            this.comboBoxSourceType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.comboBoxSourceType.ToolTipController = this.toolTipSourceProperties;
            // 
            // checkEditShowTwain
            // 
            resources.ApplyResources(this.checkEditShowTwain, "checkEditShowTwain");
            this.checkEditShowTwain.Name = "checkEditShowTwain";
            this.checkEditShowTwain.Properties.Caption = resources.GetString("checkEditShowTwain.Properties.Caption");
            this.checkEditShowTwain.ToolTipController = this.toolTipSourceProperties;
            // 
            // simpleButtonOk
            // 
            this.simpleButtonOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.simpleButtonOk, "simpleButtonOk");
            this.simpleButtonOk.Name = "simpleButtonOk";
            this.simpleButtonOk.Click += new System.EventHandler(this.simpleButtonOk_Click);
            // 
            // simpleButtonCancel
            // 
            this.simpleButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.simpleButtonCancel, "simpleButtonCancel");
            this.simpleButtonCancel.Name = "simpleButtonCancel";
            this.simpleButtonCancel.Click += new System.EventHandler(this.simpleButtonCancel_Click);
            // 
            // simpleButtonHelp
            // 
            resources.ApplyResources(this.simpleButtonHelp, "simpleButtonHelp");
            this.simpleButtonHelp.Name = "simpleButtonHelp";
            this.simpleButtonHelp.Click += new System.EventHandler(this.simpleButtonHelp_Click);
            // 
            // groupControlFormatting
            // 
            this.groupControlFormatting.Controls.Add(this.tableLayoutPanel2);
            this.groupControlFormatting.Controls.Add(this.comboBoxWidthAlignment);
            this.groupControlFormatting.Controls.Add(this.checkEditWidthAlignment);
            resources.ApplyResources(this.groupControlFormatting, "groupControlFormatting");
            this.groupControlFormatting.Name = "groupControlFormatting";
            // 
            // tableLayoutPanel2
            // 
            resources.ApplyResources(this.tableLayoutPanel2, "tableLayoutPanel2");
            this.tableLayoutPanel2.Controls.Add(this.labelCompressionQuality, 1, 0);
            this.tableLayoutPanel2.Controls.Add(this.radioGroupTIFFJPEGStyle, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this.spinEditCompressionQuality, 1, 1);
            this.tableLayoutPanel2.Controls.Add(this.labelTIFFJPEGStyle, 0, 0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            // 
            // labelCompressionQuality
            // 
            resources.ApplyResources(this.labelCompressionQuality, "labelCompressionQuality");
            this.labelCompressionQuality.Name = "labelCompressionQuality";
            // 
            // radioGroupTIFFJPEGStyle
            // 
            resources.ApplyResources(this.radioGroupTIFFJPEGStyle, "radioGroupTIFFJPEGStyle");
            this.radioGroupTIFFJPEGStyle.Name = "radioGroupTIFFJPEGStyle";
            this.radioGroupTIFFJPEGStyle.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.radioGroupTIFFJPEGStyle.Properties.Appearance.Options.UseBackColor = true;
            this.radioGroupTIFFJPEGStyle.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.radioGroupTIFFJPEGStyle.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
            new DevExpress.XtraEditors.Controls.RadioGroupItem(((object)(resources.GetObject("radioGroupTIFFJPEGStyle.Properties.Items"))), resources.GetString("radioGroupTIFFJPEGStyle.Properties.Items1")),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(((object)(resources.GetObject("radioGroupTIFFJPEGStyle.Properties.Items2"))), resources.GetString("radioGroupTIFFJPEGStyle.Properties.Items3")),
            new DevExpress.XtraEditors.Controls.RadioGroupItem(((object)(resources.GetObject("radioGroupTIFFJPEGStyle.Properties.Items4"))), resources.GetString("radioGroupTIFFJPEGStyle.Properties.Items5"))});
            this.radioGroupTIFFJPEGStyle.ToolTipController = this.toolTipSourceProperties;
            // 
            // spinEditCompressionQuality
            // 
            resources.ApplyResources(this.spinEditCompressionQuality, "spinEditCompressionQuality");
            this.spinEditCompressionQuality.Name = "spinEditCompressionQuality";
            this.spinEditCompressionQuality.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.spinEditCompressionQuality.Properties.IsFloatValue = false;
            this.spinEditCompressionQuality.Properties.Mask.EditMask = resources.GetString("spinEditCompressionQuality.Properties.Mask.EditMask");
            this.spinEditCompressionQuality.Properties.MaxLength = 3;
            this.spinEditCompressionQuality.Properties.MaxValue = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.spinEditCompressionQuality.ToolTipController = this.toolTipSourceProperties;
            // 
            // labelTIFFJPEGStyle
            // 
            resources.ApplyResources(this.labelTIFFJPEGStyle, "labelTIFFJPEGStyle");
            this.labelTIFFJPEGStyle.Name = "labelTIFFJPEGStyle";
            // 
            // comboBoxWidthAlignment
            // 
            resources.ApplyResources(this.comboBoxWidthAlignment, "comboBoxWidthAlignment");
            this.comboBoxWidthAlignment.Name = "comboBoxWidthAlignment";
            this.comboBoxWidthAlignment.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("comboBoxWidthAlignment.Properties.Buttons"))))});
            this.comboBoxWidthAlignment.Properties.Items.AddRange(new object[] {
            resources.GetString("comboBoxWidthAlignment.Properties.Items"),
            resources.GetString("comboBoxWidthAlignment.Properties.Items1")});
            this.comboBoxWidthAlignment.Properties.ReadOnly = true;
            this.comboBoxWidthAlignment.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.comboBoxWidthAlignment.ToolTipController = this.toolTipSourceProperties;
            this.comboBoxWidthAlignment.SelectedIndexChanged += new System.EventHandler(this.comboBoxWidthAlignment_SelectedIndexChanged);
            // 
            // checkEditWidthAlignment
            // 
            resources.ApplyResources(this.checkEditWidthAlignment, "checkEditWidthAlignment");
            this.checkEditWidthAlignment.Name = "checkEditWidthAlignment";
            this.checkEditWidthAlignment.Properties.Caption = resources.GetString("checkEditWidthAlignment.Properties.Caption");
            this.checkEditWidthAlignment.ToolTipController = this.toolTipSourceProperties;
            this.checkEditWidthAlignment.CheckedChanged += new System.EventHandler(this.checkEditWidthAlignment_CheckedChanged);
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.labelSourceName, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelSourceType, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.textSourceName, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxSourceType, 1, 1);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // SourceProperties
            // 
            this.AcceptButton = this.simpleButtonOk;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.simpleButtonCancel;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.groupControlFormatting);
            this.Controls.Add(this.simpleButtonHelp);
            this.Controls.Add(this.simpleButtonCancel);
            this.Controls.Add(this.simpleButtonOk);
            this.Controls.Add(this.checkEditShowTwain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SourceProperties";
            this.ShowInTaskbar = false;
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.SourceProperties_HelpRequested);
            ((System.ComponentModel.ISupportInitialize)(this.textSourceName.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxSourceType.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkEditShowTwain.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControlFormatting)).EndInit();
            this.groupControlFormatting.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.radioGroupTIFFJPEGStyle.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEditCompressionQuality.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxWidthAlignment.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkEditWidthAlignment.Properties)).EndInit();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion
        #endregion

        #region UI Variables
        // Required designer variable.
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Shared tooltip controller; each editor that shows a super tooltip points its
        /// ToolTipController at it.
        /// </summary>
        private DevExpress.Utils.ToolTipController toolTipSourceProperties;
        private DevExpress.XtraEditors.LabelControl labelSourceName;
        private DevExpress.XtraEditors.LabelControl labelSourceType;
        private DevExpress.XtraEditors.TextEdit textSourceName;
        private DevExpress.XtraEditors.ComboBoxEdit comboBoxSourceType;
        private DevExpress.XtraEditors.CheckEdit checkEditShowTwain;
        private DevExpress.XtraEditors.SimpleButton simpleButtonOk;
        private DevExpress.XtraEditors.SimpleButton simpleButtonCancel;
        private DevExpress.XtraEditors.SimpleButton simpleButtonHelp;
        private DevExpress.XtraEditors.GroupControl groupControlFormatting;
        private DevExpress.XtraEditors.CheckEdit checkEditWidthAlignment;
        private DevExpress.XtraEditors.ComboBoxEdit comboBoxWidthAlignment;
        private DevExpress.XtraEditors.LabelControl labelTIFFJPEGStyle;
        private DevExpress.XtraEditors.LabelControl labelCompressionQuality;
        private DevExpress.XtraEditors.SpinEdit spinEditCompressionQuality;
        private DevExpress.XtraEditors.RadioGroup radioGroupTIFFJPEGStyle;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        #endregion

        #region Members

        /// <summary>
        /// Supplies the scanner info, the conversions between source-type strings and integers, and
        /// the help entry point.
        /// </summary>
        ConfigureSources m_ConfigureSources;
        /// <summary>
        /// Read through NewSourceCreated and set only after a successful creation.
        /// </summary>
        bool m_NewSourceCreated;
        /// <summary>
        /// Overwritten by the constructor; an empty or null value selects create mode in both the
        /// constructor and simpleButtonOk_Click.
        /// </summary>
        string m_SourceNameGiven = string.Empty;

        #endregion

    } // SourceProperties
}
