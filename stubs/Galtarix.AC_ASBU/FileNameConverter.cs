// Stand-in for the capture product's AC_ASBU library: display names (scan sources, profiles) to file-system
// names and back. A character that Windows refuses in a file name, and '%' itself, becomes %XX (its code in
// hex), so OriginalName(ValidName(x)) == x.
using System;
using System.Text;

namespace Galtarix.AC_ASBU
{
    public static class FileNameConverter
    {
        private const string cm_strEscapedChars = "%\\/:*?\"<>|";

        public static string ValidName(string strName)
        {
            StringBuilder oName = new StringBuilder();
            foreach (char c in strName)
            {
                if (c < ' ' || cm_strEscapedChars.IndexOf(c) >= 0)
                {
                    oName.AppendFormat("%{0:X2}", (int)c);
                }
                else
                {
                    oName.Append(c);
                }
            }
            return oName.ToString();
        }

        public static string OriginalName(string strName)
        {
            return Uri.UnescapeDataString(strName);
        }
    }
}
