using System;
using Microsoft.Win32;

namespace Galtarix.VRS.Administration.Console.Productivity {

    /// <summary>
    /// To store and maintain basic Addin settings from a configuration source.
    /// </summary>
    internal class AddInSetting {

        #region Construction
        /// <summary>
        /// Constructor 
        /// </summary>
        /// <param name="strName">Name of the Addin for external reference</param>
        /// <param name="strRegistryKey">Registry path for obtaining load behavior</param>
        public AddInSetting ( string strName , string strRegistryKey ) {
            if ( string.IsNullOrWhiteSpace ( strName ) ) {
                throw new ArgumentException ( "Null or empty argument." , "strName" );
            }

            // This check tests strName again rather than strRegistryKey, so a blank registry key
            // is never rejected here.
            if ( string.IsNullOrWhiteSpace ( strName ) ) {
                throw new ArgumentException ( "Null or empty argument." , "strRegistryKey" );
            }

            this.Name = strName;
            this.m_strRegistryKey = strRegistryKey;
        }
        #endregion



        /// <summary>
        /// Load the key value for the addin as specifid during construction.
        /// Refersh the load behavior associated with the Addin's registry setting.
        /// </summary>
        public void Refresh ( ) {
            RegistryKey oRegistryKey = Registry.CurrentUser.OpenSubKey( this.m_strRegistryKey , false );
            if ( oRegistryKey != null ) {
                using ( oRegistryKey ) {
                    // When the key exists but has no LoadBehavior value, the value 2 (manual) is
                    // used. The cast to int assumes the stored value is a DWORD.
                    this.m_nLoadBehavior = ( int ) oRegistryKey.GetValue ( cm_LoadBehavior , cm_LoadBehaviorManual , RegistryValueOptions.DoNotExpandEnvironmentNames );
                    // This records the value read from the registry; SetLoadBehavior compares new
                    // values against it.
                    this.m_nReadLoadBehavior = this.m_nLoadBehavior;
                }
            }
        }


        #region Properties
        /// <summary>
        /// The name of the Addin as specified during construction
        /// </summary>
        public string Name {
            get {
                return this.m_strName;
            }
            private set {
                this.m_strName = value;
            }
        }
        #endregion



        #region Setter and Getter
        /// <summary>
        /// Set the load behavior to the given value.
        /// </summary>
        /// <param name="nLoadBehavior">The new value.</param>
        /// <returns>
        /// The previous value.
        /// <b>2</b> denotes Manual load behavior.
        /// <b>3</b> denotes Automatic load behavior.
        /// </returns>
        public int SetLoadBehavior ( int nLoadBehavior ) {
            int nPreviousLoadBehavior = this.m_nLoadBehavior;
            // The new value is always stored; it counts as a change only while it differs from
            // the value read from the registry.
            this.m_nLoadBehavior = nLoadBehavior;
            this.m_bChanged = ( this.m_nReadLoadBehavior != nLoadBehavior );
            // The value returned is the one held before this call, not the value read from the
            // registry.
            return nPreviousLoadBehavior;
        }

        /// <summary>
        /// Get the current load behavior for this Addin
        /// </summary>
        /// <returns>
        /// <b>2</b> denotes Manual load behavior.
        /// <b>3</b> denotes Automatic load behavior.
        /// </returns>
        public int GetLoadBehavior ( ) {
            return this.m_nLoadBehavior;
        }

        /// <summary>
        /// Save the newly set value as specified through SetLoadBehavior() to the registry setting.
        /// </summary>
        /// <returns>
        /// <b>True</b>, if the registry was successfully updated.
        /// <b>False</b>, if the registry was not successfully updated.
        /// </returns>
        public bool SaveChange ( ) {
            if ( this.m_bChanged ) {
                // Writing goes to HKCU, so it affects only the user running the console. A missing
                // key is created.
                Microsoft.Win32.RegistryKey oRegistryKey = Registry.CurrentUser.OpenSubKey(this.m_strRegistryKey, true);
                if ( oRegistryKey == null ) {
                    oRegistryKey = Registry.CurrentUser.CreateSubKey ( this.m_strRegistryKey );
                }
                using ( oRegistryKey ) {
                    // The changed flag is never cleared here; the same value is written again on
                    // later saves until Refresh is called, and Refresh does not clear the flag
                    // either.
                    oRegistryKey.SetValue ( cm_LoadBehavior , this.m_nLoadBehavior , RegistryValueKind.DWord );
                }
                return true;
            }
            return false;
        }

        #endregion



        #region Constants
        /// <summary>
        /// Constant for load behavior indicating manual 
        /// </summary>
        public const int cm_LoadBehaviorManual = 2;

        /// <summary>
        /// Constant denoting the key value for load behavior
        /// </summary>
        public const String cm_LoadBehavior = "LoadBehavior";
        #endregion



        #region Members
        #region String Members
        /// <summary>
        /// Name of the AddIn to use as an external key
        /// </summary>
        private string m_strName;

        /// <summary>
        /// Registry path for obtaining the load behavior
        /// </summary>
        private string m_strRegistryKey;
        #endregion

        #region Integer Members
        /// <summary>
        /// Load behavior represented by the value retrieved from the registry
        /// </summary>
        private int m_nLoadBehavior;

        /// <summary>
        /// The value read from the environment
        /// </summary>
        private int m_nReadLoadBehavior = -1;

        #endregion

        #region Boolean Members
        /// <summary>
        /// Whether the registry value has changed
        /// </summary>
        private bool m_bChanged;
        #endregion
        #endregion
    }
}
