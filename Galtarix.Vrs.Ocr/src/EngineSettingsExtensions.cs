/*
 * Compares OCR languages and OCR profile settings field by field, and joins language names into
 * one string. Each format-specific SettingsEquals overload first checks the options of its own
 * output format, then treats both objects as IOcrEngineSettings and hands them to the shared
 * overload, so the common settings are checked in one place for every format. The shared overload
 * compares language lists by passing each array to ToDelimitedString, which sorts that array in
 * place and returns its names joined by a separator. Most text fields are compared ordinally and
 * ignoring case, while the two PDF passwords are compared with case.
 */
using System;
using System.Text;

namespace Galtarix.Vrs.Ocr
{
    public static class EngineSettingsExtensions
    {
        /// <summary>
        /// Returns true only when both languages are non-null and match on ClassVersion, LangID,
        /// and on Name and Description ignoring case; any null argument gives false, even when both
        /// are null.
        /// </summary>
        public static bool LanguageEquals(this IOcrLanguage theobj, IOcrLanguage other)
        {
            // assume arguments with the same reference are eqaul
            // and a null object is not equal to a non-null object
            if (theobj == null || other == null) { return false; }

            if (theobj.ClassVersion != other.ClassVersion) { return false; }

            // string.Compare treats two null strings as equal and sorts null before any other
            // string, so a null Name matches only another null Name and never an empty one.
            if (string.Compare(theobj.Name, other.Name, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (theobj.LangID != other.LangID) { return false; }

            if (string.Compare(theobj.Description, other.Description, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            return true;
        }

        // compare all engine settings since each object has a copy of these fields
        public static bool SettingsEquals(this IOcrEngineSettings theobj, IOcrEngineSettings other)
        {
            // assume arguments with the same reference are eqaul
            // and a null object is not equal to a non-null object
            if (theobj == null || other == null) { return false; }

            // All four format overloads end here, so a setting checked in this method counts for
            // every profile type; the checks stop at the first field that differs.
            if (theobj.ClassVersion != other.ClassVersion) { return false; }

            if (string.Compare(theobj.Name, other.Name, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (theobj.ProfileType != other.ProfileType) { return false; }

            if (theobj.EnginePerformance != other.EnginePerformance) { return false; }

            if (theobj.OcrEnabled != other.OcrEnabled) { return false; }

            if (theobj.ImageRotation != other.ImageRotation) { return false; }

            if (theobj.ImageResolutionEnhancement != other.ImageResolutionEnhancement) { return false; }

            //  compare languages
            String strdel1 = ToDelimitedString(theobj.Languages);
            // ToDelimitedString sorts each Languages array in place before joining the names, so
            // the same languages listed in different orders end up as the same string. Both
            // Languages arrays must be non-null, and calling this method can change the order of
            // the arrays the profiles hold.
            String strdel2 = ToDelimitedString(other.Languages);

            // Only the language names take part in this check, ignoring case, so two lists whose
            // languages share names but differ in LangID or Description still count as equal here.
            if (string.Compare(strdel1, strdel2, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (string.Compare(theobj.DocAuthor, other.DocAuthor, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (string.Compare(theobj.DocCategory, other.DocCategory, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (string.Compare(theobj.DocComments, other.DocComments, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (string.Compare(theobj.DocCompany, other.DocCompany, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (string.Compare(theobj.DocKeywords, other.DocKeywords, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (string.Compare(theobj.DocManager, other.DocManager, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (string.Compare(theobj.DocSubject, other.DocSubject, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (string.Compare(theobj.DocTitle, other.DocTitle, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            // The remaining int and bool options are compared by exact value; CodePage is a string
            // compared ignoring case, and SystemCodePage is a separate bool checked after it.
            if (theobj.Pictures != other.Pictures) { return false; }

            if (theobj.RetainColor != other.RetainColor) { return false; }

            if (theobj.TextDirection != other.TextDirection) { return false; }

            if (theobj.TextType != other.TextType) { return false; }

            if (string.Compare(theobj.CodePage, other.CodePage, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (theobj.SystemCodePage != other.SystemCodePage) { return false; }

            if (theobj.LineNumberingZones != other.LineNumberingZones) { return false; }

            return true;
        }

        /// <summary>
        /// Checks the DOCX options by exact value, then the shared settings. Crossrefs is not among
        /// the fields compared, so two profiles that differ only in that option count as equal.
        /// </summary>
        public static bool SettingsEquals(this IDocxOcrProfileSettings theobj, IDocxOcrProfileSettings other)
        {
            // assume arguments with the same reference are eqaul
            // and a null object is not equal to a non-null object
            if (theobj == null || other == null) { return false; }

            if (theobj.RemovePictures != other.RemovePictures) { return false; }

            if (theobj.LineBreaks != other.LineBreaks) { return false; }

            if (theobj.PageBreaks != other.PageBreaks) { return false; }

            if (theobj.OutputMode != other.OutputMode) { return false; }

            if (theobj.Bullets != other.Bullets) { return false; }

            if (theobj.CharColors != other.CharColors) { return false; }

            if (theobj.CharScaling != other.CharScaling) { return false; }

            if (theobj.CharSpacing != other.CharSpacing) { return false; }

            if (theobj.ColumnBreaks != other.ColumnBreaks) { return false; }

            if (theobj.ConsolidatePages != other.ConsolidatePages) { return false; }

            if (theobj.DropCaps != other.DropCaps) { return false; }

            if (theobj.FieldCodes != other.FieldCodes) { return false; }

            if (theobj.HeadersFooters != other.HeadersFooters) { return false; }

            if (theobj.PageColor != other.PageColor) { return false; }

            if (theobj.LineNumberingZones != other.LineNumberingZones) { return false; }

            if (theobj.RuleLines != other.RuleLines) { return false; }

            if (theobj.SplitMaxPages != other.SplitMaxPages) { return false; }

            if (theobj.SplitMaxSize != other.SplitMaxSize) { return false; }

            if (theobj.Styles != other.Styles) { return false; }

            if (theobj.Tables != other.Tables) { return false; }

            if (theobj.Tabs != other.Tabs) { return false; }


            // Assigning to IOcrEngineSettings locals makes the call below bind to the shared
            // overload; calling SettingsEquals(theobj, other) directly would pick this overload
            // again and recurse until the stack overflows.
            IOcrEngineSettings a = theobj, b = other;

            return SettingsEquals(a, b);
        }

        /// <summary>
        /// Checks the PDF permission flags, both passwords, the compression and picture options and
        /// the security mode, then the shared settings.
        /// </summary>
        public static bool SettingsEquals(this IPdfOcrProfileSettings theobj, IPdfOcrProfileSettings other)
        {
            // assume arguments with the same reference are eqaul
            // and a null object is not equal to a non-null object
            if (theobj == null || other == null) { return false; }

            if (theobj.AllowCopyExtract != other.AllowCopyExtract) { return false; }

            if (theobj.AllowModify != other.AllowModify) { return false; }

            if (theobj.AllowPrint != other.AllowPrint) { return false; }

            // Passwords are compared ordinally and with case, so two passwords differing only
            // in letter case count as different here.
            if (string.Compare(theobj.OpenPassword, other.OpenPassword, StringComparison.Ordinal) != 0) { return false; }

            if (string.Compare(theobj.PermissionPassword, other.PermissionPassword, StringComparison.Ordinal) != 0) { return false; }

            if (theobj.Compatibility != other.Compatibility) { return false; }

            if (theobj.PictureColor != other.PictureColor) { return false; }

            if (theobj.ColorImageQuality != other.ColorImageQuality) { return false; }

            if (theobj.BlackAndWhiteCompression != other.BlackAndWhiteCompression) { return false; }

            if (theobj.ColorAndGrayscaleCompression != other.ColorAndGrayscaleCompression) { return false; }

            if (theobj.PageContent != other.PageContent) { return false; }

            if (theobj.SecurityMode != other.SecurityMode) { return false; }


            // As in the DOCX overload, the base-interface locals steer overload resolution to the
            // shared method rather than back into this one.
            IOcrEngineSettings a = theobj, b = other;

            return SettingsEquals(a, b);
        }

        /// <summary>
        /// Checks the PPTX layout and picture options by exact value, then the shared settings;
        /// Pictures and LineNumberingZones here resolve to the members inherited from
        /// IOcrEngineSettings.
        /// </summary>
        public static bool SettingsEquals(this IPptxOcrProfileSettings theobj, IPptxOcrProfileSettings other)
        {
            // assume arguments with the same reference are eqaul
            // and a null object is not equal to a non-null object
            if (theobj == null || other == null) { return false; }

            if (theobj.Bullets != other.Bullets) { return false; }

            if (theobj.CharColors != other.CharColors) { return false; }

            if (theobj.HeadersFooters != other.HeadersFooters) { return false; }

            if (theobj.OutputMode != other.OutputMode) { return false; }

            if (theobj.LineBreaks != other.LineBreaks) { return false; }

            if (theobj.PageBreaks != other.PageBreaks) { return false; }

            if (theobj.RemovePictures != other.RemovePictures) { return false; }

            if (theobj.Pictures != other.Pictures) { return false; }

            if (theobj.LineNumberingZones != other.LineNumberingZones) { return false; }

            if (theobj.SplitMaxPages != other.SplitMaxPages) { return false; }

            if (theobj.SplitMaxSize != other.SplitMaxSize) { return false; }

            if (theobj.Styles != other.Styles) { return false; }

            if (theobj.Tables != other.Tables) { return false; }

            if (theobj.Tabs != other.Tabs) { return false; }


            // The base-interface locals keep the final call from binding to this overload again.
            IOcrEngineSettings a = theobj, b = other;

            return SettingsEquals(a, b);
        }

        /// <summary>
        /// Checks the XLSX options, with the two sheet-name strings compared ignoring case, then
        /// the shared settings.
        /// </summary>
        public static bool SettingsEquals(this IXlsxOcrProfileSettings theobj, IXlsxOcrProfileSettings other)
        {
            // assume arguments with the same reference are eqaul
            // and a null object is not equal to a non-null object
            if (theobj == null || other == null) { return false; }

            if (theobj.PageColor != other.PageColor) { return false; }

            // Under string.Compare, null matches only null, so a null OverviewSheetName and an
            // empty one count as different.
            if (string.Compare(theobj.OverviewSheetName, other.OverviewSheetName, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (string.Compare(theobj.SheetNamePrefix, other.SheetNamePrefix, StringComparison.OrdinalIgnoreCase) != 0) { return false; }

            if (theobj.Bullets != other.Bullets) { return false; }

            if (theobj.HeadersFooters != other.HeadersFooters) { return false; }

            if (theobj.PageBreaks != other.PageBreaks) { return false; }

            if (theobj.RemovePictures != other.RemovePictures) { return false; }

            if (theobj.Pictures != other.Pictures) { return false; }

            if (theobj.LineNumberingZones != other.LineNumberingZones) { return false; }

            if (theobj.SplitMaxPages != other.SplitMaxPages) { return false; }

            if (theobj.SplitMaxSize != other.SplitMaxSize) { return false; }


            // The base-interface locals keep the final call from binding to this overload again.
            IOcrEngineSettings a = theobj, b = other;

            return SettingsEquals(a, b);
        }


        /// <summary>
        /// Appends each Name followed by the separator, then trims separator characters from both
        /// ends. For names deu and eng with the default separator, the builder holds "deu; eng; "
        /// and the result is "deu; eng"; an empty array gives an empty string.
        /// </summary>
        public static string ToDelimitedString(this IOcrLanguage[] languages, string strSeparator = "; ")
        {
            StringBuilder sb = new StringBuilder();

            // sort the array
            if (languages.Length > 1)
            {
                // The sort changes the caller's array, not a copy. Array.Sort throws
                // InvalidOperationException if the elements do not implement IComparable, and
                // arrays with zero or one element skip the call.
                Array.Sort<IOcrLanguage>(languages, 0, languages.Length);
            }

            foreach (IOcrLanguage lang in languages)
            {
                sb.Append(lang.Name);

                // With a null or empty separator the names are joined with nothing between them,
                // and no trimming follows.
                if (!String.IsNullOrEmpty(strSeparator))
                {
                    sb.Append(strSeparator);
                }
            }

            string strRet = sb.ToString();

            if (!String.IsNullOrEmpty(strSeparator))
            {
                // Trim strips any run of the separator's individual characters from both ends, not
                // the separator as a whole, so with "; " a first or last name that begins or ends
                // with a semicolon or a space loses those characters as well.
                strRet = strRet.Trim(strSeparator.ToCharArray());
            }

            return strRet;
        }
    }

}
