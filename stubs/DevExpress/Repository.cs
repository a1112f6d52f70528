// Stand-in for the DevExpress editor "Properties" objects (the real DevExpress library cannot be had here).
// Each passes its settings on to the control that owns it.
using System;
using System.Collections;
using System.Collections.Generic;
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
            Appearance = new AppearanceObject(oOwner);
        }

        public AppearanceObject Appearance { get; private set; }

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

    /// <summary>
    /// Its items are the combo box's; a read-only combo box is disabled.
    /// </summary>
    public class RepositoryItemComboBox : RepositoryItem
    {
        private readonly ComboBox m_oOwner;
        private TextEditStyles m_eTextEditStyle;

        internal RepositoryItemComboBox(ComboBox oOwner)
        {
            m_oOwner = oOwner;
            Items = new ComboBoxItemCollection(oOwner.Items);
            Buttons = new List<EditorButton>();
        }

        public ComboBoxItemCollection Items { get; private set; }

        public List<EditorButton> Buttons { get; private set; }

        public TextEditStyles TextEditStyle
        {
            get { return m_eTextEditStyle; }
            set
            {
                m_eTextEditStyle = value;
                m_oOwner.DropDownStyle = value == TextEditStyles.Standard ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
            }
        }

        public bool ReadOnly
        {
            get { return !m_oOwner.Enabled; }
            set { m_oOwner.Enabled = !value; }
        }
    }

    public class RepositoryItemSpinEdit : RepositoryItem
    {
        private readonly NumericUpDown m_oOwner;

        internal RepositoryItemSpinEdit(NumericUpDown oOwner)
        {
            m_oOwner = oOwner;
            Buttons = new List<EditorButton>();
            Mask = new MaskProperties();
        }

        public List<EditorButton> Buttons { get; private set; }

        public MaskProperties Mask { get; private set; }

        /// <summary>
        /// False shows whole numbers only.
        /// </summary>
        public bool IsFloatValue
        {
            get { return m_oOwner.DecimalPlaces > 0; }
            set { m_oOwner.DecimalPlaces = value ? 2 : 0; }
        }

        /// <summary>
        /// The digits the editor takes, kept by the largest value.
        /// </summary>
        public int MaxLength { get; set; }

        public decimal MaxValue
        {
            get { return m_oOwner.Maximum; }
            set { m_oOwner.Maximum = value; }
        }
    }

    public class MaskProperties
    {
        public string EditMask { get; set; }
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

namespace DevExpress.XtraEditors.Controls
{
    /// <summary>
    /// The items of a combo box editor.
    /// </summary>
    public class ComboBoxItemCollection : IEnumerable
    {
        private readonly ComboBox.ObjectCollection m_oItems;

        internal ComboBoxItemCollection(ComboBox.ObjectCollection oItems)
        {
            m_oItems = oItems;
        }

        public int Count
        {
            get { return m_oItems.Count; }
        }

        public void Add(object oItem)
        {
            m_oItems.Add(oItem);
        }

        public void AddRange(object[] aoItems)
        {
            m_oItems.AddRange(aoItems);
        }

        public void Clear()
        {
            m_oItems.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            return m_oItems.GetEnumerator();
        }
    }

    /// <summary>
    /// The items of a RadioGroup; the group shows each change, or all changes at EndUpdate.
    /// </summary>
    public class RadioGroupItemCollection
    {
        private readonly List<RadioGroupItem> m_oItems = new List<RadioGroupItem>();
        private readonly RadioGroup m_oGroup;
        private int m_iUpdates;

        internal RadioGroupItemCollection(RadioGroup oGroup)
        {
            m_oGroup = oGroup;
        }

        public int Count
        {
            get { return m_oItems.Count; }
        }

        public RadioGroupItem this[int index]
        {
            get { return m_oItems[index]; }
        }

        public void AddRange(RadioGroupItem[] items)
        {
            foreach (RadioGroupItem oItem in items)
                oItem.Owner = this;
            m_oItems.AddRange(items);
            OnChanged();
        }

        public void Clear()
        {
            m_oItems.Clear();
            OnChanged();
        }

        public void BeginUpdate()
        {
            m_iUpdates++;
        }

        public void EndUpdate()
        {
            m_iUpdates--;
            OnChanged();
        }

        internal void OnChanged()
        {
            if (m_iUpdates == 0)
                m_oGroup.RebuildItems();
        }
    }
}
