using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Text;
using System.Collections;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Windows.Forms;
using Microsoft.Win32;
using Galtarix.ASBU.Interop;
using Galtarix.ASBU.Log;
using Galtarix.ASBU.Configuration;
using Galtarix.ASBU.Xml;
using Galtarix.ACConfiguration;
using Galtarix.AC_ASBU;

using Galtarix.VrsInfo;
using Galtarix.DorvolinFileSys;
using System.Collections.Generic;

namespace Galtarix.AscentCapture.ScanSource
{
    #region ScanSource Class
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("4E16FA6D-1C34-4ba3-A739-1A8E32BBC578")]
    [ComVisible(true)]
    public partial class ScanSource : IScanSource, IDisposable
    {

    #region Class Members

        // Extensions
        private static readonly String cm_strScanProfileExt = ".ini";
        private static readonly String cm_strVRSProfileExt = ".cps";
        private static readonly String cm_strLocalFolderName = "ScannerProfiles";
        private static readonly String cm_strSharedFolderName = "SharedScannerProfiles";
        private static readonly String cm_strSharedXMLFileName = "SharedProfileMod.xml";
        private static readonly String cm_strUpdateExt = ".update";
        private static readonly String cm_strSaveExt = ".save";
        private static readonly String cm_strLocalExt = ".local";
        private static readonly String cm_strSyncExt = ".sync";
        private static readonly String cm_strExtSettingExt = ".ext";
        private const String cm_strProfileFileSearchPattern = "*.ini";
        private static readonly String cm_strStateFile = "state.txt";     // Must be same as in ACFormpack.cs

        // Static Variables 
        private static string sm_strAscentServerFiles;
        private static string sm_strAscentLocalFiles;
        /// <summary>
        /// One cache for the whole process, wrapping the shared xml; every instance reads through
        /// it.
        /// </summary>
        private static CachedProfileXml sm_oCachedProfileXml;
        private static Galtarix.ACConfiguration.ACConfig sm_oAcConfig;

        // Folder paths
        private static string m_strLocalProfileParentFolder;
        /// <summary>
        /// Although prefixed m_, these are static and set only in the static constructor.
        /// </summary>
        private static string m_strSharedProfileParentFolder;
        private static string m_strSharedProfileXML;

        // Disable settings for sharing profile
        // Shared by each ScanSource instance
        private static int sm_nDisableSharingProfiles = -1;

        // Shared Scanner Profile Setting from AcInst.ini
        private static int sm_nShareProfileState = -1;

        // Source and profile variables
        private string m_strSourceName;
        private string m_strFSSourceName;
        private string m_strProfileName;
        private string m_strLocalProfilePath;
        private string m_strSharedProfilePath;
        private bool m_bSourceIsModified;
        private bool m_bSourceProfilesAreShared;
        private string m_strLocalProfilePathShort;
        private bool m_bSharedProfilesExist;

        // VRS stuff
        private ProfNotifyClass m_oVRSProfNotify;
        private string m_strVRSBinaryPath;
        private bool m_bVRSFullyCompatible;
        private bool m_bVRSPartiallyCompatible;

        // Resource management
        private Object m_oLockObject = new Object();
        private bool m_bAlreadyDisposed = false;

        [
        DllImport("kernel32.dll", EntryPoint = "GetShortPathName", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        public static extern int GetShortPathName(
            [MarshalAs(UnmanagedType.LPTStr)]
            string path,
            [MarshalAs(UnmanagedType.LPTStr)]
            StringBuilder shortPath,
            int shortPathLength
            );

    #endregion Class Members
    
    #region Construction/Destruction

        // Static constructor
        static ScanSource()
        {
            sm_strAscentServerFiles = AscentInfo.ServerPath;
            sm_strAscentLocalFiles = AscentInfo.LocalPath;

            // These paths are fixed once per process from AscentInfo and shared by every instance.
            m_strLocalProfileParentFolder = Path.Combine(sm_strAscentLocalFiles, cm_strLocalFolderName);
            m_strSharedProfileParentFolder = Path.Combine(sm_strAscentServerFiles, cm_strSharedFolderName);
            m_strSharedProfileXML = Path.Combine(m_strSharedProfileParentFolder, cm_strSharedXMLFileName);

            // Create ACConfig 
            sm_oAcConfig = new ACConfig();
            sm_oAcConfig.Initialize("", "");

            // Create isXmlChangedChecker
            sm_oCachedProfileXml = new CachedProfileXml(m_strSharedProfileXML);

            // Initialize DisableSharingProfiles
            // Once AcInst.ini is read, this value retrieved from AcInst.ini
            sm_nDisableSharingProfiles = -1;
        }

        // Destructor
        ~ScanSource()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        // Perform finalization necessary since VRSProfNotify objects are under event control.
        // Scanning client doesn't have to support this for ClearSource to function, but it is 
        // nice to have.
        protected virtual void Dispose(bool bIsDisposing)
        {
            // Dispose and the finalizer run the same disconnect; the flag turns any later call
            // into a no-op. A failing disconnect is logged rather than thrown.
            if (m_bAlreadyDisposed)
            {
                return;
            }
            try
            {
                this.DisconnectVRSProfileNotify();
            }
            catch (Exception e)
            {
                LogMessage(e.Message, 0, 0);
            }

            // Set up for subsequent attempts to finalize
            m_bAlreadyDisposed = true;
        }

    #endregion Construction/Destruction
    
    #region Properties
        public string SourceName
        {
            get
            {
                return m_strSourceName;
            }
            set
            {
                m_strSourceName = (value == null) ? "" : value.Trim();
                SourceChanged();
            }
        }

        public string ProfileName
        {
            get
            {
                return m_strProfileName;
            }
            set
            {
                // Remove invalid file name chars
                m_strProfileName = (value == null) ? "" : FileNameConverter.ValidName(value.Trim());
                // The stored name is the converted file-system form, and ProfileChanged records it
                // in state.txt.
                ProfileChanged();
            }
        }

        public string ScanProfilePath
        {
            get
            {
                if (!string.IsNullOrEmpty(ProfileName))
                {
                    string path = "";
                    try
                    {
                        path = Path.Combine(m_strLocalProfilePathShort, ProfileName + cm_strScanProfileExt);
                    }
                    catch (ArgumentException)
                    {
                        // Path.Combine throws ArgumentException on invalid characters, and
                        // ArgumentNullException, a subclass, while the short path is still null
                        // before any SourceName. The full local path is tried next, and if that
                        // fails too the result is empty.
                        try
                        {
                            // use UNC path
                            path = Path.Combine(m_strLocalProfileParentFolder, Path.Combine(m_strFSSourceName, ProfileName + cm_strScanProfileExt));
                        } 
                        catch (Exception)
                        {
                        }
                    }
                    return  path;
                }
                return "";
            }
        }

        public string VRSProfilePath
        {
            get
            {
                if (!string.IsNullOrEmpty(ProfileName))
                {
                    // This property has no fallback path; it uses the short path only.
                    return Path.Combine(m_strLocalProfilePathShort, ProfileName + cm_strVRSProfileExt);
                }
                return "";
            }
        }

        // Read/write property
        public bool SourceIsModified
        {
            get
            {
                return m_bSourceIsModified;
            }
            set
            {
                m_bSourceIsModified = value;
            }
        }

        // Read-only property
        public bool SourceProfilesAreShared
        {
            get
            {
                return m_bSourceProfilesAreShared;
            }
        }

    #endregion Properties

    #region Public Methods

#region IScanSource members

        // The following methods are implemented in the COM inteface, but they are public since 
        // all that is necessary for Ascent to work with this scan source is for it to implement
        // the IScanSource interface.
        public bool ShowAddScannerDialog()
        {
            DialogResult dlgResult = DialogResult.Cancel;
            bool bRanOK = false;

            try
            {
                Assembly asm = GetConfigureScannerAssembly();
                if (null != asm)
                {
                    object oConfigScanner = asm.CreateInstance("ScannerConfigUI.ConfigureScanner");
                    if (oConfigScanner != null)
                    {
                        Type type = oConfigScanner.GetType();
                        if (null != type)
                        {
                            // This allows configScanner ui not wait to be closed in order to add the new scanner profile
                            type.InvokeMember("RunFromAscent", BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.SetProperty | BindingFlags.DeclaredOnly, null, oConfigScanner, new object[] { true });
                            // A created object that is not a Form gives null here; ShowDialog then
                            // throws into the catch, which leads to the error box.
                            Form oConfigWnd = oConfigScanner as Form;
                            using (oConfigWnd)
                            {
                                dlgResult = oConfigWnd.ShowDialog();
                                bRanOK = true;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                LogMessage(e.Message, 0, 0);
            }

            // If there was a problem displaying the VRS ConfigureScanner.dll assembly, notify the user.
            if (!bRanOK)
            {
                MessageBox.Show(ScanSourceResources.ShowAddScannerError,
                                ScanSourceResources.ShowAddScannerErrorTitle,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
            }

            // Only OK counts; a cancelled dialog returns false without an error box.
            if (dlgResult != DialogResult.OK)
            {
                return false;
            }
            return true;
        }

        public bool ShowLoadProfileDialog()
        {
            bool bIsOK = false;

            using (ProfileMgrForm oMgrForm = new ProfileMgrForm())
            {
                // Set current source
                oMgrForm.CurrentSource = m_strSourceName;

                // Pass current source folder and profile name to the manager form.
                oMgrForm.ProfileFolder = m_strLocalProfilePath;
                // The form works with display names, so the stored file-system name is converted
                // back first.
                oMgrForm.SelectedProfile = FileNameConverter.OriginalName(ProfileName);

                // Show the manager form
                if (oMgrForm.ShowLoadDialog() == DialogResult.OK)
                {
                    // Properly load user-selected profile
                    ProfileName = oMgrForm.SelectedProfile;
                    bIsOK = true;
                }
            }
            return bIsOK;
        }

        public bool ShowSaveProfileDialog()
        {
            bool bIsOK = false;

            using (ProfileMgrForm oMgrForm = new ProfileMgrForm())
            {
                // Set current source
                oMgrForm.CurrentSource = m_strSourceName;

                // Pass current source folder and profile name to the manager form.
                oMgrForm.ProfileFolder = m_strLocalProfilePath;
                oMgrForm.SelectedProfile = FileNameConverter.OriginalName(ProfileName);

                // Show the manager form
                if (oMgrForm.ShowSaveDialog() == DialogResult.OK)
                {
                    // Local profiles have been modified.
                    SetUsingLocalProfiles(true, DateTime.Now);

                    // Properly load user-selected profile
                    ProfileName = oMgrForm.SelectedProfile;
                    // ProfileName must be assigned before this call, because SaveVRSProfile builds
                    // its path from it. The local-modified marker was written just before, since a
                    // save always diverges from the shared copy.
                    SaveVRSProfile();

                    bIsOK = true;
                }
            }
            return bIsOK;
        }

        public bool ShowDeleteProfileDialog()
        {
            bool bIsOK = false;

            using (ProfileMgrForm oMgrForm = new ProfileMgrForm())
            {
                // Set current source
                oMgrForm.CurrentSource = m_strSourceName;

                // Pass current source folder and profile name to the manager form.
                oMgrForm.ProfileFolder = m_strLocalProfilePath;
                oMgrForm.SelectedProfile = FileNameConverter.OriginalName(ProfileName);

                // Show the manager form
                if (oMgrForm.ShowDeleteDialog() == DialogResult.OK)
                {
                    // ProfileName holds the converted file-system name, so the selection is
                    // converted the same way before deleting and comparing.
                    string fsname = FileNameConverter.ValidName(oMgrForm.SelectedProfile);

                    if (DeleteSelectedProfile(fsname))
                    {
                        // Local profiles have been modified.
                        SetUsingLocalProfiles(true, DateTime.Now);

                        // Only when the deleted profile was the active one is ProfileName cleared.
                        // ProfileChanged writes nothing for an empty name, so state.txt keeps the
                        // old name.
                        if (ProfileName.Equals(fsname))
                        {
                            ProfileName = "";
                        }
                        bIsOK = true;
                    }
                    else
                    {
                        bIsOK = false;
                    }
                }
            }

            return bIsOK;
        }

        // Convert local profiles to shared profiles.  
        public bool SaveProfilesAsShared()
        {
            // Can't save what is already saved.
            if (SourceProfilesAreShared)
            {
                // An already shared source returns true without copying.
                return true;
            }

            bool bIsOK = false;

            try
            {
                // Create an instance of the filesystem object.
                Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                {
                    // Create a KdoFileSemaphore object for the shared files
                    using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
                    {
                        // Get semaphore
                        if (oSemaphore.Seize())
                        {
                            // Do File I/O operations
                            string strShareUpdateFolder = m_strSharedProfilePath + cm_strUpdateExt;

                            // Make sure the shared profile folder is in a state that we can proceed
                            CheckSharedFolderIntegrity();

                            // Deserialize the SharedProfileXML file
                            SharedProfileFolders oSharedFolders = null;
                            // CheckSharedFolderIntegrity has already run, so leftover .update or
                            // .save items of this source are resolved before new ones are built.
                            // In the copy below, local and shared files are merged, and the later
                            // file of each pair wins.
                            DeserializeSharedProfileXML(m_strSharedProfileXML, ref oSharedFolders);

                            // Copy local files to the shared directory and update its SharedProfileXML object
                            // If case of source profile folder, shared state.txt should not be copied, because the shared profile folder does not have state.txt 
                            CopyProfileFolder(m_strLocalProfilePath, strShareUpdateFolder, m_strFSSourceName, m_strSharedProfilePath, GetExcludeFileNames());

                            // Get last update timestamp
                            DateTime dtModified = oFileSystem.GetLastWriteTime(strShareUpdateFolder);

                            // Update shared profile 
                            oSharedFolders.SetDateTime(m_strSharedProfilePath, dtModified);
                            // The new list goes to the .update file before any rename. This way
                            // both the .update folder and the .update xml exist when the swap
                            // starts. CrashRecovery completes an interrupted swap only when it
                            // finds both; otherwise CrashCleanup discards them.
                            SerializeSharedProfileXML(m_strSharedProfileXML + cm_strUpdateExt, oSharedFolders);

                            // Save existing sharedProfile directly and rename update folder to shared profile directory
                            RenameProfileFolder(m_strSharedProfilePath, m_strSharedProfilePath + cm_strSaveExt);
                            // From here the old folder is parked as .save, the .update folder
                            // takes its place and .save is removed; then the xml goes through the
                            // same .save/.update steps. m_bSharedProfilesExist is set true before
                            // SetUsingLocalProfiles, which does nothing while it is false, so the
                            // .sync marker is written even when this is the first share.
                            RenameProfileFolder(strShareUpdateFolder, m_strSharedProfilePath);

                            // Remove existing shared file (sourcename) directory to clean up
                            oFileSystem.RemoveDirectory(m_strSharedProfilePath + cm_strSaveExt, true);

                            // Save existing shared profile.xml to sharedprofile.xml.save
                            oFileSystem.MoveFile(m_strSharedProfileXML, m_strSharedProfileXML + cm_strSaveExt);

                            // Rename new sharedprofile.xml.update to shared
                            oFileSystem.MoveFile(m_strSharedProfileXML + cm_strUpdateExt, m_strSharedProfileXML);

                            // Delete existing shared profileXml
                            oFileSystem.DeleteFile(m_strSharedProfileXML + cm_strSaveExt, true);

                            // Shared profiles now exist even if they didn't before.
                            m_bSharedProfilesExist = true;

                            // ".sync" file indicate that ScanSource folder is shared. It is located local SSC folder
                            SetUsingLocalProfiles(false, dtModified);

                            // Notify Ascent
                            bIsOK = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogMessage(ex.Message, 0, 0);
                throw;
            }

            // false only when the semaphore could not be seized; errors are rethrown after
            // logging.
            return bIsOK;
        }

        // Revert to shared profiles
        public bool RevertToSharedProfiles()
        {
            bool bIsOK = false;
            try
            {
                // force update by delete local profile folder before updating
                UpdateLocalFromShared(true);

                // true means no exception occurred, not that files changed. A missing shared
                // folder or a failed seize leaves the local copy as it is.
                bIsOK = true;
            }
            catch (Exception ex)
            {
                LogMessage(ex.Message, 0, 0);
                throw;
            }

            return bIsOK;
        }

        // Share by RSS scenario
        // 1. Transfer Out. Copy RSS shared profile files to Upload folder
        // 2. Transfer In. If profileParentFolder does not exist, update from upload folder.
        // 3. Transfer Por. Copy RSS shared profile files to PORRoot
        // 4. RSS Completed Queue. Copy RSS shared profile files to Upload folder
        public bool UpdateFromRemote(String strUploadFolder)
        {
            bool bIsOK = false;
            try
            {
                // Do not share UI profile (this is not RSS, just return)
                if (GetDisableSharingProfilesFromACConfig() == 1)
                {
                    // With DisableSharingProfiles at 1, nothing is merged.
                    return bIsOK;
                }

                // Create an instance of the filesystem object.
                Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                {
                    // Create a KdoFileSemaphore object for the shared files
                    using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
                    {
                        // Get semaphore
                        if (oSemaphore.Seize())
                        {
                            // Make sure the shared profile folder is in a state that we can proceed
                            CheckSharedFolderIntegrity();

                            // check incoming XML exists
                            string strUploadedXML = Path.Combine(strUploadFolder, cm_strSharedXMLFileName) ;
                            if (oFileSystem.FileExists(strUploadedXML))
                            {
                                // Deserialize the uploadedProfileXML file, which is place in upload folder
                                SharedProfileFolders oUploadedSharedFolders = null;
                                // The uploaded xml is read directly, bypassing the cache, which
                                // tracks only the local shared xml.
                                DeserializeSharedProfileXML(strUploadedXML, ref oUploadedSharedFolders, false);

                                // Deserialize the SharedProfileXML file, which is placed in SharedScannerProfiles
                                SharedProfileFolders oSharedFolders = null;
                                DeserializeSharedProfileXML(m_strSharedProfileXML, ref oSharedFolders);

                                // For each shared profile folder
                                foreach (SharedFolderElement oUploadedFolderElement in oUploadedSharedFolders.FolderElements)
                                {
                                    bool isUpdateFolder = false;
                                    DateTime dtUploadedFolder = oUploadedSharedFolders.GetDateTime(oUploadedFolderElement.Name);
                                    // uploaded files have path as original path at uploaded side, but its path is not included, only name
                                    string strName = Path.GetFileName(oUploadedFolderElement.Name);
                                    // Uploaded entries hold full paths from the sending side. Only
                                    // the last segment is used, both to find the uploaded folder
                                    // and to form the local shared path.
                                    string strUploadedFolder = Path.Combine(strUploadFolder, strName);
                                    string strNewfolder = Path.Combine(m_strSharedProfileParentFolder, strName);

                                    // A folder listed in the uploaded xml but missing from the
                                    // upload is skipped.
                                    if (oFileSystem.DirectoryExists(strUploadedFolder))
                                    {
                                        if (oSharedFolders.Exists(strNewfolder))
                                        {
                                            DateTime dtSharedFolder = oSharedFolders.GetDateTime(strNewfolder);
                                            // An existing folder is replaced only when the upload
                                            // is more than one second newer; an entry unknown here
                                            // is always taken.
                                            if (DateTimeCompareWithBuffer(dtUploadedFolder, dtSharedFolder) > 0)
                                            {
                                                isUpdateFolder = true;
                                            }
                                        }
                                        else
                                        {
                                            isUpdateFolder = true;
                                        }
                                    }
                                    if (isUpdateFolder)
                                    {
                                        string strNewfolderUpdate = strNewfolder + cm_strUpdateExt;
                                        // An empty shared path selects the plain directory copy;
                                        // with state synchronization off, state.txt is left out.
                                        CopyProfileFolder(strUploadedFolder, strNewfolderUpdate, strName, "", GetExcludeFileNames());

                                        // Update shared profile 
                                        oSharedFolders.SetDateTime(strNewfolder, dtUploadedFolder);
                                        // The uploaded time is recorded, not the copy time, so
                                        // both sites hold the same value and their next comparison
                                        // sees them as equal. The swap below follows the same
                                        // .update/.save steps as SaveProfilesAsShared, once per
                                        // folder.
                                        SerializeSharedProfileXML(m_strSharedProfileXML + cm_strUpdateExt, oSharedFolders);

                                        // Save existing sharedProfile directly and rename update folder to shared profile directory
                                        RenameProfileFolder(strNewfolder, strNewfolder + cm_strSaveExt);
                                        RenameProfileFolder(strNewfolderUpdate, strNewfolder);

                                        // Remove existing shared file (sourcename) directory to clean up
                                        oFileSystem.RemoveDirectory(strNewfolder + cm_strSaveExt, true);

                                        // Save existing shared profile.xml to sharedprofile.xml.save
                                        oFileSystem.MoveFile(m_strSharedProfileXML, m_strSharedProfileXML + cm_strSaveExt);

                                        // Rename new sharedprofile.xml.update to shared
                                        oFileSystem.MoveFile(m_strSharedProfileXML + cm_strUpdateExt, m_strSharedProfileXML);

                                        // Delete existing shared profileXml
                                        oFileSystem.DeleteFile(m_strSharedProfileXML + cm_strSaveExt, true);
                                    }
                                }
                                bIsOK = true;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogMessage(ex.Message, 0, 0);
                throw;
            }
            return bIsOK;
        }

        // Determine if the currently selected profile file exists
        public bool ValidProfileFileExists()
        {
            bool bProfileExists = false;

            // See if the .ini file exists - this will also fail if a null or invalid filename is supplied
            if (File.Exists(ScanProfilePath))
            {
                bProfileExists = true;
            }
            return bProfileExists;
        }

        // Determine if the specified source name is in the local modified state
        public bool SpecifiedSourceIsModified(string strSourceName)
        {
            bool bIsModified = false;
            if (!string.IsNullOrEmpty(strSourceName))
            {
                string strFSSourceName = FileNameConverter.ValidName(strSourceName);
                string strLocalProfilePath = Path.Combine(m_strLocalProfileParentFolder, strFSSourceName);
                // Only the presence of the named source's .local marker is checked; this
                // instance's own state is untouched.
                string strLocalFile = Path.Combine(strLocalProfilePath, strFSSourceName + cm_strLocalExt);

                // Create an instance of the filesystem object.
                Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();
                using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                {
                    if (oFileSystem.FileExists(strLocalFile))
                    {
                        bIsModified = true;
                    }
                }
            }
            return bIsModified;
        }

        // Determine if shared profiles currently exist for the scan source
        public bool SharedProfilesExist()
        {
            return m_bSharedProfilesExist;
        }

        public bool VRSProfileNeedsToBeLoaded()
        {
            bool bSetVRSProfile = true;
            VRSInfoClass oVRSInfo = null;
            string strProfileFolder = null;
            string strCurrentProfile = null;
            String strFullCurrentProfilePath = null;
            try
            {
                // if the vrs library is at the proper level, use it.
                try
                {
                    // A failed creation leaves oVRSInfo null, which selects the registry branch
                    // below.
                    oVRSInfo = new VRSInfoClass();
                }
                catch (System.Exception)
                {
                    // Don't stress about "Class not registered" error (or any error, really).
                }
                // The active profile is read from the most capable source available. That is the
                // full path when fully compatible, else folder plus default name when partially
                // compatible, else the registry. A fully compatible library that returns an empty
                // path falls through to the partial branch.
                if (oVRSInfo != null && m_bVRSFullyCompatible)
                {
                    oVRSInfo.GetFullProfilePath(ref strFullCurrentProfilePath);
                }
                if (!string.IsNullOrEmpty(strFullCurrentProfilePath))
                {
                    strProfileFolder = Path.GetDirectoryName(strFullCurrentProfilePath);
                    strCurrentProfile = Path.GetFileNameWithoutExtension(strFullCurrentProfilePath);
                }
                else if (oVRSInfo != null && m_bVRSPartiallyCompatible)
                {
                    oVRSInfo.GetProfileFolder(ref strProfileFolder);
                    oVRSInfo.GetDefaultProfile(ref strCurrentProfile);
                }
                else
                {
                    // else, read the registry directly.

                    // Note: For folders created VRS InfoObject version 4.0.10.39 or later, there may be a potential error when VRS is running
                    // in 32-bit mode and Ascent is running in 64-bit mode.

                    using (RegistryKey oDorvolinKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\Galtarix\\Condor\\1.0\\Settings"))
                    {
                        strCurrentProfile = (string)oDorvolinKey.GetValue("Active profile name", "");
                    }
                    using (RegistryKey oDorvolinKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\Galtarix\\Condor"))
                    {
                        strProfileFolder = (string)oDorvolinKey.GetValue("Path", "");
                    }
                }
                string strActiveCurrentProfilePath = Path.Combine(strProfileFolder, strCurrentProfile + cm_strVRSProfileExt);
                String strMyProfilePath = Path.Combine(m_strLocalProfilePath, ProfileName + cm_strVRSProfileExt);

                // make paths fully qualified and canonical
                strActiveCurrentProfilePath = Path.GetFullPath(strActiveCurrentProfilePath);
                // Both paths are made absolute before the case-insensitive comparison.
                strMyProfilePath = Path.GetFullPath(strMyProfilePath);

                // we only care if there is a selected profile name;
                // no load is needed when we are already pointing to our location or our profile file is missing
                if (!string.IsNullOrEmpty(strCurrentProfile) &&
                (string.Compare(strActiveCurrentProfilePath, strMyProfilePath, System.StringComparison.OrdinalIgnoreCase) == 0
                || !System.IO.File.Exists(strMyProfilePath)))
                {
                    // Loading is skipped only when a profile is active and either it already is
                    // ours or ours has no .cps file to load. An empty active name always asks for
                    // a load.
                    bSetVRSProfile = false;
                }
            }
            finally
            {
                if (oVRSInfo != null && Marshal.IsComObject(oVRSInfo))
                {
                    Marshal.ReleaseComObject(oVRSInfo);
                    oVRSInfo = null;
                }            
            }
            return bSetVRSProfile;
        }

        public bool SetVRSProfile()
        {
            VRSInfoClass oVRSInfo = null;
            try
            {
                try
                {
                    oVRSInfo = new VRSInfoClass();
                }
                catch (System.Exception)
                {
                    // Don't stress about "Class not registered" error (or any error, really).
                }
                bool bUsedVRSLibrary = false;
                if (oVRSInfo != null)
                {
                    // if the vrs library is at the proper level, use it.
                    if (m_bVRSFullyCompatible)
                    {
                        // Strip out .cps file extension so we end up with the folder path only.
                        string strFolderPath = Path.GetDirectoryName(VRSProfilePath);
                        // Add the profile name at the end to build the full path and name.
                        strFolderPath = Path.Combine(strFolderPath, ProfileName);
                        // The library takes the folder plus profile name without the .cps
                        // extension, with the folder taken from the short local path. Example:
                        // ...\Front.cps becomes ...\Front.
                        oVRSInfo.SetFullProfilePath(strFolderPath);
                        bUsedVRSLibrary = true;
                    }
                    if (!bUsedVRSLibrary && m_bVRSPartiallyCompatible)
                    {
                        oVRSInfo.SetDefaultProfile(ProfileName);
                        bUsedVRSLibrary = true;
                    }
                }
                // The registry fallback stores only the name, so the driver keeps using its own
                // profile folder.
                if (!bUsedVRSLibrary)
                {                       
                    // Otherwise, write it to the registry directly.  
                    // Note: For folders created VRS InfoObject version 4.0.10.39 or later, there may be a potential error when VRS is running
                    // in 32-bit mode and Ascent is running in 64-bit mode.
                    using (RegistryKey oDorvolinKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\Galtarix\\Condor\\1.0\\Settings", true))
                    {
                        oDorvolinKey.SetValue("Active profile name", ProfileName);
                    }
                }
            }
            finally
            {
                if (oVRSInfo != null && Marshal.IsComObject(oVRSInfo))
                {
                    Marshal.ReleaseComObject(oVRSInfo);
                    oVRSInfo = null;
                }            
            }
            // true means no exception escaped; registry errors propagate to the caller.
            return true;
        }

        public string GetDefaultProfile()
        {
            if (string.IsNullOrEmpty(ProfileName))
            {
                string strPath = null;
                // Is the previously used profile good?
                string strStateFile = Path.Combine(m_strLocalProfilePath, cm_strStateFile);
                if (File.Exists(strStateFile))
                {
                    // The lock is per instance, so it orders state.txt access only within this
                    // object.
                    lock (m_oLockObject)
                    {
                        using (StreamReader sr = File.OpenText(strStateFile))
                        {
                            // Only the first line is used; a missing file or an empty line gives
                            // "".
                            strPath = sr.ReadLine();
                        }
                    }
                }
                if (string.IsNullOrEmpty(strPath))
                {
                    strPath = "";
                }
                return strPath;
            }
            return ProfileName;
        }

        public bool AddScannerDialogAvailable()
        {
            bool bIsAvailable = false;
            // If the minimum VRSInfo version is loaded, the library is loaded properly.  
            // we can check for its configscanner dialog, as well.
            if (m_bVRSFullyCompatible)
            {
                try
                {
                    // The ConfigureScanner.dll assembly should be loaded from the VRS
                    // binary directory.
                    Assembly oAsm = GetConfigureScannerAssembly();
                    // The check loads the assembly into the process as a side effect.
                    bIsAvailable = (null != oAsm);
                }
                catch (Exception)
                {
                }
            }
            return bIsAvailable;
        }

        public void SetVRSLocation(string strVRSLocation)
        {
            // Both flags start false on every call, so an empty or missing location leaves the
            // library unused and the registry fallbacks in effect.
            m_bVRSPartiallyCompatible = false;
            m_bVRSFullyCompatible = false;
            // Create an instance of the filesystem object.
            Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

            using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
            {
                if (!string.IsNullOrEmpty(strVRSLocation))
                {
                    if (oFileSystem.DirectoryExists(strVRSLocation))
                    {
                        m_strVRSBinaryPath = strVRSLocation;
                        FileVersionInfo oInfoVersion = null;
                        try
                        {
                            oInfoVersion = FileVersionInfo.GetVersionInfo(Path.Combine(m_strVRSBinaryPath, "VRSInfo.dll"));
                        }
                        catch (FileNotFoundException)
                        {
                            // A missing VRSInfo.dll clears the binary path, which also makes
                            // GetConfigureScannerAssembly return null.
                            m_strVRSBinaryPath = null;
                        }
                        if (oInfoVersion != null)
                        {
                            // Version gates: 5.0 and later, 4.20 from build 10, and 4.21 and later
                            // are fully compatible. 4.20 builds 0 to 9, 4.10 from build 39, and
                            // 4.11 through 4.19 are partially compatible; anything older is
                            // neither. Example: 4.20.9 is partial, 4.20.10 is full, 4.10.38 is
                            // neither.
                            if (oInfoVersion.ProductMajorPart >= 5)
                            {
                                m_bVRSFullyCompatible = true;
                                m_bVRSPartiallyCompatible = true;
                            }
                            else if (oInfoVersion.ProductMajorPart == 4
                            && oInfoVersion.ProductMinorPart >= 20)
                            {
                                if (oInfoVersion.ProductMinorPart > 20
                                || oInfoVersion.ProductBuildPart >= 10)
                                {
                                    m_bVRSFullyCompatible = true;
                                    m_bVRSPartiallyCompatible = true;
                                }
                                else
                                {
                                    m_bVRSPartiallyCompatible = true;
                                }
                            }
                            else if (oInfoVersion.ProductMajorPart == 4
                            && oInfoVersion.ProductMinorPart >= 10)
                            {
                                if (oInfoVersion.ProductMinorPart > 10
                                || oInfoVersion.ProductBuildPart >= 39)
                                {
                                    m_bVRSPartiallyCompatible = true;
                                }
                            }
                        }
                    }
                }
            }
        }

        // return shared profile xml content.
        public string GetSharedProfileXMLString()
        {
            string xmlString = string.Empty;

            int nDisableSharingProfiles = GetDisableSharingProfilesFromACConfig();

            try
            {
                // The cache is re-read only when IsChanged reports a change, and only while the
                // semaphore is held. A failed seize or a read error keeps the previous cached
                // contents.
                if (sm_oCachedProfileXml.IsChanged(nDisableSharingProfiles))
                {
                    using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
                    {
                        if (oSemaphore.Seize())
                        {
                            sm_oCachedProfileXml.Read(nDisableSharingProfiles);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                LogMessage(e.Message, 0, 0);
            }

            try
            {
                xmlString = sm_oCachedProfileXml.CachedContents;
            }
            catch
            {
                // Only a failure to read CachedContents becomes InvalidDataException, carrying the
                // xml path.
                throw new InvalidDataException(m_strSharedProfileXML);
            }

            return xmlString;
        }

        // Compare DateTime to have buffer for error 00:00:01
        public int CompareProfileFolderDateTime(String strDateTime1, String strDateTime2)
        {
            // An unparseable string throws FormatException to the caller.
            DateTime dtime1 = DateTime.Parse(strDateTime1);
            DateTime dtime2 = DateTime.Parse(strDateTime2);

            return DateTimeCompareWithBuffer(dtime1, dtime2);
        }

        // Transfer Out
        // 1. Copy source profile from parentFolder to UploadFolder 
        // 2. Update Shared profile XML deployed in UploadFolder 
        public String CopySourceProfilesForTransfer(String strScanSourceFolderName)
        {
            String strUploadFolderName = null;
            using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
            {
                // Get semaphore
                if (oSemaphore.Seize())
                {
                    try
                    {
                        // burst download (not copy&rename) could be dangerous for MMS replication in some cases, so we create it in the parentFolder and copy it to upload folder
                        // also it will be safer to copy whole parentFolder to RSS first and move scansource folder to deploy folder later
                        string strPath = Path.GetFileName(strScanSourceFolderName);
                        // Only the last segment of the argument is used to find the shared folder.
                        string strSharedProfilePath = Path.Combine(m_strSharedProfileParentFolder, strPath);

                        // Create an instance of the filesystem object.
                        Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                        using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                        {
                            if (oFileSystem.DirectoryExists(strSharedProfilePath))
                            {
                                // Create uploadFolder name 
                                string strUploadParentFolderTmp = Path.Combine(m_strSharedProfileParentFolder, Guid.NewGuid().ToString());

                                // copy folder
                                CopyProfileFolder(strSharedProfilePath, strUploadParentFolderTmp, strPath);

                                // The copy sits in a new GUID-named folder under the shared parent
                                // and is not removed here. null is returned when the source folder
                                // is absent, the seize fails or an error is logged.
                                strUploadFolderName = strUploadParentFolderTmp;
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        LogMessage(e.Message, 0, 0);
                    }
                }
            }
            return strUploadFolderName;
        }

        public String GetProfileFolderModifiedDateTime(String strFolder)
        {
            // Share Profile is not enabled
            // 1. Burst job scenario is processed sequencially, 
            // 2. there is only 1 RSS component

            String stDateTime = "";

            using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
            {
                // Get semaphore
                if (oSemaphore.Seize())
                {
                    String strPath = Path.GetFileName(strFolder);
                    String strSharedProfilePath = Path.Combine(m_strSharedProfileParentFolder, strPath);

                    // Deserialize the SharedProfileXML file, read its XML from SharedScannerProfiles folder
                    SharedProfileFolders oSharedFolders = null;
                    DeserializeSharedProfileXML(m_strSharedProfileXML, ref oSharedFolders);

                    DateTime dtModified = oSharedFolders.GetDateTime(strSharedProfilePath);
                    // "u" yields UTC text with whole seconds; "" is returned when the semaphore
                    // cannot be seized.
                    stDateTime = dtModified.ToUniversalTime().ToString("u");
                }
            }
            return stDateTime;
        }
        // Transfer In
        public bool SetProfileFolderModifiedDateTime(String strFolder, String strDateTime)
        {
            bool bret = false;
            using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
            {
                // Get semaphore
                if (oSemaphore.Seize())
                {
                    String strPath = Path.GetFileName(strFolder);
                    String strSharedProfilePath = Path.Combine(m_strSharedProfileParentFolder, strPath);

                    // Deserialize the SharedProfileXML file, read its XML from SharedScannerProfiles folder
                    SharedProfileFolders oSharedFolders = null;
                    DeserializeSharedProfileXML(m_strSharedProfileXML, ref oSharedFolders);

                    // register to xml dictionary table
                    DateTime dt = DateTime.Parse(strDateTime);
                    // DateTime.Parse uses the current culture. The xml is rewritten in place,
                    // outside the .update/.save swap.
                    oSharedFolders.SetDateTime(strSharedProfilePath, dt);

                    // serialize it back to SharedProfileXML, written back to SharedScannerProfiles folder
                    SerializeSharedProfileXML(m_strSharedProfileXML, oSharedFolders);
                    bret = true;
                }
            }
            return bret;
        }

        // Transfer Por
        public String GetProfileFolderTransferDateTime(String strFolder)
        {
            // Share Profile is not enabled
            // 1. Burst job scenario is processed sequencially, 
            // 2. there is only 1 RSS component

            String stDateTime = "";

            using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
            {
                // Get semaphore
                if (oSemaphore.Seize())
                {
                    String strPath = Path.GetFileName(strFolder);
                    String strSharedProfilePath = Path.Combine(m_strSharedProfileParentFolder, strPath);

                    // Deserialize the SharedProfileXML file, read its XML from SharedScannerProfiles folder
                    SharedProfileFolders oSharedFolders = null;
                    DeserializeSharedProfileXML(m_strSharedProfileXML, ref oSharedFolders);

                    DateTime dtTransfer = oSharedFolders.GetTransferDateTime(strSharedProfilePath);
                    stDateTime = dtTransfer.ToUniversalTime().ToString("u");
                }
            }
            return stDateTime;
        }
        public bool SetProfileFolderTransferDateTime(String strFolder, String strDateTime)
        {
            bool bret = false;
            using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
            {
                // Get semaphore
                if (oSemaphore.Seize())
                {
                    String strPath = Path.GetFileName(strFolder);
                    String strSharedProfilePath = Path.Combine(m_strSharedProfileParentFolder, strPath);

                    // Deserialize the SharedProfileXML file, read its XML from SharedScannerProfiles folder
                    SharedProfileFolders oSharedFolders = null;
                    DeserializeSharedProfileXML(m_strSharedProfileXML, ref oSharedFolders);

                    // register to xml dictionary table
                    DateTime dt = DateTime.Parse(strDateTime);
                    // As with the modified time, the xml is rewritten in place, and unparseable
                    // text throws before anything is written.
                    oSharedFolders.SetTransferDateTime(strSharedProfilePath, dt);

                    // serialize it back to SharedProfileXML, written back to SharedScannerProfiles folder
                    SerializeSharedProfileXML(m_strSharedProfileXML, oSharedFolders);
                    bret = true;
                }
            }
            return bret;
        }

        // Transfer Out
        public bool CopySharedProfileFolders(String strTargetFolder)
        {
            bool bIsOk = false;

            using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
            {
                // Get semaphore
                if (oSemaphore.Seize())
                {
                    try
                    {
                        // Create an instance of the filesystem object.
                        Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                        using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                        {
                            if (!oFileSystem.DirectoryExists(strTargetFolder))
                            {
                                oFileSystem.CreateDirectory(strTargetFolder);
                            }

                            // Make sure the shared profile folder is in a state that we can proceed
                            CheckSharedFolderIntegrity();

                            // Deserialize the SharedProfileXML file, read its XML from SharedScannerProfiles folder
                            SharedProfileFolders oSharedFolders = null;
                            DeserializeSharedProfileXML(m_strSharedProfileXML, ref oSharedFolders);

                            // burst download (not copy&rename) could be dangerous for MMS replication in some cases, so we create it in the parentFolder and copy it to upload folder
                            // also it will be safer to copy whole parentFolder to RSS first and move scansource folder to deploy folder later
                            bool bCopied = false;
                            // Entries hold full paths; a listed folder that no longer exists on
                            // disk is skipped.
                            foreach (SharedFolderElement element in oSharedFolders.FolderElements)
                            {
                                // Just in case the physical file was removed but the registry still has it.
                                if (oFileSystem.DirectoryExists(element.Name))
                                {
                                    String strPath = Path.GetFileName(element.Name);
                                    // Create upload source path
                                    string strSharedProfilePath = Path.Combine(strTargetFolder , strPath);

                                    // copy it under upload parent folder (for MMS)
                                    // Copy local reference profiles to the upload parent directory
                                    CopyProfileFolder(element.Name, strSharedProfilePath, strPath);
                                    bCopied = true;
                                }
                            }

                            // The xml goes to the target only when at least one folder was copied;
                            // otherwise false is returned, although the target folder may already
                            // have been created.
                            if (bCopied)
                            {
                                // serialize it back to upload parent folder, written back to SharedScannerProfiles folder
                                SerializeSharedProfileXML(Path.Combine(strTargetFolder, cm_strSharedXMLFileName), oSharedFolders);

                                bIsOk = true;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        LogMessage(ex.Message, 0, 0);
                        throw;
                    }
                }
            }

            return bIsOk;
        }
        public bool CopySharedProfileFolder(String strProfileFolder, String strTargetFolder, bool bIncludeXML)
        {
            // file copy only for RSS split function
            bool bIsOk = false;

            using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
            {
                // Get semaphore
                if (oSemaphore.Seize())
                {
                    try
                    {
                        // Create an instance of the filesystem object.
                        Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                        using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                        {
                            if (!oFileSystem.DirectoryExists(strTargetFolder))
                            {
                                oFileSystem.CreateDirectory(strTargetFolder);
                            }

                            // Make sure the shared profile folder is in a state that we can proceed
                            CheckSharedFolderIntegrity();

                            // shared folder copy to target folder
                            if (!String.IsNullOrEmpty(strProfileFolder))
                            {
                                String strPath = Path.GetFileName(strProfileFolder);
                                String strSharedProfilePath = Path.Combine(m_strSharedProfileParentFolder, strPath);
                                String strUploadPath = Path.Combine(strTargetFolder, strPath);

                                // Do not include config if source does not exist
                                if (oFileSystem.DirectoryExists(strSharedProfilePath))
                                {
                                    CopyProfileFolder(strSharedProfilePath, strUploadPath, strPath);
                                }
                            }

                            // copy Shared XML (not transfer)
                            if (bIncludeXML)
                            {
                                SharedProfileFolders oSharedFolders = null;
                                DeserializeSharedProfileXML(m_strSharedProfileXML, ref oSharedFolders);

                                // serialize it back to upload parent folder, written back to SharedScannerProfiles folder
                                SerializeSharedProfileXML(Path.Combine(strTargetFolder, cm_strSharedXMLFileName), oSharedFolders);
                            }

                            // true once the semaphore is held, even when the named folder did not
                            // exist and nothing was copied.
                            bIsOk = true;
                        }
                    }
                    catch (Exception ex)
                    {
                        LogMessage(ex.Message, 0, 0);
                        throw;
                    }
                }
            }

            return bIsOk;
        }

        // Transfer In
        public bool SaveSharedProfileXMLFromString(String strXML, String strTargetFolder)
        {
            bool bIsOk = false;
            try
            {
                // An empty string writes nothing and returns false; write errors are logged and
                // also give false.
                if (!String.IsNullOrEmpty(strXML))
                {
                    // Create an instance of the filesystem object.
                    Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                    using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                    {
                        if (!oFileSystem.DirectoryExists(strTargetFolder))
                        {
                            oFileSystem.CreateDirectory(strTargetFolder);
                        }

                        string strXMLFileName = Path.Combine(strTargetFolder, cm_strSharedXMLFileName);
                        oFileSystem.WriteFile(strXMLFileName, strXML);
                        bIsOk = true;
                    }
                }
            }
            catch (Exception ex)
            {
                LogMessage(ex.Message, 0, 0);
            }

            return bIsOk;
        }
        #endregion IScanSource members

        public string[] GetAvailableProfiles()
        {
            ArrayList aryListArray = new ArrayList();

            if (Directory.Exists(m_strLocalProfilePath))
            {
                foreach (string f in Directory.GetFiles(m_strLocalProfilePath, cm_strProfileFileSearchPattern))
                {
                    string name = new FileInfo(f).Name;
                    // __ImageAddress__.ini is skipped, matched case-insensitively.
                    if (string.Compare("__ImageAddress__.ini", name, true) != 0)
                    {
                        // The four characters of ".ini" are cut off, so "Front.ini" becomes
                        // "Front"; OriginalName then gives the display name.
                        name = name.Substring(0, name.Length - 4);
                        name = FileNameConverter.OriginalName(name);
                        aryListArray.Add(name);
                    }
                }
            }
            return (string[])aryListArray.ToArray(typeof(String));
        }
    #endregion Public Methods

    #region Private Methods
        private bool SaveVRSProfile()
        {
            bool bOK = false;
            // Only a fully compatible library can save a VRS profile; otherwise nothing is written
            // and false is returned.
            if (m_bVRSFullyCompatible)
            {
                VRSInfoClass oVRSInfo = new VRSInfoClass();
                using (ComDisposer oVRSInfoCom = new ComDisposer(oVRSInfo))
                {
                    try
                    {
                        // Strip out .cps file extension so we end up with the folder path only.
                        string strFolderPath = Path.GetDirectoryName(VRSProfilePath);
                        // Add the profile name at the end to build the full path and name.
                        strFolderPath = Path.Combine(strFolderPath, ProfileName);
                        oVRSInfo.SaveVRSProfile(strFolderPath);
                        bOK = true;
                    }
                    catch (Exception e)
                    {
                        LogMessage(e.Message, 0, 0);
                    }
                }
            }
            return bOK;
        }


    #endregion Private Methods

    #region Event Handlers

        // local profile is modified
        private void OnVRSProfileModified(ref sbyte svProfilePath)
        {
            // Any change the driver reports marks the local copy as modified; this has effect only
            // when shared profiles exist.
            SetUsingLocalProfiles(true, DateTime.Now);
        }

    #endregion Event Handlers

    #region Support

       private void SourceChanged()
        {
            // Change FS name
            m_strFSSourceName = FileNameConverter.ValidName(m_strSourceName);

            // Change Folder path of sourcename
            m_strLocalProfilePath = Path.Combine(m_strLocalProfileParentFolder, m_strFSSourceName);
            // Both folder paths derive from the file-system form of the source name.
            m_strSharedProfilePath = Path.Combine(m_strSharedProfileParentFolder, m_strFSSourceName);

            // Create the local folder if it doesn't exist.
            InitializeLocalFolder();

            // Create short path name for local profile path
            StringBuilder shortPath = new StringBuilder(248);
            // GetShortPathName resolves only paths that exist, so InitializeLocalFolder must run
            // first. The short form feeds ScanProfilePath and VRSProfilePath.
            GetShortPathName(this.m_strLocalProfilePath, shortPath, shortPath.Capacity);
            this.m_strLocalProfilePathShort = shortPath.ToString().Trim();

            // Update the shared profiles indicator
            UpdateSharedProfilesExist();

            // Update the source profiles into its local/shared state
            UpdateSourceProfileStatus();

            // Update local folder if shared and newly loaded
            if (SourceProfilesAreShared)
            {
                // This runs after UpdateSharedProfilesExist and UpdateSourceProfileStatus, in that
                // order, because the second reads the flag the first sets. Without force, the
                // local copy is replaced only when the shared entry is newer. ProfileName is then
                // cleared; ProfileChanged writes nothing for an empty name, so state.txt keeps its
                // last entry.
                UpdateLocalFromShared(false);
            }

            // Reset profile name
            ProfileName = "";
        }

        // Remember the active profile name in the state file
        // statefile is trick to remember the active profile, since scheduler does not play active profile like ACI
        private void ProfileChanged()
        {
            try
            {
                // Nothing is written for an empty profile or source name, so clearing ProfileName
                // keeps the last recorded one.
                if (!string.IsNullOrEmpty(ProfileName) && !string.IsNullOrEmpty(m_strFSSourceName))
                {
                    // Create an instance of the filesystem object.
                    Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();
                    using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                    {
                        if (oFileSystem.DirectoryExists(m_strLocalProfilePath))
                        {
                            string strStateFile = Path.Combine(m_strLocalProfilePath, cm_strStateFile);
                            lock (m_oLockObject)
                            {
                                // CreateText overwrites the file, so it always holds just the
                                // latest name.
                                using (StreamWriter sw = File.CreateText(strStateFile))
                                {
                                    sw.WriteLine(ProfileName);
                                }
                            }
                        }
                    }
                }
            }
            catch (IOException e)
            {
                // Only IOException is caught here; other errors reach the caller of the
                // ProfileName setter.
                LogMessage(e.Message, 0, 0);
            }
        }

        private void InitializeLocalFolder()
        {
            try
            {
                // Create an instance of the filesystem object.
                Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                {
                    if (!oFileSystem.DirectoryExists(m_strLocalProfilePath))
                    {
                        // Failures are rethrown, so setting SourceName fails when the local folder
                        // cannot be created.
                        oFileSystem.CreateDirectory(m_strLocalProfilePath);
                    }
                }
            }
            catch (Exception ex)
            {
                LogMessage(ex.Message, 0, 0);
                throw;
            }
        }

        // Update local folder only based on shared folder
        private void UpdateLocalFromShared(bool bForceUpdate)
        {
            try
            {
                // Create an instance of the filesystem object.
                Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                {
                    // Create a KdoFileSemaphore object for the shared files
                    using (KdoFileSemaphore oSemaphore = new KdoFileSemaphore(m_strSharedProfileParentFolder))
                    {
                        // Get semaphore
                        if (oSemaphore.Seize())
                        {
                            // No need to sync the folders if the shared folder doesn't exist
                            if (oFileSystem.DirectoryExists(m_strSharedProfilePath))
                            {
                                // dtShared is filled by LocalProfilesNeedUpdating even when the
                                // update is forced, because that call is the left operand and
                                // always runs. It becomes the .sync marker time below.
                                DateTime dtShared = DateTime.MinValue;

                                // Copy shared to local if Shared is newer than Local
                                if (LocalProfilesNeedUpdating(ref dtShared) | bForceUpdate)
                                {
                                    String strSyncFolder = m_strLocalProfilePath + cm_strUpdateExt;
                                    // The copy is built in a .update folder beside the local one,
                                    // so the live local folder is replaced only once the copy is
                                    // complete.
                                    CopyProfileFolder(m_strSharedProfilePath, strSyncFolder, m_strFSSourceName, "", GetExcludeFileNames());

                                    // ShareProfileState get from AcInst.ini 
                                    if (!ShareProfileState)
                                    {
                                        // With state synchronization off, state.txt is left out of
                                        // the copy and this station's own file is carried into the
                                        // new folder, so its active profile survives the swap.
                                        string strStateSrcFile = Path.Combine(m_strLocalProfilePath, cm_strStateFile);
                                        if (oFileSystem.FileExists(strStateSrcFile))
                                        {
                                            String strStateDestFile = Path.Combine(strSyncFolder, cm_strStateFile);
                                            oFileSystem.DeleteFile(strStateDestFile, true);
                                            oFileSystem.CopyFile(strStateSrcFile, strStateDestFile);
                                        }
                                    }

                                    // Removing the local folder also removes any .local marker.
                                    // SetUsingLocalProfiles then writes .sync, so the source reads
                                    // as shared again.
                                    oFileSystem.RemoveDirectory(m_strLocalProfilePath, true);
                                    RenameProfileFolder(strSyncFolder, m_strLocalProfilePath);
                                    SetUsingLocalProfiles(false, dtShared);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogMessage(ex.Message, 0, 0);
                throw;
            }
        }

        // This function verifies the integrity of the shared profile folder.  For instance,
        // between updates, the folder should look like this:
        //    It has all the shared profile directories (Airport profile, IRS, etc.)
        //    It has an xml file with the same plain file name of the original profile folder that lists all the subdirectories.
        //    It does NOT have an xml file, modified with a ".update" extension.
        //    It does NOT have shared profile directories (airport1, airport2, etc.) that are modified with a ".save" extension.
        //    It does NOT have shared profile directories (airport1, airport2, etc.) that are modified with a ".update" extension.
        private void CheckSharedFolderIntegrity()
        {
            // Create an instance of the filesystem object.
            Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

            using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
            {
                // Create m_strSharedProfileParentFolder if it does not exist.
                if (!oFileSystem.DirectoryExists(m_strSharedProfileParentFolder))
                {
                    // A freshly created parent folder holds nothing to recover.
                    oFileSystem.CreateDirectory(m_strSharedProfileParentFolder);
                    return;
                }

                // Attempt crash recover
                if (!CrashRecovery())
                {
                    // Crash recovery failed. Try to clean up instead
                    CrashCleanup();
                }
           }
        }

        // Crash recovery operation
        // Returns true if crash recovery occurred, false if none
        private bool CrashRecovery()
        {
            bool bRecovered = false;
            // With no source selected there is no per-source folder to examine, so false is
            // returned and CrashCleanup runs.
            if (string.IsNullOrEmpty(m_strFSSourceName))
            {
                return false;
            }

            // Create an instance of the filesystem object.
            Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

            using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
            {
                // Determine if we have a situation where a crash has occurred and we can recover
                string strUpdateSourceFolder = m_strSharedProfilePath + cm_strUpdateExt;
                string strUpdateSharedFile = m_strSharedProfileXML + cm_strUpdateExt;

                // Recovery applies only when both .update items of this source exist, which is the
                // state after an interrupted swap. It then completes the swap forward instead of
                // rolling it back.
                if (oFileSystem.FileExists(strUpdateSharedFile) && oFileSystem.DirectoryExists(strUpdateSourceFolder))
                {
                    try
                    {
                        string strSaveSourceFolder = m_strSharedProfilePath + cm_strSaveExt;
                        string strSaveSharedFile = m_strSharedProfileXML + cm_strSaveExt;

                        // Back up the currently-existing shared source folder
                        if (oFileSystem.DirectoryExists(m_strSharedProfilePath))
                        {
                            RenameProfileFolder(m_strSharedProfilePath, strSaveSourceFolder);
                        }

                        // Rename the update folder to the shared folder
                        RenameProfileFolder(strUpdateSourceFolder, m_strSharedProfilePath);

                        // Delete the save folder if it exists
                        if (oFileSystem.DirectoryExists(strSaveSourceFolder))
                        {
                            oFileSystem.RemoveDirectory(strSaveSourceFolder, true);
                        }

                        // Back up the currently-existing xml file
                        if (oFileSystem.FileExists(m_strSharedProfileXML))
                        {
                            oFileSystem.MoveFile(m_strSharedProfileXML, strSaveSharedFile);
                        }

                        // Rename the update xml file to the shared file
                        oFileSystem.MoveFile(strUpdateSharedFile, m_strSharedProfileXML);

                        // Delete the save xml file if it exists so we have a clean operation
                        if (oFileSystem.FileExists(strSaveSharedFile))
                        {
                            oFileSystem.DeleteFile(strSaveSharedFile, true);
                        }

                        bRecovered = true;
                    }
                    catch (Exception ex)
                    {
                        // A failure is logged and reported as no recovery, so CrashCleanup runs
                        // next and discards the leftovers.
                        LogMessage(ex.Message, 0, 0);
                    }
                }
            }
            return bRecovered;
        }

        // This function is called when the shared profiles folder is found to be in a corrupted state and the crash
        // recover algorithm does not apply.  It checks for and corrects the following states:
        //
        //    The .save shared xml file exists but the .xml file does not exist
        //    The shared source folder is missing but the .save folder exists
        //    Individual .update or .save folders and extra ".update" or ".save" xml files.
        private void CrashCleanup()
        {
            bool bSharedProfileFolderWasMissing = false;

            // Create an instance of the filesystem object.
            Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

            using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
            {
                // The .save shared xml file exists but the .xml file does not exit
                if (!oFileSystem.FileExists(m_strSharedProfileXML) && oFileSystem.FileExists(m_strSharedProfileXML + cm_strSaveExt))
                {
                    // A missing xml next to a .save copy means the swap stopped between the two
                    // xml moves; the .save copy is restored.
                    oFileSystem.MoveFile(m_strSharedProfileXML + cm_strSaveExt, m_strSharedProfileXML);
                }

                // The .save folder exists but there is no parent folder
                if (!string.IsNullOrEmpty(m_strSharedProfilePath) && !oFileSystem.DirectoryExists(m_strSharedProfilePath))
                {
                    if (oFileSystem.DirectoryExists(m_strSharedProfilePath + cm_strSaveExt))
                    {
                        // The same applies to the folder: the live folder is gone but its .save
                        // copy exists, so the copy is restored.
                        RenameProfileFolder(m_strSharedProfilePath + cm_strSaveExt, m_strSharedProfilePath);
                    }
                    else
                    {
                        // Neither folder nor .save copy exists, so the source's entry is dropped
                        // from the xml below.
                        bSharedProfileFolderWasMissing = true;
                    }
                }

                // Bad content of the previous job might have been left over in the Source Profiles folder which
                // needs to be cleaned up.
                if (oFileSystem.FileExists(m_strSharedProfileXML + cm_strUpdateExt))
                {
                    // Leftover .update items are discarded rather than applied, since this runs
                    // only after CrashRecovery declined them.
                    oFileSystem.DeleteFile(m_strSharedProfileXML + cm_strUpdateExt, true);
                }
                if (oFileSystem.FileExists(m_strSharedProfileXML + cm_strSaveExt))
                {
                    oFileSystem.DeleteFile(m_strSharedProfileXML + cm_strSaveExt, true);
                }

                // Same for the individual profile folders.
                if (!string.IsNullOrEmpty(m_strSharedProfilePath))
                {
                    if (oFileSystem.DirectoryExists(m_strSharedProfilePath + cm_strUpdateExt))
                    {
                        oFileSystem.RemoveDirectory(m_strSharedProfilePath + cm_strUpdateExt, true);
                    }
                    if (oFileSystem.DirectoryExists(m_strSharedProfilePath + cm_strSaveExt))
                    {
                        oFileSystem.RemoveDirectory(m_strSharedProfilePath + cm_strSaveExt, true);
                    }
                }
            }

            // May need to remove the shared profiles folder entry from the shared profile xml if it is
            // still there.
            SharedProfileFolders folders = null;
            // DeserializeSharedProfileXML recreates the xml from the current subfolders if it is
            // still missing here.
            DeserializeSharedProfileXML(m_strSharedProfileXML, ref folders);

            if (bSharedProfileFolderWasMissing && folders.Exists(m_strSharedProfilePath))
            {
                folders.Remove(m_strSharedProfilePath, false);
                SerializeSharedProfileXML(m_strSharedProfileXML, folders);
            }
        }

        private void SetUsingLocalProfiles(bool bLocal, DateTime dtModified)
        {
            // Without shared profiles no marker is written and both flags keep their values, so a
            // purely local source never gets a .local or .sync file.
            if (!m_bSharedProfilesExist)
            {
                return;
            }
            String strModifiedFile = Path.Combine(m_strLocalProfilePath, m_strFSSourceName + cm_strLocalExt);
            String strSyncFile = Path.Combine(m_strLocalProfilePath, m_strFSSourceName + cm_strSyncExt);

            // Record when shared profile was archived last
            try
            {
                lock (m_oLockObject)
                {
                    // Afterwards exactly one of the two markers exists, and the shared and
                    // modified flags are always set opposite to each other.
                    if (bLocal)
                    {
                        // Delete sync file 
                        if (File.Exists(strSyncFile))
                        {
                            File.Delete(strSyncFile);
                        }
                                
                        // Create local (modified) file
                        using (StreamWriter sw = File.CreateText(strModifiedFile))
                        {
                            sw.Close();
                        }
                        File.SetLastWriteTime(strModifiedFile, dtModified);

                        m_bSourceProfilesAreShared = false;
                        m_bSourceIsModified = true;
                    }
                    else
                    {
                        // Delete local (modified) file 
                        if (File.Exists(strModifiedFile))
                        {
                            File.Delete(strModifiedFile);
                        }
                                
                        // Create sync file
                        using (StreamWriter sw = File.CreateText(strSyncFile))
                        {
                            sw.Close();
                        }
                        // The .sync marker's write time is what LocalProfilesNeedUpdating later
                        // compares with the shared xml entry, so dtModified must be the shared
                        // folder time, not the current time.
                        File.SetLastWriteTimeUtc(strSyncFile, dtModified.ToUniversalTime());

                        m_bSourceProfilesAreShared = true;
                        m_bSourceIsModified = false;
                    }
                }
            }
            catch (Exception ex)
            {
                LogMessage(ex.Message, 0, 0);
                throw;
            }
        }

        private bool DeleteSelectedProfile(string strProfileName)
        {
            bool bProfileDeleted = false;

            try
            {
                // Both the .ini and the .cps are removed; true means at least one of them existed.
                string strScanProfilePath = Path.Combine(m_strLocalProfilePath, strProfileName);

                // Make sure the .ini file exists.
                string strFullPath = strScanProfilePath + cm_strScanProfileExt;

                // Make sure that there is an actually a selected profile and it exists on 
                // disk before attempting to delete it
                if (File.Exists(strFullPath))
                {
                    // Delete the INI file
                    File.Delete(strFullPath);
                    bProfileDeleted = true;
                }

                // Same for the VRS profile
                strFullPath = strScanProfilePath + cm_strVRSProfileExt;

                // Make sure that there is an actually a selected profile and it exists on 
                // disk before attempting to delete it
                if (File.Exists(strFullPath))
                {
                    // Delete the cps file
                    File.Delete(strFullPath);
                    bProfileDeleted = true;
                }
            }
            catch (Exception ex)
            {
                LogMessage(ex.Message, 0, 0);
                throw;
            }

            return bProfileDeleted;
        }

        // Update members that indicate whether profiles are locally modified or are shared.  When
        // profiles are saved into the local space, a file containing ".local" is placed into the
        // source name directory.  When the profiles are synchronized with the shared space, a file
        // containing ".sync" is placed there instead.
        //
        // If neither file exists, existing local profiles are treated as modified; otherwise the
        // source is treated as shared.
        private void UpdateSourceProfileStatus()
        {
            if (!string.IsNullOrEmpty(m_strFSSourceName))
            {
                string strModifiedFile = Path.Combine(m_strLocalProfilePath, m_strFSSourceName + cm_strLocalExt);
                string strSyncFile = Path.Combine(m_strLocalProfilePath, m_strFSSourceName + cm_strSyncExt);

                // Without shared profiles there is nothing to be in sync with, so both flags are
                // cleared.
                if (!m_bSharedProfilesExist)
                {
                    // If there aren't any shared profiles, just set the indicators as "not shared" and "not modified" and return
                    m_bSourceProfilesAreShared = false;
                    m_bSourceIsModified = false;
                    return;
                }

                // Create an instance of the filesystem object.
                Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                {
                    // .local is checked before .sync, so a folder carrying both counts as locally
                    // modified.
                    if (oFileSystem.FileExists(strModifiedFile) == true)
                    {
                        m_bSourceProfilesAreShared = false;
                        m_bSourceIsModified = true;
                        return;
                    }
                    else if (oFileSystem.FileExists(strSyncFile) == true)
                    {
                        m_bSourceProfilesAreShared = true;
                        m_bSourceIsModified = false;
                        return;
                    }
                    else
                    {
                        String[] strActualFiles = null;

                        // With neither marker present, existing .ini files mean the profiles were
                        // made here: they are marked modified and a .local marker is written. An
                        // empty folder counts as shared, which lets SourceChanged pull in the
                        // shared copy.
                        oFileSystem.GetFiles(m_strLocalProfilePath, ("*" + cm_strScanProfileExt), out strActualFiles);
                        if ((strActualFiles != null) && (strActualFiles.Length > 0))
                        {
                            m_bSourceProfilesAreShared = false;
                            SetUsingLocalProfiles(true, System.DateTime.Now);
                            return;
                        }

                        // There aren't any profiles.  Just clear the indicators
                        m_bSourceProfilesAreShared = true;
                        m_bSourceIsModified = false;
                    }
                }
            }
            else
            {
                // UpdateSourceProfileStatus was called when m_strFSSourceName is null or empty.  Just clear the indicators
                m_bSourceProfilesAreShared = false;
                m_bSourceIsModified = false;
            }
        }

        // Log message on capture log
        private void LogMessage(string strMsg, int nErr, int nScanSourceErr)
        {
            CaptureLog oCaptureLog = new CaptureLog();
            string strCaller = new StackFrame(1, true).ToString();
            try
            {
                string[] splitTrace = new StackTrace(1).ToString().Trim().Split('\t');
                if (splitTrace.Length > 1)
                {
                    // Substring(3) drops a three-character prefix from the frame text; any failure
                    // keeps the StackFrame text.
                    strCaller = splitTrace[1].Trim().Substring(3);
                }
            }
            catch (Exception)
            {
                //Do nothing. Provide an empty catch clause since other code depends on being able to call this.
            }
            // Newlines are stripped so each entry stays on one log line.
            oCaptureLog.LogError(strCaller, 0, 0, nErr, nScanSourceErr, 0, strMsg.Replace(System.Environment.NewLine, string.Empty), "", "");
        }

        /// <summary>
        /// With bUseCache the list comes from the static sm_oCachedProfileXml, which is built on
        /// m_strSharedProfileXML. strFilePath then only drives the existence check and the create
        /// step, so any other file, such as an uploaded copy, must pass false.
        /// </summary>
        private void DeserializeSharedProfileXML(String strFilePath, ref SharedProfileFolders oSharedFolders, bool bUseCache = true)
        {
            // Create an instance of the filesystem object.
            Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();
            using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
            {
                bool bCreateFileFirst = !oFileSystem.FileExists(strFilePath);

                oFileSystem.OperationStart(strFilePath, "");
                bool bNeedRetry = false;
                do
                {
                    try
                    {
                        if (bCreateFileFirst)
                        {
                            // A missing file is first created listing the subfolders of
                            // m_strSharedProfileParentFolder, even when strFilePath points
                            // elsewhere.
                            CreateSharedProfileXML(strFilePath);
                            bCreateFileFirst = false;
                        }

                        // Read xml only when it was updated
                        if (bUseCache)
                        {
                            oSharedFolders = sm_oCachedProfileXml.Read(GetDisableSharingProfilesFromACConfig());
                        }
                        else
                        {
                            XmlSerializer xs = new XmlSerializer(typeof(SharedProfileFolders));
                            // Now properly decode the text file, if it is encoded with some other incompatible format, this will throw an exception.
                            using (StreamReader oxr = new StreamReader(strFilePath, new UTF8Encoding()))
                            {
                                oSharedFolders = (SharedProfileFolders)xs.Deserialize(oxr);
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        oSharedFolders = null;
                        // oSharedFolders is reset to null before the retry check, so a failed
                        // attempt leaves no partial result. Once no retry is wanted, the error is
                        // logged and rethrown.
                        bNeedRetry = oFileSystem.OperationNeedsRetry(true);
                        if (!bNeedRetry)
                        {
                            LogMessage(e.Message, 0, 0);
                            throw;
                        }
                    }
                } while (bNeedRetry);
            }
        }

        private void SerializeSharedProfileXML(String strFilePath, SharedProfileFolders oSharedFolders)
        {
            // Create an instance of the filesystem object.
            Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

            using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
            {
                oFileSystem.OperationStart("", strFilePath);

                bool bNeedRetry = false;
                do
                {
                    try
                    {
                        XmlSerializer xs = new System.Xml.Serialization.XmlSerializer(typeof(SharedProfileFolders));
                        // FileMode.Create truncates the file, so every retry rewrites the whole
                        // file.
                        using (FileStream fs = new FileStream(strFilePath, System.IO.FileMode.Create))
                        {
                            // Create a text writer
                            using (XmlTextWriter xw = new System.Xml.XmlTextWriter(fs, new UTF8Encoding()))
                            {
                                // DisableSharingProfiles is stamped on every write from the
                                // process-wide setting, whatever the object held before.
                                oSharedFolders.DisableSharingProfiles = GetDisableSharingProfilesFromACConfig();
                                xw.Formatting = Formatting.Indented;
                                xs.Serialize(xw, oSharedFolders);
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        bNeedRetry = oFileSystem.OperationNeedsRetry(true);
                        if (!bNeedRetry)
                        {
                            LogMessage(e.Message, 0, 0);
                            throw;
                        }
                    }
                } while (bNeedRetry);
            }
        }

        // This is how the shared profile xml file gets created.  In this routine,
        // the fileName passed in here is the full path to the xml file.  The routine
        // records every subdirectory of the shared profile parent folder that exists
        // at the time, together with its last write time.
        private void CreateSharedProfileXML(String strFilePath)
        {
            SharedProfileFolders oSharedFolders = new SharedProfileFolders();
            foreach (string strFolder in Directory.GetDirectories(m_strSharedProfileParentFolder))
            {
                // This records UTC last-write times of every subfolder present at this moment,
                // whatever its name.
                oSharedFolders.SetDateTime(strFolder, Directory.GetLastWriteTimeUtc(strFolder));
            }
            SerializeSharedProfileXML(strFilePath, oSharedFolders);
       }
               
        // Examine whether local profiles need updating without syncing; the updating will occur later.
        private bool LocalProfilesNeedUpdating(ref DateTime dtShared)
        {
            bool bUpdateNeeded = false;
            String strLocalSyncFile = Path.Combine(m_strLocalProfilePath, m_strFSSourceName + cm_strSyncExt);
            // File.GetLastWriteTimeUtc returns a fixed earliest file time for a missing file. With
            // no .sync marker the shared copy therefore counts as newer, unless the shared time
            // lies within a second of that value.
            DateTime dtSynced = File.GetLastWriteTimeUtc(strLocalSyncFile);
            SharedProfileFolders oSharedFolders = null;

            DeserializeSharedProfileXML(m_strSharedProfileXML, ref oSharedFolders);
            // The .sync marker is stamped with this same shared time after each sync. The two then
            // match, and no update is seen until the shared entry moves forward by more than one
            // second.
            dtShared = oSharedFolders.GetDateTime(m_strSharedProfilePath);

            // Compare their timestamps
            if (DateTimeCompareWithBuffer(dtSynced, dtShared) < 0)
            {
                bUpdateNeeded = true;
            }
            return bUpdateNeeded;
        }

        /// <summary>
        /// Copy folder
        /// </summary>
        /// <param name="strFromPath">AC source profile folder</param>
        /// <param name="strToPath">RSS shared profile folder</param>
        /// <param name="strSourceName">AC source name, it will be configuration file name in RSS shared profile folder</param>
        /// <param name="excludeFiles">File or folder name in RSS shared profile folder, which will be excluded in process</param>
        private void CopyProfileFolder(string strFromPath, string strToPath, string strSourceName, string strSharedProfilePath = "", List<string> excludeFiles = null)
        {
            // Create an instance of the filesystem object.
            Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

            using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
            {
                // Delete improper files
                try
                {
                    // This first pass deletes files from the source tree, subfolders included,
                    // whose names end with none of these entries. The list mixes extensions with
                    // the state file name, so state.txt is kept. The match is case-sensitive, and
                    // failures in this pass are ignored.
                    List<string> oLstExt = new List<string>(new string[] {
                                    cm_strScanProfileExt ,
                                    cm_strVRSProfileExt ,
                                    cm_strUpdateExt ,
                                    cm_strSaveExt ,
                                    cm_strLocalExt ,
                                    cm_strSyncExt,
                                    cm_strExtSettingExt,
                                    cm_strStateFile} );
                    IEnumerable<String> oImproperFiles =
                    Directory.GetFiles(strFromPath, "*.*", System.IO.SearchOption.AllDirectories)
                    .Where(s => oLstExt.All(e => !s.EndsWith(e)));

                    if (oImproperFiles.Count() > 0)
                    {
                        foreach (String v in oImproperFiles)
                        {
                            oFileSystem.DeleteFile(v);
                        }
                    }
                }
                catch { }

                // RSS shared profile folder and config file
                if (String.IsNullOrEmpty(strSharedProfilePath))
                {
                    // Without a shared path the whole folder is copied as is, and excluded names
                    // are then removed from the top level of the copy.
                    oFileSystem.CopyDirectory(strFromPath, strToPath);

                    // in case of deley configuration copy, exclude some files 
                    if (excludeFiles?.Count > 0)
                    {
                        string[] files = Directory.GetFiles(strToPath);
                        for (int i = 0; i < files.Length; ++i)
                        {
                            string strFile = files[i];
                            if (excludeFiles?.Any(x => string.Compare(Path.GetFileName(strFile), x, ignoreCase: true) == 0) == true)
                            {
                                oFileSystem.DeleteFile(strFile, false);
                                break;
                            }
                        } 
                    } 
                }
                else
                {
                    // With a shared path the copy is a merge. Each file listed in strFromPath is
                    // copied from whichever of it and the same-named file in strSharedProfilePath
                    // was written later, and a tie goes to strFromPath. Example: local 10:05
                    // against shared 10:07 copies the shared file. Files present only in the
                    // shared folder are not carried over.
                    oFileSystem.CreateDirectory(strToPath);

                    string[] strFiles = null;
                    oFileSystem.GetFiles(strFromPath, "*.*", out strFiles);
                    if (strFiles != null)
                    {
                        for (int n = 0; n < strFiles.Length; n++)
                        {
                            String strTempFilePath = strFromPath + "\\" + strFiles[n];
                            String strNewFilePath = strToPath + "\\" + strFiles[n];

                            // Prefer to use updated file from SourcePath if same name file exists both folder.
                            String strSharedFile = strSharedProfilePath + "\\" + strFiles[n];
                            if (excludeFiles?.Contains(strFiles[n], StringComparer.OrdinalIgnoreCase) != true)
                            {
                                if (oFileSystem.FileExists(strSharedFile))
                                {
                                    DateTime dtTempLastWriteTime = oFileSystem.GetLastWriteTime(strTempFilePath);
                                    DateTime dtSharedLastWriteTime = oFileSystem.GetLastWriteTime(strSharedFile);
                                    if (dtTempLastWriteTime >= dtSharedLastWriteTime)
                                    {
                                        oFileSystem.CopyFile(strTempFilePath, strNewFilePath);
                                    }
                                    else
                                    {
                                        oFileSystem.CopyFile(strSharedFile, strNewFilePath);
                                    }
                                }
                                else
                                {
                                    oFileSystem.CopyFile(strTempFilePath, strNewFilePath);
                                }
                            }
                        }
                    }
                }

                // Markers named after the source are removed from the destination, so a copied
                // folder never brings along the .local or .sync state of the place it came from.
                if (!String.IsNullOrEmpty(strSourceName))
                {
                    // delete sync, local temporary file
                    String strMarkerFile = Path.Combine(strToPath, strSourceName + cm_strLocalExt);
                    if (oFileSystem.FileExists(strMarkerFile))
                    {
                        oFileSystem.DeleteFile(strMarkerFile, true);
                    }
                    strMarkerFile = Path.Combine(strToPath, strSourceName + cm_strSyncExt);
                    if (oFileSystem.FileExists(strMarkerFile))
                    {
                        oFileSystem.DeleteFile(strMarkerFile, true);
                    }
                }
            }
        }

        private void RenameProfileFolder(string strFromPath, string strToPath)
        {
            // Create an instance of the filesystem object.
            Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

            using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
            {
                // This is a copy followed by a recursive remove, not a move; the source is removed
                // only after CopyDirectory returns.
                oFileSystem.CopyDirectory(strFromPath, strToPath);
                oFileSystem.RemoveDirectory(strFromPath, true);
            }
        }
        private void UpdateSharedProfilesExist()
        {
             m_bSharedProfilesExist = false;

            try
            {
                // Create an instance of the filesystem object.
                Galtarix.DorvolinFileSys.IDorvolinRobustFilesystem oFileSystem = new Galtarix.DorvolinFileSys.DorvolinRobustFilesystemClass();

                using (ComDisposer oFileSystemDisposer = new ComDisposer(oFileSystem))
                {
                    // Just return false if there are no shared profiles
                    if (oFileSystem.DirectoryExists(m_strSharedProfilePath))
                    {
                        String[] strFiles = null;

                        // Shared profiles exist only when the shared folder holds at least one
                        // .ini; other files do not count.
                        oFileSystem.GetFiles(m_strSharedProfilePath, ("*" + cm_strScanProfileExt), out strFiles);

                        if ((strFiles != null) && (strFiles.GetLength(0) > 0))
                        {
                            m_bSharedProfilesExist = true;
                        }
                    }
                }
            }
            catch (UnauthorizedAccessException ex)
            {
                // Access errors are logged and leave the flag false.
                LogMessage(ex.Message, 0, 0);
            }
            catch (DirectoryNotFoundException)
            {
            }
        }
        private Assembly GetConfigureScannerAssembly()
        {
            Assembly asm = null;
            // With no VRS binary path set, null is returned without trying to load.
            if (!String.IsNullOrEmpty(m_strVRSBinaryPath))
            {
                String strDllPath = Path.Combine(m_strVRSBinaryPath, "ScannerConfigUI.dll");
                // Use LoadFrom( ) rather than LoadFile( ) since LoadFrom( ) uses
                // codebase to load additional assemblies rather than the GAC.
                try
                {
                    // Only FileNotFoundException is handled here; other load errors reach the
                    // caller.
                    asm = Assembly.LoadFrom(strDllPath);
                }
                catch (FileNotFoundException e)
                {
                    LogMessage(e.Message, 0, 0);
                }
            }
            return asm;
        }

        // Compare DateTime to have buffer for error 00:00:01
        private int DateTimeCompareWithBuffer(DateTime oDateTime1, DateTime oDateTime2)
        {
            TimeSpan ts = new TimeSpan(0, 0, 0, 1, 0);  // 1second buffer            
            // Times within one second either way count as equal. The "u" strings from the
            // Get...DateTime methods carry whole seconds only, so a round-tripped time can differ
            // by under a second. Example: 10:00:00.4 against 10:00:01.2 differ by 0.8 s and give
            // 0; 10:00:00 against 10:00:02 give a negative value.
            if ((oDateTime1.Subtract(oDateTime2)).Duration() <= ts)
            {
                return 0;
            }

            // Outside the buffer the result is DateTime.Compare, which compares ticks only and
            // ignores Kind.
            return DateTime.Compare(oDateTime1, oDateTime2);
        }

        // Get Disable SharingProfiles AcInst setting to discard shared profile specific tags
        private int GetDisableSharingProfilesFromACConfig()
        {
            // -1 marks the value as not read yet. The first call reads the ACIServer setting once
            // per process, and any failure leaves 0, so later configuration changes are not seen
            // until a restart.
            if (sm_nDisableSharingProfiles < 0)
            {
                sm_nDisableSharingProfiles = 0;
                try
                {
                    // ACI config for testing will be different from Ascent Capture
                    DataElement ACIServerElement = new DataElement();
                    ACIServerElement.SetXmlString(sm_oAcConfig.Read());

                    DataElement ServerElement = ACIServerElement.FindChildElementByName("ACIServer");
                    if (ServerElement != null && !ServerElement.IsNull())
                    {
                        sm_nDisableSharingProfiles = ServerElement.GetIntAttribute("DisableSharingProfiles", 0);
                    }
                }
                catch (Exception)
                {
                    sm_nDisableSharingProfiles = 0;
                }
            }

            return sm_nDisableSharingProfiles;
        }

        // Get Shared Scanner Profile State AcInst setting to discard shared profile specific tags
        private bool ShareProfileState
        {
            get 
            {
                // Also read once per process. The default is 1 (enabled), any nonzero value counts
                // as on, and a failed read keeps 1.
                if (sm_nShareProfileState < 0)
                {
                    // State Synchronization is enabled by default
                    sm_nShareProfileState = 1; 
                    try
                    {
                        // ACI config for testing will be different from Ascent Capture
                        DataElement ACIServerElement = new DataElement();
                        ACIServerElement.SetXmlString(sm_oAcConfig.Read());

                        DataElement ServerElement = ACIServerElement.FindChildElementByName("SharedScannerProfile");
                        if (ServerElement != null && !ServerElement.IsNull())
                        {
                            sm_nShareProfileState = ServerElement.GetIntAttribute("StateSynchronization", 1);
                        }
                    }
                    catch (Exception)
                    {
                    }
                }

                return sm_nShareProfileState != 0; 
            }
        }

        // Get exclude file names
        private List<string> GetExcludeFileNames()
        {
            // state.txt of the profile folder is not copied when state synchronization is off
            if (!ShareProfileState)
            {
                // With state synchronization on, null is returned and CopyProfileFolder excludes
                // nothing.
                return new List<string>(new string[] { cm_strStateFile });
            }
            return null;
        }
    #endregion Support

    }
    #endregion ScanSource Class


}
