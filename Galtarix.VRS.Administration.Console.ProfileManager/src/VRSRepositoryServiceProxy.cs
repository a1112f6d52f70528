using System;
using System.Collections;
using System.Configuration;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Threading;
using Galtarix.VRS.UI.Common.Utilities;
using VRSRepositoryServer.Services;

namespace Galtarix.VRS.Administration.Console.VRSRepository
{
    /// <summary>
    /// Outcome of a repository action.
    /// </summary>
    public enum RepositoryActionResult
    {
        Success,
        SharedProfilesNotFoundServer,
        ProfileFolderNotFound,
        NoFilesDownloaded,
        ExceptionError,
        PartialTrainingFolderMissing
    }

    /// <summary>
    /// The kind of VRS installation the console runs on.
    /// </summary>
    public enum InstallationType
    {
        Kiosk,
        FullServer,
        Workstation
    }

    /// <summary>
    /// Client of the VRS repository service at the console's RepositoryUrl setting. The repository
    /// keeps a scanner's published profiles as Profiles/&lt;scanner&gt;/&lt;profile&gt;.cps and its
    /// training data below Profiles/&lt;scanner&gt;/APC. Locally the profiles are the files of
    /// Commons.ProfilesFolder, a downloaded one marked by a &lt;profile&gt;.shared file beside it,
    /// and the training data is the ProcessClientBiometric/&lt;scanner&gt; folder beside the
    /// profiles folder. A failed call gives ExceptionError with the exception's message.
    /// </summary>
    public class VRSRepositoryServiceProxy
    {
        private const string c_Profiles = "Profiles";
        private const string c_APC = "APC";
        private const string c_TrainingData = "ProcessClientBiometric";
        private const string c_ProfileExt = ".cps";
        private const string c_SharedExt = ".shared";

        private static VRSRepositoryServiceProxy sm_oInstance;

        private readonly string m_strUrl = ConfigurationManager.AppSettings["RepositoryUrl"];

        public static VRSRepositoryServiceProxy GetInstance()
        {
            if (sm_oInstance == null)
            {
                sm_oInstance = new VRSRepositoryServiceProxy();
            }

            return sm_oInstance;
        }

        private VRSRepositoryServiceProxy()
        {
        }

        /// <summary>
        /// Uploads the named profiles' files; NoFilesDownloaded when none of them has a file. The
        /// repository keeps profile files only, so the persist-next-time-use setting stays local.
        /// </summary>
        public RepositoryActionResult PublishProfile(ArrayList profileNames, string persistNextTimeUse, string scanner, out string exMsg)
        {
            string[] astrFiles = profileNames.Cast<string>().Select(strProfile => Path.Combine(Commons.ProfilesFolder, strProfile + c_ProfileExt)).Where(File.Exists).ToArray();
            if (astrFiles.Length == 0)
            {
                exMsg = string.Empty;
                return RepositoryActionResult.NoFilesDownloaded;
            }

            return Call(out exMsg, oService =>
            {
                foreach (string strFile in astrFiles)
                {
                    Upload(oService, strFile, Path.Combine(c_Profiles, scanner, Path.GetFileName(strFile)));
                }
                return RepositoryActionResult.Success;
            });
        }

        /// <summary>
        /// Uploads the scanner's training data; NoFilesDownloaded when there is none.
        /// </summary>
        public RepositoryActionResult PublishTrainingData(string scanner, out string exMsg)
        {
            string strFolder = Path.Combine(Path.GetDirectoryName(Commons.ProfilesFolder), c_TrainingData, scanner);
            string[] astrFiles = Directory.Exists(strFolder) ? Directory.GetFiles(strFolder, "*", SearchOption.AllDirectories) : new string[0];
            if (astrFiles.Length == 0)
            {
                exMsg = string.Empty;
                return RepositoryActionResult.NoFilesDownloaded;
            }

            return Call(out exMsg, oService =>
            {
                foreach (string strFile in astrFiles)
                {
                    Upload(oService, strFile, Path.Combine(c_Profiles, scanner, c_APC, strFile.Substring(strFolder.Length + 1)));
                }
                return RepositoryActionResult.Success;
            });
        }

