// Stand-in for the capture product's shared base utilities (ASBU): form helpers. Window positions are kept
// in HKCU\Software\Galtarix\DialogPersist\<key>, one value per form.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using Galtarix.ASBU.Error;

namespace Galtarix.ASBU.Forms
{
    public class DialogPersist
    {
        private readonly string m_strKey;

        public DialogPersist(string strKey)
        {
            m_strKey = @"Software\Galtarix\DialogPersist\" + strKey;
        }

        public void RetrieveStates(Form oForm)
        {
            using (RegistryKey oKey = Registry.CurrentUser.OpenSubKey(m_strKey))
            {
                string strBounds = oKey == null ? null : oKey.GetValue(oForm.Name) as string;
                if (strBounds != null)
                {
                    int[] arrBounds = strBounds.Split(',').Select(int.Parse).ToArray();
                    oForm.StartPosition = FormStartPosition.Manual;
                    oForm.Bounds = new Rectangle(arrBounds[0], arrBounds[1], arrBounds[2], arrBounds[3]);
                }
            }
        }

        public void SaveStates(Form oForm)
        {
            using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(m_strKey))
            {
                oKey.SetValue(oForm.Name, string.Join(",", oForm.Left, oForm.Top, oForm.Width, oForm.Height));
            }
        }
    }

    public static class DorvolinFormResourceManager
    {
        public static void ReplaceProductTokens(Control oControl)
        {
            oControl.Text = DorvolinResourceManager.ReplaceProductTokens(oControl.Text);
            foreach (Control oChild in oControl.Controls)
            {
                ReplaceProductTokens(oChild);
            }
        }
    }
}
