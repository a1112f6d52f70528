/*
 * A modal dialog that lists the sources configured for one scanner, marks which one is the device
 * default, and lets the user set the default, create, delete, inspect or bulk-create sources
 * through ScannerConfigUtils calls. InitList rebuilds the tree from the ';'-separated name and
 * type lists that the native call fills in. The button handlers call ScannerConfigUtils and then
 * patch the tree in place instead of reloading it, except for Create, which reloads.
 * m_DefaultSource mirrors the device default, and ToggleSourceIcon keeps each node's icon in step
 * with it. DoButtons is re-run after every focus change.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Nodes;
using DevExpress.XtraTreeList.ViewInfo;
using GaltarixVRS.Common;
using Galtarix.VRS.Administration.Console.Common.Generic;

namespace Galtarix.VRS.Administration.Console.ScannerConfiguration
{
	public class ConfigureSources : DevExpress.XtraEditors.XtraForm
	{
		#region Constructors and Destructors

		/// <summary>
		/// InitializeComponent must run first because InitList reads and fills treeListSources.
		/// m_ScannerInfo must be set before InitList, which uses its Name for every native call.
		/// parent may be null; only the Help handler depends on it, and it checks for null.
		/// </summary>
		public ConfigureSources(UserControlScannerConfiguration parent, ScannerData.ScannerInfo scannerInfo)
		{
			InitializeComponent();
			m_ScannerConfiguration = parent;
			m_ScannerInfo = scannerInfo;
			Text = String.Format(Properties.Resources.DialogTitle_ConfigureSourcesFor, m_ScannerInfo.Name);

			GaltarixVRS.Common.TooltipHelper.SetSuperTip(simpleButtonSet, Properties.Resources.ConfigureSources_DeviceDefaultSource_Tooltip);
			GaltarixVRS.Common.TooltipHelper.SetSuperTip(simpleButtonNew, Properties.Resources.ConfigureSources_New_Tooltip);
			GaltarixVRS.Common.TooltipHelper.SetSuperTip(simpleButtonDelete, Properties.Resources.ConfigureSources_Delete_Tooltip);
			GaltarixVRS.Common.TooltipHelper.SetSuperTip(simpleButtonProperties, Properties.Resources.ConfigureSources_Properties_Tooltip);
			GaltarixVRS.Common.TooltipHelper.SetSuperTip(simpleButtonCreate, Properties.Resources.ConfigureSources_CreateStandardSources_Tooltip);
			GaltarixVRS.Common.TooltipHelper.SetSuperTip(simpleButtonHelp, Properties.Resources.ConfigureSources_Help_Tooltip);
			GaltarixVRS.Common.TooltipHelper.SetSuperTip(simpleButtonClose, Properties.Resources.ConfigureSources_Close_Tooltip);

			InitList();
			InitSourceTypeTable();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion

		#region Properties

		public UserControlScannerConfiguration ScannerConfiguration
		{
			get { return m_ScannerConfiguration; }
		}

		public ScannerData.ScannerInfo ScannerInfo
		{
			get { return m_ScannerInfo; }
		}

		/// <summary>
		/// Looks the type up by the integer's decimal string, because the dictionary keys are
		/// strings. An unknown type gives String.Empty, so a tooltip for such a source is blank.
		/// </summary>
		public string SourceTypeInt2String(int sourceType)
		{
			string type;
			bool found = m_SourceTypeDictionary.TryGetValue(sourceType.ToString(), out type);
			return found ? type : String.Empty;
		}

		/// <summary>
		/// Reverse lookup by linear scan over the table. The match is exact and case-sensitive, so
		/// the text must equal a description character for character. It returns -1 when nothing
		/// matches.
		/// </summary>
		public int SourceTypeString2Int(string sourceType)
		{
			foreach (KeyValuePair<string, string> sourceInfo in m_SourceTypeDictionary)
			{
				if (sourceInfo.Value.Equals(sourceType))
				{
					int type;
					return (Int32.TryParse(sourceInfo.Key, out type)) ? type : -1;
				}
			}
			return -1;
		}

		#endregion

		#region Implementation - Fields

		private UserControlScannerConfiguration m_ScannerConfiguration;
		private ScannerData.ScannerInfo m_ScannerInfo;
		/// <summary>
		/// Name of the device default source as last read or set. It starts as String.Empty and is
		/// set to null when the default is deleted, so readers check it for null before comparing.
		/// </summary>
		private string m_DefaultSource = String.Empty;
		/// <summary>
		/// Maps a ScannerSourceType value, written as a decimal string, to its display description.
		/// It is filled once by InitSourceTypeTable.
		/// </summary>
		private Dictionary<string, string> m_SourceTypeDictionary;

		private System.ComponentModel.IContainer components;
		private DevExpress.XtraEditors.LabelControl labelConfiguredSources;
		private DevExpress.XtraTreeList.TreeList treeListSources;
		private DevExpress.XtraTreeList.Columns.TreeListColumn treeListColumnScanners;
		private System.Windows.Forms.ImageList imageListSourceIcons;
		private DevExpress.Utils.ImageCollection imageCollectionSourceIcons;
		private DevExpress.XtraEditors.SimpleButton simpleButtonSet;
		private DevExpress.XtraEditors.SimpleButton simpleButtonNew;
		private DevExpress.XtraEditors.SimpleButton simpleButtonDelete;
		private DevExpress.XtraEditors.SimpleButton simpleButtonProperties;
		private DevExpress.XtraEditors.SimpleButton simpleButtonCreate;
		private DevExpress.XtraEditors.SimpleButton simpleButtonHelp;
		private DevExpress.XtraEditors.SimpleButton simpleButtonClose;
		private DevExpress.Utils.ToolTipController toolTipConfigureSources;

		#endregion

		#region Implementation

		/// <summary>
		/// The name of the focused node is captured before ClearNodes so that focus can be restored
		/// to the same source after the rebuild.
		/// </summary>
		private void InitList()
		{
			string currentDeviceDefaultSource = treeListSources.Selection.Count > 0 ? treeListSources.FocusedNode.GetValue("name") as string : null;

			treeListSources.ClearNodes();

			// The maximum capacity equals the capacity, so the buffers never grow. Each capacity
			// is passed to the native call as the buffer size.
			StringBuilder sourceList = new StringBuilder(2000, 2000);
			StringBuilder typeList = new StringBuilder(2000, 2000);
			int retCode = ScannerConfigUtils.ScannerConfig_GetScannerSources(m_ScannerInfo.Name, sourceList, sourceList.Capacity, typeList, typeList.Capacity);
			// When there are too many sources, only a warning is shown. Whatever names were
			// returned are still listed below.
			if (retCode == (int)ScannerConfigUtils.ErrorCodes.scTooManySources)
			{
				MsgBox.ShowWarning(this, String.Format(Properties.Resources.Warning_TooManySourcesToDisplay, m_ScannerInfo.Name), Properties.Resources.DialogTitle_ConfigurationError);
			}
			else if (retCode != 0)
			{
				String strError = String.Format(Properties.Resources.Error_FailedGetSourceInfo, retCode.ToString());
				MsgBox.ShowError(this, strError, Properties.Resources.DialogTitle_ConfigurationError);
				Galtarix.VRS.UI.Common.Utilities.Commons.WriteToEventLog("Galtarix VRS Administration Console", strError, EventLogEntryType.Error);
			}

			// The list is also built after a non-zero error code, as long as some names came back.
			if (sourceList.Length > 0)
			{
				StringBuilder deviceDefaultSource = new StringBuilder(100, 100); ;
				// m_DefaultSource is replaced only when the call returns 0. Otherwise it keeps its
				// previous value.
				if (ScannerConfigUtils.ScannerConfig_GetScannerDefaultSource(m_ScannerInfo.Name, deviceDefaultSource, deviceDefaultSource.Capacity) == 0)
					m_DefaultSource = deviceDefaultSource.ToString(0, deviceDefaultSource.Length);

				// Split with a count of 100 yields at most 100 parts, and the last part keeps any
				// remaining separators. types[i] is paired with sources[i] by position.
				string[] sources = sourceList.ToString(0, sourceList.Length).Split(new char[] { ';' }, 100);
				string[] types = typeList.ToString(0, typeList.Length).Split(new char[] { ';' }, 100);

				TreeListNode sourceNodeToFocus = null;
				if (sources.Length > 0)
				{
					int i = 0;
					foreach (string sourceName in sources)
					{
						int imageIndex = ((m_DefaultSource != null) && (sourceName.Equals(m_DefaultSource))) ? (int)ScannerDefaultSourceImageIndex.YesDefaultSource : (int)ScannerDefaultSourceImageIndex.NoDefaultSource;

						int sourceType = 0; ;
						// If the type text does not parse, TryParse leaves sourceType at 0.
						Int32.TryParse(types[i++], out sourceType);
						TreeListNode newNode = treeListSources.AppendNode(null, null, new SourceListNodeTag(sourceName, sourceType));
						newNode.SetValue("name", sourceName);
						newNode.ImageIndex = imageIndex;
						newNode.SelectImageIndex = imageIndex;
						// Focus goes to the last appended node that matches either the remembered
						// name or the default. Example: sources "A;B;C" with default B and C
						// focused before: B is picked, then C replaces it.
						if ((!string.IsNullOrEmpty(currentDeviceDefaultSource) && currentDeviceDefaultSource.Equals(sourceName)) || imageIndex == ((int)ScannerDefaultSourceImageIndex.YesDefaultSource))
							sourceNodeToFocus = newNode;
					}
				}
				if (sourceNodeToFocus != null)
					treeListSources.FocusedNode = sourceNodeToFocus;
				// Sorting by the "name" column means the display order follows the name, not the
				// order the native call returned.
				treeListSources.Columns["name"].SortOrder = SortOrder.Ascending;
			}
			DoButtons();
		}

		/// <summary>
		/// Set, Properties and Delete act on the focused node, so they are enabled only while one
		/// exists. The other buttons stay enabled.
		/// </summary>
		private void DoButtons()
		{
			bool hasSelection = treeListSources.FocusedNode != null;

			simpleButtonSet.Enabled = hasSelection;
			simpleButtonProperties.Enabled = hasSelection;
			simpleButtonDelete.Enabled = hasSelection;
		}

		private void InitSourceTypeTable()
		{
			m_SourceTypeDictionary = new Dictionary<string, string>();

			// Dictionary.Add throws on a duplicate key, so every ScannerSourceType value used here
			// must be distinct.
			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_ISIS_Driver_AIPE_software_image_processing).ToString(), "Software VRS -- ISIS scanning with Image Processing (AIPE)");
			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_ISIS_Driver_Software_image_processing).ToString(), "Software VRS -- ISIS scanning");
			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_ISIS_Driver_AIPE_image_processing).ToString(), "ISIS scanning with Image Processing (AIPE)");
			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_ISIS_Driver).ToString(), "ISIS scanning");

			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_WIA_Driver_AIPE_software_image_processing).ToString(), "Software VRS -- TWAIN scanning with Image Processing (AIPE)");
			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_WIA_Driver_Software_image_processing).ToString(), "Software VRS -- TWAIN scanning");
			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_WIA_Driver_AIPE_image_processing).ToString(), "TWAIN scanning with Image Processing (AIPE)");
			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_WIA_Driver).ToString(), "TWAIN scanning");

			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_ASPI_Driver_AIPE_software_image_processing).ToString(), "Hardware VRS -- SCSI scanning with Image processing (AIPE)");
			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_ASPI_Driver).ToString(), "Hardware  VRS -- SCSI scanning");

			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_Import_Driver_Software_image_processing).ToString(), "Galtarix Software -- Import from disk with image processing");
			m_SourceTypeDictionary.Add(((int)ScannerSourceType.st_Import_Driver).ToString(), "Galtarix Software -- Import from disk without image processing");
		}

		/// <summary>
		/// Flips rather than sets the icon of the first top-level node with this name. Callers
		/// toggle the old default and the new one exactly once each. A name with no node changes
		/// nothing.
		/// </summary>
		private void ToggleSourceIcon(string sourceName)
		{
			foreach (TreeListNode node in treeListSources.Nodes)
			{
				SourceListNodeTag tag = (SourceListNodeTag)node.Tag;
				if (tag.m_SourceName.Equals(sourceName))
				{
					int newImageIndex = node.ImageIndex == (int)ScannerDefaultSourceImageIndex.NoDefaultSource ? (int)ScannerDefaultSourceImageIndex.YesDefaultSource : (int)ScannerDefaultSourceImageIndex.NoDefaultSource;
					node.ImageIndex = newImageIndex;
					node.SelectImageIndex = newImageIndex;
					break;
				}
			}
		}
		#endregion

		#region Control/Custom Events
		/// <summary>
		/// Only the focused node is drawn here. The cell is cleared to the window colour, and a
		/// highlight box only as wide as the text plus one pixel is painted. Handled=true
		/// suppresses the default painting. Other nodes are drawn normally.
		/// </summary>
		private void treeListSources_CustomDrawNodeCell(object sender, CustomDrawNodeCellEventArgs e)
		{
			TreeList treeList = sender as TreeList;

			if (e.Node != treeList.FocusedNode)
				return;
			e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds);
			Rectangle rec2 = new Rectangle(e.EditViewInfo.ContentRect.Left, e.EditViewInfo.ContentRect.Top,
				Convert.ToInt32(e.Graphics.MeasureString(e.CellText, treeListSources.Font).Width + 1),
				Convert.ToInt32(e.Graphics.MeasureString(e.CellText, treeListSources.Font).Height));
			e.Graphics.FillRectangle(SystemBrushes.Highlight, rec2);
			e.Graphics.DrawString(e.CellText, treeListSources.Font, SystemBrushes.HighlightText, rec2);
			e.Handled = true;
		}

		private void toolTipConfigureSources_GetActiveObjectInfo(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e)
		{
			if (e.SelectedControl is TreeList)
			{
				// The hover position is mapped to a tree cell. Hovering a cell shows that source's
				// type description, taken from the node tag's integer type.
				TreeListHitInfo info = (e.SelectedControl as TreeList).CalcHitInfo(e.ControlMousePosition);
				if (info.HitInfoType == DevExpress.XtraTreeList.HitInfoType.Cell)
				{
					TreeListCellToolTipInfo cellInfo = new TreeListCellToolTipInfo(info.Node, info.Column, null);

					SourceListNodeTag nodeTag = (SourceListNodeTag)info.Node.Tag;
					e.Info = new ToolTipControlInfo(cellInfo, SourceTypeInt2String(nodeTag.m_SourceTypeInt));
				}
			}
		}

		private void simpleButtonSet_Click(object sender, EventArgs e)
		{
			// Handlers that use FocusedNode return early on an empty selection.
			if (treeListSources.Selection.Count == 0)
				return;

			SourceListNodeTag nodeTag = (SourceListNodeTag)treeListSources.FocusedNode.Tag;
			int retCode = ScannerConfigUtils.ScannerConfig_SetScannerDefaultSource(m_ScannerInfo.Name, nodeTag.m_SourceName);
			if (retCode == 0)
			{
				// The old default is toggled back first, then the new one. Setting the current
				// default again toggles the same node twice, so its icon ends up unchanged.
				if (m_DefaultSource != null)  // Remove the old default
					ToggleSourceIcon(m_DefaultSource);

				// Update the previous default and new default
				m_DefaultSource = nodeTag.m_SourceName;
				ToggleSourceIcon(m_DefaultSource);
				treeListSources.Refresh();
			}
			else
			{
				string strError = String.Format(Properties.Resources.Error_SetDeviceDefaultSource, retCode.ToString());
				MsgBox.ShowError(this, strError, Properties.Resources.DialogTitle_ConfigurationError);
				Galtarix.VRS.UI.Common.Utilities.Commons.WriteToEventLog("Galtarix VRS Administration Console", strError, EventLogEntryType.Error);
			}
		}

		/// <summary>
		/// The dialog gets an empty source name. The tree is updated only when the dialog returns
		/// OK and reports that a source was created.
		/// </summary>
		private void simpleButtonNew_Click(object sender, EventArgs e)
		{
			SourceProperties sourceProperties = new SourceProperties(this, String.Empty);
			if (sourceProperties.ShowDialog(this) == DialogResult.OK)
			{
				if (sourceProperties.NewSourceCreated)
				{
					string sourceName = sourceProperties.SourceName;
					string sourceType = sourceProperties.SourceType;
					// The dialog's type text is turned back into a number through the description
					// table. A text not in the table gives -1.
					int sourceTypeInt = SourceTypeString2Int(sourceType);

					TreeListNode newNode = treeListSources.AppendNode(null, null, new SourceListNodeTag(sourceName, sourceTypeInt));
					newNode.SetValue("name", sourceName);
					newNode.ImageIndex = (int)ScannerDefaultSourceImageIndex.NoDefaultSource;
					newNode.SelectImageIndex = (int)ScannerDefaultSourceImageIndex.NoDefaultSource;

					StringBuilder deviceDefaultSource = new StringBuilder(100, 100); ;
					int retCode = ScannerConfigUtils.ScannerConfig_GetScannerDefaultSource(m_ScannerInfo.Name, deviceDefaultSource, deviceDefaultSource.Capacity);
					// Only the buffer length is checked here, not retCode. When no default is
					// reported, the new source is made the device default.
					if (deviceDefaultSource.Length == 0) // No Default source. Make the new one the default.
					{
						retCode = ScannerConfigUtils.ScannerConfig_SetScannerDefaultSource(m_ScannerInfo.Name, sourceName);
						if (retCode == 0)
						{
							ToggleSourceIcon(sourceName);
							m_DefaultSource = sourceName;
						}
						else
						{
							string strError = String.Format(Properties.Resources.Error_SetDeviceDefaultSource, retCode.ToString());
							MsgBox.ShowError(this, strError, Properties.Resources.DialogTitle_ConfigurationError);
							Galtarix.VRS.UI.Common.Utilities.Commons.WriteToEventLog("Galtarix VRS Administration Console", strError, EventLogEntryType.Error);
						}
					}
					// Focusing the new node raises AfterFocusNode. DoButtons is also called
					// directly.
					treeListSources.FocusedNode = newNode;
					DoButtons();
				}
			}
		}

		private void simpleButtonDelete_Click(object sender, EventArgs e)
		{
			if (treeListSources.Selection.Count == 0)
				return;

			TreeListNode currentNode = treeListSources.FocusedNode; ;
			SourceListNodeTag currentNodeTag = (SourceListNodeTag)currentNode.Tag;

			string sourceName = currentNodeTag.m_SourceName;

			// Button2 makes "No" the default answer, so pressing Enter does not delete.
			if (MsgBox.AskQuestion(this, String.Format(Properties.Resources.Warning_DeleteSource, sourceName), Properties.Resources.DialogTitle_DeleteSource, MessageBoxDefaultButton.Button2) == DialogResult.No)
				return;

			// Whether the deleted source was the default is worked out before the delete, while
			// its name can still be compared.
			bool updateDefault = ((m_DefaultSource != null) && (sourceName.Equals(m_DefaultSource)));

			int ret = ScannerConfigUtils.ScannerConfig_DeleteSource(m_ScannerInfo.Name, sourceName);
			// On failure the tree and m_DefaultSource are left untouched.
			if (ret != 0)
			{
				string strError = String.Format(Properties.Resources.Error_DeleteSource, ret.ToString());
				MsgBox.ShowError(this, strError, Properties.Resources.DialogTitle_ConfigurationError);
				Galtarix.VRS.UI.Common.Utilities.Commons.WriteToEventLog("Galtarix VRS Administration Console", strError, EventLogEntryType.Error);
				return;
			}

			treeListSources.Nodes.Remove(currentNode);
			treeListSources.FocusedNode = null;
			DoButtons();

			// When the default was deleted, the source at Nodes[0] becomes the new default. If
			// setting it fails, m_DefaultSource stays null, though focus still moves to that node.
			// With no nodes left, there is no default.
			if (updateDefault)
			{
				m_DefaultSource = null;
				if (treeListSources.Nodes.Count > 0)
				{
					SourceListNodeTag nextNodeTag = (SourceListNodeTag)treeListSources.Nodes[0].Tag;
					string nextDefaultSource = nextNodeTag.m_SourceName;
					ret = ScannerConfigUtils.ScannerConfig_SetScannerDefaultSource(m_ScannerInfo.Name, nextDefaultSource);
					if (ret == 0)
					{
						ToggleSourceIcon(nextDefaultSource);
						m_DefaultSource = nextDefaultSource;
					}
					else
					{
						string strError = String.Format(Properties.Resources.Error_SetDeviceDefaultSource, ret.ToString());
						MsgBox.ShowError(this, strError, Properties.Resources.DialogTitle_ConfigurationError);
						Galtarix.VRS.UI.Common.Utilities.Commons.WriteToEventLog("Galtarix VRS Administration Console", strError, EventLogEntryType.Error);
					}
					treeListSources.FocusedNode = treeListSources.Nodes[0];
					DoButtons();
				}
			}
		}

		/// <summary>
		/// The dialog's result is ignored and the list is not reloaded afterwards.
		/// </summary>
		private void simpleButtonProperties_Click(object sender, EventArgs e)
		{
			if (treeListSources.Selection.Count == 0)
				return;

			SourceListNodeTag nodeTag = (SourceListNodeTag)treeListSources.FocusedNode.Tag;
			SourceProperties sourceProperties = new SourceProperties(this, nodeTag.m_SourceName);
			sourceProperties.ShowDialog(this);
		}

		private void simpleButtonCreate_Click(object sender, EventArgs e)
		{
			// The cursor is saved so that it can be restored after the possibly slow native call.
			Cursor currentCursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;

			// The scanner's driver is passed along with its name.
			int retCode = ScannerConfigUtils.ScannerConfig_CreateStandardSources(m_ScannerInfo.Name, m_ScannerInfo.Driver);
			if (retCode != 0)
			{
				string strError = String.Format(Properties.Resources.Error_CreateStandardSources, retCode.ToString());
				MsgBox.ShowError(this, strError, Properties.Resources.DialogTitle_ConfigurationError);
				Galtarix.VRS.UI.Common.Utilities.Commons.WriteToEventLog("Galtarix VRS Administration Console", strError, EventLogEntryType.Error);
			}

			// The list is reloaded even after a failure, so it shows whatever sources now exist.
			// InitList keeps the focused source by name.
			InitList();

			Cursor.Current = currentCursor;
		}

		private void simpleButtonClose_Click(object sender, EventArgs e)
		{
			Close();
		}

		/// <summary>
		/// Reuses the Properties handler, including its empty-selection guard.
		/// </summary>
		private void treeListSources_DoubleClick(object sender, EventArgs e)
		{
			simpleButtonProperties_Click(sender, e);
		}

		/// <summary>
		/// Keeps the button states in step with every focus change, including focus set from code.
		/// </summary>
		private void treeListSources_AfterFocusNode(object sender, NodeEventArgs e)
		{
			DoButtons();
		}

		private void simpleButtonHelp_Click(object sender, EventArgs e)
		{
			// Help is delegated to the parent control. Without a parent, an error is shown and
			// logged.
			if (m_ScannerConfiguration != null)
				m_ScannerConfiguration.ShowScannerConfigurationHelp("ConfigureSources");
			else
			{
				MsgBox.ShowError(this, Properties.Resources.Error_NoHelp, Properties.Resources.DialogTitle_Error);
				Galtarix.VRS.UI.Common.Utilities.Commons.WriteToEventLog("Galtarix VRS Administration Console", Properties.Resources.Error_NoHelp, EventLogEntryType.Error);
			}
		}
		/// <summary>
		/// F1 on the form uses the same path as the Help button. Handled=true keeps the request
		/// from reaching parent controls.
		/// </summary>
		private void ConfigureSources_HelpRequested(object sender, HelpEventArgs hlpevent)
		{
			this.simpleButtonHelp_Click(sender, hlpevent);
			hlpevent.Handled = true;
		}
		#endregion

		#region Windows Form Designer generated code

		/// <summary>
		/// SelectImageList points at imageListSourceIcons, so node ImageIndex values select one of
		/// its two images. The column's FieldName "name" is the key used by SetValue, GetValue and
		/// Columns["name"]. The event wiring here connects the handlers above.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConfigureSources));
			this.labelConfiguredSources = new DevExpress.XtraEditors.LabelControl();
			this.treeListSources = new DevExpress.XtraTreeList.TreeList();
			this.treeListColumnScanners = new DevExpress.XtraTreeList.Columns.TreeListColumn();
			this.imageListSourceIcons = new System.Windows.Forms.ImageList(this.components);
			this.toolTipConfigureSources = new DevExpress.Utils.ToolTipController(this.components);
			this.imageCollectionSourceIcons = new DevExpress.Utils.ImageCollection(this.components);
			this.simpleButtonSet = new DevExpress.XtraEditors.SimpleButton();
			this.simpleButtonNew = new DevExpress.XtraEditors.SimpleButton();
			this.simpleButtonDelete = new DevExpress.XtraEditors.SimpleButton();
			this.simpleButtonProperties = new DevExpress.XtraEditors.SimpleButton();
			this.simpleButtonCreate = new DevExpress.XtraEditors.SimpleButton();
			this.simpleButtonHelp = new DevExpress.XtraEditors.SimpleButton();
			this.simpleButtonClose = new DevExpress.XtraEditors.SimpleButton();
			((System.ComponentModel.ISupportInitialize)(this.treeListSources)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.imageCollectionSourceIcons)).BeginInit();
			this.SuspendLayout();
			// 
			// labelConfiguredSources
			// 
			resources.ApplyResources(this.labelConfiguredSources, "labelConfiguredSources");
			this.labelConfiguredSources.Name = "labelConfiguredSources";
			// 
			// treeListSources
			// 
			this.treeListSources.Columns.AddRange(new DevExpress.XtraTreeList.Columns.TreeListColumn[] {
			this.treeListColumnScanners});
			resources.ApplyResources(this.treeListSources, "treeListSources");
			this.treeListSources.Name = "treeListSources";
			this.treeListSources.OptionsBehavior.Editable = false;
			this.treeListSources.OptionsView.ShowColumns = false;
			this.treeListSources.OptionsView.ShowHorzLines = false;
			this.treeListSources.OptionsView.ShowIndicator = false;
			this.treeListSources.OptionsView.ShowVertLines = false;
			this.treeListSources.OptionsView.TreeLineStyle = DevExpress.XtraTreeList.LineStyle.Percent50;
			this.treeListSources.SelectImageList = this.imageListSourceIcons;
			this.treeListSources.ToolTipController = this.toolTipConfigureSources;
			this.treeListSources.AfterFocusNode += new DevExpress.XtraTreeList.NodeEventHandler(this.treeListSources_AfterFocusNode);
			this.treeListSources.CustomDrawNodeCell += new DevExpress.XtraTreeList.CustomDrawNodeCellEventHandler(this.treeListSources_CustomDrawNodeCell);
			this.treeListSources.DoubleClick += new System.EventHandler(this.treeListSources_DoubleClick);
			// 
			// treeListColumnScanners
			// 
			resources.ApplyResources(this.treeListColumnScanners, "treeListColumnScanners");
			this.treeListColumnScanners.FieldName = "name";
			this.treeListColumnScanners.Name = "treeListColumnScanners";
			// 
			// imageListSourceIcons
			// 
			this.imageListSourceIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListSourceIcons.ImageStream")));
			this.imageListSourceIcons.TransparentColor = System.Drawing.Color.Transparent;
			this.imageListSourceIcons.Images.SetKeyName(0, "");
			this.imageListSourceIcons.Images.SetKeyName(1, "");
			// 
			// toolTipConfigureSources
			// 
			this.toolTipConfigureSources.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip;
			this.toolTipConfigureSources.GetActiveObjectInfo += new DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventHandler(this.toolTipConfigureSources_GetActiveObjectInfo);
			// 
			// imageCollectionSourceIcons
			// 
			this.imageCollectionSourceIcons.ImageStream = ((DevExpress.Utils.ImageCollectionStreamer)(resources.GetObject("imageCollectionSourceIcons.ImageStream")));
			resources.ApplyResources(this.imageCollectionSourceIcons, "imageCollectionSourceIcons");
			// 
			// simpleButtonSet
			// 
			resources.ApplyResources(this.simpleButtonSet, "simpleButtonSet");
			this.simpleButtonSet.Name = "simpleButtonSet";
			this.simpleButtonSet.ToolTipController = this.toolTipConfigureSources;
			this.simpleButtonSet.Click += new System.EventHandler(this.simpleButtonSet_Click);
			// 
			// simpleButtonNew
			// 
			resources.ApplyResources(this.simpleButtonNew, "simpleButtonNew");
			this.simpleButtonNew.Name = "simpleButtonNew";
			this.simpleButtonNew.ToolTipController = this.toolTipConfigureSources;
			this.simpleButtonNew.Click += new System.EventHandler(this.simpleButtonNew_Click);
			// 
			// simpleButtonDelete
			// 
			resources.ApplyResources(this.simpleButtonDelete, "simpleButtonDelete");
			this.simpleButtonDelete.Name = "simpleButtonDelete";
			this.simpleButtonDelete.ToolTipController = this.toolTipConfigureSources;
			this.simpleButtonDelete.Click += new System.EventHandler(this.simpleButtonDelete_Click);
			// 
			// simpleButtonProperties
			// 
			resources.ApplyResources(this.simpleButtonProperties, "simpleButtonProperties");
			this.simpleButtonProperties.Name = "simpleButtonProperties";
			this.simpleButtonProperties.ToolTipController = this.toolTipConfigureSources;
			this.simpleButtonProperties.Click += new System.EventHandler(this.simpleButtonProperties_Click);
			// 
			// simpleButtonCreate
			// 
			resources.ApplyResources(this.simpleButtonCreate, "simpleButtonCreate");
			this.simpleButtonCreate.Name = "simpleButtonCreate";
			this.simpleButtonCreate.ToolTipController = this.toolTipConfigureSources;
			this.simpleButtonCreate.Click += new System.EventHandler(this.simpleButtonCreate_Click);
			// 
			// simpleButtonHelp
			// 
			resources.ApplyResources(this.simpleButtonHelp, "simpleButtonHelp");
			this.simpleButtonHelp.Name = "simpleButtonHelp";
			this.simpleButtonHelp.ToolTipController = this.toolTipConfigureSources;
			this.simpleButtonHelp.Click += new System.EventHandler(this.simpleButtonHelp_Click);
			// 
			// simpleButtonClose
			// 
			this.simpleButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.simpleButtonClose, "simpleButtonClose");
			this.simpleButtonClose.Name = "simpleButtonClose";
			this.simpleButtonClose.ToolTipController = this.toolTipConfigureSources;
			this.simpleButtonClose.Click += new System.EventHandler(this.simpleButtonClose_Click);
			// 
			// ConfigureSources
			// 
			this.AcceptButton = this.simpleButtonClose;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.simpleButtonClose;
			this.Controls.Add(this.simpleButtonClose);
			this.Controls.Add(this.simpleButtonHelp);
			this.Controls.Add(this.simpleButtonCreate);
			this.Controls.Add(this.simpleButtonProperties);
			this.Controls.Add(this.simpleButtonDelete);
			this.Controls.Add(this.simpleButtonNew);
			this.Controls.Add(this.simpleButtonSet);
			this.Controls.Add(this.treeListSources);
			this.Controls.Add(this.labelConfiguredSources);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ConfigureSources";
			this.ShowInTaskbar = false;
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.ConfigureSources_HelpRequested);
			((System.ComponentModel.ISupportInitialize)(this.treeListSources)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.imageCollectionSourceIcons)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion
	}

	/// <summary>
	/// Per-node payload stored in TreeListNode.Tag. Every handler casts Tag to this type to recover
	/// the source name and numeric type.
	/// </summary>
	public class SourceListNodeTag
	{
		public SourceListNodeTag(string sourceName, int sourceType)
		{
			m_SourceName = sourceName;
			m_SourceTypeInt = sourceType;
		}

		public string m_SourceName;
		public string m_SourceType;
		/// <summary>
		/// Numeric source type used by the tooltip lookup. It is -1 when the type text was not
		/// found in the description table.
		/// </summary>
		public int m_SourceTypeInt;
	}
}
