/*
 * Lets an administrator choose what to import from a CAB package into the database: batch classes,
 * KCNS profiles and user profiles. The caller creates the dialog with the CAB path, then must call
 * InitDialog before showing it, because the Shown handler uses the database and session that
 * InitDialog stores. When the dialog is shown, one Work instance unpacks the package and fills the
 * available list, and the list buttons move names between the two list boxes. Import loads the
 * chosen names and modes into the same Work, locks classes when needed, runs the transfer, then
 * refreshes profile storage. After the dialog closes, the caller reads the result flags,
 * GetImportedItems and GetImportedProfileItems, which all read state left in that Work and in the
 * selected list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Threading;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Resources;

using Galtarix.AbsDB;
using Galtarix.IKdoLib;
using Galtarix.ASBU;
using Galtarix.ASBU.Configuration;
using Galtarix.ASBU.Error;
using Galtarix.ASBU.Forms;
using Galtarix.ACLog;
using Galtarix.ASBU.ACLicClnt;
using Galtarix.AscentCapture.ImportExport;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.ACIS.ACISConfiguration;

namespace Galtarix.AdminDialogs
{
    /// <summary>
    /// Import is the form's AcceptButton and has DialogResult OK, and Cancel is its CancelButton,
    /// so Import closes the dialog unless its handler sets DialogResult back to None.
    /// </summary>
    public class BatchImportDialog : HelpForm
    {
      #region Private Member Variables

      /// <summary>
      /// Shared by the Shown handler, the Import handler and the result getters; it holds the
      /// unpacked package contents and, after Import, the chosen items and transfer results.
      /// Disposed in Dispose.
      /// </summary>
      private Work    m_work;
      private string  m_strCABFile;
      /// <summary>
      /// Database object taken from the admin session in InitDialog; released as a COM object in
      /// Dispose.
      /// </summary>
      private KdoDatabase m_oKdbObj;
      /// <summary>
      /// Set only from the transfer's own result, so it stays false when locking fails or a COM
      /// error is thrown before the transfer runs.
      /// </summary>
      private bool    m_bSuccessfulImport = false;
			/// <summary>
			/// True after an import that included batch classes or user profiles; InitDialog resets
			/// it to false.
			/// </summary>
			private bool m_bBatchCatUpdated;
			/// <summary>
			/// Once the Import handler sets this to true, nothing here clears it.
			/// </summary>
			private bool m_bNewBatchImport;
			private AbsAdminSession m_oAbsAdminSession;
			/// <summary>
			/// Non-null only between LockBatchesForImport and UnlockBatchesAfterImport.
			/// </summary>
			private AdminImportSemaphore m_oAdminImportSemaphore;

      #endregion


      #region Construction / Destruction

      /// <summary>
      /// Hidden default constructor. This constructor is not intended to be used
      /// by our code base directly.
      /// </summary>
      private BatchImportDialog() : base() 
      {
        // Runs before InitializeComponent, so whatever UI language it sets on the thread is in
        // effect when the designer code applies resources.
        AscentInfo.SetThreadUILanguage(Thread.CurrentThread);
        m_work = new Work();
        InitializeComponent();
        // Needs the controls that InitializeComponent has just created.
        DorvolinFormResourceManager.ReplaceProductTokens(this);
      }

      /// <summary>
      /// Form Constructor. Used by admin to display the dialog for importing packages.
      /// </summary>
      /// <param name="strCABFile">The CAB filename</param>
      public BatchImportDialog(string strCABFile) : this()
      {
        // The path is only stored here; the package is unpacked in the Shown handler.
        m_strCABFile = strCABFile;

        // Need to hit help for "new" import package
              this.HelpRequested += new HelpEventHandler(this.HelpForm_HelpRequested);
      }
			/// <summary>
			/// Must be called before the dialog is shown: the Shown handler and IsExistedBatchClass
			/// use the database and session stored here, and restoring window states needs the
			/// controls to exist already.
			/// </summary>
			public void InitDialog(AbsAdminSession oAdminSession)
			{
				m_oAbsAdminSession = oAdminSession;
				m_oKdbObj = oAdminSession.GetKdoDatabase(cm_strActivate);

				DialogPersist DP = new DialogPersist(DorvolinResourceManager.ReplaceProductTokens(Utility.ApplicationTitle));
				DP.RetrieveStates(this);

				UpdateButtons();
				lstAvailableBC.Focus();

				m_bBatchCatUpdated = false;
			}
      #endregion


      #region Form event handlers

      private void BatchImportForm_Shown(object sender, EventArgs e)
      {
        // Holds the database's previous lookup setting so the finally block can restore it; if
        // reading the setting throws, false is restored.
        bool bDRLSavedState = false;

        try
        {
          bDRLSavedState = m_oKdbObj.DisabledResourceLookup;
          // Lookup stays disabled for the whole unpack and list fill, then finally restores it,
          // even when a COM error aborts the dialog.
          m_oKdbObj.DisabledResourceLookup = true;

          m_work.SetDatabase(m_oKdbObj);
          // Clears anything left in Work before the package contents are read.
          m_work.RemoveAll();

          m_work.SourceDirectory = AscentInfo.LocalPath;

          frmMain frmImp = new frmMain(m_work);
          frmImp.lblCaption.Text = AdminDialogResources.ImportUnpacking;

          // Open .cab file
          frmImp.Unpack(m_strCABFile);

          // Have KCNS or users to import?
          bool bHaveKCNSProfiles = HaveKCNSProfilesToImport();
          chkImportKCNSProfiles.Enabled = bHaveKCNSProfiles;
          // A checkbox with nothing to import behind it is both disabled and unchecked, so
          // UpdateButtons cannot enable Import because of it.
          if (!chkImportKCNSProfiles.Enabled)
          {
            chkImportKCNSProfiles.Checked = false;
          }

          bool bHaveUserProfiles = HaveUserProfilesToImport();
          chkImportUserProfiles.Enabled = bHaveUserProfiles;
          if (!chkImportUserProfiles.Enabled)
          {
            chkImportUserProfiles.Checked = false;
          }

          // Have rights to import added BC routing status?
          chkImportBCAssignment.Enabled = m_work.HaveBatchDefRights;
          if (!chkImportBCAssignment.Enabled)
          {
            chkImportBCAssignment.Checked = false;
          }

          // Update dialog lists
          int nBatchClassCount = InitAvailableBCList();

          // Example: zero batch classes and no profiles of either kind show the warning but leave
          // the dialog open, with Import disabled, because both lists are empty and both
          // checkboxes are unchecked.
          if ((nBatchClassCount < 1) && !bHaveKCNSProfiles && !bHaveUserProfiles)
          {
            // No BC, Trigger or UP to import
            Utility.ShowExclamationBox(DorvolinResourceManager.ReplaceProductTokens(AdminDialogResources.NoBatchClasses));
          }
        }
        catch (COMException e1)
        {
          Utility.ShowExclamationBox(e1.Message);
          Utility.LogError(e1.Source, e1.ErrorCode, e1.Message);
          // Abort plus Close ends the dialog; the finally block still restores the lookup setting,
          // and UpdateButtons still runs afterwards.
          DialogResult = System.Windows.Forms.DialogResult.Abort;
          Close();
        }
        finally
        {
          m_oKdbObj.DisabledResourceLookup = bDRLSavedState;
        }

        // Update button states
        UpdateButtons();
      }

      /// <summary>
      /// Rebuilds both lists from the package, so every name starts on the available side; returns
      /// how many names were listed.
      /// </summary>
      private int InitAvailableBCList()
      {
        lstAvailableBC.Items.Clear();
        lstSelectedBC.Items.Clear();

        // Get list of all batch classes
        m_work.PopFromSrc();

        int nCount = m_work.Count;
        for (int i = 0; i < nCount; i++)
        {
          // Both list boxes are sorted, so display order and indexes can differ from the order in
          // Work.
          lstAvailableBC.Items.Add(m_work.Item(i));
        }
        return lstAvailableBC.Items.Count;
      }

      public bool BatchCatalogUpdated
      {
        get { return m_bBatchCatUpdated; }
      }
			public bool NewBatchImport
			{
				get { return m_bNewBatchImport; }
			}
      public bool SuccessfulImport
      {
        get { return m_bSuccessfulImport; }
      }
			#endregion

      #region Control Event Handlers (Import / Cancel)

      private void UpdateButtons(object sender, EventArgs e)
      {
        UpdateButtons();
      }

      private void UpdateButtons()
      {
        // Import needs at least one selected class or one checked profile checkbox; the KCNS mode
        // group is enabled only while its checkbox is checked.
        buttonImport.Enabled = (lstSelectedBC.Items.Count > 0) || chkImportUserProfiles.Checked || chkImportKCNSProfiles.Checked;
        buttonAddAll.Enabled = lstAvailableBC.Items.Count > 0;
        buttonRemoveAll.Enabled = lstSelectedBC.Items.Count > 0;
        buttonRemove.Enabled = (lstSelectedBC.SelectedIndex != -1);
        buttonAdd.Enabled = (lstAvailableBC.SelectedIndex != -1);
        grpKCNSTransferMode.Enabled = chkImportKCNSProfiles.Checked;
      }

      private void buttonAdd_Click(object sender, EventArgs e)
      {
        // Always takes the first selected item, because moving it out of the list shrinks
        // SelectedItems; the loop ends when nothing is selected. Double-clicking the available
        // list also runs this handler.
        while (lstAvailableBC.SelectedItems.Count > 0)
        {
          String strSelected = lstAvailableBC.SelectedItems[0] as String;
          lstSelectedBC.Items.Add(strSelected);
          lstAvailableBC.Items.Remove(strSelected);
        }
        lstSelectedBC.Focus();
        UpdateButtons();
      }

      private void buttonRemove_Click(object sender, EventArgs e)
      {
        while (lstSelectedBC.SelectedItems.Count > 0)
        {
          String strSelected = lstSelectedBC.SelectedItems[0] as String;
          lstAvailableBC.Items.Add(strSelected);
          lstSelectedBC.Items.Remove(strSelected);
        }
        lstAvailableBC.Focus();
        UpdateButtons();
      }

      private void buttonAddAll_Click(object sender, EventArgs e)
      {
        // The source list is cleared only after the loop, because changing a collection during
        // foreach enumeration throws.
        foreach (String strBCName in lstAvailableBC.Items)
        {
          lstSelectedBC.Items.Add(strBCName);
        }
        lstSelectedBC.Focus();
        lstAvailableBC.Items.Clear();

        UpdateButtons();
      }

      private void buttonRemoveAll_Click(object sender, EventArgs e)
      {
        foreach (String strBCName in lstSelectedBC.Items)
        {
          lstAvailableBC.Items.Add(strBCName);
        }
        lstAvailableBC.Focus();
        lstSelectedBC.Items.Clear();
        UpdateButtons();
      }

      /// <summary>
      /// Builds the import request in Work from the dialog's controls, runs the transfer and
      /// records the outcome flags; any path that sets DialogResult to None keeps the dialog open.
      /// </summary>
      private void buttonImport_Click(object sender, EventArgs e)
      {
        int nSelectedBCLstCount = lstSelectedBC.Items.Count;
        bool bImportKCNSProfiles = chkImportKCNSProfiles.Checked;
        bool bImportUserProfiles = chkImportUserProfiles.Checked;

        try
        {
          // Set first so that a run which completes closes the dialog with OK; the failure paths
          // below overwrite it.
          DialogResult = System.Windows.Forms.DialogResult.OK;

          // Replaces the package list loaded in the Shown handler with only the selected names.
          m_work.RemoveAll();

          for (int i = 0; i < nSelectedBCLstCount; i++)
          {
            String strBCName = lstSelectedBC.Items[i].ToString();
						// The current database is checked only until one new name is found; after
						// that, the short-circuit skips the lookup for the remaining names.
						if(!m_bNewBatchImport && !IsExistedBatchClass(strBCName))
            {
              m_bNewBatchImport = true;
            }
            m_work.Add(strBCName);
          }

          // The batch class data and assignment flags are set only when classes are selected;
          // otherwise they are left untouched in Work.
          if (nSelectedBCLstCount > 0)
          {
            m_work.ImportExportBatchClassData = true;
            m_work.ImportBatchClassAssignmentData = chkImportBCAssignment.Checked;
          }

          m_work.ImportExportKCNSProfile = bImportKCNSProfiles;
          m_work.ImportExportUserProfile = bImportUserProfiles;

          m_work.DestinationDirectory = AscentInfo.ServerPath;

          frmMain frmRel = new frmMain(m_work);
          frmRel.lblCaption.Text = AdminDialogResources.Importing;

          m_work.CopySamplePages = true;


          // Display processing screen
          frmRel.ClearScreen();

          // Check if we need to do a second pass for renaming or copying.
          Work.TransferModes eMode = Work.TransferModes.AdminTransferRenameSame;
          // Skip maps to AdminTransferSkip and Rename to AdminTransferRenameNew; with neither
          // checked (Replace), AdminTransferRenameSame remains.
          if (optBCSkip.Checked)
          {
            eMode = Work.TransferModes.AdminTransferSkip;
          }
          else if (optBCRename.Checked)
          {
            eMode = Work.TransferModes.AdminTransferRenameNew;
          }
          m_work.TransferMode = eMode;

          // KCNS Profiles
          eMode = Work.TransferModes.AdminTransferRenameSame;
          // KCNS has only two choices: Skip, or Replace, which maps to AdminTransferRenameSame.
          if (optKCNSSkip.Checked)
          {
            eMode = Work.TransferModes.AdminTransferSkip;
          }
          m_work.KCNSTransferMode = eMode;

          //
          // transfer data
          //
          try
          {
            // Classes are locked only when either mode is AdminTransferRenameSame. Example: Rename
            // for classes and Skip for KCNS locks nothing.
            if (m_work.TransferMode == Work.TransferModes.AdminTransferRenameSame ||
                m_work.KCNSTransferMode == Work.TransferModes.AdminTransferRenameSame)
            {
              try
              {
                // Seizes every selected class. A failure partway through leaves the earlier
                // seizures in the semaphore, and the outer finally relinquishes them.
                LockBatchesForImport();
              }
              catch (DorvolinException e1)
              {
                MessageBox.Show(AdminDialogResources.BatchClassLocked,
                                DorvolinResourceManager.ReplaceProductTokens(Utility.ApplicationTitle),
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
                Utility.LogError(e1.Source, 0, e1.Message);
                // None keeps the dialog open so the user can try again; the return still passes
                // through the finally that unlocks.
                DialogResult = DialogResult.None;
                return;
              }
            }

            string strCollection = string.Empty;
            frmRel.Transfer(strCollection);

            // Check if there were errors; only a transfer that ran counts as an import
            m_bSuccessfulImport = frmRel.SuccessfulImport;

            // Refresh profile manager data
            if (bImportKCNSProfiles || nSelectedBCLstCount > 0)
            {
              // Update the ACIS Service XML storage to reflect changes in the database
              try
              {
                // The using block disposes the profile manager even when one of its steps throws.
                using (AcisProfileManager profileManager = new AcisProfileManager())
                {
                  profileManager.DisabledResourceLookup = true;
                  profileManager.InitAdminExtensions();
                  profileManager.Refresh();
                  profileManager.UpdateAllProfiles(false /* bNoProfileDeletion */);
                  profileManager.BroadcastChangeNotification();
                }
              }
              catch (LicClientException e1)
              {
                MessageBox.Show(DorvolinResourceManager.ReplaceProductTokens(AdminDialogResources.LicenseServerExceptionOnImport),
                                DorvolinResourceManager.ReplaceProductTokens(Utility.ApplicationTitle),
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
                Utility.LogError(e1.Source, 0, e1.Message);
                // The transfer has already run, so SuccessfulImport and the catalog flag below
                // still reflect it; None only keeps the dialog open.
                DialogResult = DialogResult.None;
              }
            }

            if (bImportUserProfiles || nSelectedBCLstCount > 0)
            {
              // indicate that the batch catalog view needs to be refreshed
              m_bBatchCatUpdated = true;
            }
          }
          finally
          {
            // Runs on every exit from the transfer block: after the transfer, after a lock
            // failure's return and after a COM error, so seized classes are relinquished.
            UnlockBatchesAfterImport();
          }
        }
        catch (COMException e1)
        {
          Utility.ShowExclamationBox(e1.Message);
          Utility.LogError(e1.Source, (short)e1.ErrorCode, e1.Message);
          // Cancel replaces the OK set above, so the dialog closes as cancelled.
          DialogResult = DialogResult.Cancel;
        }
      }

      /// <summary>
      /// Get imported batch class ids and OLD BC Names.
      /// 
      /// Return : the size of imported batch class ids and OLD BC Names.
      /// 		 
      /// </summary>
      public int GetImportedItems(out int[] nBatchClassIDs, out string[] strOldBatchClassNames)
      {
        // Reads the selected list and the Work state after Import. The arrays are sized to the
        // selected count, so with nothing selected both are empty and 0 is returned; entry n of
        // each array describes the same class, in sorted list order.
        int nIndex = 0;
        nBatchClassIDs = new int[lstSelectedBC.Items.Count];
        strOldBatchClassNames = new string[lstSelectedBC.Items.Count];
        foreach (String strBCName in lstSelectedBC.Items)
        {
          strOldBatchClassNames[nIndex] = strBCName;
          // Work maps the name from the package to the ID the class received in the database.
          nBatchClassIDs[nIndex] = m_work.GetNewBatchDefIDFromOldName(strOldBatchClassNames[nIndex]);
          ++nIndex;
        }
        return nIndex;
      }

      private bool HaveKCNSProfilesToImport()
      {
        return m_work.HaveKCNSProfiles;
      }

      private bool HaveUserProfilesToImport()
      {
        return m_work.HaveUserProfiles;
      }

			private void LockBatchesForImport()
			{
				// A new semaphore over the admin session for each import; UnlockBatchesAfterImport
				// relinquishes it.
				m_oAdminImportSemaphore = new AdminImportSemaphore(m_oAbsAdminSession);

				// Seize all selected batch classes
				for (int i = 0; i < lstSelectedBC.Items.Count; i++)
				{
					String strBCName = lstSelectedBC.Items[i].ToString();
					m_oAdminImportSemaphore.SeizeBatchClass(strBCName);
				}
			}

			private void UnlockBatchesAfterImport()
			{
				// Null when no lock was taken, so calling this without LockBatchesForImport does
				// nothing.
				if (m_oAdminImportSemaphore != null)
				{
					m_oAdminImportSemaphore.Relinquish();
					m_oAdminImportSemaphore = null;
				}
			}

      // Help button
      private void buttonHelp_Click(object sender, EventArgs e)
      {
        ShowHelp();
      }

      /// <summary>
      /// Help topic IDs passed to ShowHelpTopic, one for each tab.
      /// </summary>
      private const int cm_nBatchClassTabHelpID = 158473;
      private const int cm_nKCNSProfilesTabHelpID = 158474;
      private const int cm_nUserProfilesTabHelpID = 158475;

      protected void ShowHelp()
      {
        // Compares the selected tab with each page's index; if none matches, no topic is shown.
        int nTabIndex = tabImport.SelectedIndex;
        if (nTabIndex == tabImport.TabPages.IndexOf(tabBatchClasses))
        {
          this.ShowHelpTopic(cm_nBatchClassTabHelpID);
        }
        else if (nTabIndex == tabImport.TabPages.IndexOf(tabKCNSProfiles))
        {
          this.ShowHelpTopic(cm_nKCNSProfilesTabHelpID);
        }
        else if (nTabIndex == tabImport.TabPages.IndexOf(tabUserProfiles))
        {
          this.ShowHelpTopic(cm_nUserProfilesTabHelpID);
        }
      }

      protected void HelpForm_HelpRequested(Object oSender, HelpEventArgs oHelpEventArgs)
      {
        ShowHelp();
        // Handled stops the help request from being passed on to parent controls.
        oHelpEventArgs.Handled = true;
      }

      private void BatchImportForm_FormClosed(object sender, FormClosedEventArgs e)
      {
        // Saves window states under the same title key that InitDialog used to restore them.
        DialogPersist DP = new DialogPersist(DorvolinResourceManager.ReplaceProductTokens(Utility.ApplicationTitle));
        DP.SaveStates(this);
      }

      #endregion

      #region Public Service APIs

      /// <summary>
      /// Returns the name lists that Work recorded for the last transfer; call it after Import.
      /// </summary>
      public void GetImportedProfileItems(out string[] strBCNames, out string[] strUsers, out string[] strGroups)
      {
        strBCNames = m_work.TranferredBatchClassNames;
        strUsers = m_work.TranferredUserProfileNames;
        strGroups = m_work.TranferredGroupProfileNames;
      }

      private AbsBatchDefColl GetBatchClassColl()
      {
        return m_oAbsAdminSession.GetBatchDefColl(2, (AbsCollType)1);

      }

      /// <summary>
      /// Linear scan with an exact, case-sensitive name match over a collection fetched fresh on
      /// each call.
      /// </summary>
      private bool IsExistedBatchClass(string strBatchClassName)
      {
        foreach (AbsBatchDef BCDef in GetBatchClassColl())
        {
          if (BCDef.Name == strBatchClassName) return true;
        }
        return false;
      }

      #endregion

      #region IDispose implementation

      /// <summary>
      /// Managed parts are disposed only when disposing is true; the two COM references are
      /// released whenever Dispose runs and then set to null, so a second call skips them.
      /// </summary>
      protected override void Dispose(bool disposing)
      {
        if (disposing && components != null)
        {
          components.Dispose();
        }

        if (disposing && m_work != null)
        {
          m_work.Dispose();
          m_work = null;
        }

        if (m_oKdbObj != null)
        {
          if (Marshal.IsComObject(m_oKdbObj)) Marshal.ReleaseComObject(m_oKdbObj);
          m_oKdbObj = null;
        }

        if (m_oAbsAdminSession != null)
        {
          // The session handed to InitDialog is released here by the dialog, not by the caller.
          if (Marshal.IsComObject(m_oAbsAdminSession)) Marshal.ReleaseComObject(m_oAbsAdminSession);
          m_oAbsAdminSession = null;
        }

        base.Dispose(disposing);
      }

      #endregion

      #region Windows Form Designer generated code

      /// <summary>
      /// This method is required for Windows Forms designer support.
      /// Do not change the method contents inside the source code editor. The Forms designer might
      /// not be able to load this method if it was changed manually.
      /// </summary>
      private void InitializeComponent()
      {
        ComponentResourceManager resources = new ComponentResourceManager(typeof(BatchImportDialog));
        this.buttonCancel = new System.Windows.Forms.Button();
        this.buttonHelp = new System.Windows.Forms.Button();
        this.buttonImport = new System.Windows.Forms.Button();
        this.tabImport = new System.Windows.Forms.TabControl();
        this.tabBatchClasses = new System.Windows.Forms.TabPage();
        this.chkImportBCAssignment = new System.Windows.Forms.CheckBox();
        this.grpBCTransferMode = new System.Windows.Forms.GroupBox();
        this.optBCReplace = new System.Windows.Forms.RadioButton();
        this.optBCRename = new System.Windows.Forms.RadioButton();
        this.optBCSkip = new System.Windows.Forms.RadioButton();
        this.buttonRemoveAll = new System.Windows.Forms.Button();
        this.buttonRemove = new System.Windows.Forms.Button();
        this.buttonAddAll = new System.Windows.Forms.Button();
        this.buttonAdd = new System.Windows.Forms.Button();
        this.lblSelected = new System.Windows.Forms.Label();
        this.lstSelectedBC = new System.Windows.Forms.ListBox();
        this.lstAvailableBC = new System.Windows.Forms.ListBox();
        this.lblAvailable = new System.Windows.Forms.Label();
        this.tabKCNSProfiles = new System.Windows.Forms.TabPage();
        this.chkImportKCNSProfiles = new System.Windows.Forms.CheckBox();
        this.grpKCNSTransferMode = new System.Windows.Forms.GroupBox();
        this.optKCNSReplace = new System.Windows.Forms.RadioButton();
        this.optKCNSSkip = new System.Windows.Forms.RadioButton();
        this.tabUserProfiles = new System.Windows.Forms.TabPage();
        this.chkImportUserProfiles = new System.Windows.Forms.CheckBox();
        this.tabImport.SuspendLayout();
        this.tabBatchClasses.SuspendLayout();
        this.grpBCTransferMode.SuspendLayout();
        this.tabKCNSProfiles.SuspendLayout();
        this.grpKCNSTransferMode.SuspendLayout();
        this.tabUserProfiles.SuspendLayout();
        this.SuspendLayout();
        // 
        // buttonCancel
        // 
        this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        resources.ApplyResources(this.buttonCancel, "buttonCancel");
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
        // buttonImport
        // 
        this.buttonImport.DialogResult = System.Windows.Forms.DialogResult.OK;
        resources.ApplyResources(this.buttonImport, "buttonImport");
        this.buttonImport.Name = "buttonImport";
        this.buttonImport.UseVisualStyleBackColor = true;
        this.buttonImport.Click += new System.EventHandler(this.buttonImport_Click);
        // 
        // tabImport
        // 
        this.tabImport.Controls.Add(this.tabBatchClasses);
        this.tabImport.Controls.Add(this.tabKCNSProfiles);
        this.tabImport.Controls.Add(this.tabUserProfiles);
        resources.ApplyResources(this.tabImport, "tabImport");
        this.tabImport.Name = "tabImport";
        this.tabImport.SelectedIndex = 0;
        // 
        // tabBatchClasses
        // 
        this.tabBatchClasses.Controls.Add(this.chkImportBCAssignment);
        this.tabBatchClasses.Controls.Add(this.grpBCTransferMode);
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
        // chkImportBCAssignment
        // 
        resources.ApplyResources(this.chkImportBCAssignment, "chkImportBCAssignment");
        this.chkImportBCAssignment.Name = "chkImportBCAssignment";
        this.chkImportBCAssignment.UseVisualStyleBackColor = false;
        // 
        // grpBCTransferMode
        // 
        this.grpBCTransferMode.Controls.Add(this.optBCReplace);
        this.grpBCTransferMode.Controls.Add(this.optBCRename);
        this.grpBCTransferMode.Controls.Add(this.optBCSkip);
        resources.ApplyResources(this.grpBCTransferMode, "grpBCTransferMode");
        this.grpBCTransferMode.Name = "grpBCTransferMode";
        this.grpBCTransferMode.TabStop = false;
        // 
        // optBCReplace
        // 
        resources.ApplyResources(this.optBCReplace, "optBCReplace");
        this.optBCReplace.Name = "optBCReplace";
        this.optBCReplace.UseVisualStyleBackColor = true;
        // 
        // optBCRename
        // 
        resources.ApplyResources(this.optBCRename, "optBCRename");
        this.optBCRename.Checked = true;
        this.optBCRename.Name = "optBCRename";
        this.optBCRename.TabStop = true;
        this.optBCRename.UseVisualStyleBackColor = true;
        // 
        // optBCSkip
        // 
        resources.ApplyResources(this.optBCSkip, "optBCSkip");
        this.optBCSkip.Name = "optBCSkip";
        this.optBCSkip.UseVisualStyleBackColor = true;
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
        this.tabKCNSProfiles.Controls.Add(this.chkImportKCNSProfiles);
        this.tabKCNSProfiles.Controls.Add(this.grpKCNSTransferMode);
        resources.ApplyResources(this.tabKCNSProfiles, "tabKCNSProfiles");
        this.tabKCNSProfiles.Name = "tabKCNSProfiles";
        this.tabKCNSProfiles.UseVisualStyleBackColor = true;
        // 
        // chkImportKCNSProfiles
        // 
        resources.ApplyResources(this.chkImportKCNSProfiles, "chkImportKCNSProfiles");
        this.chkImportKCNSProfiles.Name = "chkImportKCNSProfiles";
        this.chkImportKCNSProfiles.UseVisualStyleBackColor = false;
        this.chkImportKCNSProfiles.CheckedChanged += new System.EventHandler(this.UpdateButtons);
        // 
        // grpKCNSTransferMode
        // 
        this.grpKCNSTransferMode.Controls.Add(this.optKCNSReplace);
        this.grpKCNSTransferMode.Controls.Add(this.optKCNSSkip);
        resources.ApplyResources(this.grpKCNSTransferMode, "grpKCNSTransferMode");
        this.grpKCNSTransferMode.Name = "grpKCNSTransferMode";
        this.grpKCNSTransferMode.TabStop = false;
        // 
        // optKCNSReplace
        // 
        resources.ApplyResources(this.optKCNSReplace, "optKCNSReplace");
        this.optKCNSReplace.Name = "optKCNSReplace";
        this.optKCNSReplace.UseVisualStyleBackColor = true;
        // 
        // optKCNSSkip
        // 
        resources.ApplyResources(this.optKCNSSkip, "optKCNSSkip");
        this.optKCNSSkip.Checked = true;
        this.optKCNSSkip.Name = "optKCNSSkip";
        this.optKCNSSkip.TabStop = true;
        this.optKCNSSkip.UseVisualStyleBackColor = true;
        // 
        // tabUserProfiles
        // 
        this.tabUserProfiles.Controls.Add(this.chkImportUserProfiles);
        resources.ApplyResources(this.tabUserProfiles, "tabUserProfiles");
        this.tabUserProfiles.Name = "tabUserProfiles";
        this.tabUserProfiles.UseVisualStyleBackColor = true;
        // 
        // chkImportUserProfiles
        // 
        resources.ApplyResources(this.chkImportUserProfiles, "chkImportUserProfiles");
        this.chkImportUserProfiles.Name = "chkImportUserProfiles";
        this.chkImportUserProfiles.UseVisualStyleBackColor = false;
        this.chkImportUserProfiles.CheckedChanged += new System.EventHandler(this.UpdateButtons);
        // 
        // BatchImportDialog
        // 
        this.AcceptButton = this.buttonImport;
        resources.ApplyResources(this, "$this");
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.CancelButton = this.buttonCancel;
        this.Controls.Add(this.tabImport);
        this.Controls.Add(this.buttonImport);
        this.Controls.Add(this.buttonHelp);
        this.Controls.Add(this.buttonCancel);
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "BatchImportDialog";
        this.ShowIcon = false;
        this.ShowInTaskbar = false;
        this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.BatchImportForm_FormClosed);
        this.Shown += new System.EventHandler(this.BatchImportForm_Shown);
        this.tabImport.ResumeLayout(false);
        this.tabBatchClasses.ResumeLayout(false);
        this.tabBatchClasses.PerformLayout();
        this.grpBCTransferMode.ResumeLayout(false);
        this.grpBCTransferMode.PerformLayout();
        this.tabKCNSProfiles.ResumeLayout(false);
        this.tabKCNSProfiles.PerformLayout();
        this.grpKCNSTransferMode.ResumeLayout(false);
        this.grpKCNSTransferMode.PerformLayout();
        this.tabUserProfiles.ResumeLayout(false);
        this.tabUserProfiles.PerformLayout();
        this.ResumeLayout(false);

      }
      #endregion

      /// <summary>
      /// Passed to GetKdoDatabase in InitDialog.
      /// </summary>
      private const string cm_strActivate = "ACTIVATION_KEY_PLACEHOLDER";

      private System.ComponentModel.IContainer components;
      private System.Windows.Forms.Button buttonCancel;
      private System.Windows.Forms.Button buttonHelp;
      private System.Windows.Forms.Button buttonImport;
      private System.Windows.Forms.TabControl tabImport;
      private System.Windows.Forms.TabPage tabBatchClasses;
      private System.Windows.Forms.TabPage tabKCNSProfiles;
      private System.Windows.Forms.TabPage tabUserProfiles;
      private System.Windows.Forms.ListBox lstAvailableBC;
      private System.Windows.Forms.Label lblAvailable;
      private System.Windows.Forms.Button buttonAdd;
      private System.Windows.Forms.Label lblSelected;
      private System.Windows.Forms.ListBox lstSelectedBC;
      private System.Windows.Forms.Button buttonRemoveAll;
      private System.Windows.Forms.Button buttonRemove;
      private System.Windows.Forms.Button buttonAddAll;
      private System.Windows.Forms.GroupBox grpBCTransferMode;
      private System.Windows.Forms.RadioButton optBCRename;
      private System.Windows.Forms.RadioButton optBCSkip;
      private System.Windows.Forms.RadioButton optBCReplace;
      private System.Windows.Forms.CheckBox chkImportKCNSProfiles;
      private System.Windows.Forms.CheckBox chkImportUserProfiles;
      private System.Windows.Forms.GroupBox grpKCNSTransferMode;
      private System.Windows.Forms.RadioButton optKCNSReplace;
      private System.Windows.Forms.RadioButton optKCNSSkip;
      private System.Windows.Forms.CheckBox chkImportBCAssignment;
  }
}
