namespace Galtarix.AdminDialogs {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class ExternalFieldResources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        internal ExternalFieldResources() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("Galtarix.AdminDialogs.ExternalFieldResources", typeof(ExternalFieldResources).Assembly);
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No external field types are installed..
        /// </summary>
        internal static string NoExternalFields {
            get {
                return ResourceManager.GetString("NoExternalFields");
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select an external field type..
        /// </summary>
        internal static string NoSourceSelected {
            get {
                return ResourceManager.GetString("NoSourceSelected");
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The external field could not be created: .
        /// </summary>
        internal static string ErrorCreatingExternalField {
            get {
                return ResourceManager.GetString("ErrorCreatingExternalField");
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to SharePoint Validation.
        /// </summary>
        internal static string SpValidationTitle {
            get {
                return ResourceManager.GetString("SpValidationTitle");
            }
        }
    }
}
