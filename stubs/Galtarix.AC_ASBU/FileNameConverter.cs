// Stand-in for the capture product's AC_ASBU library: display names (scan sources, profiles) to file-system
// names and back. A character that Windows refuses in a file name becomes %XX (its code in hex), and only
// such codes turn back, so ValidName leaves a file-system name as it is and OriginalName(ValidName(x)) == x.
using System;
using System.Text;
using System.Text.RegularExpressions;

namespace Galtarix.AC_ASBU
{
    public static class FileNameConverter
    {
        private const string cm_strInvalidChars = "\\/:*?\"<>|";

        public static string ValidName(string strName)
        {
            StringBuilder oName = new StringBuilder();
            foreach (char c in strName)
            {
                if (IsInvalid(c))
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
            return Regex.Replace(strName, "%([0-9A-F]{2})", oMatch =>
            {
                char c = (char)Convert.ToInt32(oMatch.Groups[1].Value, 16);
                return IsInvalid(c) ? c.ToString() : oMatch.Value;
            });
        }

        private static bool IsInvalid(char c)
        {
            return c < ' ' || cm_strInvalidChars.IndexOf(c) >= 0;
        }
    }
}
