namespace Galtarix.VRS.UI.Tray
{
    /// <summary>
    /// Help manager for the tray application
    /// </summary>
    public class VIVHelpManager : Galtarix.VRS.UI.Common.Utilities.BaseHelpManager
    {
        #region Member Variables and Constants

        private static VIVHelpManager m_helpManager;
        
        #endregion

        #region Constructors

        /// <summary>
        /// Gets an instance of this Singleton
        /// </summary>
        /// <returns>the shared VIVHelpManager instance</returns>
        public static VIVHelpManager GetInstance()
        {
            // Lazy creation without locking; concurrent first calls from different threads could
            // each construct an instance, so the first call should come from the UI thread.
            if (m_helpManager == null)
            {
                m_helpManager = new VIVHelpManager();
            }

            return m_helpManager;
        }
        #endregion

        #region Help URI accessors

        /// <summary>
        /// Get the application name to be used for building
        /// full path to help file.
        /// </summary>
        /// <returns>the help application name</returns>
        protected override string GetHelpAppName()
        {
            // Used as the application folder name when building the full help file path.
            return(@"VRS");
        }

        /// <summary>
        /// Gets the full path to a help file using a given topic ID.
        /// </summary>
        /// <param name="helpID">an enum that represents the topic ID</param>
        /// <param name="strContextID">filled in with the context id of the topic</param>
        /// <returns>the URI for the topic ID, or the welcome page if the topic is not known</returns>
        protected override string GetHelpFileUri(object helpID, out string strContextID)
        {
            // The cast throws InvalidCastException if helpID is not a boxed VivHelpTopic, and
            // NullReferenceException if it is null; any VivHelpTopic value is accepted.
            VivHelpTopic nHelpID = (VivHelpTopic)helpID;
            strContextID = string.Empty;
            string strUri = string.Empty;

            switch (nHelpID)
            {
                case VivHelpTopic.ImageQuality:
                    strContextID = "25619";
                    strUri = "VRS_help/c_imagequalitytab.html";
                    break;
                case VivHelpTopic.Resources:
                    strContextID = "25620";
                    strUri = "VRS_help/c_resourcestab.html";
                    break;
                case VivHelpTopic.GaltarixButton:
                    strContextID = "25622";
                    strUri = "VRS_help/c_kofaxbutton.html";
                    break;
                // Any topic without its own case, including values outside the defined enum
                // members, falls back to the welcome page and its context ID, so the returned URI
                // is never empty.
                default:
                    strContextID = "25607";
                    strUri = "VRS_help/c_welcome.html";
                    break;
            }

            return (strUri);
        }

        #endregion
    }
}
