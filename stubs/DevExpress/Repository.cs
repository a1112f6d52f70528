// Stand-in for the DevExpress editor "Properties" objects (the real DevExpress library cannot be had here).
// Each passes its settings on to the control that owns it.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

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

        public char PasswordChar
        {
            get { return m_oOwner.PasswordChar; }
            set { m_oOwner.PasswordChar = value; }
        }

        public int MaxLength
        {
            get { return m_oOwner.MaxLength; }
            set { m_oOwner.MaxLength = value; }
        }

        /// <summary>
        /// Raised before the editor's context menu (Cut, Copy, Paste, Select All) opens; the
        /// handlers may change its items, and a menu left empty is not shown.
        /// </summary>
        public event BeforeShowMenuEventHandler BeforeShowMenu
        {
            add
            {
                if (m_oOwner.ContextMenuStrip == null)
                {
                    m_oOwner.ContextMenuStrip = new ContextMenuStrip();
                    m_oOwner.ContextMenuStrip.Opening += ContextMenu_Opening;
                }
                m_oBeforeShowMenu += value;
            }
            remove { m_oBeforeShowMenu -= value; }
        }

        private BeforeShowMenuEventHandler m_oBeforeShowMenu;

        private void ContextMenu_Opening(object sender, CancelEventArgs e)
        {
            ContextMenuStrip oMenu = (ContextMenuStrip)sender;
            oMenu.Items.Clear();
            oMenu.Items.Add("Cut", null, (s, a) => m_oOwner.Cut());
            oMenu.Items.Add("Copy", null, (s, a) => m_oOwner.Copy());
            oMenu.Items.Add("Paste", null, (s, a) => m_oOwner.Paste());
            oMenu.Items.Add("Select All", null, (s, a) => m_oOwner.SelectAll());
            if (m_oBeforeShowMenu != null)
                m_oBeforeShowMenu(m_oOwner, new BeforeShowMenuEventArgs(oMenu));
            e.Cancel = (oMenu.Items.Count == 0);
        }
    }

    /// <summary>
    /// The settings of a ComboBoxEdit: DisableTextEditor lets only the list's items be chosen.
    /// </summary>
    public class RepositoryItemComboBox : RepositoryItem
    {
        private readonly ComboBox m_oOwner;
        private TextEditStyles m_eTextEditStyle;

        internal RepositoryItemComboBox(ComboBox oOwner)
        {
            m_oOwner = oOwner;
            Buttons = new EditorButtonCollection();
        }

        public EditorButtonCollection Buttons { get; private set; }

        public TextEditStyles TextEditStyle
        {
            get { return m_eTextEditStyle; }
            set
            {
                m_eTextEditStyle = value;
                m_oOwner.DropDownStyle = (value == TextEditStyles.DisableTextEditor) ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
            }
        }
    }

    /// <summary>
    /// The settings of a RadioGroup: its items and how they are laid out.
    /// </summary>
    public class RepositoryItemRadioGroup : RepositoryItem
    {
        private readonly RadioGroup m_oOwner;
        private int m_iColumns;
        private RadioGroupItemsLayout m_eItemsLayout;

        internal RepositoryItemRadioGroup(RadioGroup oOwner)
        {
            m_oOwner = oOwner;
            Items = new RadioGroupItemCollection(oOwner);
            Appearance = new AppearanceObject(oOwner);
        }

        public RadioGroupItemCollection Items { get; private set; }

        public AppearanceObject Appearance { get; private set; }

        /// <summary>
        /// The frame around the items; the group draws none.
        /// </summary>
        public BorderStyles BorderStyle { get; set; }

        public int Columns
        {
            get { return m_iColumns; }
            set { m_iColumns = value; m_oOwner.ArrangeItems(); }
        }

        public RadioGroupItemsLayout ItemsLayout
        {
            get { return m_eItemsLayout; }
            set { m_eItemsLayout = value; m_oOwner.ArrangeItems(); }
        }
    }
}
