// Stand-in for the DevExpress editor "Properties" objects (the real DevExpress library cannot be had here).
// Each passes its settings on to the control that owns it.
using System;
using System.Collections.ObjectModel;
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

        public int MaxLength
        {
            get { return m_oOwner.MaxLength; }
            set { m_oOwner.MaxLength = value; }
        }

        public CharacterCasing CharacterCasing
        {
            get { return m_oOwner.CharacterCasing; }
            set { m_oOwner.CharacterCasing = value; }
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

    /// <summary>
    /// A list that tells its owner of each item added to it.
    /// </summary>
    public class ItemCollection<T> : Collection<T>
    {
        private readonly Action<T> m_oAdded;

        internal ItemCollection(Action<T> oAdded)
        {
            m_oAdded = oAdded;
        }

        public void AddRange(T[] aItems)
        {
            foreach (T oItem in aItems)
                Add(oItem);
        }

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            m_oAdded(item);
        }
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        internal RepositoryItemButtonEdit(ButtonEdit oOwner) : base(oOwner)
        {
            Buttons = new ItemCollection<EditorButton>(oOwner.AddButton);
        }

        public ItemCollection<EditorButton> Buttons { get; private set; }
    }

    public class RepositoryItemComboBox : RepositoryItem
    {
        private readonly ComboBox m_oOwner;
        private TextEditStyles m_eTextEditStyle;

        internal RepositoryItemComboBox(ComboBox oOwner)
        {
            m_oOwner = oOwner;
            Buttons = new ItemCollection<EditorButton>(oButton => { });
        }

        /// <summary>
        /// The drop-down button is the combo box's own.
        /// </summary>
        public ItemCollection<EditorButton> Buttons { get; private set; }

        public ComboBox.ObjectCollection Items
        {
            get { return m_oOwner.Items; }
        }

        public TextEditStyles TextEditStyle
        {
            get { return m_eTextEditStyle; }
            set
            {
                m_eTextEditStyle = value;
                m_oOwner.DropDownStyle = value == TextEditStyles.Standard ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
            }
        }
    }

    public class RepositoryItemRadioGroup : RepositoryItem
    {
        internal RepositoryItemRadioGroup(RadioGroup oOwner)
        {
            Items = new ItemCollection<RadioGroupItem>(oOwner.AddItem);
            Appearance = new AppearanceObject(oOwner);
        }

        public ItemCollection<RadioGroupItem> Items { get; private set; }

        public AppearanceObject Appearance { get; private set; }
    }
}
