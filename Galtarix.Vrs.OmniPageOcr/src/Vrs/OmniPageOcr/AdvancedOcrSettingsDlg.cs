/*
 * Dialog that lets a user view and edit the IOcrEngineSettings object held in Settings. The
 * constructor fills the performance and text type radio groups. The Load handler fills the
 * rotation and resolution enhancement combo boxes and selects the entries held in Settings.
 * Clicking OK writes the chosen entries back into that same object. The caller must assign
 * Settings before the form is shown, because the save step reads it without a null check. Pressing
 * F1 opens this dialog's help topic.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.Vrs.OmniPageOcr.Properties;
using Galtarix.Vrs.Ocr;
using Galtarix.Vrs.Utilities;

namespace Galtarix.Vrs.OmniPageOcr
{
    public partial class AdvancedOcrSettingsDlg : XtraForm
    {
        // Fields
        private OcrHelpManager m_oOcrHelpManager;

        // Calling Dispose removes previously items from RadioGroup controls. So, if dialog wasn't
        // created again then radio buttons wouldn't have items
        private bool m_bDisposed;

        // Constructors
        public AdvancedOcrSettingsDlg()
            : base()
        {
            // InitializeComponent must run first so that both radio groups exist before their item
            // lists are rebuilt below.
            this.InitializeComponent();

            // The help manager is fetched once here and reused by the HelpRequested handler.
            m_oOcrHelpManager = OcrHelpManager.GetInstance();

            DevExpress.XtraEditors.Controls.RadioGroupItemCollection oItems = null;

            try
            {
                // The list is cleared and then refilled so it holds exactly three entries, each
                // with its EnginePerformance value and a localized caption. BeginUpdate and
                // EndUpdate batch the change, and EndUpdate sits in finally so the list is
                // reopened even if AddRange throws.
                oItems = this.rdoGroupPerformance.Properties.Items;
                if (oItems != null)
                {
                    oItems.BeginUpdate();
                    oItems.Clear();
                    oItems.AddRange(
                        new DevExpress.XtraEditors.Controls.RadioGroupItem[]
                        {
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)EnginePerformance.FAST, Galtarix.Vrs.OmniPageOcr.Properties.Resources.PA_MAX_PERFORMANCE, true),
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)EnginePerformance.BALANCED, Galtarix.Vrs.OmniPageOcr.Properties.Resources.PA_BALANCE_ACCURACY_PERFORMANCE, true),
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)EnginePerformance.ACCURATE, Galtarix.Vrs.OmniPageOcr.Properties.Resources.PA_MAX_ACCURACY, true)
                        });
                }
            }
            finally
            {
                if (oItems != null) oItems.EndUpdate();
            }

            try
            {
                // The text type list gets eight items in a fixed order. The order matters because
                // Load and SaveSettingsDlgData exchange this setting as a position and not as an
                // item value. For example, a stored TextType of 2 selects the third item, TT_CMC7.
                oItems = this.rdoGroupTextType.Properties.Items;
                if (oItems != null)
                {
                    oItems.BeginUpdate();
                    oItems.Clear();
                    oItems.AddRange(
                        new DevExpress.XtraEditors.Controls.RadioGroupItem[]
                        {
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)TextType.TT_Auto, Galtarix.Vrs.OmniPageOcr.Properties.Resources.TT_AUTOMATIC, true),
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)TextType.TT_HandPrint, Galtarix.Vrs.OmniPageOcr.Properties.Resources.TT_HANDPRINT, true),
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)TextType.TT_CMC7, Galtarix.Vrs.OmniPageOcr.Properties.Resources.TT_CMC7, true),
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)TextType.TT_E13B, Galtarix.Vrs.OmniPageOcr.Properties.Resources.TT_E13B, true),
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)TextType.TT_MachinePrint, Galtarix.Vrs.OmniPageOcr.Properties.Resources.TT_MACHINEPRINT, true),
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)TextType.TT_Matrix, Galtarix.Vrs.OmniPageOcr.Properties.Resources.TT_MATRIX, true),
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)TextType.TT_OCRA, Galtarix.Vrs.OmniPageOcr.Properties.Resources.TT_OCRA, true),
                            new DevExpress.XtraEditors.Controls.RadioGroupItem((int)TextType.TT_OCRB, Galtarix.Vrs.OmniPageOcr.Properties.Resources.TT_OCRB, true)
                        });
                }
            }
            finally
            {
                // oItems was reassigned to the text type list above, so this ends that list's
                // update and not the performance list's.
                if (oItems != null) oItems.EndUpdate();
            }
        }

        // Properties

        public IOcrEngineSettings Settings
        { get; set; }

        // Methods
        protected override void Dispose(bool disposing)
        {
            // A second call returns at once, so the handlers are removed and the base form is
            // disposed only once.
            if (m_bDisposed) return;

            if (disposing && (components != null))
            {
                components.Dispose();
            }

            // The handlers wired in InitializeComponent are detached before the base dispose.
            this.btnOK.Click -= new EventHandler(this.btnOK_Click);
            this.Load -= new EventHandler(this.AdvancedOcrSettingsDlg_Load);
            this.HelpRequested -= new HelpEventHandler(this.AdvancedOcrSettingsDlg_HelpRequested);

            base.Dispose(disposing);

            m_bDisposed = true;
        }

        /// <summary>
        /// Runs when the form loads. It restores the four settings into the controls, building the
        /// combo box entries at that point.
        /// </summary>
        private void AdvancedOcrSettingsDlg_Load(object sender, EventArgs e)
        {
            // With no Settings assigned, nothing is selected and both combo boxes stay empty,
            // since they are filled only inside this block.
            if (this.Settings != null)
            {
                // Performance
                this.rdoGroupPerformance.SelectedIndex = this.Settings.EnginePerformance;

                // Image rotation
                {
                    // Rotation entries carry IntValue 0 to 4 in list order, with 0 for automatic
                    // rotation. The stored ImageRotation is passed to SelectComboEditItem to pick
                    // the current entry.
                    var oItem = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.ROTATION_AUTO,
                        IntValue = 0
                    };

                    var oItem0 = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.ROTATION_0,
                        IntValue = 1
                    };

                    var oItem90 = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.ROTATION_90,
                        IntValue = 2
                    };

                    var oItem180 = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.ROTATION_180,
                        IntValue = 3
                    };

                    var oItem270 = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.ROTATION_270,
                        IntValue = 4
                    };

                    var oItems = new EngineSettingItem[] { oItem, oItem0, oItem90, oItem180, oItem270 };
                    this.cboEditRotation.AddComboBoxEditItems(oItems);

                    this.cboEditRotation.SelectComboEditItem(this.Settings.ImageRotation);
                }

                // Image upsample
                {
                    // Resolution enhancement follows the same scheme: IntValue 0 means no
                    // enhancement and 4 means automatic.
                    var oItem = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.RESOLUTION_ENHANCEMENT_NO,
                        IntValue = 0
                    };
                    var oItem0 = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.RESOLUTION_ENHANCEMENT_YES,
                        IntValue = 1
                    };
                    var oItem1 = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.RESOLUTION_ENHANCEMENT_LEGACY,
                        IntValue = 2
                    };
                    var oItem2 = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.RESOLUTION_ENHANCEMENT_STAND,
                        IntValue = 3
                    };

                    var oItem3 = new EngineSettingItem(SettingType.Int)
                    {
                        Name = Galtarix.Vrs.OmniPageOcr.Properties.Resources.RESOLUTION_ENHANCEMENT_AUTO,
                        IntValue = 4
                    };

                    EngineSettingItem[] oItems = { oItem, oItem0, oItem1, oItem2, oItem3 };

                    this.cboEditResolutionEnhancement.AddComboBoxEditItems(oItems);

                    this.cboEditResolutionEnhancement.SelectComboEditItem(this.Settings.ImageResolutionEnhancement);
                }

                // Text type is restored by position, matching the order of the items added in the
                // constructor.
                this.rdoGroupTextType.SelectedIndex = this.Settings.TextType;
            }
        }

        /// <summary>
        /// OK carries DialogResult.OK, so the form closes after this handler has copied the
        /// selections into Settings.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            this.SaveSettingsDlgData();
        }

        private void SaveSettingsDlgData()
        {
            // Performance is saved as the selected position, mirroring how Load restores it. The
            // radio items' own values are not read here, so reordering the constructor's array
            // changes what stored numbers mean.
            this.Settings.EnginePerformance = this.rdoGroupPerformance.SelectedIndex;

            // Image rotation
            var item = this.cboEditRotation.SelectedItem as EngineSettingItem;
            // When no rotation entry is selected, the previous ImageRotation is kept. Resolution
            // enhancement below behaves the same way.
            if (item != null) this.Settings.ImageRotation = item.IntValue;

            // Image upsample
            item = this.cboEditResolutionEnhancement.SelectedItem as EngineSettingItem;
            if (item != null) this.Settings.ImageResolutionEnhancement = item.IntValue;

            this.Settings.TextType = this.rdoGroupTextType.SelectedIndex;
        }

        private void AdvancedOcrSettingsDlg_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            m_oOcrHelpManager.ShowHelp(HelpID.c_advanced_ocr_dialog, null);
            // Marking the event handled stops the help request from also being raised on parent
            // controls.
            hlpevent.Handled = true;
        }
    }
}
