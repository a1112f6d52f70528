/*
 * A DevExpress user control that lists scanners in a tree grouped by manufacturer, plus a separate
 * File Import device, and lets the user set the default device, configure its sources or restore
 * source defaults through ScannerConfigUtils. The tree is filtered by the certified and
 * configured-sources checkboxes, the manufacturer combo, the startup source and an optional OEM
 * name. A host is expected to set StartupSource (which shows or hides controls) and
 * CurrentOEMName, call LoadScannerInformation, and later call SaveSettings. Every redisplay goes
 * through DisplayAll, which refilters manufacturers, rebuilds the tree, restores focus, rebuilds
 * the combo and updates the buttons. A nesting counter keeps the control event handlers from
 * redisplaying while code is itself changing those controls. Node icon indexes encode
 * certification, driver state and default status, and ToggleIcon flips them when the default
 * device changes.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;
using DevExpress.XtraTreeList.ViewInfo;
using GaltarixVRS.Common;
using Galtarix.VRS.Administration.Shared;
using Galtarix.VRS.Administration.Console.ScannerConfiguration.Properties;
using Galtarix.VRS.UI.Common.Utilities;

namespace Galtarix.VRS.Administration.Console.ScannerConfiguration
{
	/// <summary>
	/// A UserControl to configure and select scanners.
	/// </summary>
	public class UserControlScannerConfiguration : XtraUserControl
	{
		/// <summary>
		/// Field name under which every tree node stores its display text; it matches the FieldName
		/// given to the single tree column in InitializeComponent, and every lookup by name
		/// (GetValue, FindNodeByFieldValue) goes through it.
		/// </summary>
		private const string cm_sD_NAME = "name";
		/// <summary>
		/// Value of the first combo entry, meaning no manufacturer filter; m_CurrentManufacturer
		/// holds it whenever the whole list is shown, and SaveSettings stores it when that entry is
		/// selected.
		/// </summary>
		private readonly string cm_strAll = "All";
		/// <summary>
		/// Delegates supplied by the hosting dialog; CloseMainDialog and
		/// ShowScannerConfigurationHelp invoke them only when they have been set.
		/// </summary>
		public CloseDialog closeDialog;
		public ShowHelp showHelp;
		private bool m_RunFromCapture;
		/// <summary>
		/// Set after the first Serialize, so DoPersist writes the scanner data at most once per
		/// control instance.
		/// </summary>
		private bool m_DonePersistence;
		/// <summary>
		/// Set by CheckForNewDefaultDevice when the default read back differs from the one held
		/// before; in this class only the NewDefaultScanner setter clears it.
		/// </summary>
		private bool m_NewDefaultScanner;
		/// <summary>
		/// Default device name as last read from ScannerConfigUtils; empty means no default.
		/// Comparisons against it choose node icons and the initial focus.
		/// </summary>
		private string m_CurrentDefaultScanner = string.Empty;
		private string m_CurrentDefaultSource = string.Empty;
		private string m_CurrentManufacturer = string.Empty;
		/// <summary>
		/// Raised by DisplayAll when the remembered manufacturer is no longer in the combo, so
		/// LoadScannerInformation runs one more refresh with the All filter in place.
		/// </summary>
		private bool m_LanguageChange;
		/// <summary>
		/// Nesting depth of SuppressEvents/UnSuppressEvents pairs; handlers do their work only when
		/// it was zero on entry.
		/// </summary>
		private int m_Suppresses;
		/// <summary>
		/// Suffix placed after the device name in tree tooltips; the tooltip handler replaces it
		/// according to the device's support type.
		/// </summary>
		private string m_ScannerType = new string(' ', 20);
		/// <summary>
		/// OEM scan control name; when it is set and the certified box is checked, manufacturers
		/// and scanners are limited to those tied to this name.
		/// </summary>
		private string m_CurrentOEMName = string.Empty;
		private ScannerData m_ScannerData;
		private TreeListNode m_SelectedNode;
		/// <summary>
		/// Manufacturers from m_TotalMfgList that passed ManufacturerPassFilter; both the tree and
		/// the manufacturer combo are built from it.
		/// </summary>
		private ArrayList m_QualifiedMfgList = new ArrayList();
		private WaitForm m_BusyForm;
		/// <summary>
		/// Unfiltered manufacturer list from ScannerData, re-read by InitScannerData and
		/// RefreshScannerList.
		/// </summary>
		private ArrayList m_TotalMfgList;
		/// <summary>
		/// OEM scanner names, built by ScannerPassFilter the first time they are needed and reused
		/// after that.
		/// </summary>
		private StringCollection m_scScannerNames;
		/// <summary>
		/// Starts as Installer1, but the layout only changes when the StartupSource setter is
		/// called.
		/// </summary>
		private StartupSource m_StartupSource = StartupSource.Installer1;
		private bool m_Scanner;
		/// <summary>
		/// Set by any change to a filter control; SaveSettings writes the filter settings only when
		/// it is true.
		/// </summary>
		private bool m_bSettingsChanged;
		/// <summary>
		/// Makes the width adjustment in the VisibleChanged handler run only once.
		/// </summary>
		private bool m_bResizerOnce;

		#region WinFormsDesigner
		private IContainer components;
		private TreeList treeListScanners;
		private GroupControl groupLimitScannerList;
		private SimpleButton simpleButtonSetDefault;
		private CheckEdit checkEditVRSCertified;
		private ComboBoxEdit comboBoxEditManufacturer;
		private LabelControl labelManufacturer;
		private TreeListColumn treeListColumnScanners;
		private CheckEdit checkEditConfiguredSources;
		private SimpleButton simpleButtonConfigureSources;
		private SimpleButton simpleButtonRestoreDefaults;
		private ImageList imageListScannerIcons;
		private ImageCollection imageCollectionScannerIcons;
		private ToolTipController toolTipScannerList;
		private LabelControl labelCurrentDefaultScanner;
		private LabelControl labelCurrentDefaultSource;
		private LabelControl labelDefaultScanner;
		private LabelControl labelDefaultSource;
		private DevExpress.XtraEditors.PanelControl panelControl1;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		#endregion

		/// <summary>
		/// Constructor.
		/// </summary>
		public UserControlScannerConfiguration()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			VacUtility.AdminLogMethodEnter("UserControlScannerConfiguration()");
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			m_bSettingsChanged = false;
			// Tooltips are attached after InitializeComponent, since the controls exist only once
			// it has run.
			TooltipHelper.SetSuperTip(simpleButtonSetDefault, Resources.Tooltip_SetDefaultSource);
			TooltipHelper.SetSuperTip(simpleButtonConfigureSources, Resources.Tooltip_ConfigureSources);
			TooltipHelper.SetSuperTip(simpleButtonRestoreDefaults, Resources.Tooltip_RestoreDefaults);
			TooltipHelper.SetSuperTip(checkEditConfiguredSources, Resources.Tooltip_ConfiguredSources);
			TooltipHelper.SetSuperTip(checkEditVRSCertified, Resources.Tooltip_GaltarixVrsCertified);
			TooltipHelper.SetSuperTip(comboBoxEditManufacturer, Resources.Tooltip_Manufacturer);
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			VacUtility.AdminLogMethodExit("UserControlScannerConfiguration()");
		}

		#region Prop
		/// <summary>
		/// Returns the name of the current default scanner.
		/// </summary>
		public string CurrentDefaultScanner { get { return m_CurrentDefaultScanner.Replace("&", "&&"); } }

		/// <summary>
		/// Returns the name of the current default source.
		/// </summary>
		public string CurrentDefaultSource { get { return m_CurrentDefaultSource.Replace("&", "&&"); } }

		/// <summary>
		/// Get/set the startup source.
		/// </summary>
		public StartupSource StartupSource
		{
			get { return m_StartupSource; }
			set
			{
				m_StartupSource = value;
				// RunFromCapture is derived here, so an explicit RunFromCapture assignment only
				// sticks when made after StartupSource is set.
				m_RunFromCapture = (m_StartupSource == StartupSource.Capture) || (m_StartupSource == StartupSource.CaptureCEB);
				// Application gets the installer layout, Capture keeps the designer layout,
				// CaptureCEB and AddScannerModal share the add-scanner layout, and every other
				// value (Installer1 included) gets the full layout.
				switch (m_StartupSource)
				{
					case StartupSource.Application:
						SetUpInstallerUI();
						break;
					case StartupSource.Capture:
						SetUpCaptureUI();
						break;
					case StartupSource.CaptureCEB:
					case StartupSource.AddScannerModal:
						SetUpAddScannerUI();
						break;
					default:
						SetUpForDefaultUI();
						break;
				}
			}
		}

		/// <summary>
		/// Get/set whether a filter has been set by the startup source.
		/// </summary>
		public bool Scanner
		{
			get { return m_Scanner; }
			set { m_Scanner = value; }
		}

		/// <summary>
		/// Get/set whether being run from Capture.
		/// </summary>
		public bool RunFromCapture
		{
			get { return m_RunFromCapture; }
			set { m_RunFromCapture = value; }
		}

		/// <summary>
		/// True after CheckForNewDefaultDevice has seen the default change; assigning false is the
		/// only way to reset it.
		/// </summary>
		public bool NewDefaultScanner
		{
			get { return m_NewDefaultScanner; }
			set { m_NewDefaultScanner = value; }
		}

		/// <summary>
		/// Set the OEM scan control name.
		/// </summary>
		public string CurrentOEMName { set { m_CurrentOEMName = value; } }
		#endregion

		#region UserInterface Setup
		/// <summary>
		/// Load all scanner information (everything but the events).
		/// </summary>
		public void LoadScannerInformation()
		{
			VacApplicationSettings settings = VacApplicationSettings.GetInstance();
			// The wait form is shown and refreshed before the slow enumeration so it paints; while
			// shown it also owns the question ShowInitialSelection may ask.
			m_BusyForm = new WaitForm();
			m_BusyForm.Show(this);
			m_BusyForm.Refresh();
			// The raised counter makes the CheckStateChanged handlers fired by the next two
			// assignments skip their redisplay, although they still set m_bSettingsChanged.
			SuppressEvents();
			checkEditVRSCertified.Checked = settings.Certified;
			checkEditConfiguredSources.Checked = settings.Configured;
			// InitScannerData may uncheck and disable the certified box when no certified list
			// exists, overriding the saved setting just applied.
			InitScannerData();
			// An empty saved manufacturer maps to the All value; the manufacturer has to be set
			// before DisplayAll, which filters and selects by it.
			m_CurrentManufacturer = settings.ManufacturerSelected.Equals(string.Empty) ? cm_strAll : settings.ManufacturerSelected;
			DisplayAll(ScannerConfigUtils.DisplayReason.Init);
			UnSuppressEvents();
			m_BusyForm.Hide();
			m_BusyForm.Dispose();
			// DisplayAll raised this flag when the saved manufacturer no longer qualified;
			// RefreshScannerList then re-enumerates and redisplays with m_CurrentManufacturer
			// already reset to All.
			if (m_LanguageChange)
			{
				m_LanguageChange = false;
				RefreshScannerList();
			}
		}

		/// <summary>
		/// Save the current settings.
		/// </summary>
		public void SaveSettings()
		{
			// The settings are written only after a filter control changed. The combo's Value is
			// stored, so choosing the first entry saves cm_strAll.
			if (m_bSettingsChanged)
			{
				VacApplicationSettings settings = VacApplicationSettings.GetInstance();
				settings.Certified = checkEditVRSCertified.Checked;
				settings.Configured = checkEditConfiguredSources.Checked;
				NamedValuePair item = (NamedValuePair)comboBoxEditManufacturer.SelectedItem;
				if (item != null)
				{
					settings.ManufacturerSelected = item.Value;
				}
				settings.SaveSettings();
			}
			// Called on every save, but DoPersist writes the scanner data only on the first call.
			DoPersist();
		}

		/// <summary>
		/// Refresh the current scanner list and leave all data initialized as is.
		/// </summary>
		public void RefreshScannerList()
		{
			// The labels are blanked here and refilled by DisplayAll's Init pass through
			// UpdateDefaults.
			labelDefaultScanner.Text = string.Empty;
			labelDefaultSource.Text = string.Empty;
			Cursor oldCursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			SuppressEvents();
			// Devices and manufacturers are re-read, but the certified-list check and the default
			// device name are left as they were.
			m_ScannerData.DoRefresh();
			m_TotalMfgList = m_ScannerData.GetManufacturers();
			DisplayAll(ScannerConfigUtils.DisplayReason.Init);
			UnSuppressEvents();
			Cursor.Current = oldCursor;
		}

		/// <summary>
		/// Cause a close of the enclosing dialog.
		/// </summary>
		public void CloseMainDialog()
		{
			if (closeDialog != null)
			{
				closeDialog();
			}
		}

		/// <summary>
		/// Show the Scanner Configuration help topic for the given scanner type.
		/// </summary>
		/// <param name="child"></param>
		public void ShowScannerConfigurationHelp(string child)
		{
			if (showHelp != null)
			{
				showHelp(child);
			}
		}

		/// <summary>
		/// Passes the given name with an empty driver string, zero scan type and reserved values
		/// and true as the last flag (the set-default button passes false); returns the raw status,
		/// scNoError on success.
		/// </summary>
		public int ConfigureScanner(string defaultScanner)
		{
			int nScanType = 0;
			int nReserved = 0;
			return ScannerConfigUtils.ScannerConfig_ConfigScanner(defaultScanner, string.Empty, nScanType, nReserved, true);
		}

		public void ConfigureScanner()
		{
			// Runs the set-default button path for the focused node; with a category or
			// manufacturer focused nothing happens.
			simpleButtonSetDefault_Click(null, new EventArgs());
		}

		/// <summary>
		/// Setup User Interface for use from launching as a standalone application using the main Scanner Configuration option.
		/// </summary>
		private void SetUpForDefaultUI()
		{
			VacUtility.AdminLogMethodEnter("SetUpForDefaultUI()");
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			// Enables and shows the buttons and both checkboxes; the filter group and default
			// labels are left as they are.
			SuspendLayout();
			simpleButtonConfigureSources.Enabled = true;
			simpleButtonConfigureSources.Visible = true;
			simpleButtonRestoreDefaults.Enabled = true;
			simpleButtonRestoreDefaults.Visible = true;
			simpleButtonSetDefault.Enabled = true;
			simpleButtonSetDefault.Visible = true;
			checkEditConfiguredSources.Enabled = true;
			checkEditConfiguredSources.Visible = true;
			checkEditVRSCertified.Enabled = true;
			checkEditVRSCertified.Visible = true;
			// Puts the Other group with the File Import device back if an earlier layout removed
			// it.
			ShowOtherNode(true);
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			ResumeLayout(true);
			VacUtility.AdminLogMethodExit("SetUpForDefaultUI()");
		}

		/// <summary>
		/// Setup the common user interface for most cases.
		/// </summary>
		private void SetUpMinimalCommonUI()
		{
			// Shared by the add-scanner and installer layouts, which then hide more controls: the
			// source buttons and configured-sources filter go, and the Other group is removed from
			// the tree.
			SuspendLayout();
			simpleButtonConfigureSources.Enabled = false;
			simpleButtonConfigureSources.Visible = false;
			simpleButtonRestoreDefaults.Enabled = false;
			simpleButtonRestoreDefaults.Visible = false;
			checkEditConfiguredSources.Enabled = false;
			checkEditConfiguredSources.Visible = false;
			ShowOtherNode(false);
			ResumeLayout(true);
		}

		/// <summary>
		/// Setup User Interface for use from Capture.
		/// </summary>
		private void SetUpCaptureUI()
		{
			VacUtility.AdminLogMethodEnter("SetUpCaptureUI()");
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			// The Capture layout changes nothing beyond the designer layout; the suspend/resume
			// pair only forces a layout pass.
			SuspendLayout();
			ResumeLayout(true);
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			VacUtility.AdminLogMethodExit("SetUpCaptureUI()");
		}

		/// <summary>
		/// Setup User Interface for use from adding a scanner.
		/// </summary>
		private void SetUpAddScannerUI()
		{
			VacUtility.AdminLogMethodEnter("SetUpAddScannerUI()");
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			SetUpMinimalCommonUI();
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			SuspendLayout();
			simpleButtonSetDefault.Enabled = false;
			simpleButtonSetDefault.Visible = false;
			// The certified filter stays usable here, though CheckCertifiedList can still disable
			// it later when no certified list exists.
			checkEditVRSCertified.Enabled = true;
			checkEditVRSCertified.Visible = true;
			labelCurrentDefaultSource.Visible = false;
			labelDefaultSource.Enabled = false;
			labelDefaultSource.Visible = false;
			ResumeLayout(true);
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			VacUtility.AdminLogMethodExit("SetUpAddScannerUI()");
		}

		/// <summary>
		/// Setup User Interface for use from any of the installers.
		/// </summary>
		private void SetUpInstallerUI()
		{
			VacUtility.AdminLogMethodEnter("SetUpInstallerUI()");
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			SetUpMinimalCommonUI();
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			SuspendLayout();
			simpleButtonSetDefault.Enabled = false;
			simpleButtonSetDefault.Visible = false;
			// With the filter group hidden, the tree in Application mode is filtered by the saved
			// checkbox values and by ScannerPassFilter's certified-only rule for this mode.
			groupLimitScannerList.Enabled = false;
			groupLimitScannerList.Visible = false;
			labelDefaultScanner.Enabled = false;
			labelDefaultScanner.Visible = false;
			labelDefaultSource.Enabled = false;
			labelDefaultSource.Visible = false;
			// The tree is moved to the top-left corner and given the control's full height to take
			// the space of the hidden controls.
			treeListScanners.Location = new System.Drawing.Point(0, 0);
			treeListScanners.Height = this.Height;
			ResumeLayout(true);
			VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
			VacUtility.AdminLogMethodExit("SetUpInstallerUI()");
		}
		#endregion

		#region Methods
		/// <summary>
		/// Persist the current configuration.
		/// </summary>
		private void DoPersist()
		{
			if (m_ScannerData != null && !m_DonePersistence)
			{
				m_ScannerData.Serialize();
				m_DonePersistence = true;
			}
		}

		/// <summary>
		/// Don't allow event driven code to be ran while setting up controls that have events attached.
		/// </summary>
		/// <returns>bool - true for routines that don't want to re-enter</returns>
		private bool SuppressEvents()
		{
			// Returns true when the call is nested. Example: DisplayAll raises the count 0→1 and
			// gets false; a handler fired inside raises it 1→2, gets true and skips its work. Each
			// call must be paired with UnSuppressEvents even when true is returned.
			m_Suppresses++;
			return (m_Suppresses > 1);
		}

		/// <summary>
		/// Allow event driven code to be ran.
		/// </summary>
		private void UnSuppressEvents()
		{
			m_Suppresses--;
		}

		/// <summary>
		/// Build a list of all scanners and other information affecting this dialog.
		/// </summary>
		private void InitScannerData()
		{
			// Each call replaces the previous ScannerData with a freshly built list.
			m_ScannerData = new ScannerData();
			m_ScannerData.BuildList();
			m_TotalMfgList = m_ScannerData.GetManufacturers();
			// The certified check runs before any display, so ScannerPassFilter sees the corrected
			// checkbox state.
			CheckCertifiedList();
			// Builder capacity and maximum are both fixed at 100, and 99 is the length handed to
			// the call.
			StringBuilder sb = new StringBuilder(100, 100);
			int sts = ScannerConfigUtils.ScannerConfig_GetDefaultScanner(sb, 99);
			// On failure the default becomes the not-found resource text rather than empty, so the
			// label shows that text and ShowInitialSelection checks it with ScannerExists like any
			// other name.
			m_CurrentDefaultScanner = (sts == (int)ScannerConfigUtils.ErrorCodes.scNoError)
				? sb.ToString(0, sb.Length) : Resources.SectionTitle_ScannerNotFound;
			UpdateDefaults();
		}

		/// <summary>
		/// If no certified list was found, disable this.
		/// </summary>
		private void CheckCertifiedList()
		{
			// Unchecking here raises CheckStateChanged; during LoadScannerInformation that handler
			// is suppressed and only marks the settings changed.
			if (!m_ScannerData.CertifiedListExists())
			{
				checkEditVRSCertified.Checked = false;
				checkEditVRSCertified.Enabled = false;
			}
			else
			{
				checkEditVRSCertified.Enabled = true;
			}
		}

		/// <summary>
		/// Display all parts of this dialog.
		/// </summary>
		private void DisplayAll(ScannerConfigUtils.DisplayReason reason)
		{
			SuppressEvents();
			string sSaveScanner = null;
			bool bSaveExpanded = false;
			// Manufacturer qualification depends on the checkboxes, so it is recomputed for Init
			// and FilterChange; a MfgChange reuses the last qualified list.
			bool bFilterManufacturers = (reason == ScannerConfigUtils.DisplayReason.Init || (reason == ScannerConfigUtils.DisplayReason.FilterChange));
			// Outside Init the focused node's name and expansion are remembered before the tree is
			// cleared, so the same device can be refocused after the rebuild.
			if (reason != ScannerConfigUtils.DisplayReason.Init && (treeListScanners.Selection.Count > 0))
			{
				TreeListNode node = treeListScanners.FocusedNode;
				sSaveScanner = node.GetValue(cm_sD_NAME) as string;
				bSaveExpanded = node.Expanded;
			}
			if (bFilterManufacturers)
			{
				FilterManufacturers();
			}
			// The clear and rebuild are batched into one repaint; scanners come first, so the
			// Other group sits below the Scanners root.
			treeListScanners.BeginUpdate();
			DisplayScanners();
			DisplayFileImport();
			treeListScanners.EndUpdate();
			if (reason == ScannerConfigUtils.DisplayReason.Init)
			{
				ShowInitialSelection();
			}
			if (bFilterManufacturers)
			{
				// The combo is refilled from the freshly filtered list; the SelectedIndexChanged
				// events this causes meet the raised counter and are skipped.
				BuildManufacturerComboList();
				int index = 0;
				foreach (NamedValuePair item in comboBoxEditManufacturer.Properties.Items)
				{
					// Case-insensitive match on each entry's Value, counted from 0 with All first.
					// Example: qualified list X, Y and current manufacturer "y" give entries All,
					// X, Y and index 2.
					if (string.Compare(m_CurrentManufacturer, item.Value, true) == 0)
					{
						comboBoxEditManufacturer.SelectedIndex = index;
						break;
					}
					index++;
				}
				// If the remembered manufacturer is no longer listed, the filter falls back to
				// All; the tree built above still used the old value, hence the m_LanguageChange
				// flag for a second pass.
				if (comboBoxEditManufacturer.SelectedItem == null)
				{
					m_CurrentManufacturer = cm_strAll;
					comboBoxEditManufacturer.SelectedIndex = 0;
					m_LanguageChange = true;
				}
			}
			// try to remember scanner node
			if (sSaveScanner != null && sSaveScanner.Length > 0)
			{
				// Takes the first node with that name; if the device was filtered out, focus stays
				// where the rebuild left it.
				TreeListNode node = treeListScanners.FindNodeByFieldValue(cm_sD_NAME, sSaveScanner);
				if (node != null)
				{
					treeListScanners.FocusedNode = node;
					treeListScanners.FocusedNode.Expanded = bSaveExpanded;
				}
			}
			// always expand manufacturer node if one is selected
			if (m_CurrentManufacturer.Equals(cm_strAll) == false)
			{
				// The chosen manufacturer and the root above it are expanded; it takes focus only
				// when nothing is selected or the Scanners root has focus, so a remembered device
				// keeps focus.
				TreeListNode node = treeListScanners.FindNodeByFieldValue(cm_sD_NAME, m_CurrentManufacturer);
				if (node != null)
				{
					node.Expanded = true;
					node.ParentNode.Expanded = true;
					if (treeListScanners.Selection.Count == 0 || treeListScanners.FocusedNode.GetValue(cm_sD_NAME).Equals(Resources.TreeList_Scanners))
					{
						treeListScanners.FocusedNode = node;
					}
				}
			}
			// if initializing, and top node selected, expand the tree
			if (reason == ScannerConfigUtils.DisplayReason.Init && (treeListScanners.FocusedNode.Tag as DeviceListNodeTag).tagType == DeviceType.Category)
			{
				// Only the Scanners root carries the Category tag, so on Init the tree is expanded
				// only when no device node took focus.
				treeListScanners.FocusedNode.Expanded = true;
			}
			// now do buttons
			DoButtons();
			// Default labels are refreshed on Init only; filter and manufacturer changes don't
			// alter the default.
			if (reason == ScannerConfigUtils.DisplayReason.Init)
			{
				UpdateDefaults();
			}
			// Balances the increment at entry; with the count back at zero, handlers resume normal
			// work.
			UnSuppressEvents();
		}

		/// <summary>
		/// Fill the manufacturer left filter combo box list.
		/// </summary>
		private void BuildManufacturerComboList()
		{
			ComboBoxItemCollection items = comboBoxEditManufacturer.Properties.Items;
			items.Clear();
			// The All entry shows localized text but carries the fixed cm_strAll value; each
			// manufacturer uses its name as both text and value.
			items.Add(new NamedValuePair(Resources.Manufacturer_All, cm_strAll));
			foreach (ScannerData.Manufacturer manufacturer in m_QualifiedMfgList)
			{
				items.Add(new NamedValuePair(manufacturer.Name, manufacturer.Name));
			}
		}

		/// <summary>
		/// Create a subset of manufacturer list by filtering out manufacturers who have no scanners that pass the specified filters in use.
		/// </summary>
		private void FilterManufacturers()
		{
			// Before InitScannerData has run there is no total list, and the qualified list is
			// left untouched.
			if (m_TotalMfgList == null)
			{
				return;
			}
			m_QualifiedMfgList.Clear();
			foreach (ScannerData.Manufacturer manufacturer in m_TotalMfgList)
			{
				if (ManufacturerPassFilter(manufacturer))
				{
					m_QualifiedMfgList.Add(manufacturer);
				}
			}
		}

		/// <summary>
		/// Is there any hope of finding a scanner for this manufacturer given all filters in use?
		/// </summary>
		/// <returns>bool</returns>
		private bool ManufacturerPassFilter(ScannerData.Manufacturer sdMfg)
		{
			// The condition reduces to no OEM name, or certified unchecked. A manufacturer then
			// qualifies if it is the current selection (so the chosen entry stays in the combo
			// even when none of its scanners pass) or if any of its scanners passes.
			if (string.IsNullOrEmpty(m_CurrentOEMName) || (!string.IsNullOrEmpty(m_CurrentOEMName) && !checkEditVRSCertified.Checked))
			{
				if (sdMfg.Name.Equals(m_CurrentManufacturer))
				{
					return true;
				}
				foreach (ScannerData.ScannerInfo scannerInfo in sdMfg.ScannerList)
				{
					if (ScannerPassFilter(scannerInfo))
					{
						return true;
					}
				}
			}
			else
			{
				bool bFound = false;
				// With an OEM name and the certified box checked, no per-scanner test is made
				// here; each known OEM name maps to one fixed manufacturer name, several names
				// sharing one, and any other OEM name qualifies no manufacturer.
				switch (m_CurrentOEMName)
				{
					case ("PFUPRO"):
					case ("PFUCGA"):
					case ("PFU"):
						{
							if (sdMfg.Name.Equals("Fujitsu"))
							{
								bFound = true;
							}
							break;
						}
					case ("HPPRO"):
					case ("HP"):
						{
							if (sdMfg.Name.Equals("HP"))
							{
								bFound = true;
							}
							break;
						}
					case ("Kodak"):
						{
							if (sdMfg.Name.Equals("Kodak"))
							{
								bFound = true;
							}
							break;
						}
					case ("Canon"):
						{
							if (sdMfg.Name.Equals("Canon"))
							{
								bFound = true;
							}
							break;
						}
					case ("Avision"):
						{
							if (sdMfg.Name.Equals("Avision"))
							{
								bFound = true;
							}
							break;
						}
					default:
						{
							bFound = false;
							break;
						}
				}
				return bFound;
			}
			return false;
		}

		/// <summary>
		/// Which of four icons to use hollowed out or solid and preselected or not.
		/// </summary>
		private int GetIconInx(ScannerData.ScannerInfo si)
		{
			// Index pairs (not default / default): certified with driver 4/5, certified only 6/7,
			// driver only 8/9, neither 3/10. ToggleIcon swaps within these pairs, so both must
			// change together.
			if (si.VRSCertified && si.DriverInstalled)
			{
				return si.Name.Equals(m_CurrentDefaultScanner) ? 5 : 4;
			}
			if (si.VRSCertified)
			{
				return si.Name.Equals(m_CurrentDefaultScanner) ? 7 : 6;
			}
			if (si.DriverInstalled)
			{
				return si.Name.Equals(m_CurrentDefaultScanner) ? 9 : 8;
			}
			return si.Name.Equals(m_CurrentDefaultScanner) ? 10 : 3;
		}

		/// <summary>
		/// Is there any hope of finding this scanner given all filters in use?
		/// </summary>
		/// <param name="si"></param>
		/// <returns></returns>
		private bool ScannerPassFilter(ScannerData.ScannerInfo si)
		{
			// The first matching rule decides; a scanner that meets none of them passes.
			bool bPasses = true;

			// In Application mode only certified scanners pass, whatever the checkboxes say.
			if ((m_StartupSource == StartupSource.Application) && (!si.VRSCertified))
			{
				bPasses = false;
			}
			else if (checkEditVRSCertified.Checked && !si.VRSCertified)
			{
				bPasses = false;
			}
			else if (checkEditConfiguredSources.Checked)
			{
				// A result of 0 excludes the scanner. This branch comes before the OEM branch, so
				// the OEM list is not consulted while the configured box is checked.
				if (ScannerConfigUtils.ScannerConfig_DeviceHasSources(si.Name) == 0)
				{
					bPasses = false;
				}
			}
			else if (checkEditVRSCertified.Checked && !string.IsNullOrEmpty(m_CurrentOEMName))
			{
				// OEM's only have special ScannerXXXX.dat files if entering Scanner configuration through
				// a certain OEM scan control.
				bool bFound = false;
				if (m_scScannerNames == null)
				{
					// The buffer size is passed by ref; after the call the loop reads as many
					// bytes as nNames then holds.
					int nNames = 32767;
					byte[] sNames = new byte[32767];
					m_scScannerNames = new StringCollection();
					// A failing call only warns; whatever the buffer and nNames hold are still
					// parsed.
					if (ScannerConfigUtils.ScannerConfig_GetVRSScannerList(null, false, m_CurrentOEMName, sNames, ref nNames) != (int)ScannerConfigUtils.ErrorCodes.scNoError)
					{
						MsgBox.ShowWarning(this, string.Format(Resources.Warning_TooManyOEMScannersToDisplay, m_CurrentOEMName), Resources.DialogTitle_ConfigurationError);
					}
					if (nNames > 0)
					{
						StringBuilder sb = new StringBuilder();
						// Names are separated by zero bytes and each byte is widened to a char.
						// Example: 'A',0,'B','C',0 with nNames 5 yields "A" and "BC"; repeated
						// zeros add nothing, and a final name with no zero after it within nNames
						// is not added.
						for (int roll = 0; roll < nNames; roll++)
						{
							if (sNames[roll] != 0)
							{
								sb.Append((char)sNames[roll]);
							}
							else if (sb.Length > 0)
							{
								m_scScannerNames.Add(sb.ToString());
								sb.Length = 0;
							}
						}
						// For the "PFU" OEM name a fixed extra list from ScannerConfigUtils is
						// appended to the names read.
						if (m_CurrentOEMName.Equals("PFU"))
						{
							for (int i = 0; i < ScannerConfigUtils.scannersPFU_HVRS.Length; i++)
							{
								m_scScannerNames.Add(ScannerConfigUtils.scannersPFU_HVRS[i].ToString());
							}
						}
					}
				}
				if (m_scScannerNames != null)
				{
					foreach (var name in m_scScannerNames)
					{
						// Exact, case-sensitive comparison of the device name.
						if (si.Name.Equals(name))
						{
							bFound = true;
							break;
						}
					}
				}
				bPasses = bFound;
			}
			return bPasses;
		}

		/// <summary>
		/// Display the scanners within the treelist.
		/// </summary>
		private void DisplayScanners()
		{
			treeListScanners.ClearNodes();
			// Reset so a node from the cleared tree is never focused; it is set again only if the
			// default device is added below.
			m_SelectedNode = null;
			// The root uses icon 0 unfocused and 1 focused, as do manufacturer nodes; tags record
			// the node kind that DoButtons, tooltips and ToggleIcon check.
			TreeListNode folderScanners = treeListScanners.AppendNode(null, null,
				new DeviceListNodeTag(DeviceType.Category, null, null));
			folderScanners.SetValue(cm_sD_NAME, Resources.TreeList_Scanners);
			folderScanners.ImageIndex = 0;
			folderScanners.SelectImageIndex = 1;
			ArrayList mfgList = new ArrayList();
			// With a specific manufacturer chosen, only that one is shown, and only if it
			// qualified; otherwise the root stays empty.
			if (!string.IsNullOrEmpty(m_CurrentManufacturer) && (!m_CurrentManufacturer.Equals(cm_strAll)))
			{
				foreach (ScannerData.Manufacturer manufacturer in m_QualifiedMfgList)
				{
					if (manufacturer.Name.Equals(m_CurrentManufacturer))
					{
						mfgList.Add(manufacturer);
						break;
					}
				}
			}
			else
			{
				mfgList.AddRange(m_QualifiedMfgList.ToArray());
			}
			foreach (ScannerData.Manufacturer manufacturer in mfgList)
			{
				TreeListNode parentNode = treeListScanners.AppendNode(null, folderScanners,
					new DeviceListNodeTag(DeviceType.Manufacturer, manufacturer, null));
				parentNode.SetValue(cm_sD_NAME, manufacturer.Name);
				parentNode.ImageIndex = 0;
				parentNode.SelectImageIndex = 1;
				foreach (ScannerData.ScannerInfo scannerInfo in manufacturer.ScannerList)
				{
					// Scanners are filtered one by one, so a manufacturer node can end up with no
					// children, for example the selected manufacturer or one qualified in OEM
					// mode.
					if (ScannerPassFilter(scannerInfo))
					{
						int imgInx = GetIconInx(scannerInfo);
						TreeListNode node = treeListScanners.AppendNode(null, parentNode,
							new DeviceListNodeTag(DeviceType.Scanner, manufacturer, scannerInfo));
						node.SetValue(cm_sD_NAME, scannerInfo.Name);
						node.ImageIndex = imgInx;
						node.SelectImageIndex = imgInx;
						// If several nodes carry the default name, the last one added is kept.
						if (!string.IsNullOrEmpty(m_CurrentDefaultScanner) &&
							scannerInfo.Name.Equals(m_CurrentDefaultScanner))
						{
							m_SelectedNode = node;
						}
					}
				}
			}
		}

		/// <summary>
		/// Iff the file import driver was installed, display some of its information.
		/// </summary>
		private void DisplayFileImport()
		{
			// Adds a second top-level Other group holding the File Import device; when that device
			// is the default it replaces any scanner found by DisplayScanners as the node to
			// focus.
			ScannerData.FileImport fi = new ScannerData.FileImport();
			bool currentDefault = fi.Name.Equals(m_CurrentDefaultScanner);
			// file import category
			TreeListNode parentNode = treeListScanners.AppendNode(null, null,
				new DeviceListNodeTag(DeviceType.Other, null, null));
			parentNode.SetValue(cm_sD_NAME, Resources.TreeList_Other);
			parentNode.ImageIndex = 0;
			parentNode.SelectImageIndex = 1;
			// file import device
			TreeListNode node = treeListScanners.AppendNode(null, parentNode,
				new DeviceListNodeTag(DeviceType.FileImport, null, fi));
			node.SetValue(cm_sD_NAME, "File Import");
			// 11 marks the default and 2 a non-default File Import; ToggleIcon swaps between them.
			node.ImageIndex = currentDefault ? 11 : 2;
			node.SelectImageIndex = currentDefault ? 11 : 2;
			if (currentDefault)
			{
				m_SelectedNode = node;
			}
		}

		/// <summary>
		/// Show the Other node for the TreeList or not.
		/// </summary>
		/// <param name="bShow"></param>
		private void ShowOtherNode(bool bShow)
		{
			treeListScanners.BeginUpdate();
			// The Other group is found by its resource text; it is added when missing and show is
			// asked, removed when present and hide is asked, and otherwise left alone.
			TreeListNode node = treeListScanners.FindNodeByFieldValue(cm_sD_NAME, Resources.TreeList_Other);
			if (bShow && (node == null))
			{
				DisplayFileImport();
			}
			else if (!bShow && (node != null))
			{
				treeListScanners.Nodes.Remove(node);
			}
			treeListScanners.EndUpdate();
		}

		/// <summary>
		/// Show the most obvious initial selection.
		/// </summary>
		private void ShowInitialSelection()
		{
			if (m_SelectedNode != null)
			{
				// Focuses the default device found during the rebuild.
				treeListScanners.SetFocusedNode(m_SelectedNode);
			}
			else
			{
				// Without a default name the focus is left where it is.
				if (m_CurrentDefaultScanner.Equals(string.Empty))
				{
					return;
				}
				// A default name unknown to the scanner data leads to a question, with No as the
				// default button.
				if (!m_ScannerData.ScannerExists(m_CurrentDefaultScanner))
				{
					// The busy form is the owner while it is still shown during LoadScannerInformation;
					// otherwise this control is. The default is cleared only if the user
					// says Yes and the reset returns 0.
					Control owner = (m_BusyForm != null && !m_BusyForm.IsDisposed) ? m_BusyForm : (Control)this;
					if (MsgBox.AskQuestion(owner, string.Format(Resources.Warning_SystemClearDefaultScanner, m_CurrentDefaultScanner), Resources.DialogTitle_ConfigurationError, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
					{
						if (ScannerConfigUtils.ScannerConfig_ResetDefaultScanner() == 0)
						{
							m_CurrentDefaultScanner = string.Empty;
							UpdateDefaults();
						}
					}
				}
			}
		}

		/// <summary>
		/// Find a node in the treeview by recursively searching specified node.
		/// </summary>
		/// <param name="treeListNode"></param>
		/// <param name="nodeName"></param>
		/// <returns></returns>
		private TreeListNode FindRecursive(TreeListNode treeListNode, string nodeName)
		{
			// Iterate through the children and children of children and then for node name...
			foreach (TreeListNode tn in treeListNode.Nodes)
			{
				// Each child is compared before its own subtree is searched, so the first match in
				// depth-first order is returned.
				if (tn.GetValue(cm_sD_NAME).Equals(nodeName))
				{
					return tn;
				}

				TreeListNode treeListNode2 = this.FindRecursive(tn, nodeName);
				if (treeListNode2 != null) return treeListNode2;
			}

			return null;
		}

		/// <summary>
		/// Find a node in the TreeView.
		/// </summary>
		/// <param name="nodeName"></param>
		/// <returns></returns>
		private TreeListNode FindNodeByName(string nodeName)
		{
			// Compares each top-level node, then searches below it, covering every level of the
			// tree.
			foreach (TreeListNode treeListNode in treeListScanners.Nodes)
			{
				if (treeListNode.GetValue(cm_sD_NAME).Equals(nodeName))
				{
					return treeListNode;
				}

				TreeListNode node2 = this.FindRecursive(treeListNode, nodeName);
				if (node2 != null) return node2;
			}
			return null;
		}

		/// <summary>
		/// Find a node in the TreeView.
		/// </summary>
		/// <param name="nodeName"></param>
		/// <returns></returns>
		private TreeListNode FindNodeByName(TreeListNodes treeListNodes, string nodeName)
		{
			// This overload compares only the nodes in the given collection, without descending.
			foreach (TreeListNode treeListNode in treeListNodes)
			{
				if (treeListNode.GetValue(cm_sD_NAME).Equals(nodeName))
				{
					return treeListNode;
				}
			}
			return null;
		}

		/// <summary>
		/// Enable or disable the buttons based on the current state.
		/// </summary>
		private void DoButtons()
		{
			// With no selection all three buttons are disabled.
			if (treeListScanners.Selection.Count == 0)
			{
				simpleButtonSetDefault.Enabled = false;
				simpleButtonConfigureSources.Enabled = false;
				simpleButtonRestoreDefaults.Enabled = false;
				return;
			}
			DeviceListNodeTag tag = (DeviceListNodeTag)treeListScanners.FocusedNode.Tag;
			// Set-default and configure-sources apply only to scanner and File Import nodes, never
			// to categories or manufacturers.
			if (tag.tagType == DeviceType.Scanner || tag.tagType == DeviceType.FileImport)
			{
				simpleButtonSetDefault.Enabled = true;
				simpleButtonConfigureSources.Enabled = true;
				if (tag.tagType == DeviceType.Scanner)
				{
					// Restore-defaults is enabled only when DeviceHasSources returns exactly 1.
					int hasSources = ScannerConfigUtils.ScannerConfig_DeviceHasSources(tag.tagScanner.Name);
					simpleButtonRestoreDefaults.Enabled = (hasSources == 1);
				}
				else // is file import
				{
					simpleButtonRestoreDefaults.Enabled = false;
				}
			}
			else
			{
				simpleButtonSetDefault.Enabled = false;
				simpleButtonConfigureSources.Enabled = false;
				simpleButtonRestoreDefaults.Enabled = false;
			}
		}

		/// <summary>
		/// Update the defaults.
		/// </summary>
		private void UpdateDefaults()
		{
			// No default clears both labels and skips the source lookup.
			if (string.IsNullOrEmpty(m_CurrentDefaultScanner))
			{
				labelDefaultScanner.Text = string.Empty;
				labelDefaultSource.Text = string.Empty;
				return;
			}
			// The properties double each '&' so the label shows it literally: "A&B" becomes
			// "A&&B".
			labelDefaultScanner.Text = CurrentDefaultScanner;
			GetDefaultSource();
			labelDefaultSource.Text = string.IsNullOrEmpty(m_CurrentDefaultSource) ? string.Empty : CurrentDefaultSource;
		}

		/// <summary>
		/// Get the current default source.
		/// </summary>
		private void GetDefaultSource()
		{
			// Capture and AddScannerModal never show a default source.
			if (string.IsNullOrEmpty(m_CurrentDefaultScanner) ||
				(m_StartupSource == StartupSource.Capture) ||
				(m_StartupSource == StartupSource.AddScannerModal))
			{
				m_CurrentDefaultSource = string.Empty;
				return;
			}
			StringBuilder sb = new StringBuilder(100, 100);
			// Only a successful, non-empty read replaces the field; otherwise the earlier value
			// stays.
			if (ScannerConfigUtils.ScannerConfig_GetScannerDefaultSource(m_CurrentDefaultScanner, sb, 99) == (int)ScannerConfigUtils.ErrorCodes.scNoError && sb.Length > 0)
			{
				m_CurrentDefaultSource = sb.ToString(0, sb.Length);
			}
		}

		/// <summary>
		/// One of the three filters has been changed.
		/// </summary>
		private void FiltersChanged()
		{
			// Same pattern as the handlers: skip the redisplay when nested, and always balance the
			// counter.
			if (!SuppressEvents())
			{
				DisplayAll(ScannerConfigUtils.DisplayReason.FilterChange);
			}
			UnSuppressEvents();
		}

		/// <summary>
		/// Get the currently selected ScannerInfo object.
		/// </summary>
		/// <returns>ScannerInfo</returns>
		private ScannerData.ScannerInfo GetSelectedScannerInfo()
		{
			// Returns the focused node's device for scanner and File Import tags; categories,
			// manufacturers or no selection give null, which callers treat as nothing to do.
			if (treeListScanners.Selection.Count > 0)
			{
				DeviceListNodeTag tag = (DeviceListNodeTag)treeListScanners.FocusedNode.Tag;
				if (tag.tagType == DeviceType.Scanner || tag.tagType == DeviceType.FileImport)
				{
					return tag.tagScanner;
				}
			}
			return null;
		}

		/// <summary>
		/// A new default device may exist. If so, update the icons.
		/// </summary>
		private void CheckForNewDefaultDevice()
		{
			string oldDefaultDevice = m_CurrentDefaultScanner;
			StringBuilder sb = new StringBuilder(100, 100);
			// Unlike InitScannerData, a failed read here makes the default empty.
			int sts = ScannerConfigUtils.ScannerConfig_GetDefaultScanner(sb, 99);
			m_CurrentDefaultScanner = (sts == (int)ScannerConfigUtils.ErrorCodes.scNoError)
				? sb.ToString(0, sb.Length) : string.Empty;
			// Example: old default "A" with icon 5 and new default "B" with icon 8 end as 4 and 9.
			if (!oldDefaultDevice.Equals(m_CurrentDefaultScanner))
			{
				if (!string.IsNullOrEmpty(oldDefaultDevice)) ToggleIcon(oldDefaultDevice);
				if (!string.IsNullOrEmpty(m_CurrentDefaultScanner)) ToggleIcon(m_CurrentDefaultScanner);
				m_NewDefaultScanner = true;
			}
			// Labels are refreshed even without a change, so a new default source is picked up.
			UpdateDefaults();
		}

		/// <summary>
		/// Turn the scanner icon on if default else turn it off.
		/// </summary>
		/// <param name="deviceName"></param>
		private void ToggleIcon(string deviceName)
		{
			// Takes the first node with that name; non-device nodes are left unchanged.
			TreeListNode node = treeListScanners.FindNodeByFieldValue(cm_sD_NAME, deviceName);
			if (node == null) return;
			DeviceListNodeTag tag = (DeviceListNodeTag)node.Tag;
			if (tag.tagType != DeviceType.Scanner && tag.tagType != DeviceType.FileImport) return;
			if (tag.tagScanner.Name.Equals(deviceName))
			{
				int current = node.ImageIndex;
				int newOne = -1;
				// Swaps the default and non-default icon of each pair; an index not listed, such
				// as 0 or 1, gives -1.
				switch (current)
				{
					case 3:
						{
							newOne = 10;
							break;
						}
					case 4:
						{
							newOne = 5;
							break;
						}
					case 5:
						{
							newOne = 4;
							break;
						}
					case 6:
						{
							newOne = 7;
							break;
						}
					case 7:
						{
							newOne = 6;
							break;
						}
					case 8:
						{
							newOne = 9;
							break;
						}
					case 9:
						{
							newOne = 8;
							break;
						}
					case 10:
						{
							newOne = 3;
							break;
						}
					// file import
					case 2:
						{
							newOne = 11;
							break;
						}
					case 11:
						{
							newOne = 2;
							break;
						}
				}
				// now set the new image
				node.ImageIndex = newOne;
				node.SelectImageIndex = newOne;
			}
		}
		#endregion

		#region Event methods
		/// <summary>
		/// Make the background highlighting to be the width of the node not the width of the string.
		/// </summary>
		private void treeListScanners_CustomDrawNodeCell(object sender, CustomDrawNodeCellEventArgs e)
		{
			TreeList tl = sender as TreeList;
			// Only the focused node is drawn here; other cells keep the default drawing.
			if (e.Node == tl.FocusedNode)
			{
				// The cell is cleared to the window color, then a highlight box sized to the
				// measured text plus one pixel is filled and the text drawn on it; Handled stops
				// the default drawing.
				e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds);
				var rect = new System.Drawing.Rectangle(
					e.EditViewInfo.ContentRect.Left,
					e.EditViewInfo.ContentRect.Top,
					Convert.ToInt32(e.Graphics.MeasureString(e.CellText, treeListScanners.Font).Width + 1.0f),
					Convert.ToInt32(e.Graphics.MeasureString(e.CellText, treeListScanners.Font).Height));
				e.Graphics.FillRectangle(SystemBrushes.Highlight, rect);
				e.Graphics.DrawString(e.CellText, treeListScanners.Font, SystemBrushes.HighlightText, rect);
				e.Handled = true;
			}
		}

		/// <summary>
		/// Do scanner tooltips.
		/// </summary>
		private void toolTipScannerList_GetActiveObjectInfo(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e)
		{
			if (e.SelectedControl is TreeList)
			{
				TreeListHitInfo hitInfo = ((TreeList)e.SelectedControl).CalcHitInfo(e.ControlMousePosition);
				// Tooltips are given only over cells of scanner or File Import nodes.
				if (hitInfo.HitInfoType == HitInfoType.Cell)
				{
					object obj = new TreeListCellToolTipInfo(hitInfo.Node, hitInfo.Column, null);
					DeviceListNodeTag tag = (DeviceListNodeTag)hitInfo.Node.Tag;
					if (tag.tagType == DeviceType.Scanner || tag.tagType == DeviceType.FileImport)
					{
						int supportType = tag.tagScanner.VrsSupportType;
						// Support types map to a label: 1, 4 and 6 to one, 2 and 5 to another, 3
						// and 7 to their own. The tooltip reads name, label, a space and the
						// driver.
						if (supportType == 1 || supportType == 4 || supportType == 6)
						{
							m_ScannerType = " : ISIS";
						}
						else if (supportType == 2 || supportType == 5)
						{
							m_ScannerType = " : TWAIN";
						}
						else if (supportType == 3)
						{
							m_ScannerType = " : HVRS KFXSCSI";
						}
						else if (supportType == 7)
						{
							m_ScannerType = " : File Import";
						}

						e.Info = new ToolTipControlInfo(obj, tag.tagScanner.Name + m_ScannerType + " " + tag.tagScanner.Driver.ToString());
					}
				}
			}
		}

		/// <summary>
		/// Handle a double click from the treelist.
		/// </summary>
		private void treeListScanners_DoubleClick(object sender, EventArgs e)
		{
			// In Application mode a double click does nothing; otherwise it opens the source
			// configuration dialog.
			if (m_StartupSource != StartupSource.Application)
			{
				//we only want double-click to launch settings for Galtarix Capture, not for KHPRO applications
				simpleButtonConfigureSources_Click(sender, e);
			}
		}

		/// <summary>
		/// Handle a user's change of focus in treelist.
		/// </summary>
		private void treeListScanners_AfterFocusNode(object sender, NodeEventArgs e)
		{
			// Skipped during rebuilds, since DisplayAll calls DoButtons itself at the end.
			if (!SuppressEvents())
			{
				DoButtons();
			}
			UnSuppressEvents();
		}

		/// <summary>
		/// Handle a change in the filter checkbox for certified scanners.
		/// </summary>
		private void checkEditVRSCertified_CheckStateChanged(object sender, EventArgs e)
		{
			if (!SuppressEvents())
			{
				DisplayAll(ScannerConfigUtils.DisplayReason.FilterChange);
			}
			// The flag is set even when the redisplay was suppressed, so applying saved values in
			// LoadScannerInformation also marks the settings changed.
			m_bSettingsChanged = true;
			UnSuppressEvents();
		}

		/// <summary>
		/// Handle a change in the filter checkbox for configured scanners.
		/// </summary>
		private void checkEditConfiguredSources_CheckStateChanged(object sender, EventArgs e)
		{
			if (!SuppressEvents())
			{
                DisplayAll(ScannerConfigUtils.DisplayReason.FilterChange);
            }
            m_bSettingsChanged = true;
			UnSuppressEvents();
		}

		/// <summary>
		/// Handle a change in the filter manufacturer choice.
		/// </summary>
		private void comboBoxEditManufacturer_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (!SuppressEvents())
			{
				NamedValuePair namedValuePair = (NamedValuePair)comboBoxEditManufacturer.SelectedItem;
				// Only a real change of manufacturer redisplays, and MfgChange does not refilter
				// the qualified manufacturers.
				if (comboBoxEditManufacturer.SelectedIndex >= 0 && (m_CurrentManufacturer.Equals(namedValuePair.Value) == false))
				{
					m_CurrentManufacturer = namedValuePair.Value;
					DisplayAll(ScannerConfigUtils.DisplayReason.MfgChange);
				}
			}
			m_bSettingsChanged = true;
			UnSuppressEvents();
		}

		/// <summary>
		/// Handle a user's push of the button to select the current scanner as default.
		/// </summary>
		public void simpleButtonSetDefault_Click(object sender, EventArgs e)
		{
			ScannerData.ScannerInfo info = GetSelectedScannerInfo();
			if (info == null)
			{
				return;
			}
			// A missing driver only warns; configuration is still attempted for this device.
			if (!info.DriverInstalled)
			{
				string message = string.Format(Resources.Warning_ScannerDriverNotInstalledYet, info.Driver, info.Name);
				string title = Resources.DialogTitle_ScannerDriverNotFound;
				// select this scanner anyway and warn the user
				MsgBox.ShowWarning(this, message, title);
			}
			Cursor oldCursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			int nScanType = 0;
			int nReserved = 0;
			// Run from Capture, the ForAscent variant is used; both get name, driver, zero scan
			// type and reserved values, and false as the last flag.
			int sts = m_RunFromCapture
				? ScannerConfigUtils.ScannerConfig_ConfigScanner_ForAscent(info.Name, info.Driver, nScanType, nReserved, false)
				: ScannerConfigUtils.ScannerConfig_ConfigScanner(info.Name, info.Driver, nScanType, nReserved, false);
			// On failure the status code is shown and the method returns before the buttons and
			// icons are updated.
			if (sts != (int)ScannerConfigUtils.ErrorCodes.scNoError)
			{
				MessageBox.Show(string.Format(Resources.Error_ConfigureScanner, sts.ToString()), Resources.DialogTitle_ConfigurationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}
			DoButtons();
			// The default is read back instead of assumed, so icons and labels reflect what the
			// configuration call actually did.
			CheckForNewDefaultDevice();
			Cursor.Current = oldCursor;
		}

		/// <summary>
		/// Handle the push of a button to configure data sources for the currently selected scanner.
		/// </summary>
		private void simpleButtonConfigureSources_Click(object sender, EventArgs e)
		{
			ScannerData.ScannerInfo info = GetSelectedScannerInfo();
			if (info == null)
			{
				return;
			}
			// The dialog gets this control and the device; after it closes, labels and buttons are
			// refreshed, since sources or the default source may have changed.
			ConfigureSources dlg = new ConfigureSources(this, info);
			dlg.ShowDialog(this);
			UpdateDefaults();
			DoButtons();
		}

		/// <summary>
		/// Handle the push of a button to restore defaults for data sources of the currently select scanner.
		/// </summary>
		private void simpleButtonRestoreDefaults_Click(object sender, EventArgs e)
		{
			ScannerData.ScannerInfo info = GetSelectedScannerInfo();
			if (info == null)
			{
				return;
			}
			Cursor oldCursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			// Restores source settings for the selected device; on success the default is re-read
			// before the buttons are updated.
			int sts = ScannerConfigUtils.ScannerConfig_RestoreDefaults(info.Name, info.Driver);
			if (sts != (int)ScannerConfigUtils.ErrorCodes.scNoError)
			{
				MessageBox.Show(string.Format(Resources.Error_RestoreDefaults, sts.ToString()), Resources.DialogTitle_ConfigurationError, MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}
			CheckForNewDefaultDevice();
			DoButtons();
			Cursor.Current = oldCursor;
		}

		/// <summary>
		/// We need to know when the user control control is visible so that we can perform the screen stretch stuff one time.
		/// </summary>
		private void UserControlScannerConfiguration_VisibleChanged(object sender, EventArgs e)
		{
			if (this.Visible)
			{
				VacUtility.AdminLogMethodEnter("UserControlScannerConfiguration_VisibleChanged()");
				VacUtility.AdminLog("Size {0}x{1}", Size.Width, Size.Height);
				if (!m_bResizerOnce)
				{
					// Tree, filter group and label panel are widened to the control's width minus
					// one pixel the first time the control becomes visible.
					this.treeListScanners.Size = new Size(this.Size.Width - 1, this.treeListScanners.Size.Height);
					this.groupLimitScannerList.Size = new Size(this.Size.Width - 1, this.groupLimitScannerList.Size.Height);
					this.panelControl1.Size = new Size(this.Size.Width - 1, this.panelControl1.Size.Height);
					m_bResizerOnce = true;
				}
				VacUtility.AdminLogMethodExit("UserControlScannerConfiguration_VisibleChanged()");
			}
		}
		#endregion

		#region WinForms Designer
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Designer components are disposed only on an explicit Dispose, not from a finalizer.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserControlScannerConfiguration));
            this.treeListScanners = new DevExpress.XtraTreeList.TreeList();
            this.treeListColumnScanners = new DevExpress.XtraTreeList.Columns.TreeListColumn();
            this.imageListScannerIcons = new System.Windows.Forms.ImageList(this.components);
            this.toolTipScannerList = new DevExpress.Utils.ToolTipController(this.components);
            this.groupLimitScannerList = new DevExpress.XtraEditors.GroupControl();
            this.comboBoxEditManufacturer = new DevExpress.XtraEditors.ComboBoxEdit();
            this.labelManufacturer = new DevExpress.XtraEditors.LabelControl();
            this.checkEditConfiguredSources = new DevExpress.XtraEditors.CheckEdit();
            this.checkEditVRSCertified = new DevExpress.XtraEditors.CheckEdit();
            this.simpleButtonSetDefault = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonConfigureSources = new DevExpress.XtraEditors.SimpleButton();
            this.simpleButtonRestoreDefaults = new DevExpress.XtraEditors.SimpleButton();
            this.imageCollectionScannerIcons = new DevExpress.Utils.ImageCollection(this.components);
            this.labelCurrentDefaultScanner = new DevExpress.XtraEditors.LabelControl();
            this.labelCurrentDefaultSource = new DevExpress.XtraEditors.LabelControl();
            this.labelDefaultScanner = new DevExpress.XtraEditors.LabelControl();
            this.labelDefaultSource = new DevExpress.XtraEditors.LabelControl();
            this.panelControl1 = new DevExpress.XtraEditors.PanelControl();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.treeListScanners)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupLimitScannerList)).BeginInit();
            this.groupLimitScannerList.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxEditManufacturer.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkEditConfiguredSources.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkEditVRSCertified.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.imageCollectionScannerIcons)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl1)).BeginInit();
            this.panelControl1.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // treeListScanners
            // 
            resources.ApplyResources(this.treeListScanners, "treeListScanners");
            this.treeListScanners.Columns.AddRange(new DevExpress.XtraTreeList.Columns.TreeListColumn[] {
            this.treeListColumnScanners});
            this.treeListScanners.Name = "treeListScanners";
            this.treeListScanners.OptionsBehavior.Editable = false;
            this.treeListScanners.OptionsView.ShowColumns = false;
            this.treeListScanners.OptionsView.ShowHorzLines = false;
            this.treeListScanners.OptionsView.ShowIndicator = false;
            this.treeListScanners.OptionsView.ShowVertLines = false;
            this.treeListScanners.OptionsView.TreeLineStyle = DevExpress.XtraTreeList.LineStyle.None;
            this.treeListScanners.SelectImageList = this.imageListScannerIcons;
            this.treeListScanners.ToolTipController = this.toolTipScannerList;
            this.treeListScanners.AfterFocusNode += new DevExpress.XtraTreeList.NodeEventHandler(this.treeListScanners_AfterFocusNode);
            this.treeListScanners.CustomDrawNodeCell += new DevExpress.XtraTreeList.CustomDrawNodeCellEventHandler(this.treeListScanners_CustomDrawNodeCell);
            this.treeListScanners.DoubleClick += new System.EventHandler(this.treeListScanners_DoubleClick);
            // 
            // treeListColumnScanners
            // 
            resources.ApplyResources(this.treeListColumnScanners, "treeListColumnScanners");
            this.treeListColumnScanners.FieldName = "name";
            this.treeListColumnScanners.Name = "treeListColumnScanners";
            // 
            // imageListScannerIcons
            // 
            this.imageListScannerIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListScannerIcons.ImageStream")));
            this.imageListScannerIcons.TransparentColor = System.Drawing.Color.Transparent;
            this.imageListScannerIcons.Images.SetKeyName(0, "");
            this.imageListScannerIcons.Images.SetKeyName(1, "");
            this.imageListScannerIcons.Images.SetKeyName(2, "");
            this.imageListScannerIcons.Images.SetKeyName(3, "");
            this.imageListScannerIcons.Images.SetKeyName(4, "");
            this.imageListScannerIcons.Images.SetKeyName(5, "");
            this.imageListScannerIcons.Images.SetKeyName(6, "");
            this.imageListScannerIcons.Images.SetKeyName(7, "");
            this.imageListScannerIcons.Images.SetKeyName(8, "");
            this.imageListScannerIcons.Images.SetKeyName(9, "");
            this.imageListScannerIcons.Images.SetKeyName(10, "");
            this.imageListScannerIcons.Images.SetKeyName(11, "");
            // 
            // toolTipScannerList
            // 
            this.toolTipScannerList.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
            this.toolTipScannerList.GetActiveObjectInfo += new DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventHandler(this.toolTipScannerList_GetActiveObjectInfo);
            // 
            // groupLimitScannerList
            // 
            resources.ApplyResources(this.groupLimitScannerList, "groupLimitScannerList");
            this.groupLimitScannerList.Controls.Add(this.comboBoxEditManufacturer);
            this.groupLimitScannerList.Controls.Add(this.labelManufacturer);
            this.groupLimitScannerList.Controls.Add(this.checkEditConfiguredSources);
            this.groupLimitScannerList.Controls.Add(this.checkEditVRSCertified);
            this.groupLimitScannerList.Name = "groupLimitScannerList";
            // 
            // comboBoxEditManufacturer
            // 
            resources.ApplyResources(this.comboBoxEditManufacturer, "comboBoxEditManufacturer");
            this.comboBoxEditManufacturer.Name = "comboBoxEditManufacturer";
            this.comboBoxEditManufacturer.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(((DevExpress.XtraEditors.Controls.ButtonPredefines)(resources.GetObject("comboBoxEditManufacturer.Properties.Buttons"))))});
            this.comboBoxEditManufacturer.ToolTipController = this.toolTipScannerList;
            this.comboBoxEditManufacturer.SelectedIndexChanged += new System.EventHandler(this.comboBoxEditManufacturer_SelectedIndexChanged);
            // 
            // labelManufacturer
            // 
            resources.ApplyResources(this.labelManufacturer, "labelManufacturer");
            this.labelManufacturer.Name = "labelManufacturer";
            // 
            // checkEditConfiguredSources
            // 
            resources.ApplyResources(this.checkEditConfiguredSources, "checkEditConfiguredSources");
            this.checkEditConfiguredSources.Name = "checkEditConfiguredSources";
            this.checkEditConfiguredSources.Properties.Caption = resources.GetString("checkEditConfiguredSources.Properties.Caption");
            this.checkEditConfiguredSources.ToolTipController = this.toolTipScannerList;
            this.checkEditConfiguredSources.CheckStateChanged += new System.EventHandler(this.checkEditConfiguredSources_CheckStateChanged);
            // 
            // checkEditVRSCertified
            // 
            resources.ApplyResources(this.checkEditVRSCertified, "checkEditVRSCertified");
            this.checkEditVRSCertified.Name = "checkEditVRSCertified";
            this.checkEditVRSCertified.Properties.Appearance.Options.UseTextOptions = true;
            this.checkEditVRSCertified.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            this.checkEditVRSCertified.Properties.Caption = resources.GetString("checkEditVRSCertified.Properties.Caption");
            this.checkEditVRSCertified.ToolTipController = this.toolTipScannerList;
            this.checkEditVRSCertified.CheckStateChanged += new System.EventHandler(this.checkEditVRSCertified_CheckStateChanged);
            // 
            // simpleButtonSetDefault
            // 
            this.simpleButtonSetDefault.Appearance.Options.UseTextOptions = true;
            this.simpleButtonSetDefault.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            resources.ApplyResources(this.simpleButtonSetDefault, "simpleButtonSetDefault");
            this.simpleButtonSetDefault.Name = "simpleButtonSetDefault";
            this.simpleButtonSetDefault.ToolTipController = this.toolTipScannerList;
            this.simpleButtonSetDefault.Click += new System.EventHandler(this.simpleButtonSetDefault_Click);
            // 
            // simpleButtonConfigureSources
            // 
            this.simpleButtonConfigureSources.Appearance.Options.UseTextOptions = true;
            this.simpleButtonConfigureSources.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            resources.ApplyResources(this.simpleButtonConfigureSources, "simpleButtonConfigureSources");
            this.simpleButtonConfigureSources.Name = "simpleButtonConfigureSources";
            this.simpleButtonConfigureSources.ToolTipController = this.toolTipScannerList;
            this.simpleButtonConfigureSources.Click += new System.EventHandler(this.simpleButtonConfigureSources_Click);
            // 
            // simpleButtonRestoreDefaults
            // 
            this.simpleButtonRestoreDefaults.Appearance.Options.UseTextOptions = true;
            this.simpleButtonRestoreDefaults.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            resources.ApplyResources(this.simpleButtonRestoreDefaults, "simpleButtonRestoreDefaults");
            this.simpleButtonRestoreDefaults.Name = "simpleButtonRestoreDefaults";
            this.simpleButtonRestoreDefaults.ToolTipController = this.toolTipScannerList;
            this.simpleButtonRestoreDefaults.Click += new System.EventHandler(this.simpleButtonRestoreDefaults_Click);
            // 
            // imageCollectionScannerIcons
            // 
            this.imageCollectionScannerIcons.ImageStream = ((DevExpress.Utils.ImageCollectionStreamer)(resources.GetObject("imageCollectionScannerIcons.ImageStream")));
            // 
            // labelCurrentDefaultScanner
            // 
            resources.ApplyResources(this.labelCurrentDefaultScanner, "labelCurrentDefaultScanner");
            this.labelCurrentDefaultScanner.Name = "labelCurrentDefaultScanner";
            // 
            // labelCurrentDefaultSource
            // 
            resources.ApplyResources(this.labelCurrentDefaultSource, "labelCurrentDefaultSource");
            this.labelCurrentDefaultSource.Name = "labelCurrentDefaultSource";
            // 
            // labelDefaultScanner
            // 
            resources.ApplyResources(this.labelDefaultScanner, "labelDefaultScanner");
            this.labelDefaultScanner.Name = "labelDefaultScanner";
            // 
            // labelDefaultSource
            // 
            resources.ApplyResources(this.labelDefaultSource, "labelDefaultSource");
            this.labelDefaultSource.Name = "labelDefaultSource";
            // 
            // panelControl1
            // 
            resources.ApplyResources(this.panelControl1, "panelControl1");
            this.panelControl1.Controls.Add(this.tableLayoutPanel1);
            this.panelControl1.Name = "panelControl1";
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.labelDefaultSource, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelCurrentDefaultSource, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelCurrentDefaultScanner, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelDefaultScanner, 1, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // UserControlScannerConfiguration
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.simpleButtonRestoreDefaults);
            this.Controls.Add(this.simpleButtonConfigureSources);
            this.Controls.Add(this.simpleButtonSetDefault);
            this.Controls.Add(this.groupLimitScannerList);
            this.Controls.Add(this.treeListScanners);
            this.Controls.Add(this.panelControl1);
            this.Name = "UserControlScannerConfiguration";
            this.VisibleChanged += new System.EventHandler(this.UserControlScannerConfiguration_VisibleChanged);
            ((System.ComponentModel.ISupportInitialize)(this.treeListScanners)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupLimitScannerList)).EndInit();
            this.groupLimitScannerList.ResumeLayout(false);
            this.groupLimitScannerList.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxEditManufacturer.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkEditConfiguredSources.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.checkEditVRSCertified.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.imageCollectionScannerIcons)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl1)).EndInit();
            this.panelControl1.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion
	}
}
