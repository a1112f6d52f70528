namespace Galtarix.AscentCapture.ScanSource
{
   using System.Runtime.InteropServices;

   /// <summary>
   /// COM interface for ScanSource component.
   /// </summary>
   [ComVisibleAttribute(true)]
   [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsDual)]
   [GuidAttribute("00786F63-792E-425d-B3F1-2EB96B261169")]
   public interface IScanSource
   {
      /// <summary>
      /// Dispose the object.
      /// </summary>
      void Dispose();

      /// <summary>
      /// Gets or sets the KSM VRS source.
      /// </summary>
      string SourceName
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the KSM profile path.
      /// </summary>
      string ProfileName
      {
         get;
         set;
      }

      /// <summary>
      /// Gets the scanprof.xml path.
      /// </summary>
      string ScanProfilePath
      {
         get;
      }

      /// <summary>
      /// Gets the VRS.ini path.
      /// </summary>
      string VRSProfilePath
      {
         get;
      }

      /// <summary>
      /// Gets or sets a value indicating whether the KSM VRS source is modified.
      /// </summary>
      bool SourceIsModified
      {
         get;
         set;
      }

      /// <summary>
      /// Gets a value indicating whether shared KSM VRS profiles exist.
      /// </summary>
      bool SourceProfilesAreShared
      {
         get;
      }

      /// <summary>
      /// The Show*Dialog methods return a bool result to the COM caller. Their meaning is set by
      /// the implementing class.
      /// </summary>
      bool ShowAddScannerDialog();

      bool ShowLoadProfileDialog();

      bool ShowSaveProfileDialog();

      bool ShowDeleteProfileDialog();

      bool SaveProfilesAsShared();

      bool RevertToSharedProfiles();

      /// <summary>
      /// strUploadFolder is a folder path passed as a string, because COM callers use plain types.
      /// </summary>
      bool UpdateFromRemote(string strUploadFolder);

      bool ValidProfileFileExists();

      bool SpecifiedSourceIsModified(string strSourceName);

      bool SharedProfilesExist();

      bool VRSProfileNeedsToBeLoaded();

      /// <summary>
      /// Make sure the currently saved source/profile in VRS.ini is selected.
      /// </summary>
      bool SetVRSProfile();

      string GetDefaultProfile();

      void ConnectVRSProfileNotify();

      void DisconnectVRSProfileNotify();

      bool AddScannerDialogAvailable();

      /// <summary>
      /// Set the VRS\install directory.
      /// </summary>
      /// <param name="strVRSLocation">the path.</param>
      void SetVRSLocation(string strVRSLocation);

      string GetSharedProfileXMLString();

      /// <summary>
      /// Both times are passed as strings for COM callers. The int result is a comparison result
      /// for ordering.
      /// </summary>
      int CompareProfileFolderDateTime(string strDateTime1, string strDateTime2);

      /// <summary>
      /// Returns a string built from the named scan source folder for use in a transfer.
      /// </summary>
      string CopySourceProfilesForTransfer(string strScanSourceFolderName);

      /// <summary>
      /// The modified and transfer times cross this interface as strings. The paired Set methods
      /// return bool to report success.
      /// </summary>
      string GetProfileFolderModifiedDateTime(string strFolder);

      bool SetProfileFolderModifiedDateTime(string strFolder, string strDateTime);

      string GetProfileFolderTransferDateTime(string strFolder);

      bool SetProfileFolderTransferDateTime(string strFolder, string strDateTime);

      bool CopySharedProfileFolders(string strTargetFolder);

      /// <summary>
      /// bIncludeXML selects whether the shared-profile XML file is copied together with the
      /// folder.
      /// </summary>
      bool CopySharedProfileFolder(string strProfileFolder, string strTargetFolder, bool bIncludeXML);

      /// <summary>
      /// strXML is the text form of the shared profile record, as returned by
      /// GetSharedProfileXMLString, written into strTargetFolder.
      /// </summary>
      bool SaveSharedProfileXMLFromString(string strXML, string strTargetFolder);

      /// <summary>
      /// Get profiles used by all classes that reference this component.
      /// </summary>
      /// <returns>A list of the profiles.</returns>
      string[] GetAvailableProfiles();
   }
}
