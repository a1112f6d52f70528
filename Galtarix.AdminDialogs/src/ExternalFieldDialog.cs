/*
 * Lists validation plugins registered under a local-machine registry key and lets the user pick
 * one. Each subkey's Name and Assembly values become an Item, shown in the list by Name, and OK
 * only succeeds with an item selected.
 */
using System;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Galtarix.AdminDialogs
{
    public partial class ExternalFieldDialog : Form
    {
        public ExternalFieldDialog()
        {
            InitializeComponent();
        }

        public Item SelectedItem
        {
            // Null when nothing is selected; read it after the dialog returns OK.
            get { return extFieldList.SelectedItem as Item; }
        }

        public class Item
        {
            public string Name { get; set; }
            public string Assembly { get; set; }

            public override string ToString()
            {
                // The ListBox shows this text; an entry whose registry key has no Name string
                // shows as blank.
                return Name;
            }
        }

        private void ExternalFieldDialog_Load(object sender, EventArgs e)
        {
            RegistryKey oPluginsKey = Registry.LocalMachine.OpenSubKey(@"Software\Galtarix Image Products\Validation Plugins");
            // With no key or no subkeys, a message is shown and the dialog closes without an OK
            // result.
            if (oPluginsKey == null || oPluginsKey.SubKeyCount == 0)
            {
                MessageBox.Show(ExternalFieldResources.NoExternalFields);
                Close();
                return;
            }

            string[] extFields = oPluginsKey.GetSubKeyNames();
            foreach (string s in extFields)
            {
                RegistryKey oPluginKey = oPluginsKey.OpenSubKey(s);
                var item = new Item();
                item.Name = oPluginKey.GetValue("Name") as string;
                item.Assembly = oPluginKey.GetValue("Assembly") as string;
                extFieldList.Items.Add(item);                
            }

            // A single plugin is preselected so OK works straight away.
            if (extFieldList.Items.Count == 1)
            {
                extFieldList.SelectedIndex = 0;
            }
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            var selectedItem = extFieldList.SelectedItem as Item;
            if (selectedItem == null)
            {
                MessageBox.Show(ExternalFieldResources.NoSourceSelected);
                return;
            }

            // Setting DialogResult closes the modal dialog; Enter reaches this same check through
            // AcceptButton.
            DialogResult = DialogResult.OK;
        }
    }
}
