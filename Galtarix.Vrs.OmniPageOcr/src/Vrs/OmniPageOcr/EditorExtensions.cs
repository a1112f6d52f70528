using System;
using System.Collections.Generic;
using DevExpress.XtraEditors;
using Galtarix.Vrs.Ocr;

namespace Galtarix.Vrs.OmniPageOcr
{
    /// <summary>
    /// Fills and selects the settings dialogs' combo and list boxes.
    /// </summary>
    public static class EditorExtensions
    {
        /// <summary>
        /// Replaces the combo box's items with the given ones; null leaves it empty.
        /// </summary>
        public static void AddComboBoxEditItems<T>(this ComboBoxEdit oComboBox, IEnumerable<T> oItems)
        {
            oComboBox.BeginUpdate();
            oComboBox.Items.Clear();
            if (oItems != null)
            {
                foreach (T oItem in oItems)
                {
                    oComboBox.Items.Add(oItem);
                }
            }
            oComboBox.EndUpdate();
        }

        /// <summary>
        /// Selects the item whose IntValue is the value; returns its index, or -1 and no selection.
        /// </summary>
        public static int SelectComboEditItem(this ComboBoxEdit oComboBox, int iValue)
        {
            return SelectComboEditItem(oComboBox, oItem => (oItem is EngineSettingItem) && ((EngineSettingItem)oItem).IntValue == iValue);
        }

        /// <summary>
        /// Selects the item of that text, in any case; returns its index, or -1 and no selection.
        /// </summary>
        public static int SelectComboEditItem(this ComboBoxEdit oComboBox, string strValue)
        {
            return SelectComboEditItem(oComboBox, oItem => (strValue != null) && string.Equals(oItem.ToString(), strValue, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Replaces the list box's items with the languages.
        /// </summary>
        public static void AddListBoxControlLanguageItems(this ListBoxControl oListBox, List<IOcrLanguage> oLanguages)
        {
            oListBox.BeginUpdate();
            oListBox.Items.Clear();
            foreach (IOcrLanguage oLanguage in oLanguages)
            {
                oListBox.Items.Add(oLanguage);
            }
            oListBox.EndUpdate();
        }

        private static int SelectComboEditItem(ComboBoxEdit oComboBox, Predicate<object> oMatch)
        {
            int iIndex = -1;
            for (int i = 0; (i < oComboBox.Items.Count) && (iIndex == -1); i++)
            {
                if (oMatch(oComboBox.Items[i]))
                {
                    iIndex = i;
                }
            }
            oComboBox.SelectedIndex = iIndex;
            return iIndex;
        }
    }
}
