// Stand-in for the DevExpress editor "Properties" objects (the real DevExpress library cannot be had here).
// Each passes its settings on to the control that owns it.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : ISupportInitialize
    {
        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        private readonly CheckBox m_oOwner;

        internal RepositoryItemCheckEdit(CheckBox oOwner)
        {
            m_oOwner = oOwner;
        }

        public string Caption
        {
            get { return m_oOwner.Text; }
            set { m_oOwner.Text = value; }
        }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        private readonly TextBox m_oOwner;
        private bool m_bUseReadOnlyAppearance = true;

        internal RepositoryItemTextEdit(TextBox oOwner)
        {
            m_oOwner = oOwner;
        }

        public bool ReadOnly
        {
            get { return m_oOwner.ReadOnly; }
            set { m_oOwner.ReadOnly = value; ApplyReadOnlyAppearance(); }
        }

        /// <summary>
        /// False keeps a read-only editor in the normal window colour.
        /// </summary>
        public bool UseReadOnlyAppearance
        {
            get { return m_bUseReadOnlyAppearance; }
            set { m_bUseReadOnlyAppearance = value; ApplyReadOnlyAppearance(); }
        }

        private void ApplyReadOnlyAppearance()
        {
            if (m_oOwner.ReadOnly && !m_bUseReadOnlyAppearance)
                m_oOwner.BackColor = SystemColors.Window;
            else
                m_oOwner.ResetBackColor();
        }
    }
}
