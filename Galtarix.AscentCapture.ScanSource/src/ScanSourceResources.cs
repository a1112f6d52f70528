/*
 * Exposes the scan-source component's localized strings as static read-only properties. Each
 * property looks its key up in one shared ResourceManager on every read, so nothing is cached here
 * beyond the manager itself.
 */
using System.Resources;

namespace Galtarix.AscentCapture.ScanSource
{
    /// <summary>
    /// The component's strings, from ScanSourceResources.resx.
    /// </summary>
    internal static class ScanSourceResources
    {
        /// <summary>
        /// The base name must match the embedded resource's qualified name. If no resources are
        /// found under it, GetString throws MissingManifestResourceException.
        /// </summary>
        private static readonly ResourceManager sm_oResourceManager = new ResourceManager("Galtarix.AscentCapture.ScanSource.ScanSourceResources", typeof(ScanSourceResources).Assembly);

        /// <summary>
        /// GetString uses the current UI culture, and it returns null for a key that the resources
        /// lack.
        /// </summary>
        internal static string ShowAddScannerError { get { return sm_oResourceManager.GetString("ShowAddScannerError"); } }
        internal static string ShowAddScannerErrorTitle { get { return sm_oResourceManager.GetString("ShowAddScannerErrorTitle"); } }
        /// <summary>
        /// ProfileMgrForm passes the three title strings to string.Format with the current source
        /// as {0}.
        /// </summary>
        internal static string LoadProfileTitle { get { return sm_oResourceManager.GetString("LoadProfileTitle"); } }
        internal static string SaveProfileTitle { get { return sm_oResourceManager.GetString("SaveProfileTitle"); } }
        internal static string DeleteProfileTitle { get { return sm_oResourceManager.GetString("DeleteProfileTitle"); } }
        internal static string LoadButton { get { return sm_oResourceManager.GetString("LoadButton"); } }
        internal static string SaveButton { get { return sm_oResourceManager.GetString("SaveButton"); } }
        internal static string DeleteButton { get { return sm_oResourceManager.GetString("DeleteButton"); } }
        internal static string CancelButton { get { return sm_oResourceManager.GetString("CancelButton"); } }
        internal static string ProfilesLabel { get { return sm_oResourceManager.GetString("ProfilesLabel"); } }
        internal static string ProfileNameLabel { get { return sm_oResourceManager.GetString("ProfileNameLabel"); } }
        /// <summary>
        /// Both question strings are formatted with the profile name as {0} before they are shown.
        /// </summary>
        internal static string ReplaceProfileQuestion { get { return sm_oResourceManager.GetString("ReplaceProfileQuestion"); } }
        internal static string DeleteProfileQuestion { get { return sm_oResourceManager.GetString("DeleteProfileQuestion"); } }
    }
}
