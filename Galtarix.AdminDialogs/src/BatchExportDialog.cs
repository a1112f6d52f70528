/*
 * Presents an export dialog where batch classes are moved between an available list and a selected
 * list, and profile and project options are set by check boxes. InitDialog must be called first.
 * It gets the database object and session, fills the lists from the database, sets a default save
 * path, restores persisted control states and moves a stored project-export setting into its check
 * box. The Export click locks the selected batch classes and configures the shared Work object;
 * TransferAndClose then writes the file through it and releases the locks. GetExportedItems and
 * GetExportedProfileItems let the caller read back what was chosen and transferred.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Threading;
using System.IO;

using Galtarix.AbsDB;
using Galtarix.ASBU.AscentAdmin;
using Galtarix.CaptureDataObjects;
using Galtarix.ASBU.Error;
using Galtarix.ASBU.AscentAdmin.Interop;
using Galtarix.ASBU.Configuration;
using Galtarix.ASBU.Forms;
using Galtarix.AscentCapture.ImportExport;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.ASBU.Security;
using Galtarix.ASBU.Xml;
using Galtarix.ACConfiguration;

namespace Galtarix.AdminDialogs
{
	/// <summary>
	/// Export wizard for ASBU
	/// </summary>
	public class BatchExportDialog : HelpForm
	{
		#region -  Member Variables  ------------------------------------------------------------------

		/// <summary>
		/// Work object shared by buttonExport_Click, which configures it, TransferAndClose, which
		/// hands it to frmMain, and GetExportedProfileItems; disposed in Dispose.
		/// </summary>
		private Work 					m_work						= null;
		/// <summary>
		/// Latest batch-class collection, overwritten by each GetBatchClassColl call and released
		/// as a COM object in Dispose.
		/// </summary>
		private AbsBatchDefColl			m_oBatchClasses				= null;
		private AbsAdminSession			m_oAdminSession				= null;
		/// <summary>
		/// Holds the per-class locks between LockBatchClassesForExport and
		/// UnlockBatchClassesAfterExport; null whenever no locks are held.
		/// </summary>
		private AdminImportSemaphore	m_oAdminImportSemaphore		= null;
		private IKdoLib.KdoDatabase		m_oKdbObj					= null;
		/// <summary>
		/// Passed to GetKdoDatabase by InitDialog.
		/// </summary>
		private const string			cm_strActivate				= "<activation-code>"; // Password
		
		/// <summary>
		/// Help topic IDs that ShowHelp picks according to the selected tab.
		/// </summary>
		private const int	cm_nBatchClassTabHelpID		= 158471;
		private const int	cm_nKCNSProfilesTabHelpID	= 158472;
		private const int	cm_nUserProfilesTabHelpID	= 158476;
		private const int	cm_nKTMTabHelpID			= 135315;
		
		/// <summary>
		/// Dictionary for with the batch class name as the key and the batch class ID as the value.
		/// </summary>
		Dictionary<String,int>	m_oBCIndexer;

		private        IContainer components           = null;
		private        Button     buttonCancel         = null;
		private        Button     buttonHelp           = null;
		private        Button     buttonExport         = null;
		private        TabControl tabImport            = null;
		private        TabPage    tabBatchClasses      = null;
		private        TabPage    tabKCNSProfiles      = null;
		private        TabPage    tabUserProfiles      = null;
		private        ListBox    lstAvailableBC       = null;
		private        Label      lblAvailable         = null;
		private        Button     buttonAdd            = null;
		private        Label      lblSelected          = null;
		private        ListBox    lstSelectedBC        = null;
		private        Button     buttonRemoveAll      = null;
		private        Button     buttonRemove         = null;
		private        Button     buttonAddAll         = null;
		private        CheckBox   chkExportKCNSProfiles= null;
		private        CheckBox   chkExportUserProfiles= null;
		/// <summary>
		/// Static, so once ConvertKTMExportConfigToUI finishes without an exception, later dialogs
		/// in the same process skip the migration.
		/// </summary>
		private static bool					sm_bConvertedKTMExportConfig	= false;
		
		private System.Windows.Forms.Button btnSaveAs;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox txtSaveAs;
		private System.Windows.Forms.SaveFileDialog saveFileDialog;
		private System.Windows.Forms.TableLayoutPanel tlbLayoutPanelFileName;
		private System.Windows.Forms.TabPage tabKTM;
		private System.Windows.Forms.CheckBox chkExportKTMProject;

		#endregion

		#region - Implementation -------------------------------------------------------------------
				
		/// <summary>
		/// Constructor
		/// </summary>
		public BatchExportDialog()
		{
			// Runs before InitializeComponent so the ApplyResources calls there already see the
			// thread's UI language.
			AscentInfo.SetThreadUILanguage( Thread.CurrentThread );
			InitializeComponent();

			// create our Import/Export object for the IImportExport interface
			m_work							= new Work();
			
			//Initializing a batch class name to batch class ID dictionary
			m_oBCIndexer					= new Dictionary<string, int>();

			// F1 goes through HelpForm_HelpRequested, which marks the event handled so it is not
			// passed on to parent controls.
			this.HelpRequested += new HelpEventHandler(HelpForm_HelpRequested);

			// Works on the controls created by InitializeComponent, so it must come after that
			// call.
			DorvolinFormResourceManager.ReplaceProductTokens( this );
		}
		
		/// <summary>
		/// bEnableKTMProject only enables or disables the project check box and leaves its checked
		/// state alone. On a COMException the message is shown and logged, DialogResult becomes
		/// Cancel, and the steps after the failing one are skipped.
		/// </summary>
		public void InitDialog(AbsAdminSession oAdminSession,
			bool bEnableKTMProject)
		{
			try
			{
				// The database object is kept for buttonExport_Click, which hands it to m_work,
				// and is released in Dispose.
				m_oKdbObj = oAdminSession.GetKdoDatabase(cm_strActivate);

				m_oAdminSession = oAdminSession;

				// InitListAvailableBC reads m_oAdminSession, so the session must be stored before
				// this call.
				InitListAvailableBC();

				InitSaveAsPath();

				DialogPersist persist = new DialogPersist(DorvolinResourceManager.ReplaceProductTokens(Utility.ApplicationTitle));
				// Restores the states that BatchExportForm_FormClosed saved under the same title
				// key.
				persist.RetrieveStates(this);

				// Runs after the lists are filled so Add All reflects the loaded classes; Export
				// starts enabled because the designer checks both profile boxes.
				UpdateButtons();

				if (!sm_bConvertedKTMExportConfig)
				{
					ConvertKTMExportConfigToUI();
				}

				chkExportKTMProject.Enabled = bEnableKTMProject;

				lstAvailableBC.Focus();
			}
            catch (System.Runtime.InteropServices.COMException objComExce)
			{
				Utility.ShowExclamationBox(objComExce.Message);
				Utility.LogError(objComExce.Source, (short)objComExce.ErrorCode, objComExce.Message);

				DialogResult = DialogResult.Cancel;
			}
		}//InitDialog

		/// <summary>
		/// Builds the default target as Documents, then DefaultExportSubDirectory, then
		/// DefaultExportFile, creating the folder when it is absent. The save dialog is pointed at
		/// the same folder, with .cab as its default extension.
		/// </summary>
		void InitSaveAsPath()
		{
			string strDocumentsPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
			string strDefaultExportPath = strDocumentsPath + Path.DirectorySeparatorChar + AdminDialogResources.DefaultExportSubDirectory;

			if (!Directory.Exists(strDefaultExportPath))
			{
				Directory.CreateDirectory(strDefaultExportPath);
			}
			txtSaveAs.Text = strDefaultExportPath + Path.DirectorySeparatorChar + AdminDialogResources.DefaultExportFile;
			saveFileDialog.FileName = AdminDialogResources.DefaultExportFile;
			saveFileDialog.DefaultExt = ".cab";
			saveFileDialog.InitialDirectory = strDefaultExportPath;
			saveFileDialog.AddExtension = true;
			saveFileDialog.Filter = AdminDialogResources.ExportFileFilter;
		}

		/// <summary>
		/// Fill the batch class collection and add it to the list
		/// </summary>
		private void InitListAvailableBC()
		{
			// Each name is mapped to its ID in m_oBCIndexer for GetExportedItems; Dictionary.Add
			// throws ArgumentException on a name already in the map.
			lstSelectedBC.Items.Clear();
			lstAvailableBC.Items.Clear();

			foreach (AbsBatchDef oBc in GetBatchClassColl())
			{
				lstAvailableBC.Items.Add(oBc.Name);
				m_oBCIndexer.Add(oBc.Name, oBc.BatchDefID);
			}
		}//InitListAvailableBC

		/// <summary>
		/// Get all the available Batch Classes
		/// </summary>
		private AbsBatchDefColl GetBatchClassColl()
		{
			// Asks for the latest existing version of every batch class, unfiltered. It is called
			// at load and again at export time, so the export checks against the current database.
			m_oBatchClasses = m_oAdminSession.GetBatchDefColl((int)AbsBatchDefVer.absbatchdefverLatestExisting, AbsCollType.abscolltypeUnfiltered);
			return m_oBatchClasses;
		}//GetBatchClassColl()

		/// <summary>
		/// Set button states based on the contents off the various controls
		/// </summary>
		private void UpdateButtons(object sender, EventArgs e)
		{
			UpdateButtons();
		}//UpdateButtons

		/// <summary>
		/// Set button states based on the contents off the various controls
		/// </summary>
		private void UpdateButtons()
		{
			// Export needs at least one selected class or one of the two profile boxes; the
			// project box does not count. Example: no classes selected and both boxes cleared
			// disables Export.
			buttonExport.Enabled	= lstSelectedBC.Items.Count > 0 ||
				chkExportKCNSProfiles.Checked || chkExportUserProfiles.Checked;

			buttonAddAll.Enabled    = lstAvailableBC.Items.Count > 0;
            buttonRemoveAll.Enabled = lstSelectedBC.Items.Count > 0;
            buttonRemove.Enabled    = lstSelectedBC.SelectedIndex != -1;
            buttonAdd.Enabled       = lstAvailableBC.SelectedIndex != -1;
		}

		private void buttonAdd_Click(object sender, EventArgs e) {
			// Removing an item from Items also drops it from SelectedItems, so index 0 reaches the
			// next selected item on each pass; without the removal the loop would not end. Because
			// the lists are sorted, each moved name lands in alphabetical order.
			while (lstAvailableBC.SelectedItems.Count > 0)
			{
				string item = lstAvailableBC.SelectedItems[0] as string;
				lstSelectedBC.Items.Add(item);
				lstAvailableBC.Items.Remove(item);
			}

			lstSelectedBC.Focus();
			UpdateButtons();
		}

		private void buttonRemove_Click(object sender, EventArgs e) {
			while (lstSelectedBC.SelectedItems.Count > 0)
			{
				string item = lstSelectedBC.SelectedItems[0] as string;
				lstAvailableBC.Items.Add(item);
				lstSelectedBC.Items.Remove(item);
			}

			lstAvailableBC.Focus();
			UpdateButtons();
		}

		private void buttonAddAll_Click(object sender, EventArgs e) {
			// Items are only read during the foreach and cleared afterwards, since removing from a
			// collection while enumerating it throws InvalidOperationException.
			foreach(string item in lstAvailableBC.Items)
			{
				lstSelectedBC.Items.Add(item);
			}

			lstAvailableBC.Items.Clear();
			UpdateButtons();
		}

		private void buttonRemoveAll_Click(object sender, EventArgs e) {
			foreach(string item in lstSelectedBC.Items)
			{
				lstAvailableBC.Items.Add(item);
			}

			lstSelectedBC.Items.Clear();
			UpdateButtons();
		}

		private void btnSaveAs_Click(object sender, System.EventArgs e)
		{
			// Only an OK result replaces the path and Cancel keeps the previous one; txtSaveAs is
			// read-only, so this dialog is how the path changes.
			if (saveFileDialog.ShowDialog().Equals(DialogResult.OK))
			{
				txtSaveAs.Text = this.saveFileDialog.FileName;
			}
		}

		/// <summary>
		/// Prepares m_work for export without writing the file. Because the designer sets
		/// buttonExport.DialogResult to OK, the form closes with OK unless this handler sets None
		/// to stay open or Abort.
		/// </summary>
		private void buttonExport_Click(object sender, EventArgs e) {
			// Saved so the finally block restores the flag on every exit path.
			bool bDisabledResourceLookup = m_oKdbObj.DisabledResourceLookup;
			try
			{
				m_oKdbObj.DisabledResourceLookup = true;

				m_work.SetDatabase(m_oKdbObj);
				m_work.SourceDirectory					= AscentInfo.ServerPath;
				m_work.DestinationDirectory				= AscentInfo.LocalPath;
				// Clearing and then creating empties the local staging directory before anything
				// is packaged.
				m_work.ClearDestinationDirectory();
				m_work.CreateDestinationDirectory();

				//Sieze the Admin semaphore to enable pages to be moved from NBD
				using (AdminSemaphore oAdminSemaphore = new AdminSemaphore())
				{
					// Seize the Admin Semaphore
					oAdminSemaphore.Seize();

					// A fresh list from the database, not the dialog's cached list, is used to
					// check that each selected class still exists.
					List<string> oBatchClassNamesList = new List<string>(lstAvailableBC.Items.Count);
					// Get the list of all the Batch Class names existing in the database
					foreach (AbsBatchDef oBc in GetBatchClassColl())
					{
						oBatchClassNamesList.Add(oBc.Name);
					}

					// get the Batch Class design objects and package them
					bool bBatchClassesSelected;
					// Locks are taken before any class is added to m_work. A failure partway
					// leaves the earlier locks in m_oAdminImportSemaphore, and the catch releases
					// them.
					if (lstSelectedBC.Items.Count > 0)
					{
						try
						{
							// Seize the batch classes before packaging them
							LockBatchClassesForExport();
						}
						catch (DorvolinException objDorvolinExce)
						{
							MessageBox.Show(AdminDialogResources.BatchClassLocked,
								Galtarix.ASBU.Error.DorvolinResourceManager.ReplaceProductTokens(Utility.ApplicationTitle),
								MessageBoxButtons.OK, MessageBoxIcon.Warning);

							Utility.LogError(objDorvolinExce.Source, 0, objDorvolinExce.Message);

							// Release the lock on the batch classes already locked
							UnlockBatchClassesAfterExport();

							// None keeps the dialog open so the user can change the selection and
							// retry.
							DialogResult = DialogResult.None;
							return;
						}

						foreach (string strBatchClassName in lstSelectedBC.Items)
						{
							// Check if the Batch Class name selected for export is existing in the DB
							if (!oBatchClassNamesList.Contains(strBatchClassName))
							{
								// The selected Batch Class name for export does not exist in the DB then throw a run
								// time error to abort the export operation.
								throw new System.Runtime.InteropServices.COMException(
									String.Format(AdminDialogResources.BatchClassMissing, Environment.NewLine));
							}
							m_work.Add(strBatchClassName);
						}
							bBatchClassesSelected = true;
					}
					else
					{
						bBatchClassesSelected = false;
					}

					m_work.ImportExportBatchClassData = bBatchClassesSelected;

					// get KCNS profiles from designers
					bool bKCNSProfileSelected = chkExportKCNSProfiles.Checked;
					m_work.ImportExportKCNSProfile = bKCNSProfileSelected;

					// get Usr profiles from designers
					bool bUsrProfileSelected = chkExportUserProfiles.Checked;
					m_work.ImportExportUserProfile = bUsrProfileSelected;

					// configure parameters for the KCNS encryption
					m_work.KCNSTransferMode = Work.TransferModes.Copy;
					m_work.TransferMode     = Work.TransferModes.Copy;

					//Copy the system batch for the selected Batch Classes
					m_work.CopySamplePages	= true;
				} //using
			}//try
            catch (System.Runtime.InteropServices.COMException objComExce)
			{
				Utility.ShowExclamationBox(objComExce.Message);
				Utility.LogError(objComExce.Source, (short)objComExce.ErrorCode, objComExce.Message);

				// Release the lock on the batch classes already locked
				UnlockBatchClassesAfterExport();

				// Abort replaces the OK that the Export button set, so the caller can tell a
				// failed preparation from a successful one.
				DialogResult = DialogResult.Abort;
			}
			catch (DorvolinException objDorvolinExce)
			{
				Utility.ShowExclamationBox(objDorvolinExce.Message);
				Utility.LogError(objDorvolinExce.Source, (short)objDorvolinExce.Error, objDorvolinExce.Message);

				// Release the lock on the batch classes already locked
				UnlockBatchClassesAfterExport();

				DialogResult = DialogResult.Abort;
			}
			finally
			{
				// Runs after either catch, so the flag is restored even when preparation fails.
				m_oKdbObj.DisabledResourceLookup = bDisabledResourceLookup;
			}
		}//buttonExport_Click

		/// <summary>
		/// Call the transfer method and close if successful
		/// </summary>
		public void TransferAndClose()
		{
			// Writes to the path in txtSaveAs through a frmMain built on m_work. The locks taken
			// by buttonExport_Click are released in finally whether the transfer succeeds or
			// throws; only COMException is caught, and other exceptions propagate after unlocking.
			try
			{
				// Get the file name to create
				string strSaveFileName = txtSaveAs.Text;

				frmMain frmMainWork = new frmMain(m_work);
				frmMainWork.Transfer(strSaveFileName);

				DialogResult	= DialogResult.OK;
			}
			catch (System.Runtime.InteropServices.COMException objComExce)
			{
				Utility.ShowExclamationBox(objComExce.Message);
				Utility.LogError(objComExce.Source, (short)objComExce.ErrorCode, objComExce.Message);

				DialogResult    = DialogResult.Cancel;
			}
			finally
			{
				// Release the lock on the batch classes exported
				UnlockBatchClassesAfterExport();
			}
		}//TransferAndClose

		/// <summary>
		/// Returns the names and ID's of "selected" batch classes
		/// <param name="nBatchClassIDs">An array holding the batch classe IDs.</param>
		/// <param name="strBatchClassNames">An array holding the batch class names.</param>
		/// <param name="bExportKTMProject">Whether the project is to be exported.</param>
		/// </summary>
		public int GetExportedItems(out int[] nBatchClassIDs, out string[] strBatchClassNames, out bool bExportKTMProject)
		{
			// Arrays are sized and filled in lstSelectedBC order, which is alphabetical because
			// the list is sorted. A name missing from m_oBCIndexer yields ID 0, since TryGetValue
			// sets its out value to the default. Example: "A" and "B" mapped to 5 and 9 give names
			// [A, B], IDs [5, 9] and a return of 2.
			int nCount						= 0;
			int nBatchClassId				= 0;
			bExportKTMProject				= chkExportKTMProject.Checked;
			nBatchClassIDs					= new int[lstSelectedBC.Items.Count];
			strBatchClassNames				= new string [lstSelectedBC.Items.Count];
			
			foreach (string oBcItem in lstSelectedBC.Items)
			{
				strBatchClassNames[nCount]	= oBcItem;
				m_oBCIndexer.TryGetValue(oBcItem, out nBatchClassId);
				nBatchClassIDs[nCount]		= nBatchClassId;
				nCount++;
			}

			return nCount;
		}//GetExportedItems
		

		/// <summary>
		/// Press the Help button.
		/// </summary>
		private void buttonHelp_Click(object sender, EventArgs e)
		{
			ShowHelp();
		}//buttonHelp_Click
		
		#region Help Message Handlers
		/// <summary>
		/// Handles help-dependent displays.
		/// </summary>
		protected void ShowHelp()
		{
			// A selected tab that matches none of the four shows no help.
			int idxSelectedTab = this.tabImport.SelectedIndex;

			if( idxSelectedTab == this.tabImport.TabPages.IndexOf(this.tabBatchClasses) )
			{
				ShowHelpTopic(cm_nBatchClassTabHelpID);
			}
			else if( idxSelectedTab == this.tabImport.TabPages.IndexOf(this.tabKCNSProfiles) )
			{
				ShowHelpTopic(cm_nKCNSProfilesTabHelpID);
			}
			else if( idxSelectedTab == this.tabImport.TabPages.IndexOf(this.tabUserProfiles) )
			{
				ShowHelpTopic(cm_nUserProfilesTabHelpID);
			}
			else if( idxSelectedTab == this.tabImport.TabPages.IndexOf(this.tabKTM) )
			{
				ShowHelpTopic(cm_nKTMTabHelpID);
			}
		}//ShowHelp
		
		/// <summary>
		/// Called when the form needs help.
		/// </summary>
		/// <param name="oSender">Object that sent the event.</param>
		/// <param name="oHelpEventArgs">Event arguments.</param>
		protected void HelpForm_HelpRequested( object oSender, HelpEventArgs oHelpEventArgs )
		{
			ShowHelp();
				
			// Set handled to true indicating the help_requested request was handled. 
			oHelpEventArgs.Handled = true;
		}//HelpForm_HelpRequested
		#endregion Help Message Handlers

		#region -   Dispose  --------------------------------------------------------------------------
		/// <summary>
		/// Saves control states under the same title key that InitDialog restores from.
		/// </summary>
		private void BatchExportForm_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
		{
			DialogPersist persist = new DialogPersist(DorvolinResourceManager.ReplaceProductTokens(Utility.ApplicationTitle));
			persist.SaveStates(this);
		}//BatchExportForm_Closed()

		private void LockBatchClassesForExport()
		{
			// A new semaphore object replaces any earlier one. Classes are seized in list order,
			// and the first failure throws out of the loop.
			m_oAdminImportSemaphore = new AdminImportSemaphore(m_oAdminSession);

			for (int nIndex = 0; nIndex < lstSelectedBC.Items.Count; nIndex++)
			{
				string strBatchClassName = lstSelectedBC.Items[nIndex].ToString();
				m_oAdminImportSemaphore.SeizeBatchClass(strBatchClassName);
			}
		}

		private void UnlockBatchClassesAfterExport()
		{
			// The null check makes repeat calls harmless, since several error paths and the
			// finally block in TransferAndClose may each call this.
			if (m_oAdminImportSemaphore != null)
			{
				m_oAdminImportSemaphore.Relinquish();
				m_oAdminImportSemaphore = null;
			}
		}

		/// <summary>
		/// Returns the names of "selected" User and Group profiles
		/// </summary>
		/// <param name="strUsers">An array holding the Users' profile names.</param>
		/// <param name="strGroups">An array holding the Groups' profile names.</param>
		/// <param name="strCabName">A string to hold the CAB Name.</param>
		public void GetExportedProfileItems(out string[] strUsers, out string[] strGroups, out string strCabName)
		{
			// Reads from m_work, so this must be called before Dispose sets m_work to null.
			strUsers        = m_work.TranferredUserProfileNames;
			strGroups       = m_work.TranferredGroupProfileNames;

			strCabName      = txtSaveAs.Text;
		}
		#endregion -  Dispose  ------------------------------------------------------------------------
		#region - Support ------------------------------------------------------------------------

		/// <summary>
		/// Reads the configuration XML, looks for an ExportKTMProject element and tries the
		/// attribute names Enable, enable, Enabled and enabled in turn. A value of "1" checks the
		/// box, any other non-empty value clears it, and an empty value keeps the designer default.
		/// Any exception is swallowed, which leaves the static flag false so the next dialog tries
		/// again.
		/// </summary>
		private void ConvertKTMExportConfigToUI()
		{
			try
			{
				ACConfig oConfig = new ACConfig();
				string strItemEnable = "Enable";
				string strTemp;
				DataElement oConfigData;
				DataElement oExportKTMProject;

				oConfig.Initialize("", "");
				oConfigData = new DataElement();
				oConfigData.SetXmlString(oConfig.PreWrite());

				oExportKTMProject = oConfigData.FindChildElementByName("ExportKTMProject");
				if (oExportKTMProject != null)
				{
					strTemp = "";
					strTemp = oExportKTMProject.GetStringAttribute(strItemEnable).Trim();
					if (0 == strTemp.Length)
					{
						strTemp = oExportKTMProject.GetStringAttribute(strItemEnable.Substring(0,1).ToLower() + strItemEnable.Substring(1)).Trim();
					}
					if (0 == strTemp.Length)
					{
						strTemp = oExportKTMProject.GetStringAttribute(strItemEnable + "d").Trim();
					}
					if (0 == strTemp.Length)
					{
						strTemp = oExportKTMProject.GetStringAttribute(strItemEnable.Substring(0,1).ToLower() + strItemEnable.Substring(1) + "d").Trim();
					}

					if (strTemp.Length > 0)
					{
						chkExportKTMProject.Checked = (0 == strTemp.CompareTo("1"));
					}

					// Deleting the element and writing the configuration back means later runs no
					// longer find it and leave the check box alone.
					oExportKTMProject.Delete();
					oConfig.Write(oConfigData.GetXmlString(false));
				}
				// Also set when the element is absent, so the configuration is read only once per
				// process.
				sm_bConvertedKTMExportConfig = true;
			}
			catch
			{
			}
		}

		/// <summary>
		/// Make sure Work has been released
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// components and m_work are disposed only when disposing is true. The COM wrappers,
			// including the session passed to InitDialog, are released either way.
			if( disposing && (components != null) )
			{
				components.Dispose();
			}

			if( disposing && (m_work != null) )
			{
				m_work.Dispose();
				m_work = null;
			}

			if (m_oKdbObj != null)
			{
				if (System.Runtime.InteropServices.Marshal.IsComObject(m_oKdbObj)) System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oKdbObj);
				m_oKdbObj = null;
			}

			if (m_oBatchClasses != null)
			{
				if (System.Runtime.InteropServices.Marshal.IsComObject(m_oBatchClasses)) System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oBatchClasses);
				m_oBatchClasses = null;
			}

			if (m_oAdminSession != null)
			{
				if (System.Runtime.InteropServices.Marshal.IsComObject(m_oAdminSession)) System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oAdminSession);
				m_oAdminSession = null;
			}

			base.Dispose( disposing );
		}//Dispose
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BatchExportDialog));
			this.tlbLayoutPanelFileName = new System.Windows.Forms.TableLayoutPanel();
			this.label1 = new System.Windows.Forms.Label();
			this.btnSaveAs = new System.Windows.Forms.Button();
			this.txtSaveAs = new System.Windows.Forms.TextBox();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonHelp = new System.Windows.Forms.Button();
			this.buttonExport = new System.Windows.Forms.Button();
			this.tabImport = new System.Windows.Forms.TabControl();
			this.tabBatchClasses = new System.Windows.Forms.TabPage();
			this.buttonRemoveAll = new System.Windows.Forms.Button();
			this.buttonRemove = new System.Windows.Forms.Button();
			this.buttonAddAll = new System.Windows.Forms.Button();
			this.buttonAdd = new System.Windows.Forms.Button();
			this.lblSelected = new System.Windows.Forms.Label();
			this.lstSelectedBC = new System.Windows.Forms.ListBox();
			this.lstAvailableBC = new System.Windows.Forms.ListBox();
			this.lblAvailable = new System.Windows.Forms.Label();
			this.tabKCNSProfiles = new System.Windows.Forms.TabPage();
			this.chkExportKCNSProfiles = new System.Windows.Forms.CheckBox();
			this.tabUserProfiles = new System.Windows.Forms.TabPage();
			this.chkExportUserProfiles = new System.Windows.Forms.CheckBox();
			this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
			this.tabKTM = new System.Windows.Forms.TabPage();
			this.chkExportKTMProject = new System.Windows.Forms.CheckBox();
			this.tlbLayoutPanelFileName.SuspendLayout();
			this.tabImport.SuspendLayout();
			this.tabBatchClasses.SuspendLayout();
			this.tabKCNSProfiles.SuspendLayout();
			this.tabUserProfiles.SuspendLayout();
			this.tabKTM.SuspendLayout();
			this.SuspendLayout();
			// 
			// tlbLayoutPanelFileName
			// 
			resources.ApplyResources(this.tlbLayoutPanelFileName, "tlbLayoutPanelFileName");
			this.tlbLayoutPanelFileName.Controls.Add(this.label1, 0, 0);
			this.tlbLayoutPanelFileName.Controls.Add(this.btnSaveAs, 2, 0);
			this.tlbLayoutPanelFileName.Controls.Add(this.txtSaveAs, 1, 0);
			this.tlbLayoutPanelFileName.Name = "tlbLayoutPanelFileName";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// btnSaveAs
			// 
			resources.ApplyResources(this.btnSaveAs, "btnSaveAs");
			this.btnSaveAs.Name = "btnSaveAs";
			this.btnSaveAs.UseVisualStyleBackColor = true;
			this.btnSaveAs.Click += new System.EventHandler(this.btnSaveAs_Click);
			// 
			// txtSaveAs
			// 
			resources.ApplyResources(this.txtSaveAs, "txtSaveAs");
			this.txtSaveAs.Name = "txtSaveAs";
			this.txtSaveAs.ReadOnly = true;
			// 
			// buttonCancel
			// 
			resources.ApplyResources(this.buttonCancel, "buttonCancel");
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.UseVisualStyleBackColor = true;
			// 
			// buttonHelp
			// 
			resources.ApplyResources(this.buttonHelp, "buttonHelp");
			this.buttonHelp.Name = "buttonHelp";
			this.buttonHelp.UseVisualStyleBackColor = true;
			this.buttonHelp.Click += new System.EventHandler(this.buttonHelp_Click);
			// 
			// buttonExport
			// 
			resources.ApplyResources(this.buttonExport, "buttonExport");
			this.buttonExport.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.buttonExport.Name = "buttonExport";
			this.buttonExport.UseVisualStyleBackColor = true;
			this.buttonExport.Click += new System.EventHandler(this.buttonExport_Click);
			// 
			// tabImport
			// 
			this.tabImport.Controls.Add(this.tabBatchClasses);
			this.tabImport.Controls.Add(this.tabKCNSProfiles);
			this.tabImport.Controls.Add(this.tabUserProfiles);
			this.tabImport.Controls.Add(this.tabKTM);
			resources.ApplyResources(this.tabImport, "tabImport");
			this.tabImport.Name = "tabImport";
			this.tabImport.SelectedIndex = 0;
			// 
			// tabBatchClasses
			// 
			this.tabBatchClasses.Controls.Add(this.buttonRemoveAll);
			this.tabBatchClasses.Controls.Add(this.buttonRemove);
			this.tabBatchClasses.Controls.Add(this.buttonAddAll);
			this.tabBatchClasses.Controls.Add(this.buttonAdd);
			this.tabBatchClasses.Controls.Add(this.lblSelected);
			this.tabBatchClasses.Controls.Add(this.lstSelectedBC);
			this.tabBatchClasses.Controls.Add(this.lstAvailableBC);
			this.tabBatchClasses.Controls.Add(this.lblAvailable);
			resources.ApplyResources(this.tabBatchClasses, "tabBatchClasses");
			this.tabBatchClasses.Name = "tabBatchClasses";
			this.tabBatchClasses.UseVisualStyleBackColor = true;
			// 
			// buttonRemoveAll
			// 
			resources.ApplyResources(this.buttonRemoveAll, "buttonRemoveAll");
			this.buttonRemoveAll.Name = "buttonRemoveAll";
			this.buttonRemoveAll.UseVisualStyleBackColor = true;
			this.buttonRemoveAll.Click += new System.EventHandler(this.buttonRemoveAll_Click);
			// 
			// buttonRemove
			// 
			resources.ApplyResources(this.buttonRemove, "buttonRemove");
			this.buttonRemove.Name = "buttonRemove";
			this.buttonRemove.UseVisualStyleBackColor = true;
			this.buttonRemove.Click += new System.EventHandler(this.buttonRemove_Click);
			// 
			// buttonAddAll
			// 
			resources.ApplyResources(this.buttonAddAll, "buttonAddAll");
			this.buttonAddAll.Name = "buttonAddAll";
			this.buttonAddAll.UseVisualStyleBackColor = true;
			this.buttonAddAll.Click += new System.EventHandler(this.buttonAddAll_Click);
			// 
			// buttonAdd
			// 
			resources.ApplyResources(this.buttonAdd, "buttonAdd");
			this.buttonAdd.Name = "buttonAdd";
			this.buttonAdd.UseVisualStyleBackColor = true;
			this.buttonAdd.Click += new System.EventHandler(this.buttonAdd_Click);
			// 
			// lblSelected
			// 
			resources.ApplyResources(this.lblSelected, "lblSelected");
			this.lblSelected.Name = "lblSelected";
			// 
			// lstSelectedBC
			// 
			this.lstSelectedBC.FormattingEnabled = true;
			resources.ApplyResources(this.lstSelectedBC, "lstSelectedBC");
			this.lstSelectedBC.Name = "lstSelectedBC";
			this.lstSelectedBC.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.lstSelectedBC.Sorted = true;
			this.lstSelectedBC.SelectedIndexChanged += new System.EventHandler(this.UpdateButtons);
			this.lstSelectedBC.DoubleClick += new System.EventHandler(this.buttonRemove_Click);
			// 
			// lstAvailableBC
			// 
			this.lstAvailableBC.FormattingEnabled = true;
			resources.ApplyResources(this.lstAvailableBC, "lstAvailableBC");
			this.lstAvailableBC.Name = "lstAvailableBC";
			this.lstAvailableBC.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.lstAvailableBC.Sorted = true;
			this.lstAvailableBC.SelectedIndexChanged += new System.EventHandler(this.UpdateButtons);
			this.lstAvailableBC.DoubleClick += new System.EventHandler(this.buttonAdd_Click);
			// 
			// lblAvailable
			// 
			resources.ApplyResources(this.lblAvailable, "lblAvailable");
			this.lblAvailable.Name = "lblAvailable";
			// 
			// tabKCNSProfiles
			// 
			this.tabKCNSProfiles.Controls.Add(this.chkExportKCNSProfiles);
			resources.ApplyResources(this.tabKCNSProfiles, "tabKCNSProfiles");
			this.tabKCNSProfiles.Name = "tabKCNSProfiles";
			this.tabKCNSProfiles.UseVisualStyleBackColor = true;
			// 
			// chkExportKCNSProfiles
			// 
			resources.ApplyResources(this.chkExportKCNSProfiles, "chkExportKCNSProfiles");
			this.chkExportKCNSProfiles.Checked = true;
			this.chkExportKCNSProfiles.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkExportKCNSProfiles.Name = "chkExportKCNSProfiles";
			this.chkExportKCNSProfiles.UseVisualStyleBackColor = false;
			this.chkExportKCNSProfiles.CheckedChanged += new System.EventHandler(this.UpdateButtons);
			// 
			// tabUserProfiles
			// 
			this.tabUserProfiles.Controls.Add(this.chkExportUserProfiles);
			resources.ApplyResources(this.tabUserProfiles, "tabUserProfiles");
			this.tabUserProfiles.Name = "tabUserProfiles";
			this.tabUserProfiles.UseVisualStyleBackColor = true;
			// 
			// chkExportUserProfiles
			// 
			resources.ApplyResources(this.chkExportUserProfiles, "chkExportUserProfiles");
			this.chkExportUserProfiles.Checked = true;
			this.chkExportUserProfiles.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkExportUserProfiles.Name = "chkExportUserProfiles";
			this.chkExportUserProfiles.UseVisualStyleBackColor = true;
			this.chkExportUserProfiles.CheckedChanged += new System.EventHandler(this.UpdateButtons);
			// 
			// tabKTM
			// 
			this.tabKTM.Controls.Add(this.chkExportKTMProject);
			resources.ApplyResources(this.tabKTM, "tabKTM");
			this.tabKTM.Name = "tabKTM";
			this.tabKTM.UseVisualStyleBackColor = true;
			// 
			// chkExportKTMProject
			// 
			resources.ApplyResources(this.chkExportKTMProject, "chkExportKTMProject");
			this.chkExportKTMProject.Checked = true;
			this.chkExportKTMProject.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkExportKTMProject.Name = "chkExportKTMProject";
			this.chkExportKTMProject.UseVisualStyleBackColor = true;
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.buttonCancel;
			this.Controls.Add(this.tlbLayoutPanelFileName);
			this.Controls.Add(this.tabImport);
			this.Controls.Add(this.buttonExport);
			this.Controls.Add(this.buttonHelp);
			this.Controls.Add(this.buttonCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "BatchExportDialog";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.BatchExportForm_FormClosed);
			this.tlbLayoutPanelFileName.ResumeLayout(false);
			this.tlbLayoutPanelFileName.PerformLayout();
			this.tabImport.ResumeLayout(false);
			this.tabBatchClasses.ResumeLayout(false);
			this.tabBatchClasses.PerformLayout();
			this.tabKCNSProfiles.ResumeLayout(false);
			this.tabKCNSProfiles.PerformLayout();
			this.tabUserProfiles.ResumeLayout(false);
			this.tabUserProfiles.PerformLayout();
			this.tabKTM.ResumeLayout(false);
			this.tabKTM.PerformLayout();
			this.ResumeLayout(false);

		}//InitializeComponent
		#endregion Component Designer generated code
		#endregion - Support ---------------------------------------------------------------------
		#endregion
	}//class
}//namespace
