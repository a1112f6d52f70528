// Example host of the scan source (024): does the capture scan module's part for one station. It selects
// the scan source named first, with its last used profile, brings VRS's active profile in step and listens
// for VRS changing it; then runs the command given and prints the source's state. Its VRS folder is its own
// folder (VRSInfo.dll). Stations share profiles through the server folder (GALTARIX_SERVER_PATH); each has
// its own local folder (GALTARIX_LOCAL_PATH). send and receive do the remote-site synchronisation's part.
using System;
using System.IO;
using Microsoft.Win32;
using Galtarix.AC_ASBU;
using Galtarix.ASBU.Configuration;
using Galtarix.AscentCapture.ScanSource;

namespace ScanHost
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.WriteLine("Usage: ScanHost <source> [load | save | delete | addscanner | share | revert | watch | send <folder> | receive <folder>]");
                return 1;
            }
            SeedVRSRegistry();
            // The server folder as an installation lays it out.
            Directory.CreateDirectory(Path.Combine(AscentInfo.ServerPath, "SharedScannerProfiles"));
            IScanSource oSource = Open(args[0]);
            try
            {
                string strCommand = args.Length > 1 ? args[1] : "";
                string strFolderName = FileNameConverter.ValidName(oSource.SourceName);
                switch (strCommand)
                {
                    case "load":
                        Console.WriteLine("Loaded: {0}", oSource.ShowLoadProfileDialog());
                        LoadVRSProfile(oSource);
                        break;
                    case "save":
                        if (oSource.ShowSaveProfileDialog())
                        {
                            // The scan module writes its scan settings to the profile.
                            File.WriteAllText(oSource.ScanProfilePath, "[Scan]\r\nSource=" + oSource.SourceName + "\r\nSaved=" + DateTime.UtcNow.ToString("u") + "\r\n");
                            Console.WriteLine("Saved {0}", oSource.ScanProfilePath);
                        }
                        break;
                    case "delete":
                        Console.WriteLine("Deleted: {0}", oSource.ShowDeleteProfileDialog());
                        break;
                    case "addscanner":
                        Console.WriteLine("Add scanner available: {0}", oSource.AddScannerDialogAvailable());
                        Console.WriteLine("Scanner added: {0}", oSource.ShowAddScannerDialog());
                        break;
                    case "share":
                        Console.WriteLine("Shared: {0}", oSource.SaveProfilesAsShared());
                        break;
                    case "revert":
                        Console.WriteLine("Reverted: {0}", oSource.RevertToSharedProfiles());
                        break;
                    case "watch":
                        Console.WriteLine("Listening for VRS profile changes; Enter stops.");
                        Console.ReadLine();
                        break;
                    case "send":
                        Console.WriteLine("Sent: {0}", oSource.CopySharedProfileFolders(args[2]));
                        oSource.SetProfileFolderTransferDateTime(strFolderName, DateTime.UtcNow.ToString("u"));
                        Console.WriteLine("Modified {0}, transferred {1}", oSource.GetProfileFolderModifiedDateTime(strFolderName), oSource.GetProfileFolderTransferDateTime(strFolderName));
                        break;
                    case "receive":
                        Console.WriteLine("Received: {0}", oSource.UpdateFromRemote(args[2]));
                        Console.WriteLine("Modified {0}", oSource.GetProfileFolderModifiedDateTime(strFolderName));
                        break;
                }
                Console.WriteLine("Source {0}: shared {1}, modified {2}, shared profiles exist {3}", oSource.SourceName, oSource.SourceProfilesAreShared, oSource.SourceIsModified, oSource.SharedProfilesExist());
                Console.WriteLine("Profile: {0} ({1})", oSource.ProfileName, oSource.ScanProfilePath);
                Console.WriteLine("Profiles: {0}", string.Join(", ", oSource.GetAvailableProfiles()));
            }
            finally
            {
                oSource.Dispose();
            }
            return 0;
        }

        /// <summary>
        /// A scan source as the scan module selects it.
        /// </summary>
        public static IScanSource Open(string strSource)
        {
            IScanSource oSource = new ScanSource();
            oSource.SetVRSLocation(AppDomain.CurrentDomain.BaseDirectory);
            oSource.SourceName = strSource;
            oSource.ProfileName = oSource.GetDefaultProfile();
            LoadVRSProfile(oSource);
            oSource.ConnectVRSProfileNotify();
            return oSource;
        }

        /// <summary>
        /// Makes the selected profile VRS's active one, when it has one and VRS has another.
        /// </summary>
        public static void LoadVRSProfile(IScanSource oSource)
        {
            if (oSource.ValidProfileFileExists() && oSource.VRSProfileNeedsToBeLoaded())
            {
                Console.WriteLine("VRS profile set: {0}", oSource.SetVRSProfile());
            }
        }

        /// <summary>
        /// VRS's active profile as an installed VRS leaves it: a profile folder and no active profile.
        /// </summary>
        public static void SeedVRSRegistry()
        {
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(@"Software\Galtarix\Condor"))
            {
                if (oKey.GetValue("Path") == null)
                {
                    string strFolder = Path.Combine(AscentInfo.LocalPath, "VRS Profiles");
                    Directory.CreateDirectory(strFolder);
                    oKey.SetValue("Path", strFolder);
                }
            }
            using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(@"Software\Galtarix\Condor\1.0\Settings"))
            {
                if (oKey.GetValue("Active profile name") == null)
                {
                    oKey.SetValue("Active profile name", "");
                }
            }
        }
    }
}
