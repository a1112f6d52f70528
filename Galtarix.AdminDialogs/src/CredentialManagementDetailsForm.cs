/*
 * Shows one editable grid row per release setup and collects the user-name and password edits the
 * user applies. SetData fills the grid and indexes each entry by its RelSetupID; Apply first
 * validates every row, then compares the trimmed user name and the raw password with the stored
 * entry and records each changed entry, flagged as modified, in a second map. GetData hands that
 * map back to the caller, so it should be read after the dialog closes with OK. Column positions
 * are fixed by the constants below and must match the column order set up in InitializeComponent.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.ASBU.Configuration;
using System.Threading;

namespace Galtarix.AdminDialogs
{
    public partial class CredentialManagementDetailsForm : HelpForm
    {
        /// <summary>
        /// Column positions in the grid: UserName is 4th from zero, then Password, ConfirmPassword
        /// and the hidden-from-editing RelSetupID at 7.
        /// </summary>
        private const int cm_nUser_Index = 4;
        private const int cm_nPassword_Index = 5;
        private const int cm_nConfirmPassword_Index = 6;
        private const int cm_nRelID_Index = 7;
        /// <summary>
        /// Every entry passed to SetData, keyed by RelSetupID; a repeated ID keeps the later entry
        /// while both rows stay in the grid.
        /// </summary>
        private Dictionary<int, ReleaseSetupInfo> m_oDicRelSetup = new Dictionary<int, ReleaseSetupInfo>();
        /// <summary>
        /// Only the entries whose user or password changed on the last successful Apply.
        /// </summary>
        private Dictionary<int, ReleaseSetupInfo> m_oDicModifiedRelSetup = new Dictionary<int, ReleaseSetupInfo>();

        private const int cm_nCredentialManagementHelpID = 135319;

        public CredentialManagementDetailsForm()
            : base(cm_nCredentialManagementHelpID)
        {

            //Set UI to proper culture
            AscentInfo.SetThreadUILanguage(Thread.CurrentThread);
            InitializeComponent();
            dataGridViewDescription.KeyDown += new KeyEventHandler(this.dataGridViewDescription_KeyDown);
        }

        /// <summary>
        /// Tab moves focus to the next control on the form instead of the next cell; marking it
        /// handled stops the grid from also acting on it.
        /// </summary>
        void dataGridViewDescription_KeyDown(Object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Tab)
            {
                ProcessDialogKey(Keys.Tab);
                e.Handled = true;
            }
        }

        /// <summary>
        /// The password is written into both Password and ConfirmPassword, so an untouched row
        /// passes the match check in ValidateItemData.
        /// </summary>
        public void SetData(List<ReleaseSetupInfo> oDescriptionColl)
        {
            foreach (ReleaseSetupInfo oRelInfo in oDescriptionColl)
            {
                string[] szItems = new string[]
                {
                    oRelInfo.m_strBatchClassName,
                    oRelInfo.m_strDocClassName,
                    oRelInfo.m_strRelSetupName,
                    oRelInfo.m_strRelSetupType,
                    oRelInfo.m_strUser,
                    oRelInfo.m_strPassword,
                    oRelInfo.m_strPassword,
                    oRelInfo.m_nRelSetupID.ToString()
                };
                dataGridViewDescription.Rows.Add(szItems);
                m_oDicRelSetup[oRelInfo.m_nRelSetupID] = oRelInfo;
            }
        }

        /// <summary>
        /// Assigns the form's own dictionary, so the caller sees it empty unless Apply succeeded.
        /// </summary>
        public void GetData(ref Dictionary<int, ReleaseSetupInfo> oDescriptionColl)
        {
            oDescriptionColl = m_oDicModifiedRelSetup;
        }

        /// <summary>
        /// Masks typing in the two password columns and clears the mask for every other column,
        /// because the grid can reuse one editing TextBox across columns.
        /// </summary>
        private void dataGridViewDescription_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            if (dataGridViewDescription.CurrentCell.ColumnIndex == cm_nPassword_Index ||
                dataGridViewDescription.CurrentCell.ColumnIndex == cm_nConfirmPassword_Index)
            {
                TextBox textBox = e.Control as TextBox;
                if (textBox != null)
                {
                    textBox.PasswordChar = '*';
                }
            }
            else
            {
                TextBox textBox = e.Control as TextBox;
                if (textBox != null)
                {
                    textBox.PasswordChar = '\0';
                }
            }
        }

        /// <summary>
        /// Replaces the displayed password with asterisks of the same length, e.g. "abc" shows as
        /// "***"; the cell value itself is unchanged, and null values are left as they are.
        /// </summary>
        private void dataGridViewDescription_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex == cm_nPassword_Index ||
                e.ColumnIndex == cm_nConfirmPassword_Index)
            {
                if (e.Value != null)
                {
                    e.Value = new string('*', e.Value.ToString().Length);
                }
            }
        }

        /// <summary>
        /// Nothing is recorded or closed unless every row validates.
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            if (ValidateData())
            {
                // The modified map is rebuilt from scratch on each Apply.
                m_oDicModifiedRelSetup.Clear();
                for (int nRow = 0; nRow < dataGridViewDescription.RowCount; ++nRow)
                {
                    int nRelID = Convert.ToInt32(GetDataGridViewCellString(nRow, cm_nRelID_Index, dataGridViewDescription));
                    string strNewUser = GetDataGridViewCellString(nRow, cm_nUser_Index, dataGridViewDescription);
                    string strNewPwd = GetDataGridViewCellString(nRow, cm_nPassword_Index, dataGridViewDescription);
                    string strNewConfirmPwd = GetDataGridViewCellString(nRow, cm_nConfirmPassword_Index, dataGridViewDescription);
                    ReleaseSetupInfo oInfo = m_oDicRelSetup[nRelID];
                    // Compares against the trimmed user name, so " bob " against a stored "bob"
                    // counts as unchanged; passwords compare exactly.
                    if (!oInfo.m_strUser.Equals(strNewUser) ||
                        !oInfo.m_strPassword.Equals(strNewPwd))
                    {
                        oInfo.m_strUser = strNewUser;
                        oInfo.m_strPassword = strNewPwd;
                        oInfo.m_bModified = true;
                        m_oDicModifiedRelSetup[nRelID] = oInfo;
                    }
                }
                // Setting OK and closing lets the caller tell Apply from Cancel before calling
                // GetData.
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        private bool ValidateItemData(string strUser, string strPassword, string strConfirmPassword, int nLine)
        {
            // User names arrive trimmed, so a user name of only spaces is rejected too. An empty
            // password is accepted when the confirmation is also empty.
            if(strUser.Equals(""))
            {
                MessageBox.Show(AdminDialogResources.InvalidUserName, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            if (!(strPassword.Equals(strConfirmPassword)))
            {
                MessageBox.Show(AdminDialogResources.NotMatchedCormfirmPassword, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Stops at the first failing row: its message is shown, only that row is selected, and
        /// false keeps the dialog open.
        /// </summary>
        private bool ValidateData()
        {
            for (int nRow = 0; nRow < dataGridViewDescription.RowCount; ++nRow)
            {
                string strNewUser = GetDataGridViewCellString(nRow, cm_nUser_Index, dataGridViewDescription);
                string strNewPwd = GetDataGridViewCellString(nRow, cm_nPassword_Index, dataGridViewDescription);
                string strNewConfirmPwd = GetDataGridViewCellString(nRow, cm_nConfirmPassword_Index, dataGridViewDescription);
                if (!ValidateItemData(strNewUser, strNewPwd, strNewConfirmPwd, nRow))
                {
                    dataGridViewDescription.ClearSelection();
                    dataGridViewDescription.Rows[nRow].Selected = true;
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// A null cell yields an empty string, which ValidateItemData then rejects as a user name.
        /// </summary>
        private string GetDataGridViewCellString(int nRow, int nColumn, DataGridView oDataGridView)
        {
            object oCellValue = oDataGridView.Rows[nRow].Cells[nColumn].Value;
            if (oCellValue == null)
            {
                return "";
            }
            else
            {
                // User names are trimmed; passwords are kept exactly as entered.
                if (nColumn == cm_nPassword_Index || nColumn == cm_nConfirmPassword_Index)
                {
                    return oCellValue.ToString();
                }
                return (oCellValue.ToString().Trim());
            }
        }
    }
}
