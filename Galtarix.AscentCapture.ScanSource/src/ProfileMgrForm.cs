/*
 * The caller sets CurrentSource and ProfileFolder, then calls one of the three Show methods, which
 * all go through ShowManagerDialog. That method sets the title, button text and mode, and refills
 * the list from the folder. The name text box is the single source of SelectedProfile: picking a
 * list entry copies into it, and each change of its text re-checks whether OK is enabled. OnOK
 * asks the mode's confirmation question, if any, before it lets the dialog close with OK.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Galtarix.AC_ASBU;

namespace Galtarix.AscentCapture.ScanSource
{
    /// <summary>
    /// The load, save and delete profile dialog. It lists the scan profiles (*.ini) of ProfileFolder by
    /// their display names; Load and Delete take one of them, Save also takes a new name. Replacing and
    /// deleting a profile are confirmed first. The form writes no file: its caller acts on SelectedProfile.
    /// </summary>
    internal class ProfileMgrForm : Form
    {
        private readonly Label m_lblProfiles = new Label();
        private readonly ListBox m_lstProfiles = new ListBox();
        private readonly Label m_lblName = new Label();
        private readonly TextBox m_txtName = new TextBox();
        private readonly Button m_btnOK = new Button();
        private readonly Button m_btnCancel = new Button();
        /// <summary>
        /// Put into each title as its {0} placeholder.
        /// </summary>
        private string m_strCurrentSource = "";
        private string m_strProfileFolder = "";
        /// <summary>
        /// True in Save mode, where the name box is editable and OK accepts names that are not in
        /// the list.
        /// </summary>
        private bool m_bSave;
        /// <summary>
        /// A format string whose {0} is the profile name. It is null in Load mode, so OnOK never
        /// asks there.
        /// </summary>
        private string m_strQuestion;

        public ProfileMgrForm()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(344, 300);
            m_lblProfiles.SetBounds(12, 12, 320, 20);
            m_lstProfiles.SetBounds(12, 34, 320, 160);
            // The list is shown in alphabetical order. Items.Contains still finds entries by
            // value.
            m_lstProfiles.Sorted = true;
            m_lblName.SetBounds(12, 204, 320, 20);
            m_txtName.SetBounds(12, 226, 320, 23);
            m_btnOK.SetBounds(176, 262, 75, 26);
            m_btnCancel.SetBounds(257, 262, 75, 26);
            m_lblProfiles.Text = ScanSourceResources.ProfilesLabel;
            m_lblName.Text = ScanSourceResources.ProfileNameLabel;
            m_btnCancel.Text = ScanSourceResources.CancelButton;
            m_btnCancel.DialogResult = DialogResult.Cancel;
            Controls.AddRange(new Control[] { m_lblProfiles, m_lstProfiles, m_lblName, m_txtName, m_btnOK, m_btnCancel });
            // OK has no DialogResult of its own, so Enter or a click only runs OnOK, and the
            // dialog stays open until OnOK sets DialogResult.
            AcceptButton = m_btnOK;
            CancelButton = m_btnCancel;

            // Copying into the text box fires TextChanged and so UpdateOKButton. A null selection,
            // as when the list is cleared, leaves the text unchanged.
            m_lstProfiles.SelectedIndexChanged += (sender, e) => { if (m_lstProfiles.SelectedItem != null) m_txtName.Text = (string)m_lstProfiles.SelectedItem; };
            // A double-click goes through the OK button's click, with the same confirmation as the
            // button.
            m_lstProfiles.DoubleClick += (sender, e) => m_btnOK.PerformClick();
            m_txtName.TextChanged += (sender, e) => UpdateOKButton();
            m_btnOK.Click += OnOK;
        }

        public string CurrentSource
        {
            set { m_strCurrentSource = value; }
        }

        public string ProfileFolder
        {
            set { m_strProfileFolder = value; }
        }

        // Display name of the chosen profile
        public string SelectedProfile
        {
            // Trimmed, so a name of only spaces counts as empty. The setter stores the text as
            // given.
            get { return m_txtName.Text.Trim(); }
            set { m_txtName.Text = value; }
        }

        public DialogResult ShowLoadDialog()
        {
            return ShowManagerDialog(ScanSourceResources.LoadProfileTitle, ScanSourceResources.LoadButton, false, null);
        }

        public DialogResult ShowSaveDialog()
        {
            return ShowManagerDialog(ScanSourceResources.SaveProfileTitle, ScanSourceResources.SaveButton, true, ScanSourceResources.ReplaceProfileQuestion);
        }

        public DialogResult ShowDeleteDialog()
        {
            return ShowManagerDialog(ScanSourceResources.DeleteProfileTitle, ScanSourceResources.DeleteButton, false, ScanSourceResources.DeleteProfileQuestion);
        }

        private DialogResult ShowManagerDialog(string strTitle, string strButton, bool bSave, string strQuestion)
        {
            Text = string.Format(strTitle, m_strCurrentSource);
            m_btnOK.Text = strButton;
            m_bSave = bSave;
            m_strQuestion = strQuestion;
            // In Load and Delete mode the name can only come from picking a list entry.
            m_txtName.ReadOnly = !bSave;

            // The profiles as GetAvailableProfiles lists them
            string strSelected = SelectedProfile;
            m_lstProfiles.Items.Clear();
            // A missing folder gives an empty list, which leaves OK disabled for Load and Delete.
            if (Directory.Exists(m_strProfileFolder))
            {
                foreach (string strFile in Directory.GetFiles(m_strProfileFolder, "*.ini"))
                {
                    string strName = Path.GetFileNameWithoutExtension(strFile);
                    // The file named __ImageAddress__, in any case, is left out.
                    if (string.Compare("__ImageAddress__", strName, true) != 0)
                    {
                        // The entry is the name that FileNameConverter.OriginalName gives, not the
                        // file name, so SelectedProfile holds that converted name.
                        m_lstProfiles.Items.Add(FileNameConverter.OriginalName(strName));
                    }
                }
            }
            m_lstProfiles.SelectedItem = strSelected;
            SelectedProfile = strSelected;
            // Called directly because reassigning the same text may not fire TextChanged, and the
            // mode has just changed.
            UpdateOKButton();
            return ShowDialog();
        }

        // Load and Delete need a listed profile, Save any name.
        private void UpdateOKButton()
        {
            // Contains compares exactly, so a typed name must match a listed entry's case to count
            // as existing. For example, Save with "  " is disabled, while Delete with a listed "A"
            // is enabled.
            m_btnOK.Enabled = SelectedProfile.Length > 0 && (m_bSave || m_lstProfiles.Items.Contains(SelectedProfile));
        }

        // Save asks only before it replaces a profile; Delete always asks.
        private void OnOK(object sender, EventArgs e)
        {
            // Save with a new name skips the question, Save with a listed name asks, Load has no
            // question, and Delete always asks.
            if (m_strQuestion != null && (!m_bSave || m_lstProfiles.Items.Contains(SelectedProfile)) &&
                MessageBox.Show(this, string.Format(m_strQuestion, SelectedProfile), Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
            {
                // Any answer other than Yes keeps the dialog open with the name still in the box.
                return;
            }
            // Setting DialogResult closes the modal dialog and makes ShowDialog return OK.
            DialogResult = DialogResult.OK;
        }
    }
}
