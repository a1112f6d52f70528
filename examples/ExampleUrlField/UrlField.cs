// Example external-field plug-in for the admin dialogs (009) and the data substitution (008): a field type
// whose one setting is the URL of a site, stored as <UrlField Name="..." Url="..."/>.
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Linq;
using Galtarix.SharePoint.ConnectorInterface.Validation;

namespace ExampleUrlField
{
    public class UrlField : IExternalField
    {
        public string Name { get; set; }
        public string Url { get; set; }

        public int Width
        {
            get { return 255; }
        }

        /// <summary>
        /// SQL_VARCHAR.
        /// </summary>
        public int SqlType
        {
            get { return 12; }
        }

        /// <summary>
        /// Opens the dialog modally and returns true only when it closes with OK. The form's OK
        /// handler has already copied the edited text into Name and Url by then, so Cancel or
        /// closing the window leaves the field unchanged. The using block disposes the form before
        /// the method returns.
        /// </summary>
        public bool ShowProperties()
        {
            using (UrlFieldForm oForm = new UrlFieldForm(this))
            {
                return oForm.ShowDialog() == DialogResult.OK;
            }
        }

        public string ToXml()
        {
            // Name and Url must not be null here, because an XAttribute can't be built with a null
            // value.
            return new XElement("UrlField", new XAttribute("Name", Name), new XAttribute("Url", Url)).ToString();
        }
    }

    public class UrlFieldFactory : IFieldFactory
    {
        public IExternalField FromXml(string strXml)
        {
            XElement oXml = XElement.Parse(strXml);
            // The string casts of a missing attribute give null, so XML without Name or Url yields
            // a field with that property null instead of an error. Malformed XML makes
            // XElement.Parse throw.
            return new UrlField { Name = (string) oXml.Attribute("Name"), Url = (string) oXml.Attribute("Url") };
        }

        public IExternalField ShowCreateDialog()
        {
            UrlField oField = new UrlField { Name = "Site URL", Url = "http://" };
            // Returns null when the dialog is cancelled, so callers must be ready for no field.
            return oField.ShowProperties() ? oField : null;
        }

        public Hashtable SubstitutableValues(ref Dictionary<int, IExternalField> oFields)
        {
            Hashtable oValues = new Hashtable();
            // The foreach casts every value to UrlField, so a dictionary holding any other
            // IExternalField type throws InvalidCastException. The dictionary keys are not used.
            foreach (UrlField oField in oFields.Values)
            {
                // The key is the name plus " URL", so the default name "Site URL" gives "Site URL
                // URL". Two fields with one name share a key, and the later one in iteration order
                // wins.
                oValues[oField.Name + " URL"] = oField.Url;
            }
            return oValues;
        }

        public bool DoSubstitution(ref Hashtable oOldToNew, ref Dictionary<int, IExternalField> oFields)
        {
            bool bChanged = false;
            foreach (UrlField oField in oFields.Values)
            {
                // Only a whole-URL match against a key of oOldToNew counts. A URL that merely
                // contains an old value is left as it is.
                if (oOldToNew.ContainsKey(oField.Url))
                {
                    // Fields are changed in place; the mapped value must be a string or the cast
                    // throws.
                    oField.Url = (string) oOldToNew[oField.Url];
                    bChanged = true;
                }
            }
            // True when at least one field's URL was replaced.
            return bChanged;
        }
    }

    /// <summary>
    /// The field's create and properties dialog; OK writes the name and URL back.
    /// </summary>
    internal class UrlFieldForm : Form
    {
        private readonly TextBox m_txtName = new TextBox { Location = new Point(80, 12), Size = new Size(300, 20) };
        private readonly TextBox m_txtUrl = new TextBox { Location = new Point(80, 40), Size = new Size(300, 20) };

        public UrlFieldForm(UrlField oField)
        {
            Text = "URL Field";
            ClientSize = new Size(392, 110);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            m_txtName.Text = oField.Name;
            m_txtUrl.Text = oField.Url;
            // Setting DialogResult on the buttons is what closes the modal form. The OK Click
            // handler runs before ShowDialog returns, so the write-back is finished when the
            // caller sees OK.
            Button btnOk = new Button { Text = "OK", Location = new Point(224, 74), Size = new Size(75, 25), DialogResult = DialogResult.OK };
            Button btnCancel = new Button { Text = "Cancel", Location = new Point(305, 74), Size = new Size(75, 25), DialogResult = DialogResult.Cancel };
            btnOk.Click += (oSender, e) => { oField.Name = m_txtName.Text; oField.Url = m_txtUrl.Text; };
            Controls.AddRange(new Control[] { new Label { Text = "&Name:", Location = new Point(12, 15), AutoSize = true }, m_txtName,
                                              new Label { Text = "&URL:", Location = new Point(12, 43), AutoSize = true }, m_txtUrl, btnOk, btnCancel });
            // Enter acts as OK, including the write-back, and Esc acts as Cancel.
            AcceptButton = btnOk;
            CancelButton = btnCancel;
        }
    }
}
