using System;

namespace Galtarix.Vrs.OmniPageOcr
{
    /// <summary>
    /// Constants shared by the OmniPage engine and its settings dialogs.
    /// </summary>
    public static class OmniPageConstants
    {
        /// <summary>
        /// The code page of new profiles and of the engine's settings collection.
        /// </summary>
        public const string DEFAULT_CODEPAGE = "Unicode";

        /// <summary>
        /// The engine's name of the Unicode code page, chosen when a profile's code page is not
        /// one the engine offers.
        /// </summary>
        public const string UNICODE_CODEPAGE = "Unicode";

        /// <summary>
        /// The read-only profile that holds the engine's settings when they carry no name.
        /// </summary>
        public const string DEFAULT_OCR_PROFILENAME = "Default";

        /// <summary>
        /// True for the default profile's name, in any case, and for no name at all, which the
        /// dialogs treat as the default profile.
        /// </summary>
        public static bool IsDefautlProfileActive(this string strProfileName)
        {
            return string.IsNullOrEmpty(strProfileName)
                || string.Equals(strProfileName, DEFAULT_OCR_PROFILENAME, StringComparison.OrdinalIgnoreCase);
        }
    }
}
