/*
 * Provides a DevExpress preferences page for choosing a log-file folder, a UI language, a
 * multicore policy and a demo mode, and for triggering an update through a host-supplied delegate.
 * The host sets write-only flags (install type, license state, running state and others) that are
 * read only when the control becomes visible. At that point the VisibleChanged handler loads
 * stored config values into the controls and decides which groups are shown, enabled and given
 * which tooltip. Language, multicore and demo-mode changes are written to configuration at once,
 * while the log folder is written only when SaveSettings is called. The m_VisibleChanged flag
 * keeps the change handlers from writing back while the control fills itself.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using Microsoft.Win32;
using GaltarixVRS.Common;
using Galtarix.ValnoRex.KLC;
using Galtarix.VRS.Administration.Console.Preferences.Properties;
using Galtarix.VRS.Administration.Console.Tools;
using Galtarix.VRS.UI.Common.Utilities;
using Commons = Galtarix.VRS.UI.Common.Utilities.Commons;

namespace Galtarix.VRS.Administration.Console.Preferences
{
    public class UserControlVrsPreferences : XtraUserControl
    {
        /// <summary>
        /// Called by the update button; if the host leaves it null, clicking shows an error
        /// instead.
        /// </summary>
        public UpdateNow updateNow;
        /// <summary>
        /// Called, when set, after the demo mode is switched, so the host can react to the new
        /// mode.
        /// </summary>
        public SetPanelAccess setPanelAccess;

        private const int TOOLTIP_INTERVAL = 500;
        /// <summary>
        /// Vertical gap in pixels placed between stacked groups when the demo group is hidden.
        /// </summary>
        private const int panelSpace = 6;

        /// <summary>
        /// True only while the VisibleChanged handler is setting control values, so the
        /// SelectedIndexChanged handlers skip their config writes, warnings and message boxes
        /// during that time.
        /// </summary>
        private bool m_VisibleChanged;
        private bool m_KCInstalled;
        private bool m_OEMInstallation;
        private bool m_VRSRunning;
        private LicenseLevel m_ProductLevel;
        /// <summary>
        /// Last language taken from config or chosen by the user; the language handler compares
        /// against it to decide whether to warn.
        /// </summary>
        private VrsLanguage m_VrsLanguage;
        private TheLicenseState m_LicenseState = TheLicenseState.ccLicensed;
        private InstallationType m_InstallType = InstallationType.Server;
        /// <summary>
        /// Passed as the hint's object on every MouseMove while a disabled control's tooltip stays
        /// up; hiding replaces it with a new Guid, so the next show carries a different object.
        /// </summary>
        private object m_oToolTipActiveObject = Guid.NewGuid();

        private IContainer components;
        private ButtonEdit txtLogFilePath;
        private GroupControl groupLogFile;
        private GroupControl groupLanguages;
        private ComboBoxEdit comboBoxEditLanguages;
        private GroupControl groupSharedElements;
        private SimpleButton simpleButtonUpdate;
        private GroupControl groupControlMulticore;
        private LabelControl labelUpdateNow;
        private RadioGroup radioGroupMulticore;
        private LabelControl labelMulticore;
        private ToolTipController toolTipPreferences;
        private GroupControl groupEliteDemo;
        private LabelControl labelEliteDemo;
        private RadioGroup radioGroupDemoMode;
        private TableLayoutPanel tableLayoutPnl2;
        private TableLayoutPanel tableLayoutPnl1;

        public UserControlVrsPreferences()
        {
            InitializeComponent();
        }

        /// <summary>
        /// These setters only store values; they are read in the VisibleChanged handler, so the
        /// host must set them before the control is shown for them to affect that showing.
        /// </summary>
        public InstallationType InstallType
        {
            set { m_InstallType = value; }
        }

        public bool KCInstalled
        {
            set { m_KCInstalled = value; }
        }

        public TheLicenseState LicenseState
        {
            set { m_LicenseState = value; }
        }

        public LicenseLevel ProductLevel
        {
            set { m_ProductLevel = value; }
        }

        public bool OEMInstallation
        {
            set { m_OEMInstallation = value; }
        }

        public bool VRSRunning
        {
            set { m_VRSRunning = value; }
        }

        /// <summary>
        /// Loads only the log folder from the shared settings instance; the other controls are
        /// filled when the control becomes visible.
        /// </summary>
        public void LoadSettings()
        {
            VacApplicationSettings settings = VacApplicationSettings.GetInstance();
            txtLogFilePath.Text = settings.LogFilePath;
        }

        public void SaveSettings()
        {
            VacApplicationSettings settings = VacApplicationSettings.GetInstance();
            String oldLogFilePath = settings.LogFilePath;
            string newLogFilePath = txtLogFilePath.Text.Trim();

            // A trimmed path that does not exist (an empty box included, since Directory.Exists
            // returns false for it) triggers a warning and falls back to the old path, so nothing
            // is saved.
            if (!System.IO.Directory.Exists(newLogFilePath))
            {
                MsgBox.ShowWarning(this, Resources.Error_InvalidLogFilePath, Resources.Caption_VrsPreferences);
                newLogFilePath = oldLogFilePath;
            }

            // Comparison ignores case, so changing "C:\Logs" to "c:\logs" counts as unchanged and
            // skips the write.
            if (string.Compare(oldLogFilePath, newLogFilePath, StringComparison.OrdinalIgnoreCase) != 0)
            {
                settings.LogFilePath = newLogFilePath;
                settings.SaveSettings();
            }
        }

        #region Private methods

        /// <summary>
        /// Shows the control's own SuperTip at the current mouse position through the shared
        /// controller, with TOOLTIP_INTERVAL (500) as the hint's interval.
        /// </summary>
        private void ShowTooltipForDisabledControl(BaseControl baseControl)
        {
            ToolTipControlInfo toolTipControlInfo = new ToolTipControlInfo();
            toolTipControlInfo.ToolTipType = ToolTipType.SuperTip;
            toolTipControlInfo.SuperTip = baseControl.SuperTip;
            toolTipControlInfo.ToolTipPosition = Control.MousePosition;
            toolTipControlInfo.Object = m_oToolTipActiveObject;
            toolTipControlInfo.Interval = TOOLTIP_INTERVAL;
            // Show tooltip
            toolTipPreferences.ShowHint(toolTipControlInfo);
        }

        private void HideTooltipForDisabledControl()
        {
            toolTipPreferences.HideHint();
            m_oToolTipActiveObject = Guid.NewGuid();
        }

        /// <summary>
        /// Showing enables the group, but the demo-mode choice stays locked while m_VRSRunning is
        /// true, with a tooltip saying why.
        /// </summary>
        private void DisplayEliteModeGroup(bool showGroup)
        {
            if (showGroup)
            {
                // Display group
                groupEliteDemo.Visible = true;
                groupEliteDemo.Enabled = true;

                if (m_VRSRunning)
                {
                    radioGroupDemoMode.Enabled = false;
                    TooltipHelper.SetSuperTip(radioGroupDemoMode, Resources.Tooltip_DemoModeDisabled);
                }
                else
                {
                    radioGroupDemoMode.Enabled = true;
                    TooltipHelper.SetSuperTip(radioGroupDemoMode, Resources.Tooltip_DemoModeEnabled);
                }
            }
            else
            {
                // Hide group
                groupEliteDemo.Visible = false;
                groupEliteDemo.Enabled = false;

                // Move other groups up
                groupSharedElements.Location = groupEliteDemo.Location;
                // Hiding restacks the groups from the demo group's old slot, each at x 0 and at
                // the previous group's bottom plus panelSpace; for example, with shared elements
                // at y 0 and 60 high, multicore goes to y 66.
                groupControlMulticore.Location = new Point(0, groupSharedElements.Location.Y + groupSharedElements.Height + panelSpace);
                groupLanguages.Location = new Point(0, groupControlMulticore.Location.Y + groupControlMulticore.Height + panelSpace);
                groupLogFile.Location = new Point(0, groupLanguages.Location.Y + groupLanguages.Height + panelSpace);
            }
        }

        #endregion

        #region Event handlers

        /// <summary>
        /// The dialog starts at the current text and uses the box's tooltip as its description;
        /// only OK changes the text, and nothing is stored until SaveSettings runs.
        /// </summary>
        private void txtLogFilePath_ButtonClick(object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e)
        {
            FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
            folderBrowserDialog.SelectedPath = txtLogFilePath.Text;
            folderBrowserDialog.Description = txtLogFilePath.SuperTip.ToString();
            if (folderBrowserDialog.ShowDialog(this.ParentForm) == DialogResult.OK)
            {
                txtLogFilePath.Text = folderBrowserDialog.SelectedPath;
            }
        }

        private event EventHandler m_oResetRequested;

        /// <summary>
        /// Subscribers are kept in the private event field; OnResetRequested raises it with this
        /// control as sender.
        /// </summary>
        public event EventHandler ResetRequested
        {
            add { m_oResetRequested += value; }
            remove { m_oResetRequested -= value; }
        }

        private void OnResetRequested(EventArgs args)
        {
            // The null check skips the raise when nobody has subscribed.
            if (m_oResetRequested != null)
            {
                m_oResetRequested(this, args);
            }
        }

        private void comboBoxEditLanguages_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Set Language in Registry
            if (!m_VisibleChanged)
            {
                bool bLangWarn = false;
                // Records whether the language before the change is one of the listed ones; the
                // warning below fires if either the old or the new language is listed, e.g. Jpn to
                // Auto warns and Auto to Eng warns.
                if (m_VrsLanguage == VrsLanguage.Eng ||
                    m_VrsLanguage == VrsLanguage.Jpn ||
                    m_VrsLanguage == VrsLanguage.Chn ||
                    m_VrsLanguage == VrsLanguage.PTB ||
                    m_VrsLanguage == VrsLanguage.ESN ||
                    m_VrsLanguage == VrsLanguage.ENU)
                {
                    bLangWarn = true;
                }
                // The combo index is cast straight to VrsLanguage, so the thirteen combo items
                // must be in the enum's numeric order.
                VrsLanguage eNewLang = (VrsLanguage)comboBoxEditLanguages.SelectedIndex;
                int iLangID = 0;
                // Auto clears both the stored name and the stored ID, and writes 0 to the registry
                // below.
                if (eNewLang == VrsLanguage.Auto)
                {
                    // Delete Saved Language
                    Commons.SetConfigParamString(Commons.VirtualRescanCategory,
                       "VRSLanguage", string.Empty);
                    Commons.SetConfigParamInt(Commons.VirtualRescanCategory,
                       "VRSLanguageID", 0);
                    iLangID = 0;
                }
                else
                {
                    Commons.SetConfigParamString(Commons.VirtualRescanCategory,
                       "VRSLanguage", eNewLang.ToString());
                    // The numeric ID comes from the VrsLanguageCultureIdentifier member with the
                    // same name; if none matches, iLangID stays 0 and the stored VRSLanguageID is
                    // left unchanged.
                    foreach (string sName in Enum.GetNames(typeof(VrsLanguageCultureIdentifier)))
                    {
                        if (sName.Equals(eNewLang.ToString()))
                        {
                            iLangID = (int)Enum.Parse(typeof(VrsLanguageCultureIdentifier), sName);
                            Commons.SetConfigParamInt(Commons.VirtualRescanCategory,
                               "VRSLanguageID", iLangID);
                            break;
                        }
                    }
                }
                // The value is written only if this key already exists; the key is not created
                // here, and the using block closes it.
                RegistryKey subkey = Registry.CurrentUser.OpenSubKey(
                   @"Software\Galtarix\Condor\1.0\Settings\DesktopProductivity", true);
                if (subkey != null)
                {
                    using (subkey)
                    {
                        // write new data into the registry
                        subkey.SetValue("PreferredLanguage", iLangID, RegistryValueKind.DWord);
                    }
                }

                // Updated before the check so the new language is tested as well as the old one.
                m_VrsLanguage = eNewLang;
                if (bLangWarn || m_VrsLanguage == VrsLanguage.Eng ||
                    m_VrsLanguage == VrsLanguage.Jpn ||
                    m_VrsLanguage == VrsLanguage.Chn ||
                    m_VrsLanguage == VrsLanguage.PTB ||
                    m_VrsLanguage == VrsLanguage.ESN ||
                    m_VrsLanguage == VrsLanguage.ENU)
                {
                    MsgBox.ShowWarning(
                       this, Resources.Warning_VrsLanguage, Resources.Caption_VrsLanguage);
                }
            }
        }

        private void UserControlVrsPreferences_VisibleChanged(object sender, EventArgs e)
        {
            // Runs only when the control becomes visible; the flag set next is cleared at the end,
            // so every SelectedIndex assignment below reaches its handler with writes suppressed.
            if (Visible)
            {
                m_VisibleChanged = true;

                // set ToolTips
                TooltipHelper.SetSuperTip(txtLogFilePath, Resources.Tooltip_LogFilePath);
                TooltipHelper.SetSuperTip(comboBoxEditLanguages, Resources.Tooltip_EditLanguages);

                // Prepare Data for general page
                string sVRSLanguage = Commons.GetConfigParamString(
                   Commons.VirtualRescanCategory, "VRSLanguage");
                int iVRSLanguageID = Commons.GetConfigParamInt(
                   Commons.VirtualRescanCategory, "VRSLanguageID", 0);
                // The stored name takes priority; the numeric ID is used only when the name is
                // empty and the ID is above 0, and if neither matches a member the combo keeps its
                // current selection.
                if (!string.IsNullOrEmpty(sVRSLanguage))
                {
                    foreach (string sName in Enum.GetNames(typeof(VrsLanguage)))
                    {
                        if (sName.Equals(sVRSLanguage))
                        {
                            comboBoxEditLanguages.SelectedIndex = (int)Enum.Parse(typeof(VrsLanguage), sName);
                            m_VrsLanguage = (VrsLanguage)comboBoxEditLanguages.SelectedIndex;
                            break;
                        }
                    }
                }
                else if (iVRSLanguageID > 0)
                {
                    try
                    {
                        VrsLanguageCultureIdentifier vrsLanguageCultureIdentifier = (VrsLanguageCultureIdentifier)iVRSLanguageID;

                        // Maps the culture identifier back to a VrsLanguage member by matching
                        // names, so the two enums must share member names for this to select
                        // anything.
                        foreach (string sName in Enum.GetNames(typeof(VrsLanguage)))
                        {
                            if (sName.Equals(vrsLanguageCultureIdentifier.ToString()))
                            {
                                comboBoxEditLanguages.SelectedIndex = (int)Enum.Parse(typeof(VrsLanguage), sName);
                                m_VrsLanguage = (VrsLanguage)comboBoxEditLanguages.SelectedIndex;
                                break;
                            }
                        }
                    }
                    catch (InvalidCastException)
                    {
                        comboBoxEditLanguages.SelectedIndex = 0;
                    }
                }

                // Prepare Data for processing
                radioGroupMulticore.SelectedIndex = Commons.GetConfigParamInt(
                   Commons.CondorCategory, "MulticorePolicy", 0);

                // Three cases: with OEMInstallation set and the license not an unlimited
                // functional-time evaluation, the demo group is shown and update is disabled; on a
                // server install or with KCInstalled set, the group is hidden and update is
                // disabled; otherwise the group is hidden and update is enabled.
                if (m_OEMInstallation && m_LicenseState != TheLicenseState.ccUnlimitedFunctionalTimeEvaluation)
                {
                    // Display Elite Demo mode group
                    DisplayEliteModeGroup(true);

                    // Demo mode on maps to radio index 1, matching the check in
                    // radioGroupDemoMode_SelectedIndexChanged.
                    if (Commons.VRSEliteDemoMode)
                    {
                        radioGroupDemoMode.SelectedIndex = 1;
                        radioGroupMulticore.Enabled = true;
                        TooltipHelper.SetSuperTip(radioGroupMulticore, Resources.Tooltip_RadioGroupEnabled);
                    }
                    else
                    {
                        // With demo mode off, multicore stays selectable only after a completed
                        // evaluation; otherwise it is disabled with an upgrade tooltip.
                        if (m_LicenseState == TheLicenseState.ccEvaluationCompleted)
                        {
                            radioGroupDemoMode.SelectedIndex = 0;
                            radioGroupMulticore.Enabled = true;
                            TooltipHelper.SetSuperTip(radioGroupMulticore, Resources.Tooltip_RadioGroupEnabled);
                        }
                        else
                        {
                            radioGroupDemoMode.SelectedIndex = 0;
                            radioGroupMulticore.Enabled = false;
                            TooltipHelper.SetSuperTip(radioGroupMulticore, Resources.Tooltip_UpgradeToElite);
                        }
                    }

                    simpleButtonUpdate.Enabled = false;
                    TooltipHelper.SetSuperTip(simpleButtonUpdate, Resources.Tooltip_UpdateButtonDisabled);
                }
                else if (m_InstallType == InstallationType.Server || m_KCInstalled)
                {
                    // Hide Elite Demo mode group
                    DisplayEliteModeGroup(false);

                    simpleButtonUpdate.Enabled = false;
                    radioGroupMulticore.Enabled = true;
                    TooltipHelper.SetSuperTip(simpleButtonUpdate, Resources.Tooltip_UpdateButtonDisabled);
                    TooltipHelper.SetSuperTip(radioGroupMulticore, Resources.Tooltip_RadioGroupEnabled);
                }
                else
                {
                    // Hide Elite Demo mode group
                    DisplayEliteModeGroup(false);

                    simpleButtonUpdate.Enabled = true;
                    radioGroupMulticore.Enabled = true;
                    TooltipHelper.SetSuperTip(simpleButtonUpdate, Resources.Tooltip_UpdateButtonEnabled);
                    TooltipHelper.SetSuperTip(radioGroupMulticore, Resources.Tooltip_RadioGroupEnabled);
                }

                // Cleared here so later user changes are written again.
                m_VisibleChanged = false;
            }
        }

        private void simpleButtonUpdate_Click(object sender, EventArgs e)
        {
            // The host must assign updateNow; otherwise the click only reports an error.
            if (this.updateNow != null)
            {
                this.updateNow();
            }
            else
            {
                MsgBox.ShowError(this, Resources.Error_UpdateEventNotSet, Resources.Caption_VrsPreferences);
            }
        }

        private void radioGroupMulticore_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Writes the selected index (0 to 2 for the three items) straight to MulticorePolicy;
            // no save step is needed.
            if (!m_VisibleChanged)
            {
                Commons.SetConfigParamInt(Commons.CondorCategory,
                   "MulticorePolicy", this.radioGroupMulticore.SelectedIndex);
            }
        }

        private void groupSharedElements_MouseMove(object sender, MouseEventArgs e)
        {
            // A disabled WinForms control raises no mouse events of its own, so the group's
            // MouseMove finds the child under the pointer (e.X and e.Y are in the group's client
            // coordinates) and shows its tooltip only when that child is the visible, disabled
            // update button; anywhere else it hides.
            if (groupSharedElements.GetChildAtPoint(new Point(e.X, e.Y)) is SimpleButton simpleButton &&
                simpleButton.Name.Equals(nameof(simpleButtonUpdate)) &&
                simpleButton.Visible &&
                !simpleButton.Enabled)
            {
                ShowTooltipForDisabledControl(simpleButton);
            }
            else
            {
                HideTooltipForDisabledControl();
            }
        }

        private void groupControlMulticore_MouseMove(object sender, MouseEventArgs e)
        {
            // Same check as for the update button, for the multicore choice.
            if (groupControlMulticore.GetChildAtPoint(new Point(e.X, e.Y)) is RadioGroup radioGroup &&
                radioGroup.Name.Equals(nameof(radioGroupMulticore)) &&
                radioGroup.Visible &&
                !radioGroup.Enabled)
            {
                ShowTooltipForDisabledControl(radioGroup);
            }
            else
            {
                HideTooltipForDisabledControl();
            }
        }

        private void groupEliteDemo_MouseMove(object sender, MouseEventArgs e)
        {
            // Same check, for the demo-mode choice, which is disabled while VRS is running.
            if (groupEliteDemo.GetChildAtPoint(new Point(e.X, e.Y)) is RadioGroup radioGroup &&
                radioGroup.Name.Equals(nameof(radioGroupDemoMode)) &&
                radioGroup.Visible &&
                !radioGroup.Enabled)
            {
                ShowTooltipForDisabledControl(radioGroup);
            }
            else
            {
                HideTooltipForDisabledControl();
            }
        }

        /// <summary>
        /// Shared by all three groups so a tooltip shown for a disabled child disappears once the
        /// pointer leaves the group.
        /// </summary>
        private void GroupMouseLeave(object sender, EventArgs e)
        {
            HideTooltipForDisabledControl();
        }

        /// <summary>
        /// Shared by the three groups so a hidden or shown group leaves no stale tooltip.
        /// </summary>
        private void GroupVisibleChanged(object sender, EventArgs e)
        {
            HideTooltipForDisabledControl();
        }

        private void radioGroupDemoMode_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!m_VisibleChanged)
            {
                // Index 1 means demo mode on; the new value is stored at once through
                // Commons.VRSEliteDemoMode.
                bool bEliteDemoMode = this.radioGroupDemoMode.SelectedIndex == 1;

                Commons.VRSEliteDemoMode = bEliteDemoMode;

                string info = bEliteDemoMode ? Resources.Info_DemoModeOn : Resources.Info_DemoModeOff;
                MsgBox.ShowInformation(info, Resources.Caption_VrsElite);
                // Reruns the visibility setup to recompute enabled states and tooltips for the new
                // mode; since it sets m_VisibleChanged first, its own reassignment of the demo
                // index does not re-enter this branch.
                UserControlVrsPreferences_VisibleChanged(sender, e);

                if (this.setPanelAccess != null)
                {
                    this.setPanelAccess();
                }
            }
        }
        #endregion

        #region Component Designer generated code

        protected override void Dispose(bool disposing)
        {
            // The components container owns the tooltip controller created with it in
            // InitializeComponent, so disposing it releases that controller.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the controls, loads text and layout from the resources, and wires the handlers;
        /// the three groups share GroupVisibleChanged and GroupMouseLeave, and the combo receives
        /// thirteen language items whose order the language handlers depend on.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserControlVrsPreferences));
            this.txtLogFilePath = new DevExpress.XtraEditors.ButtonEdit();
            this.groupLogFile = new DevExpress.XtraEditors.GroupControl();
            this.groupLanguages = new DevExpress.XtraEditors.GroupControl();
            this.comboBoxEditLanguages = new DevExpress.XtraEditors.ComboBoxEdit();
            this.groupSharedElements = new DevExpress.XtraEditors.GroupControl();
            this.labelUpdateNow = new DevExpress.XtraEditors.LabelControl();
            this.simpleButtonUpdate = new DevExpress.XtraEditors.SimpleButton();
            this.toolTipPreferences = new DevExpress.Utils.ToolTipController(this.components);
            this.groupControlMulticore = new DevExpress.XtraEditors.GroupControl();
            this.tableLayoutPnl2 = new System.Windows.Forms.TableLayoutPanel();
            this.labelMulticore = new DevExpress.XtraEditors.LabelControl();
            this.radioGroupMulticore = new DevExpress.XtraEditors.RadioGroup();
            this.groupEliteDemo = new DevExpress.XtraEditors.GroupControl();
            this.tableLayoutPnl1 = new System.Windows.Forms.TableLayoutPanel();
            this.labelEliteDemo = new DevExpress.XtraEditors.LabelControl();
            this.radioGroupDemoMode = new DevExpress.XtraEditors.RadioGroup();
            ((System.ComponentModel.ISupportInitialize)(this.txtLogFilePath.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupLogFile)).BeginInit();
            this.groupLogFile.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupLanguages)).BeginInit();
            this.groupLanguages.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxEditLanguages.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupSharedElements)).BeginInit();
            this.groupSharedElements.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupControlMulticore)).BeginInit();
            this.groupControlMulticore.SuspendLayout();
            this.tableLayoutPnl2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.radioGroupMulticore.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupEliteDemo)).BeginInit();
            this.groupEliteDemo.SuspendLayout();
            this.tableLayoutPnl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.radioGroupDemoMode.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // txtLogFilePath
            // 
            resources.ApplyResources(this.txtLogFilePath, "txtLogFilePath");
            this.txtLogFilePath.Name = "txtLogFilePath";
            this.txtLogFilePath.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
                new DevExpress.XtraEditors.Controls.EditorButton()});
            this.txtLogFilePath.ButtonClick += new DevExpress.XtraEditors.Controls.ButtonPressedEventHandler(this.txtLogFilePath_ButtonClick);
            // 
            // groupLogFile
            // 
            this.groupLogFile.Controls.Add(this.txtLogFilePath);
            resources.ApplyResources(this.groupLogFile, "groupLogFile");
            this.groupLogFile.Name = "groupLogFile";
            // 
            // groupLanguages
            // 
            this.groupLanguages.Controls.Add(this.comboBoxEditLanguages);
            resources.ApplyResources(this.groupLanguages, "groupLanguages");
            this.groupLanguages.Name = "groupLanguages";
            // 
            // comboBoxEditLanguages
            // 
            resources.ApplyResources(this.comboBoxEditLanguages, "comboBoxEditLanguages");
            this.comboBoxEditLanguages.Name = "comboBoxEditLanguages";
            this.comboBoxEditLanguages.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
                new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("comboBoxEditLanguages.Properties.Buttons"))))});
            this.comboBoxEditLanguages.Properties.Items.AddRange(new object[] {
                resources.GetString("comboBoxEditLanguages.Properties.Items"),
                resources.GetString("comboBoxEditLanguages.Properties.Items1"),
                resources.GetString("comboBoxEditLanguages.Properties.Items2"),
                resources.GetString("comboBoxEditLanguages.Properties.Items3"),
                resources.GetString("comboBoxEditLanguages.Properties.Items4"),
                resources.GetString("comboBoxEditLanguages.Properties.Items5"),
                resources.GetString("comboBoxEditLanguages.Properties.Items6"),
                resources.GetString("comboBoxEditLanguages.Properties.Items7"),
                resources.GetString("comboBoxEditLanguages.Properties.Items8"),
                resources.GetString("comboBoxEditLanguages.Properties.Items9"),
                resources.GetString("comboBoxEditLanguages.Properties.Items10"),
                resources.GetString("comboBoxEditLanguages.Properties.Items11"),
                resources.GetString("comboBoxEditLanguages.Properties.Items12")});
            this.comboBoxEditLanguages.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor;
            this.comboBoxEditLanguages.SelectedIndexChanged += new System.EventHandler(this.comboBoxEditLanguages_SelectedIndexChanged);
            // 
            // groupSharedElements
            // 
            this.groupSharedElements.Controls.Add(this.labelUpdateNow);
            this.groupSharedElements.Controls.Add(this.simpleButtonUpdate);
            resources.ApplyResources(this.groupSharedElements, "groupSharedElements");
            this.groupSharedElements.Name = "groupSharedElements";
            this.groupSharedElements.VisibleChanged += new System.EventHandler(this.GroupVisibleChanged);
            this.groupSharedElements.MouseLeave += new System.EventHandler(this.GroupMouseLeave);
            this.groupSharedElements.MouseMove += new System.Windows.Forms.MouseEventHandler(this.groupSharedElements_MouseMove);
            // 
            // labelUpdateNow
            // 
            this.labelUpdateNow.Appearance.Options.UseTextOptions = true;
            this.labelUpdateNow.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center;
            this.labelUpdateNow.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            resources.ApplyResources(this.labelUpdateNow, "labelUpdateNow");
            this.labelUpdateNow.Name = "labelUpdateNow";
            // 
            // simpleButtonUpdate
            // 
            resources.ApplyResources(this.simpleButtonUpdate, "simpleButtonUpdate");
            this.simpleButtonUpdate.Name = "simpleButtonUpdate";
            this.simpleButtonUpdate.ToolTipController = this.toolTipPreferences;
            this.simpleButtonUpdate.Click += new System.EventHandler(this.simpleButtonUpdate_Click);
            // 
            // toolTipPreferences
            // 
            this.toolTipPreferences.Rounded = true;
            this.toolTipPreferences.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
            // 
            // groupControlMulticore
            // 
            this.groupControlMulticore.Controls.Add(this.tableLayoutPnl2);
            resources.ApplyResources(this.groupControlMulticore, "groupControlMulticore");
            this.groupControlMulticore.Name = "groupControlMulticore";
            this.groupControlMulticore.VisibleChanged += new System.EventHandler(this.GroupVisibleChanged);
            this.groupControlMulticore.MouseLeave += new System.EventHandler(this.GroupMouseLeave);
            this.groupControlMulticore.MouseMove += new System.Windows.Forms.MouseEventHandler(this.groupControlMulticore_MouseMove);
            // 
            // tableLayoutPnl2
            // 
            resources.ApplyResources(this.tableLayoutPnl2, "tableLayoutPnl2");
            this.tableLayoutPnl2.Controls.Add(this.labelMulticore, 0, 0);
            this.tableLayoutPnl2.Controls.Add(this.radioGroupMulticore, 1, 0);
            this.tableLayoutPnl2.Name = "tableLayoutPnl2";
            // 
            // labelMulticore
            // 
            this.labelMulticore.Appearance.Options.UseTextOptions = true;
            this.labelMulticore.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center;
            this.labelMulticore.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            resources.ApplyResources(this.labelMulticore, "labelMulticore");
            this.labelMulticore.Name = "labelMulticore";
            // 
            // radioGroupMulticore
            // 
            resources.ApplyResources(this.radioGroupMulticore, "radioGroupMulticore");
            this.radioGroupMulticore.Name = "radioGroupMulticore";
            this.radioGroupMulticore.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.radioGroupMulticore.Properties.Appearance.Options.UseBackColor = true;
            this.radioGroupMulticore.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
                new DevExpress.XtraEditors.Controls.RadioGroupItem(resources.GetObject("radioGroupMulticore.Properties.Items"), resources.GetString("radioGroupMulticore.Properties.Items1")),
                new DevExpress.XtraEditors.Controls.RadioGroupItem(resources.GetObject("radioGroupMulticore.Properties.Items2"), resources.GetString("radioGroupMulticore.Properties.Items3")),
                new DevExpress.XtraEditors.Controls.RadioGroupItem(resources.GetObject("radioGroupMulticore.Properties.Items4"), resources.GetString("radioGroupMulticore.Properties.Items5"))});
            this.radioGroupMulticore.ToolTipController = this.toolTipPreferences;
            this.radioGroupMulticore.SelectedIndexChanged += new System.EventHandler(this.radioGroupMulticore_SelectedIndexChanged);
            // 
            // groupEliteDemo
            // 
            this.groupEliteDemo.Controls.Add(this.tableLayoutPnl1);
            resources.ApplyResources(this.groupEliteDemo, "groupEliteDemo");
            this.groupEliteDemo.Name = "groupEliteDemo";
            this.groupEliteDemo.VisibleChanged += new System.EventHandler(this.GroupVisibleChanged);
            this.groupEliteDemo.MouseLeave += new System.EventHandler(this.GroupMouseLeave);
            this.groupEliteDemo.MouseMove += new System.Windows.Forms.MouseEventHandler(this.groupEliteDemo_MouseMove);
            // 
            // tableLayoutPnl1
            // 
            resources.ApplyResources(this.tableLayoutPnl1, "tableLayoutPnl1");
            this.tableLayoutPnl1.Controls.Add(this.labelEliteDemo, 0, 0);
            this.tableLayoutPnl1.Controls.Add(this.radioGroupDemoMode, 1, 0);
            this.tableLayoutPnl1.Name = "tableLayoutPnl1";
            // 
            // labelEliteDemo
            // 
            this.labelEliteDemo.Appearance.Options.UseTextOptions = true;
            this.labelEliteDemo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center;
            this.labelEliteDemo.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            resources.ApplyResources(this.labelEliteDemo, "labelEliteDemo");
            this.labelEliteDemo.Name = "labelEliteDemo";
            // 
            // radioGroupDemoMode
            // 
            resources.ApplyResources(this.radioGroupDemoMode, "radioGroupDemoMode");
            this.radioGroupDemoMode.Name = "radioGroupDemoMode";
            this.radioGroupDemoMode.Properties.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.radioGroupDemoMode.Properties.Appearance.Options.UseBackColor = true;
            this.radioGroupDemoMode.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] {
                new DevExpress.XtraEditors.Controls.RadioGroupItem(resources.GetObject("radioGroupDemoMode.Properties.Items"), resources.GetString("radioGroupDemoMode.Properties.Items1")),
                new DevExpress.XtraEditors.Controls.RadioGroupItem(resources.GetObject("radioGroupDemoMode.Properties.Items2"), resources.GetString("radioGroupDemoMode.Properties.Items3"))});
            this.radioGroupDemoMode.ToolTipController = this.toolTipPreferences;
            this.radioGroupDemoMode.SelectedIndexChanged += new System.EventHandler(this.radioGroupDemoMode_SelectedIndexChanged);
            // 
            // UserControlVrsPreferences
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupEliteDemo);
            this.Controls.Add(this.groupControlMulticore);
            this.Controls.Add(this.groupSharedElements);
            this.Controls.Add(this.groupLanguages);
            this.Controls.Add(this.groupLogFile);
            this.Name = "UserControlVrsPreferences";
            this.VisibleChanged += new System.EventHandler(this.UserControlVrsPreferences_VisibleChanged);
            ((System.ComponentModel.ISupportInitialize)(this.txtLogFilePath.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupLogFile)).EndInit();
            this.groupLogFile.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupLanguages)).EndInit();
            this.groupLanguages.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxEditLanguages.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupSharedElements)).EndInit();
            this.groupSharedElements.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupControlMulticore)).EndInit();
            this.groupControlMulticore.ResumeLayout(false);
            this.tableLayoutPnl2.ResumeLayout(false);
            this.tableLayoutPnl2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.radioGroupMulticore.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupEliteDemo)).EndInit();
            this.groupEliteDemo.ResumeLayout(false);
            this.tableLayoutPnl1.ResumeLayout(false);
            this.tableLayoutPnl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.radioGroupDemoMode.Properties)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
