/*
 * Lets an administrator view and change the user names and passwords stored on release setups for
 * a set of batch classes, and mirrors them into an ExportCredentials table. Setups are read from
 * the database, decrypted and cached by RelSetupID. The grid shows one row per distinct pair of
 * user name and connector type, and edits are written back to every setup sharing that pair. On
 * Apply, the cache is re-encrypted and saved in one transaction that rewrites ReleaseSetup and
 * replaces ExportCredentials rows. DoExportCredentials runs the same load, encrypt and save path
 * without the UI, taking the stored credentials from ExportCredentials rows looked up by each
 * batch class's old name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

using Galtarix.AbsDB;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.ASBU.Configuration;
using Galtarix.ASBU.Interop;
using Galtarix.ACConfiguration;
using Galtarix.IKdoLib;
using Galtarix.ReleaseLib;
using Galtarix.TAPCommon.TAPEncryption;

namespace Galtarix.AdminDialogs
{
	/// <summary>
	/// Callers set the form up through InitDialog before showing it; DoExportCredentials is a
	/// separate entry point that needs no displayed grid.
	/// </summary>
	public class CredentialManagementForm : HelpForm
	{
		/// <summary>
		/// Help topic ID passed to the HelpForm base and used by ShowHelp.
		/// </summary>
		private const int cm_nCredentialManagementHelpID = 135318;
		/// <summary>
		/// Key passed to GetKdoDatabase whenever the database handle is obtained.
		/// </summary>
		private const string cm_strActivate = "<KDO_ACTIVATION_KEY>";
		/// <summary>
		/// Key passed to every ACUtil call, for both the encrypt and decrypt directions.
		/// </summary>
		private const string cm_strInit = "<CONFIG_ENCRYPTION_KEY>";
		/// <summary>
		/// Sentinel shown in both password cells of each new row; on Apply, a password cell still
		/// holding exactly this text leaves the cached password unchanged.
		/// </summary>
		private const string cm_strDefaultPassword = "s#4l;m*6.9";
		private const string cm_strDecryptMethod = "Decrypt";
		private const string cm_strEncryptMethod = "Encrypt";
		/// <summary>
		/// Grid column positions: 0 connector type, 1 editable user name, 2 password, 3
		/// confirmation, 4 the "..." details button, 5 the original user name used as the lookup
		/// key.
		/// </summary>
		private const int cm_nType_Index = 0;
		private const int cm_nNewUserName_Index = 1;
		private const int cm_nPassword_Index = 2;
		private const int cm_nConfirmPassword_Index = 3;
		private const int cm_nButton_Expand_Index = 4;
		private const int cm_nUserName_Index = 5;

		

		/// <summary>
		/// Database handle taken from the admin session; it is released as a COM object in Dispose.
		/// </summary>
		private KdoDatabase m_oDatabase;
		/// <summary>
		/// Decrypted setup data keyed by RelSetupID; this is the cache the grid reads and Apply
		/// writes back.
		/// </summary>
		private Dictionary<int, ReleaseSetupInfo> m_oDicReleaseData = new Dictionary<int, ReleaseSetupInfo>();		
		/// <summary>
		/// Batch class names supplied by DoExportCredentials, keyed by BatchDefID; when present
		/// they replace the name read from BatchDef.
		/// </summary>
		private Dictionary<int, string> m_oOldBCNames = new Dictionary<int, string>();
		// Batch Class Names of loaded release setups
		private Dictionary<int, string> m_oBCNames = new Dictionary<int, string>();	
		/// <summary>
		/// Credentials decrypted from ExportCredentials rows, used only by UpdateExportCredentials.
		/// </summary>
		private List<ExportCredentialsInfo> m_oExportCredentialsCol = new List<ExportCredentialsInfo>();
		/// <summary>
		/// One entry per distinct pair of user name and connector type, rebuilt on each
		/// LoadDataGrid.
		/// </summary>
		private List<UserInfo> m_oUserInfoColl = new List<UserInfo>();
		/// <summary>
		/// Grid edits captured before the grid is rebuilt, so that unsaved typing survives a trip
		/// through the details dialog.
		/// </summary>
		private List<CredentialsManagementFormHistory> m_oCredentialsHistory = new List<CredentialsManagementFormHistory>();
		/// <summary>
		/// When true, Apply deletes every ExportCredentials row, not only the rows for the loaded
		/// batch classes.
		/// </summary>
		private bool m_bClearAllHistory;
		private System.ComponentModel.IContainer components;
		private DataGridView dataGridViewReleaseSetup;
		private Button btnApply;
		private Button btnCancel;
		private Button btnHelp;
		private DataGridViewTextBoxColumn ConnectorType;
		private DataGridViewTextBoxColumn UserName;
		private DataGridViewTextBoxColumn Password;
		private DataGridViewTextBoxColumn ConfirmPassword;
		private DataGridViewButtonColumn Description;
		private DataGridViewTextBoxColumn OldUser;


		/// <summary>
		/// The UI language is set before InitializeComponent because the resource lookups there use
		/// the current thread's UI culture.
		/// </summary>
		public CredentialManagementForm() : base(cm_nCredentialManagementHelpID) {
			AscentInfo.SetThreadUILanguage(Thread.CurrentThread);

			InitializeComponent();
			dataGridViewReleaseSetup.KeyDown += new KeyEventHandler(dataGridViewReleaseSetup_KeyDown);
		}

		/// <summary>
		/// Tab would otherwise move between grid cells; handing it to ProcessDialogKey moves focus
		/// to the next control on the form.
		/// </summary>
		private void dataGridViewReleaseSetup_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Tab)
			{
				this.ProcessDialogKey(Keys.Tab);
				e.Handled = true;
			}
		}

		/// <summary>
		/// Returns false when no rows could be shown, for example when every setup has an empty
		/// stored user name.
		/// </summary>
		public bool InitDialog(AbsAdminSession oAdminSession, int[] batchesDefIdCol, int nCount, bool bClearAllHistory) {
			m_oDatabase = oAdminSession.GetKdoDatabase(cm_strActivate);

			LoadReleaseData(batchesDefIdCol, nCount);

			m_bClearAllHistory = bClearAllHistory;

			return LoadDataGrid();
		}

		/// <summary>
		/// Reads run inside one transaction. If any batch class fails, the transaction is rolled
		/// back without a message, and setups loaded before the failure stay in the dictionary.
		/// nCount must not exceed the array length.
		/// </summary>
		public void LoadReleaseData(int[] batchesDefIdCol, int nCount) {
			m_oDicReleaseData.Clear();
			try
			{
				m_oDatabase.BeginTransaction();
				for (int index = 0; index < nCount; index++)
				{
					int nBatchDefID = batchesDefIdCol[index];
					LoadReleaseInBatchClass(nBatchDefID);
				}
				m_oDatabase.CommitTransaction();
			}
			catch (Exception)
			{
				m_oDatabase.RollbackTransaction();
			}
		}

		/// <summary>
		/// Adds one cache entry per release setup of the batch class, ordered by RelSetupID.
		/// </summary>
		public void LoadReleaseInBatchClass(int nBatchDefID)
		{
			// The whole BatchDefID is formatted into the command text; it is an int, so only
			// digits are inserted.
			KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
			using(new ComDisposer(oCommand))
			{
				string strCommand = "SELECT ReleaseScript.DisplayName, ReleaseScript.SupportsCustomEncryption, ReleaseScript.SetupProgID, ReleaseSetup.RelSetupID, ReleaseSetup.Name AS RelName, DocumentDef.Name AS DocName, ReleaseSetup.UserName,ReleaseSetup.Password, BatchDef.Name AS BatchClassName, BatchDef.BatchDefID  \nFROM BatchDef INNER JOIN ReleaseSetup ON BatchDef.BatchDefID = ReleaseSetup.BatchDefID \n INNER JOIN ReleaseScript ON ReleaseScript.RelScriptID = ReleaseSetup.RelScriptID \n INNER JOIN DocumentDef ON ReleaseSetup.DocDefID = DocumentDef.DocDefID \n WHERE ReleaseSetup.BatchDefID = {0} \nORDER BY ReleaseSetup.RelSetupID";
				oCommand.Command = string.Format(strCommand, nBatchDefID);
				IKdoRecordset oRecordset = oCommand.OpenRecordset();
				using(new ComDisposer(oRecordset))
				{
					while(!oRecordset.EOF)
					{
						ReleaseSetupInfo oReleaseSetupInfo = new ReleaseSetupInfo();
						oReleaseSetupInfo.m_strUser = oRecordset.get_FieldValueString("UserName");
						oReleaseSetupInfo.m_strPassword = oRecordset.get_FieldValueString("Password");
						
						// The check is on the raw, still encrypted column, so setups with no
						// stored user name never enter the cache, the grid or the saves.
						if (oReleaseSetupInfo.m_strUser.Equals(""))
						{
							oRecordset.MoveNext();							
							continue;
						}

						oReleaseSetupInfo.m_nRelSetupID = oRecordset.get_FieldValueLong("RelSetupID");
						oReleaseSetupInfo.m_nBatchDefID = nBatchDefID;
						oReleaseSetupInfo.m_strSetupProgID = oRecordset.get_FieldValueString("SetupProgID");
						// Both lookups run further queries on the same database while this
						// recordset is open, one pair for each setup row.
						oReleaseSetupInfo.m_strObjectID = GetRelSetupObjectID(oReleaseSetupInfo.m_nRelSetupID);
						oReleaseSetupInfo.m_bEnhancedEncryption = GetRelSetupEnhancedEncryption(oReleaseSetupInfo.m_nRelSetupID);

						// The column is read as a number; any non-zero value enables
						// connector-level encryption.
						oReleaseSetupInfo.m_bEnableEncryption = Convert.ToBoolean(oRecordset.get_FieldValueLong("SupportsCustomEncryption"));
						// EncryptionInfo is a local assigned field by field, which the language
						// only allows for a struct once every field is set. A field added to it
						// must be assigned here and at the other sites that build one.
						EncryptionInfo oEncryptionInfo;
						oEncryptionInfo.m_strObjectID = oReleaseSetupInfo.m_strObjectID;
						oEncryptionInfo.m_bEnableEncryption = oReleaseSetupInfo.m_bEnableEncryption;
						oEncryptionInfo.m_bEnhancedEncryption = oReleaseSetupInfo.m_bEnhancedEncryption;
						oEncryptionInfo.m_strSetupProgID = oReleaseSetupInfo.m_strSetupProgID;
						
						DecryptCode(ref oReleaseSetupInfo.m_strUser, ref oReleaseSetupInfo.m_strPassword, oEncryptionInfo);

						oReleaseSetupInfo.m_strRelSetupName = oRecordset.get_FieldValueString("RelName");
						oReleaseSetupInfo.m_strRelSetupType = oRecordset.get_FieldValueString("DisplayName");
						// The batch class name is written to m_oBCNames only for batch classes
						// that have at least one setup with a user name. These names later decide
						// which ExportCredentials rows are deleted.
						if (m_oOldBCNames.ContainsKey(nBatchDefID))
						{
							oReleaseSetupInfo.m_strBatchClassName = m_oOldBCNames[nBatchDefID];
							m_oBCNames[nBatchDefID] = m_oOldBCNames[nBatchDefID];
						}
						else
						{
							oReleaseSetupInfo.m_strBatchClassName = oRecordset.get_FieldValueString("BatchClassName");
							m_oBCNames[nBatchDefID] = oRecordset.get_FieldValueString("BatchClassName");
						}
						oReleaseSetupInfo.m_strDocClassName = oRecordset.get_FieldValueString("DocName");
						// Setups start unmodified; only setups flagged modified, as the details
						// form may return them, make their grid row read-only.
						oReleaseSetupInfo.m_bModified = false;

						m_oDicReleaseData[oReleaseSetupInfo.m_nRelSetupID] = oReleaseSetupInfo;
						oRecordset.MoveNext();
					}
				}
			}
		}

		/// <summary>
		/// Example: setups (U1, type A), (U1, type A) and (U2, type A) give two rows, and edits to
		/// the U1 row reach both U1 setups. Returns true once at least one row is added.
		/// </summary>
		public bool LoadDataGrid()
		{
			bool bRet = false;
			dataGridViewReleaseSetup.Rows.Clear();
			m_oUserInfoColl.Clear();
			// Load all unique user name of the dictionary into list of userinfo
			foreach (ReleaseSetupInfo oCurReleaseSetupInfo in m_oDicReleaseData.Values)
			{
				UserInfo oCurUserInfo = new UserInfo();
				oCurUserInfo.m_strUserName = oCurReleaseSetupInfo.m_strUser;
				oCurUserInfo.m_strPassword = oCurReleaseSetupInfo.m_strPassword;
				oCurUserInfo.m_strRelSetupType = oCurReleaseSetupInfo.m_strRelSetupType;

				if (!IsExistedUser(oCurUserInfo))
				{
					m_oUserInfoColl.Add(oCurUserInfo);
				}
			}

			// Update into datagridview
			foreach (UserInfo oCurUserInfo in m_oUserInfoColl)
			{
				if (!bRet)
				{
					bRet = true;
				}
				// Real passwords are never placed in the grid; both password cells show the
				// sentinel, and column 5 keeps the original name as the row's key even after
				// column 1 is edited.
				string[] row = new string[] {	oCurUserInfo.m_strRelSetupType, 
												oCurUserInfo.m_strUserName, 
												cm_strDefaultPassword, 
												cm_strDefaultPassword, 
												"...",
												oCurUserInfo.m_strUserName};

				int nIndexRow = dataGridViewReleaseSetup.Rows.Add(row);
				// Rows whose setups were already changed in the details dialog are locked, so that
				// row-level edits can't overwrite them; only unlocked rows get their earlier edits
				// restored.
				if (IsReadOnlyParentItem(oCurUserInfo))
				{
					UpdateReadOnlyRow(nIndexRow);
				}
				else
				{
					LoadHistoryDataGridItem(nIndexRow, oCurUserInfo.m_strUserName, oCurUserInfo.m_strRelSetupType);
				}
			}

			return bRet;
		}

		/// <summary>
		/// The match is exact and case-sensitive on both the user name and the connector type.
		/// </summary>
		private bool IsExistedUser(UserInfo oUserInfo)
		{
			foreach(UserInfo oCurUserInfo in m_oUserInfoColl)
			{
				if (oCurUserInfo.m_strUserName.Equals(oUserInfo.m_strUserName) && oCurUserInfo.m_strRelSetupType.Equals(oUserInfo.m_strRelSetupType))
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// The order of steps matters: cached setups take the grid values first, then old
		/// ExportCredentials rows are deleted before new ones are inserted, all in one transaction.
		/// On failure everything is rolled back, the error is shown, and the dialog stays open.
		/// </summary>
		private void btnApply_Click(object sender, EventArgs e)
		{
			if (ValidateData())
			{
				UpdateDataGridToCache();
				try
				{
					m_oDatabase.BeginTransaction();
					if (m_bClearAllHistory)
					{
						DeleteAllExportCredentials();
					}
					else
					{
						DeleteExportCredentials();
					}
					SaveReleaseSetup();
					SaveExportCredentials();
					m_oDatabase.CommitTransaction();
				}
				catch (System.Exception ex)
				{
					m_oDatabase.RollbackTransaction();
					MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
					return;
				}
				this.DialogResult = DialogResult.OK;
				Close();
			}
			return;
		}

		/// <summary>
		/// The inner layer depends on the setup. With an Object_ID, Crypto or CryptoEx (enhanced
		/// flag) keys on that ID; without one, if the connector supports it, the COM release
		/// controller encrypts using the connector's ProgID. The ACUtil layer is applied last in
		/// every case, the reverse of DecryptCode.
		/// </summary>
		private void EncryptCode(ref string strUser, ref string strPassword, EncryptionInfo oEncryptionInfo)
		{
			if (oEncryptionInfo.m_strObjectID != null)
			{
				Crypto oCrypto = oEncryptionInfo.m_bEnhancedEncryption ? new CryptoEx() : new Crypto();
				strUser = oCrypto.EncryptString(strUser, oEncryptionInfo.m_strObjectID);
				strPassword = oCrypto.EncryptString(strPassword, oEncryptionInfo.m_strObjectID);
			}
			else if (oEncryptionInfo.m_bEnableEncryption)
			{
				string strEncUser = strUser;
				string strEncPassword = strPassword;
				IReleaseSetupController oReleaseSetup = null;
				try 
				{
					oReleaseSetup = new ReleaseSetupControllerClass();
					strEncUser = oReleaseSetup.Encrypt(strUser, oEncryptionInfo.m_strSetupProgID);
					strEncPassword = oReleaseSetup.Encrypt(strPassword, oEncryptionInfo.m_strSetupProgID);
				}
				catch (System.Exception)
				{
					strEncUser = strUser;
					strEncPassword = strPassword;
				}
				finally
				{
					// The COM controller is released even when Encrypt throws.
					if (oReleaseSetup != null && Marshal.IsComObject(oReleaseSetup))
					{
						Marshal.ReleaseComObject(oReleaseSetup);
					}
				}
				strUser = strEncUser;
				strPassword = strEncPassword;
			}

			// ExportCredentials rows pass an empty EncryptionInfo, so for them this outer layer is
			// the only one.
			ACConfigUtil oACConfigUtil = new ACConfigUtil();
			strUser = oACConfigUtil.ACUtil(1, cm_strInit, strUser);
			strPassword = oACConfigUtil.ACUtil(1, cm_strInit, strPassword);
		}

		/// <summary>
		/// Undoes EncryptCode in reverse order: first the ACUtil layer, then the Object_ID or
		/// connector layer chosen by the same flags. A controller failure leaves the values as
		/// ACUtil returned them.
		/// </summary>
		private void DecryptCode(ref string strUser, ref string strPassword, EncryptionInfo oEncryptionInfo)
		{
			ACConfigUtil oACConfigUtil = new ACConfigUtil();
			strUser = oACConfigUtil.ACUtil(0, cm_strInit, strUser);
			strPassword = oACConfigUtil.ACUtil(0, cm_strInit, strPassword);

			if (oEncryptionInfo.m_strObjectID != null)
			{
				Crypto oCrypto = oEncryptionInfo.m_bEnhancedEncryption ? new CryptoEx() : new Crypto();
				strUser = oCrypto.DecryptString(strUser, oEncryptionInfo.m_strObjectID);
				strPassword = oCrypto.DecryptString(strPassword, oEncryptionInfo.m_strObjectID);
			}
			else if (oEncryptionInfo.m_bEnableEncryption)
			{
				string strEncUser = strUser;
				string strEncPassword = strPassword;
				IReleaseSetupController oReleaseSetup = null;
				try 
				{
					oReleaseSetup = new ReleaseSetupControllerClass();
					strEncUser = oReleaseSetup.Decrypt(strUser, oEncryptionInfo.m_strSetupProgID);
					strEncPassword = oReleaseSetup.Decrypt(strPassword, oEncryptionInfo.m_strSetupProgID);
				}
				catch (System.Exception)
				{
					strEncUser = strUser;
					strEncPassword = strPassword;
				}
				finally
				{
					if (oReleaseSetup != null && Marshal.IsComObject(oReleaseSetup))
					{
						Marshal.ReleaseComObject(oReleaseSetup);
					}
				}
				strUser = strEncUser;
				strPassword = strEncPassword;
			}
		}

		/// <summary>
		/// Only clicks on the "..." column of a data row open the details dialog; a header click
		/// has RowIndex -1 and is ignored.
		/// </summary>
		private void dataGridViewReleaseSetup_CellClick(object sender, DataGridViewCellEventArgs e)
		{
			if (e.ColumnIndex == cm_nButton_Expand_Index && e.RowIndex >= 0)
			{
				string strUserName = GetDataGridViewCellString(e.RowIndex, cm_nUserName_Index, dataGridViewReleaseSetup);
				string strConnectorType = GetDataGridViewCellString(e.RowIndex, cm_nType_Index, dataGridViewReleaseSetup);
				List<ReleaseSetupInfo> releaseSetupInfoCol = new List<ReleaseSetupInfo>();
				
				// Setups are gathered by the row's original user name (column 5), not the possibly
				// edited name in column 1.
				foreach(ReleaseSetupInfo oCurReleaseSetupInfo in m_oDicReleaseData.Values)
				{
					if (strUserName.Equals(oCurReleaseSetupInfo.m_strUser) && strConnectorType.Equals(oCurReleaseSetupInfo.m_strRelSetupType))
					{
						releaseSetupInfoCol.Add(oCurReleaseSetupInfo);
					}
				}
				
				CredentialManagementDetailsForm oCredentialManagementDetailsForm = new CredentialManagementDetailsForm();
				oCredentialManagementDetailsForm.SetData(releaseSetupInfoCol);

				if (oCredentialManagementDetailsForm.ShowDialog() == DialogResult.OK)
				{
					Dictionary<int, ReleaseSetupInfo> dicReleaseSetupInfoData = new Dictionary<int, ReleaseSetupInfo>();
					oCredentialManagementDetailsForm.GetData(ref dicReleaseSetupInfoData);

					// Returned setups replace cache entries by RelSetupID; setups not returned
					// keep their cached values.
					foreach(ReleaseSetupInfo oCurReleaseSetupInfo in dicReleaseSetupInfoData.Values)
					{
						m_oDicReleaseData[oCurReleaseSetupInfo.m_nRelSetupID] = oCurReleaseSetupInfo;
					}

					// The history must be captured before LoadDataGrid clears the rows, or pending
					// edits on other rows would be lost.
					SaveHistoryDataGrid();

					LoadDataGrid();
				}
			}

			return;
		}

		private void dataGridViewReleaseSetup_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
		{
			// Stores the raw value in the row's Tag and displays one asterisk per character, so
			// the cell text never shows the value itself.
			if (e.ColumnIndex == cm_nPassword_Index || e.ColumnIndex == cm_nConfirmPassword_Index)
			{
				if (e.Value != null)
				{
					dataGridViewReleaseSetup.Rows[e.RowIndex].Tag = e.Value;
					e.Value = new string('*', e.Value.ToString().Length);
				}
			}
		}
		/// <summary>
		/// The grid reuses one editing TextBox across text columns, so the mask must be switched
		/// off for every non-password column as well as on for password columns.
		/// </summary>
		private void dataGridViewReleaseSetup_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e) 
		{
			if (dataGridViewReleaseSetup.CurrentCell.ColumnIndex == cm_nPassword_Index || dataGridViewReleaseSetup.CurrentCell.ColumnIndex == cm_nConfirmPassword_Index)
			{
				TextBox oTextBox = e.Control as TextBox;
				if (oTextBox != null)
				{
					oTextBox.PasswordChar = '*';
				}				
			}
			else
			{
				TextBox oTextBox = e.Control as TextBox;
				if (oTextBox != null)
				{
					oTextBox.PasswordChar = '\0';
				}
			}
		}

		/// <summary>
		/// The values arrive trimmed by GetDataGridViewCellString, so a name of only spaces counts
		/// as empty and trailing spaces in passwords are ignored.
		/// </summary>
		private bool ValidateItemData(int nIndexRow, string strUser, string strPassword, string strConfirmPassword)
		{			
			if (strUser.Equals(""))
			{
				MessageBox.Show(AdminDialogResources.InvalidUserName, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return false;
			}

			if (!strPassword.Equals(strConfirmPassword))
			{
				MessageBox.Show(AdminDialogResources.NotMatchedCormfirmPassword, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return false;
			}

			return true;
		}

		/// <summary>
		/// Locked rows are skipped. The first failing row is selected and stops validation after a
		/// single warning.
		/// </summary>
		private bool ValidateData()
		{
			for (int nIndex = 0; nIndex < dataGridViewReleaseSetup.RowCount; nIndex++ )
			{
				// Ignore READ ONLY ITEM
				if (!dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nNewUserName_Index].ReadOnly)
				{
					string strUser =  GetDataGridViewCellString(nIndex, cm_nNewUserName_Index, dataGridViewReleaseSetup);
					string strPassword = GetDataGridViewCellString(nIndex, cm_nPassword_Index, dataGridViewReleaseSetup);
					string strConfirmPassword = GetDataGridViewCellString(nIndex, cm_nConfirmPassword_Index, dataGridViewReleaseSetup);

					if (!ValidateItemData(nIndex, strUser, strPassword, strConfirmPassword))
					{
						dataGridViewReleaseSetup.ClearSelection();
						dataGridViewReleaseSetup.Rows[nIndex].Selected = true;
						return false;
					}
				}
			}

			return true;
		}

		private void btnHelp_Click(object sender, EventArgs e)
		{
			ShowHelp();
		}
		
		/// <summary>
		/// Returns an empty string for a null cell and trims whitespace otherwise, so callers can
		/// compare with Equals without null checks.
		/// </summary>
		private string GetDataGridViewCellString(int nRow, int nColumn, DataGridView oDataGridView) 
		{
			object obj = oDataGridView.Rows[nRow].Cells[nColumn].Value;

			if (obj == null)
			{
				return "";
			}

			return obj.ToString().Trim();
		}

		/// <summary>
		/// Deletes rows only for batch class names collected during loading; batch classes whose
		/// setups all lack a user name keep their rows.
		/// </summary>
		private void DeleteExportCredentials()
		{
			// Clear Export Credentials for each batch class
			foreach (string strBCName in m_oBCNames.Values)
			{
				KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
				using (new ComDisposer(oCommand))
				{
					oCommand.Command = "DELETE FROM ExportCredentials WHERE BatchClass=" + m_oDatabase.FormatCommandValue("ExportCredentials", "BatchClass", strBCName, oCommand);
					oCommand.Execute(false);
				}
			}
		}

		private void DeleteAllExportCredentials()
		{
			// Clear all Export Credentials
			KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
			using (new ComDisposer(oCommand))
			{
				oCommand.Command = "DELETE FROM ExportCredentials";
				oCommand.Execute(false);
			}

		}

		/// <summary>
		/// Inserts one ExportCredentials row per cached setup with the current local time. Only the
		/// ACUtil layer is applied to these values because the EncryptionInfo is left empty.
		/// </summary>
		private void SaveExportCredentials()
		{
			// Insert into export credentials table
			foreach (ReleaseSetupInfo oRelSetupInfo in m_oDicReleaseData.Values)
			{
				KdoRecordset oRecordset = m_oDatabase.OpenTableForInsert("ExportCredentials");
				using(new ComDisposer(oRecordset))
				{
					string strUser = oRelSetupInfo.m_strUser;
					string strPassword = oRelSetupInfo.m_strPassword;
					EncryptionInfo oEncryptionInfo;
					oEncryptionInfo.m_strObjectID = null;
					oEncryptionInfo.m_bEnableEncryption = false;
					oEncryptionInfo.m_strSetupProgID = "";
					oEncryptionInfo.m_bEnhancedEncryption = false;
					EncryptCode(ref strUser, ref strPassword, oEncryptionInfo);

					oRecordset.AddNew();
					oRecordset.set_FieldValue("ConnectorType", oRelSetupInfo.m_strRelSetupType);
					oRecordset.set_FieldValue("UserName", strUser);
					oRecordset.set_FieldValue("Password", strPassword);
					oRecordset.set_FieldValue("BatchClass", oRelSetupInfo.m_strBatchClassName);
					oRecordset.set_FieldValue("DocumentClass", oRelSetupInfo.m_strDocClassName);
					oRecordset.set_FieldValue("ConnectorName", oRelSetupInfo.m_strRelSetupName);
					oRecordset.set_FieldValue("ModifiedData", System.DateTime.Now);
					oRecordset.Update();
					oRecordset.Close();
				}
			}
		}

		/// <summary>
		/// Every cached setup is rewritten, not just edited ones, each re-encrypted with its own
		/// Object_ID or connector scheme so it matches what LoadReleaseInBatchClass decrypts.
		/// </summary>
		private void SaveReleaseSetup()
		{
			// Update Release setup table
			foreach(ReleaseSetupInfo oCurReleaseSetupInfo in m_oDicReleaseData.Values)
			{
				string strUser = oCurReleaseSetupInfo.m_strUser;
				string strPassword = oCurReleaseSetupInfo.m_strPassword;
				EncryptionInfo oEncryptionInfo;
				oEncryptionInfo.m_strObjectID = oCurReleaseSetupInfo.m_strObjectID;
				oEncryptionInfo.m_bEnableEncryption = oCurReleaseSetupInfo.m_bEnableEncryption;
				oEncryptionInfo.m_bEnhancedEncryption = oCurReleaseSetupInfo.m_bEnhancedEncryption;
				oEncryptionInfo.m_strSetupProgID = oCurReleaseSetupInfo.m_strSetupProgID;
				EncryptCode(ref strUser, ref strPassword, oEncryptionInfo);

				KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
				using(new ComDisposer(oCommand))
				{
					oCommand.Command = "UPDATE ReleaseSetup \n SET UserName=" + m_oDatabase.FormatCommandValue("ReleaseSetup", "UserName", strUser, oCommand) +
						",Password=" + m_oDatabase.FormatCommandValue("ReleaseSetup", "Password", strPassword, oCommand) +
						"\n WHERE RelSetupID=" + m_oDatabase.FormatCommandValue("ReleaseSetup", "RelSetupID", oCurReleaseSetupInfo.m_nRelSetupID, oCommand) + ";";
					oCommand.Execute(false);
				}
			}
		}

		/// <summary>
		/// Load export connector in batch class using its old name
		/// </summary>
		/// <param name="strBatchClassName"></param>
		private void LoadExportCredentials(string strBatchClassName)
		{			
			// Rows are matched on the exact BatchClass text and appended to
			// m_oExportCredentialsCol, which DoExportCredentials clears first.
			KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
			using(new ComDisposer(oCommand))
			{
				oCommand.Command = "SELECT *  \nFROM  ExportCredentials \n WHERE ExportCredentials.BatchClass = " +
					m_oDatabase.FormatCommandValue("ExportCredentials", "BatchClass", strBatchClassName, oCommand) + " \n";
				IKdoRecordset oRecordset = oCommand.OpenRecordset();
				using(new ComDisposer(oRecordset))
				{
					while(!oRecordset.EOF)
					{
						string strUser = oRecordset.get_FieldValueString("UserName");
						string strPassword = oRecordset.get_FieldValueString("Password");

						EncryptionInfo oEncryptionInfo;
						oEncryptionInfo.m_strObjectID = null;
						oEncryptionInfo.m_bEnableEncryption = false;
						oEncryptionInfo.m_strSetupProgID = "";
						oEncryptionInfo.m_bEnhancedEncryption = false;
						DecryptCode(ref strUser, ref strPassword, oEncryptionInfo);

						ExportCredentialsInfo oCurInfo = new ExportCredentialsInfo();

						oCurInfo.m_nExportCredentialsID = oRecordset.get_FieldValueLong("ExportCredentialsID");
						oCurInfo.m_strBatchClass = strBatchClassName;
						oCurInfo.m_strUserName = strUser;
						oCurInfo.m_strPassword = strPassword;
						oCurInfo.m_strConnectorType = oRecordset.get_FieldValueString("ConnectorType");
						oCurInfo.m_strConnectorName = oRecordset.get_FieldValueString("ConnectorName");
						
						m_oExportCredentialsCol.Add(oCurInfo);

						oRecordset.MoveNext();
					}
				}
			}
		}

		/// <summary>
		/// Headless counterpart of the dialog. Each batch class's old name is recorded, so setups
		/// take that name and its stored ExportCredentials rows are found. The setups' credentials
		/// are then replaced from those rows and saved. Any failure rolls back without a message.
		/// nBatchIDs and strOldBCNames are read in parallel up to nBatchClassCount.
		/// </summary>
		public void DoExportCredentials(AbsAdminSession oAdSession, int[] nBatchIDs, string[] strOldBCNames, int nBatchClassCount)
		{
			m_oDatabase = oAdSession.GetKdoDatabase(cm_strActivate);
			m_oDicReleaseData.Clear();
			m_oOldBCNames.Clear();
			m_oExportCredentialsCol.Clear();
			try
			{
				m_oDatabase.BeginTransaction();

				for (int index = 0; index < nBatchClassCount; index++)
				{
					int nBatchDefID = nBatchIDs[index];
					m_oOldBCNames[nBatchDefID] = strOldBCNames[index];

					LoadReleaseInBatchClass(nBatchDefID);
					LoadExportCredentials(m_oOldBCNames[nBatchDefID]);
				}

				// This must run before the saves, because it shrinks the cache to the setups that
				// have a stored credential.
				UpdateExportCredentials();

				// Deletes by m_oBCNames, which holds the old names here, so the rows just read are
				// removed before the new ones are inserted.
				DeleteExportCredentials();
				SaveReleaseSetup();
				SaveExportCredentials();
				m_oDatabase.CommitTransaction();
			}
			catch (Exception)
			{
				m_oDatabase.RollbackTransaction();
			}
		}

		/// <summary>
		/// A setup is kept only when an ExportCredentials row matches its batch class, connector
		/// name and connector type; the first match supplies the user and password. Setups without
		/// a match are dropped and are not saved.
		/// </summary>
		private void UpdateExportCredentials()
		{
			Dictionary<int, ReleaseSetupInfo> dicReleaseSetupInfoData = new Dictionary<int, ReleaseSetupInfo>();
			foreach(ReleaseSetupInfo oCurReleaseSetupInfo in m_oDicReleaseData.Values)
			{				
				ReleaseSetupInfo oReleaseSetupInfo = new ReleaseSetupInfo();
				oReleaseSetupInfo.m_nRelSetupID = oCurReleaseSetupInfo.m_nRelSetupID;
				oReleaseSetupInfo.m_nBatchDefID = oCurReleaseSetupInfo.m_nBatchDefID;
				oReleaseSetupInfo.m_strRelSetupName = oCurReleaseSetupInfo.m_strRelSetupName;
				oReleaseSetupInfo.m_strRelSetupType = oCurReleaseSetupInfo.m_strRelSetupType;
				oReleaseSetupInfo.m_strBatchClassName = oCurReleaseSetupInfo.m_strBatchClassName;
				oReleaseSetupInfo.m_strDocClassName = oCurReleaseSetupInfo.m_strDocClassName;
				oReleaseSetupInfo.m_strObjectID = oCurReleaseSetupInfo.m_strObjectID;
				oReleaseSetupInfo.m_bEnhancedEncryption = oCurReleaseSetupInfo.m_bEnhancedEncryption;
				oReleaseSetupInfo.m_bEnableEncryption = oCurReleaseSetupInfo.m_bEnableEncryption;
				oReleaseSetupInfo.m_strSetupProgID = oCurReleaseSetupInfo.m_strSetupProgID;

				foreach(ExportCredentialsInfo oCurCredential in m_oExportCredentialsCol)
				{
					if (oCurReleaseSetupInfo.m_strBatchClassName == oCurCredential.m_strBatchClass && oCurReleaseSetupInfo.m_strRelSetupName == oCurCredential.m_strConnectorName
						&& oCurReleaseSetupInfo.m_strRelSetupType == oCurCredential.m_strConnectorType)
					{
						oReleaseSetupInfo.m_strUser = oCurCredential.m_strUserName;
						oReleaseSetupInfo.m_strPassword = oCurCredential.m_strPassword;

						dicReleaseSetupInfoData[oReleaseSetupInfo.m_nRelSetupID] = oReleaseSetupInfo;
						break;
					}
				}
			}

			m_oDicReleaseData.Clear();
			m_oDicReleaseData = new Dictionary<int, ReleaseSetupInfo>(dicReleaseSetupInfoData);
		}

		/// <summary>
		/// True when any setup with this user name and type is flagged modified; one flagged setup
		/// is enough to lock the whole row.
		/// </summary>
		private bool IsReadOnlyParentItem(UserInfo oUserInfo)
		{
			foreach (ReleaseSetupInfo oCurReleaseSetupInfo in m_oDicReleaseData.Values)
			{
				if (oCurReleaseSetupInfo.m_bModified && oCurReleaseSetupInfo.m_strUser.Equals(oUserInfo.m_strUserName) && oCurReleaseSetupInfo.m_strRelSetupType.Equals(oUserInfo.m_strRelSetupType))
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Locks and greys columns 0 to 3; the "..." button stays clickable so the details dialog
		/// can still be reopened.
		/// </summary>
		private void UpdateReadOnlyRow(int nIndex)
		{
			dataGridViewReleaseSetup.Rows[nIndex].Cells[0].ReadOnly = true;
			dataGridViewReleaseSetup.Rows[nIndex].Cells[0].Style.BackColor = Color.LightGray;
			dataGridViewReleaseSetup.Rows[nIndex].Cells[0].Style.ForeColor = Color.DarkGray;

			dataGridViewReleaseSetup.Rows[nIndex].Cells[1].ReadOnly = true;
			dataGridViewReleaseSetup.Rows[nIndex].Cells[1].Style.BackColor = Color.LightGray;
			dataGridViewReleaseSetup.Rows[nIndex].Cells[1].Style.ForeColor = Color.DarkGray;

			dataGridViewReleaseSetup.Rows[nIndex].Cells[2].ReadOnly = true;
			dataGridViewReleaseSetup.Rows[nIndex].Cells[2].Style.BackColor = Color.LightGray;
			dataGridViewReleaseSetup.Rows[nIndex].Cells[2].Style.ForeColor = Color.DarkGray;

			dataGridViewReleaseSetup.Rows[nIndex].Cells[3].ReadOnly = true;
			dataGridViewReleaseSetup.Rows[nIndex].Cells[3].Style.BackColor = Color.LightGray;
			dataGridViewReleaseSetup.Rows[nIndex].Cells[3].Style.ForeColor = Color.DarkGray;
		}

		/// <summary>
		/// Locked rows are skipped because their setups already hold values from the details
		/// dialog.
		/// </summary>
		private void UpdateDataGridToCache()
		{
			for (int nIndex = 0; nIndex < dataGridViewReleaseSetup.RowCount; nIndex++ )
			{			
				if (!dataGridViewReleaseSetup.Rows[nIndex].Cells[cm_nNewUserName_Index].ReadOnly)
				{					
					UpdateDataGridRowToCache(nIndex);
				}
			}
		}

		/// <summary>
		/// Restores the saved edits when the original user name and type match; if several history
		/// entries match, the last one wins.
		/// </summary>
		private void LoadHistoryDataGridItem(int nIndexRow, string strUser, string strConnectorType)
		{
			foreach (CredentialsManagementFormHistory oCurInfo in m_oCredentialsHistory)
			{
				if (oCurInfo.m_strUserName.Equals(strUser) && oCurInfo.m_strRelSetupType.Equals(strConnectorType))
				{
					dataGridViewReleaseSetup.Rows[nIndexRow].Cells[cm_nNewUserName_Index].Value = oCurInfo.m_strUserNameHistory;
					dataGridViewReleaseSetup.Rows[nIndexRow].Cells[cm_nPassword_Index].Value = oCurInfo.m_strPasswordHistory;
					dataGridViewReleaseSetup.Rows[nIndexRow].Cells[cm_nConfirmPassword_Index].Value = oCurInfo.m_strConfirmPasswordHistory;
				}
			}
		}

		/// <summary>
		/// Records, for every row, its key (original name and type) and the current contents of the
		/// editable cells.
		/// </summary>
		private void SaveHistoryDataGrid()
		{
			m_oCredentialsHistory.Clear();

			for (int nIndexRow = 0; nIndexRow < dataGridViewReleaseSetup.RowCount; nIndexRow++ )
			{
				CredentialsManagementFormHistory oCurInfo = new CredentialsManagementFormHistory();

				oCurInfo.m_strUserName = GetDataGridViewCellString(nIndexRow, cm_nUserName_Index, dataGridViewReleaseSetup);
				oCurInfo.m_strRelSetupType = GetDataGridViewCellString(nIndexRow, cm_nType_Index, dataGridViewReleaseSetup);
				oCurInfo.m_strUserNameHistory = GetDataGridViewCellString(nIndexRow, cm_nNewUserName_Index, dataGridViewReleaseSetup);
				oCurInfo.m_strPasswordHistory = GetDataGridViewCellString(nIndexRow, cm_nPassword_Index, dataGridViewReleaseSetup);
				oCurInfo.m_strConfirmPasswordHistory = GetDataGridViewCellString(nIndexRow, cm_nConfirmPassword_Index, dataGridViewReleaseSetup);
				
				m_oCredentialsHistory.Add(oCurInfo);
			}
		}

		/// <summary>
		/// Example: a row keyed (U1, type A) edited to name U3 with both password cells still
		/// showing the sentinel renames every U1/type A setup to U3 and keeps their passwords.
		/// </summary>
		private void UpdateDataGridRowToCache(int nIndex)
		{
			string strUserName = GetDataGridViewCellString(nIndex, cm_nUserName_Index, dataGridViewReleaseSetup);
			string strConnectorType = GetDataGridViewCellString(nIndex, cm_nType_Index, dataGridViewReleaseSetup);
			string strUser = GetDataGridViewCellString(nIndex, cm_nNewUserName_Index, dataGridViewReleaseSetup);			
			string strPassword = GetDataGridViewCellString(nIndex, cm_nPassword_Index, dataGridViewReleaseSetup);
			string strConfirmPassword = GetDataGridViewCellString(nIndex, cm_nConfirmPassword_Index, dataGridViewReleaseSetup);
			// Changes are collected in a separate dictionary and written back afterwards, because
			// assigning into m_oDicReleaseData while enumerating its Values would throw.
			Dictionary<int, ReleaseSetupInfo> oDicReleaseDataNext = new Dictionary<int, ReleaseSetupInfo>();
			
			foreach(ReleaseSetupInfo oCurReleaseSetupInfo in m_oDicReleaseData.Values)
			{
				if (oCurReleaseSetupInfo.m_strUser.Equals(strUserName) && oCurReleaseSetupInfo.m_strRelSetupType.Equals(strConnectorType))
				{					
					ReleaseSetupInfo oReleaseSetupInfo = oCurReleaseSetupInfo;
					oReleaseSetupInfo.m_strUser = strUser;
					
					if (!strPassword.Equals(cm_strDefaultPassword))
					{
						oReleaseSetupInfo.m_strPassword = strPassword;
					}
					oDicReleaseDataNext[oCurReleaseSetupInfo.m_nRelSetupID] = oReleaseSetupInfo;
				}
			}

			foreach(ReleaseSetupInfo oCurReleaseSetupInfo in oDicReleaseDataNext.Values)
			{
				m_oDicReleaseData[oCurReleaseSetupInfo.m_nRelSetupID] = oCurReleaseSetupInfo;
			}
		}

		/// <summary>
		/// Returns the first Object_ID custom property value, or null when there is none; null
		/// makes Encrypt/DecryptCode fall back to connector-level encryption.
		/// </summary>
		private string GetRelSetupObjectID(int nReleaseSetupID)
		{
			KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
			using(new ComDisposer(oCommand))
			{
				string strCommand = "SELECT *  \nFROM  CustomProperty \n WHERE CustomProperty.RelSetupID = '{0}' AND  CustomProperty.Name = 'Object_ID' \n";
				oCommand.Command = string.Format(strCommand, nReleaseSetupID);
				IKdoRecordset oRecordset = oCommand.OpenRecordset();
				using(new ComDisposer(oRecordset))
				{
					if (!oRecordset.EOF)
					{
						return oRecordset.get_FieldValueString("Value");
					}
				}
			}
			return null;
		}

		/// <summary>
		/// True only when the property exists and its value is exactly "1"; a missing row, an empty
		/// value or any other text gives false.
		/// </summary>
		private bool GetRelSetupEnhancedEncryption(int nReleaseSetupID)
		{
			bool bEnhancedEncryption = false;

			KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
			using (new ComDisposer(oCommand))
			{
				oCommand.Command = "SELECT Value FROM CustomProperty" +
					" WHERE CustomProperty.RelSetupID = " + m_oDatabase.FormatCommandValue("CustomProperty", "RelSetupID", nReleaseSetupID, oCommand) +
					" AND CustomProperty.Name = " + m_oDatabase.FormatCommandValue("CustomProperty", "Name", AscentDataCrypto.EnhancedEncryptionPropertyName, oCommand);

				IKdoRecordset oRecordset = oCommand.OpenRecordset();
				using (new ComDisposer(oRecordset))
				{
					if (!oRecordset.EOF)
					{
						string strValue = oRecordset.get_FieldValueString("Value");
						bEnhancedEncryption = !string.IsNullOrEmpty(strValue) && strValue.CompareTo("1") == 0;
					}
				}
			}

			return bEnhancedEncryption;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// The database handle is released as a COM object even when disposing is false, and
			// the field is nulled so a second Dispose skips it.
			if (disposing && components != null)
			{
				components.Dispose();
			}

			if (m_oDatabase != null)
			{
				if (Marshal.IsComObject(m_oDatabase)) Marshal.ReleaseComObject(m_oDatabase);
				m_oDatabase = null;
			}

			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CredentialManagementForm));
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
			this.dataGridViewReleaseSetup = new System.Windows.Forms.DataGridView();
			this.btnApply = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnHelp = new System.Windows.Forms.Button();
			this.ConnectorType = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.UserName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.Password = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.ConfirmPassword = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.Description = new System.Windows.Forms.DataGridViewButtonColumn();
			this.OldUser = new System.Windows.Forms.DataGridViewTextBoxColumn();
			((System.ComponentModel.ISupportInitialize)(this.dataGridViewReleaseSetup)).BeginInit();
			this.SuspendLayout();
			// 
			// dataGridViewReleaseSetup
			// 
			this.dataGridViewReleaseSetup.AllowUserToAddRows = false;
			this.dataGridViewReleaseSetup.AllowUserToDeleteRows = false;
			this.dataGridViewReleaseSetup.AllowUserToResizeRows = false;
			this.dataGridViewReleaseSetup.BackgroundColor = System.Drawing.Color.White;
			this.dataGridViewReleaseSetup.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
			dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.dataGridViewReleaseSetup.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
			this.dataGridViewReleaseSetup.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dataGridViewReleaseSetup.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ConnectorType,
            this.UserName,
            this.Password,
            this.ConfirmPassword,
            this.Description,
            this.OldUser});
			dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
			dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
			this.dataGridViewReleaseSetup.DefaultCellStyle = dataGridViewCellStyle2;
			this.dataGridViewReleaseSetup.GridColor = System.Drawing.SystemColors.ActiveBorder;
			resources.ApplyResources(this.dataGridViewReleaseSetup, "dataGridViewReleaseSetup");
			this.dataGridViewReleaseSetup.Name = "dataGridViewReleaseSetup";
			dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
			dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.dataGridViewReleaseSetup.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
			this.dataGridViewReleaseSetup.RowHeadersVisible = false;
			this.dataGridViewReleaseSetup.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridViewReleaseSetup_CellClick);
			this.dataGridViewReleaseSetup.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dataGridViewReleaseSetup_CellFormatting);
			this.dataGridViewReleaseSetup.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dataGridViewReleaseSetup_EditingControlShowing);
			// 
			// btnApply
			// 
			resources.ApplyResources(this.btnApply, "btnApply");
			this.btnApply.Name = "btnApply";
			this.btnApply.UseVisualStyleBackColor = true;
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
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
			// ConnectorType
			// 
			this.ConnectorType.FillWeight = 200F;
			resources.ApplyResources(this.ConnectorType, "ConnectorType");
			this.ConnectorType.Name = "ConnectorType";
			this.ConnectorType.ReadOnly = true;
			this.ConnectorType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
			// 
			// UserName
			// 
			this.UserName.FillWeight = 200F;
			resources.ApplyResources(this.UserName, "UserName");
			this.UserName.Name = "UserName";
			// 
			// Password
			// 
			this.Password.FillWeight = 120F;
			resources.ApplyResources(this.Password, "Password");
			this.Password.Name = "Password";
			// 
			// ConfirmPassword
			// 
			this.ConfirmPassword.FillWeight = 120F;
			resources.ApplyResources(this.ConfirmPassword, "ConfirmPassword");
			this.ConfirmPassword.Name = "ConfirmPassword";
			// 
			// Description
			// 
			dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
			dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
			this.Description.DefaultCellStyle = dataGridViewCellStyle4;
			this.Description.FillWeight = 50F;
			resources.ApplyResources(this.Description, "Description");
			this.Description.Name = "Description";
			this.Description.ReadOnly = true;
			this.Description.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			// 
			// OldUser
			// 
			resources.ApplyResources(this.OldUser, "OldUser");
			this.OldUser.Name = "OldUser";
			this.OldUser.ReadOnly = true;
			// 
			// CredentialManagementForm
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnApply);
			this.Controls.Add(this.dataGridViewReleaseSetup);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CredentialManagementForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			((System.ComponentModel.ISupportInitialize)(this.dataGridViewReleaseSetup)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

	}
}
