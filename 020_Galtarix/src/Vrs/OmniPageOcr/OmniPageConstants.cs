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
    }
}