        /// <summary>
        /// Copies the scanner's published profiles into the profiles folder, replacing local ones
        /// of the same name, and marks them shared.
        /// </summary>
        public RepositoryActionResult DownloadProfiles(string scanner, out string exMsg)
        {
            if (!Directory.Exists(Commons.ProfilesFolder))
            {
                exMsg = string.Empty;
                return RepositoryActionResult.ProfileFolderNotFound;
            }

            return Call(out exMsg, oService =>
            {
                string strScannerPath = Path.Combine(c_Profiles, scanner);
                StorageFileInfo[] aoProfiles = oService.List(strScannerPath);
                if (aoProfiles.Length == 0)
                {
                    return RepositoryActionResult.SharedProfilesNotFoundServer;
                }

                foreach (StorageFileInfo oProfile in aoProfiles)
                {
                    using (Stream oStream = oService.GetFile(new StorageFileInfo { ScannerName = strScannerPath, VirtualPath = oProfile.VirtualPath, Profile = true }))
                    using (FileStream oFile = File.Create(Path.Combine(Commons.ProfilesFolder, oProfile.VirtualPath + c_ProfileExt)))
                    {
                        oStream.CopyTo(oFile);
                    }
                    File.WriteAllText(Path.Combine(Commons.ProfilesFolder, oProfile.VirtualPath + c_SharedExt), string.Empty);
                }
                return RepositoryActionResult.Success;
            });
        }

        /// <summary>
        /// Deletes the scanner's published profile (the repository keeps it as deleted);
        /// NoFilesDownloaded when it is not published.
        /// </summary>
        public RepositoryActionResult DeletePublishedProfile(string scanner, string profile, out string exMsg)
        {
            return Call(out exMsg, oService =>
            {
                string strScannerPath = Path.Combine(c_Profiles, scanner);
                if (!oService.List(strScannerPath).Any(oProfile => oProfile.VirtualPath == profile))
                {
                    return RepositoryActionResult.NoFilesDownloaded;
                }

                oService.DeleteFile(new StorageFileInfo { ScannerName = strScannerPath, VirtualPath = profile + c_ProfileExt, Profile = true });
                return RepositoryActionResult.Success;
            });
        }

        private static void Upload(IVRSRepositoryService oService, string strFile, string strVirtualPath)
        {
            using (FileStream oStream = File.OpenRead(strFile))
            {
                oService.PutFile(new FileUploadMessage { VirtualPath = strVirtualPath, DataStream = oStream });
            }
        }

        /// <summary>
        /// Runs the action on a channel to the service, on the streamed binding the service uses.
        /// On Mono a streamed reply can finish through the calling thread's synchronization
        /// context, which a window thread waiting in the call never runs, so the call goes
        /// without it.
        /// </summary>
        private RepositoryActionResult Call(out string exMsg, Func<IVRSRepositoryService, RepositoryActionResult> oAction)
        {
            exMsg = string.Empty;
            BasicHttpBinding oBinding = new BasicHttpBinding { TransferMode = TransferMode.Streamed, MaxReceivedMessageSize = int.MaxValue };
            ChannelFactory<IVRSRepositoryService> oFactory = new ChannelFactory<IVRSRepositoryService>(oBinding, m_strUrl);
            SynchronizationContext oContext = SynchronizationContext.Current;
            SynchronizationContext.SetSynchronizationContext(null);
            try
            {
                RepositoryActionResult eResult = oAction(oFactory.CreateChannel());
                oFactory.Close();
                return eResult;
            }
            catch (Exception oEx)
            {
                oFactory.Abort();
                exMsg = oEx.Message;
                return RepositoryActionResult.ExceptionError;
            }
            finally
            {
                SynchronizationContext.SetSynchronizationContext(oContext);
            }
        }
    }
}
