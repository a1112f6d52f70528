/*
 * Runs a single WCF service object that stores, lists, serves and soft-deletes profile files
 * (.cps) and training-data files under a repository directory, and guards access with a password
 * file. GetFile, PutFile, DeleteFile, List and LastPublish each turn a client's relative path into
 * a full path and check it with IsInsideFolder before touching disk. Two static locks serialize
 * file access and log writes across the concurrent calls this one instance receives. PutFile
 * rewrites a per-scanner .publish control file, and LastPublish reads that file's write time back.
 * Each operation also raises a matching event through a Send helper so a host can watch activity.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;

namespace VRSRepositoryServer.Services
{
    /// <summary>
    /// Signature shared by every notification event the service raises; the args carry one
    /// descriptive string, often a virtual path.
    /// </summary>
    public delegate void VRSRepositoryServerEventHandler(object sender, VRSRepositoryServerEventArgs e);

    /// <summary>
    /// EventArgs for VRSRepositoryServer event notifications
    /// </summary>
    public class VRSRepositoryServerEventArgs : EventArgs
    {
        /// <summary>
        /// Set only through the constructor, so each event's text is fixed once raised.
        /// </summary>
        private string _Info;

        public string Info { get { return _Info; } }

        public VRSRepositoryServerEventArgs(string info)
        {
            _Info = info;
        }
    }

    /// <summary>
    /// One instance serves all clients and calls may run at the same time, so any shared state must
    /// go through the static locks below.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class VRSRepositoryService : IVRSRepositoryService
    {
        /// <summary>
        /// Guards file opens, writes, copies and deletes in the repository so concurrent requests
        /// don't interleave on the same files.
        /// </summary>
        private static readonly object _lockerFiles = new object();
        /// <summary>
        /// Separate from the file lock so log appends are serialized independently of file
        /// operations.
        /// </summary>
        private static readonly object _lockerLog = new object();

        private const string c_Profiles = @"";
        private const string c_APC = "APC";                   // Directory name for training files (call them APC since it's 2d6 apc).
        private const string c_PasswordFile = "VRSPassword.txt";              // filename of password for repository 
        private const string c_ServiceLog = "ServiceLog.txt";                 // filename of service log file. Logs our service errors.
        private const string c_ProfileExt = ".cps";                    // profile file extension
        /// <summary>
        /// Control file named after the scanner; its last write time is what LastPublish reports.
        /// </summary>
        private const string c_ControlExt = ".publish";                       // control file extension
        private const string c_DeletedProfileExt = ".deleted";                // deleted profile extension.

        /// <summary>
        /// Handlers run on the request's own thread, after the disk operation has finished, and an
        /// exception thrown by a handler propagates into that operation.
        /// </summary>
        public event VRSRepositoryServerEventHandler FileRequested;
        public event VRSRepositoryServerEventHandler FileUploaded;
        public event VRSRepositoryServerEventHandler FileDeleted;
        public event VRSRepositoryServerEventHandler PasswordQueried;
        public event VRSRepositoryServerEventHandler PasswordChecked;
        public event VRSRepositoryServerEventHandler PasswordChanged;
        public event VRSRepositoryServerEventHandler ProfileListQueried;
        public event VRSRepositoryServerEventHandler TrainingFileListQueried;
        public event VRSRepositoryServerEventHandler LastPublishTimeQueried;

        /// <summary>
        /// Selects how List filters files and how GetConciseFileName trims each name; numbering
        /// starts at 1.
        /// </summary>
        private enum RequestedDataType
        {
            Unknown = 1,
            TrainData,
            Profile,
            DeletedProfile
        }

        /// <summary>
        /// The password file and the log file sit in the repository root, which GetFile explicitly
        /// refuses to serve.
        /// </summary>
        private string PasswordFile { get { return Path.Combine(RepositoryDirectory, c_PasswordFile); } }

        private string ServiceLogFile { get { return Path.Combine(RepositoryDirectory, c_ServiceLog); } }

        private string ProfilesFolder { get { return Path.Combine(RepositoryDirectory, c_Profiles); } }

        /// <summary>
        /// Must be set by the host before any call; every derived path and the containment checks
        /// are built from it.
        /// </summary>
        public string RepositoryDirectory { get; set; }

        /// <summary>
        /// returns a stream containing the specified file from the repository.
        /// </summary>
        /// <param name="getFileInfo">
        /// path to the file to retrieve localted in the repository. Can be a ProfileName or TrainDataName
        /// </param>
        /// <returns>
        /// a stream containing contents of the specified file
        /// </returns>
        public Stream GetFile(StorageFileInfo getFileInfo)
        {
            string virtualPath = getFileInfo.VirtualPath;
            // Files live under a folder named by ScannerName, so the client's VirtualPath is
            // resolved relative to that scanner folder.
            string Profile = Path.Combine(ProfilesFolder, getFileInfo.ScannerName);

            // A profile request with no dot in the name gets .cps appended, so "alpha" becomes
            // "alpha.cps"; a name that already has a dot is used unchanged.
            if (virtualPath.LastIndexOf(".") < 0 && getFileInfo.Profile) virtualPath += c_ProfileExt;
            string filepath = Path.Combine(Profile, virtualPath);

            // Rejects paths that resolve outside the profiles area and also the password and log
            // files themselves, since IsInsideFolder treats an equal path as inside.
            if (!IsInsideFolder(filepath, ProfilesFolder) || IsInsideFolder(filepath, PasswordFile) || IsInsideFolder(filepath, ServiceLogFile))
            {
                Log($"GetFile rejected path {filepath} outside the repository.");
                return null;
            }

            if (!File.Exists(filepath))
            {
                Log($"GetFile could not find file {filepath}.");
                Log($"     getFileInfo - VirtualPath = {getFileInfo.VirtualPath}, ScannerName = {getFileInfo.ScannerName}, Profile = {getFileInfo.Profile}");
                return null;
            }

            // A failed open leaves fs null, so callers get null both for missing files and for
            // open errors.
            FileStream fs = null;
            try
            {
                // Only the open is locked; the caller reads the returned stream later, outside the
                // lock, and WCF owns disposing it.
                lock (_lockerFiles)
                {
                    fs = new FileStream(filepath, FileMode.Open, FileAccess.Read);
                }
                // Raised only after the open succeeds, with the path after any .cps was added.
                SendFileRequested(virtualPath);
            }
            catch (Exception e)
            {
                Log($"Exception in GetFile attempting to create file {filepath}.");
                Log($"Exception: {e.ToString()}");
            }

            return fs;
        }

        /// <summary>
        /// uploads the specified file to the repository. If the file located in the virtualPath contained
        /// in the message string already exists then the exisitng file is overwritten with the contents
        /// of the file stream contained in the message.
        /// </summary>
        /// <param name="msg">
        /// relative path to the file to be uploaded. Can be a path to a ProfileName or TrainDataName
        /// is specified. Otherwise, the file is written (or overwritten if it pre-exists) in the root
        /// folder of the repository.
        /// </param>
        public void PutFile(FileUploadMessage msg)
        {
            string virtualPath = Path.Combine(ProfilesFolder, msg.VirtualPath);
            string parentDir = Path.GetDirectoryName(virtualPath);
            // VirtualPath must have at least two segments split on the platform separator
            // (profile, then scanner); fewer throws IndexOutOfRangeException here, before the try,
            // so it is neither logged nor caught.
            string[] PathParts = msg.VirtualPath.Split(Path.DirectorySeparatorChar);
            string profile = PathParts[0];
            string scannerName = PathParts[1];
            string controlFile = string.Empty;

            controlFile = Path.Combine(ProfilesFolder, profile);
            // Builds profile\scanner\scanner.publish with a literal backslash, so "p\s\x.cps"
            // rewrites the control file p\s\s.publish.
            controlFile = $"{controlFile}\\{scannerName}\\{scannerName}{c_ControlExt}";

            try
            {
                // Both the upload target and the control file must resolve inside the profiles
                // folder; a rejected upload returns silently to the client.
                if (!IsInsideFolder(virtualPath, ProfilesFolder) || !IsInsideFolder(controlFile, ProfilesFolder))
                {
                    Log($"PutFile rejected path {msg.VirtualPath} outside the repository.");
                    return;
                }

                // Directory creation, the overwrite (FileMode.Create truncates an existing file)
                // and the control-file update happen as one locked step, so LastPublish never sees
                // a new timestamp before the data is written.
                lock (_lockerFiles)
                {
                    if (!Directory.Exists(parentDir))
                    {
                        Directory.CreateDirectory(parentDir);
                    }

                    using (FileStream fs = new FileStream(virtualPath, FileMode.Create))
                    {
                        msg.DataStream.CopyTo(fs);
                    }

                    // The file's content is just the local time text; only its write time is used
                    // elsewhere.
                    File.WriteAllText(controlFile, DateTime.Now.ToLongTimeString());
                }

                SendFileUploaded(virtualPath);
            }
            catch (Exception e)
            {
                Log($"Exception in PutFile attempting to upload file {msg.VirtualPath} to directory {parentDir}.");
                Log($"Exception: {e.ToString()}");
                // Unlike GetFile and LastPublish, upload failures are rethrown to the client after
                // logging.
                throw;
            }
        }

        /// <summary>
        /// delete a file from the repository. the contents of the file path indicated in msg
        /// are removed from the repository.
        /// </summary>
        /// <param name="deleteFileInfo">
        /// relative path to the ProfileName or TrainDataName to delete.
        /// </param>
        public void DeleteFile(StorageFileInfo deleteFileInfo)
        {
            string virtualPath = deleteFileInfo.VirtualPath;
            string Profile = Path.Combine(ProfilesFolder, deleteFileInfo.ScannerName);
            string filepath;

            // Anything from the first colon on is dropped, so "alpha.cps:extra" becomes
            // "alpha.cps".
            if (virtualPath.Contains(":"))
            {
                string[] splits = virtualPath.Split(":".ToCharArray());
                virtualPath = splits.Length > 0 ? splits[0] : string.Empty;
            }

            // Profiles resolve to scanner folder plus name (adding .cps when there is no dot);
            // training data resolves to the APC subfolder of the scanner folder.
            filepath = deleteFileInfo.Profile ? Path.Combine(Profile, virtualPath.LastIndexOf(".") < 0 ? virtualPath + c_ProfileExt : virtualPath) : Path.Combine(Path.Combine(Profile, c_APC), virtualPath);
            if (!IsInsideFolder(filepath, ProfilesFolder))
            {
                Log($"DeleteFile rejected path {filepath} outside the repository.");
                return;
            }
            // A missing file is ignored with no log entry and no event.
            if (File.Exists(filepath))
            {
                lock (_lockerFiles)
                {
                    // Training files are deleted outright; profiles are kept as a .deleted copy
                    // that List can return later.
                    if (!deleteFileInfo.Profile)
                    {
                        DeleteFile(filepath);
                    }
                    else
                    {
                        if (!string.IsNullOrEmpty(virtualPath))
                        {
                            string delFilename = string.Empty;
                            int extIndex = virtualPath.LastIndexOf(".");
                            // The deleted name replaces the extension, so "alpha.cps" becomes
                            // "alpha.deleted"; a name with no dot gets .cps and then .deleted
                            // appended.
                            if (extIndex < 0)
                            {
                                virtualPath += c_ProfileExt;
                                delFilename = virtualPath + c_DeletedProfileExt;
                            }
                            else
                            {
                                delFilename = virtualPath.Substring(0, extIndex) + c_DeletedProfileExt;
                            }
                            string delFilepath = Path.Combine(Profile, delFilename);
                            if (!IsInsideFolder(delFilepath, ProfilesFolder))
                            {
                                Log($"DeleteFile rejected path {delFilepath} outside the repository.");
                                return;
                            }
                            // Any earlier .deleted copy is removed first, then overwritten by the
                            // copy, and only then is the live profile removed, so the profile is
                            // never lost before its copy exists.
                            DeleteFile(delFilepath);
                            File.Copy(filepath, delFilepath, true);
                            DeleteFile(filepath);
                        }                       
                    }
                }
                // Reports the VirtualPath exactly as the client sent it, before the colon was
                // stripped or an extension added.
                SendFileDeleted(deleteFileInfo.VirtualPath);
            }
        }

        /// <summary>
        /// returns a list of StorageFileInfo objects with the metadata for the files located in
        /// the virtualPath indicated in message.
        /// for each file in the list the following metadata is returned:
        /// 
        ///     .Size: size in bytes of the file refernced by .VirtualPath
        ///     .VirtualPath: virtual path of the file as it resides in the repository.
        /// </summary>
        /// <param name="virtualPath">
        /// relative path to the directory under the repository root directory to list files from. if not
        /// specified, or it is an empty string, then files are listed from the root directory of the
        /// repository.
        /// </param>
        /// <returns>
        /// returns an array of StorageFileInfo objects.
        /// </returns>
        public StorageFileInfo[] List(string virtualPath)
        {
            string path = RepositoryDirectory;
            string scannerName = string.Empty;
            StorageFileInfo[] info = null;
            RequestedDataType reqDataType = RequestedDataType.Unknown;

            // An empty or null path lists the whole repository tree; otherwise the path selects a
            // folder, and a trailing .deleted (any case) switches to listing deleted profiles of
            // the folder named before it.
            if (!string.IsNullOrEmpty(virtualPath))
            {
                if(virtualPath.EndsWith(c_DeletedProfileExt, StringComparison.OrdinalIgnoreCase))
                {
                    int i = virtualPath.LastIndexOf(c_DeletedProfileExt, StringComparison.OrdinalIgnoreCase);
                    string dvPath = virtualPath.Substring(0, i);
                    path = Path.Combine(RepositoryDirectory, dvPath);
                    reqDataType = RequestedDataType.DeletedProfile;
                    scannerName = dvPath;
                }
                else
                {
                    path = Path.Combine(RepositoryDirectory, virtualPath);
                    scannerName = virtualPath;
                }

                // Only client-supplied paths are checked; a rejected path yields an empty array
                // rather than null.
                if (!IsInsideFolder(path, RepositoryDirectory))
                {
                    Log($"List rejected path {virtualPath} outside the repository.");
                    return new StorageFileInfo[0];
                }
            }

            var dir = new DirectoryInfo(path);
            FileInfo[] files = null;
            bool profile = false;
            // A missing folder is created, so listing an unknown scanner creates its folder and
            // returns an empty array.
            if (!dir.Exists) dir.Create();
            // Branch order matters: a path containing APC (case-sensitive) is treated as training
            // data even if it also ended in .deleted, and its files are gathered from all
            // subfolders.
            if (string.IsNullOrEmpty(virtualPath))
            {
                files = dir.GetFiles("*.*", SearchOption.AllDirectories);
            }
            else if (virtualPath.Contains(c_APC))
            {
                // Training and profile listings raise their own events; the whole-repository
                // listing raises none.
                SendTrainingFileListQueried("");
                files = dir.GetFiles("*.*", SearchOption.AllDirectories);
                reqDataType = RequestedDataType.TrainData;
            }
            else
            {
                // Profile listings look only at the top folder, using *.deleted for deleted
                // profiles and *.cps otherwise.
                SendProfileListQueried(reqDataType == RequestedDataType.DeletedProfile ? "Deleted profiles" : "");
                string Mask = "";
                if(reqDataType == RequestedDataType.DeletedProfile)
                {
                    Mask = $"*{c_DeletedProfileExt}";
                }
                else
                {
                    Mask = $"*{c_ProfileExt}";
                    reqDataType = RequestedDataType.Profile;
                }
                profile = reqDataType == RequestedDataType.Profile || reqDataType == RequestedDataType.DeletedProfile;
                files = dir.GetFiles(Mask, SearchOption.TopDirectoryOnly);
            }

            // Only the projection, which reads each file's length and trims its name, runs under
            // the file lock; enumeration above does not.
            lock (_lockerFiles)
            {
                info = files.Select(f =>
                         new StorageFileInfo {
                             Size = f.Length,
                             VirtualPath = GetConciseFileName(f, scannerName, reqDataType),
                             ScannerName = scannerName,
                             Profile = profile
                                }
                               ).ToArray();
            }

            return info;
        }

        /// <summary>
        /// Returns the time the scanner.publish file for the specified scanner was last updated. 
        /// Returns DateTime.MinValue if the scanner is not found.
        /// </summary>
        /// <param name="scannerName"></param>
        /// <returns></returns>
        public DateTime LastPublish(string scannerName)
        {
            DateTime lastPublish = DateTime.MinValue;
            // Expects "profile<separator>scanner"; fewer than two segments throws
            // IndexOutOfRangeException outside the try.
            string[] PathParts = scannerName.Split(Path.DirectorySeparatorChar);
            string profile = PathParts[0];
            string scanner = PathParts[1];
            string file = Path.Combine(ProfilesFolder, profile);
            file = $"{file}\\{scanner}\\{scanner}{c_ControlExt}";
            try
            {
                // A path outside the profiles folder or a missing control file leaves the
                // DateTime.MinValue result and raises no event.
                if(IsInsideFolder(file, ProfilesFolder) && File.Exists(file))
                {
                    lock (_lockerFiles)
                    {
                        FileInfo fi = new FileInfo(file);
                        lastPublish = fi.LastWriteTime;
                    }
                    SendLastPublishTimeQueried(scannerName);
                }
            }
            catch(Exception e)
            {
                Log($"Exception in LastPublish attempting to access control file {file} for scanner {scannerName}.");
                Log($"Exception: {e.ToString()}");
            }      
            // Errors during the lookup are logged and also produce DateTime.MinValue.
            return lastPublish;
        }

        /// <summary>
        /// adds the message string to the service log file.
        /// </summary>
        /// <param name="msg">
        /// the message string to log to the service log file.
        /// </param>
        private void Log(string msg)
        {
            try
            {
                if (!string.IsNullOrEmpty(msg))
                {
                    string filepath = ServiceLogFile;
                    // Each message opens, appends to and closes the log file, creating it on first
                    // use.
                    lock (_lockerLog)
                    {
                        // Every failure here is swallowed, so logging can never break the
                        // operation that called it.
                        using (StreamWriter sw = File.Exists(filepath) ? File.AppendText(filepath) : File.CreateText(filepath))
                        {
                            sw.WriteLine(msg);
                            sw.Flush();
                            sw.Close();
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Compares fully resolved paths, so ".." segments are collapsed before the prefix test.
        /// </summary>
        private static bool IsInsideFolder(string path, string baseFolder)
        {
            try
            {
                char[] separators = { Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar };
                // Trailing separators are trimmed so "repo/" and "repo" compare equal; an empty
                // base folder resolves to the current directory.
                string root = Path.GetFullPath(string.IsNullOrEmpty(baseFolder) ? "." : baseFolder).TrimEnd(separators);
                string full = Path.GetFullPath(path).TrimEnd(separators);
                // Matching the root plus a separator stops a sibling such as "/data/repo2/x" from
                // passing as inside "/data/repo"; the comparison ignores case.
                return full.Equals(root, StringComparison.OrdinalIgnoreCase)
                    || full.StartsWith(root + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase);
            }
            catch (Exception)
            {
                // Paths that cannot be resolved, such as ones with invalid characters, count as
                // outside.
                return false;
            }
        }

        /// <summary>
        /// Turns a full file name into the name relative to the scanner folder, trimming the
        /// extension for profile listings.
        /// </summary>
        private string GetConciseFileName(FileInfo f, string scanner, RequestedDataType requestedType)
        {
            int start = 0;
            int end = 0;
            string fullname = f.FullName;
            string projectFolder = Path.Combine(ProfilesFolder, scanner);

            if (requestedType == RequestedDataType.Profile)
            {
                // Skips the folder plus one separator; for ".../scan/alpha.cps" the result is
                // "alpha", and Substring's second argument is a length, not an end index.
                start = fullname.IndexOf(projectFolder) + projectFolder.Length + 1;
                end = fullname.Length - start - c_ProfileExt.Length;
            }
            else if (requestedType == RequestedDataType.DeletedProfile)
            {
                start = fullname.IndexOf(projectFolder) + projectFolder.Length + 1;
                end = fullname.Length - start - c_DeletedProfileExt.Length;
            }
            else if(requestedType == RequestedDataType.TrainData || requestedType == RequestedDataType.Unknown)
            {
                // Training and whole-repository listings keep the extension and any subfolders, so
                // ".../scan/APC/run1.dat" yields "APC/run1.dat".
                string profilePath = projectFolder;
                start = fullname.IndexOf(profilePath) + profilePath.Length + 1;
                end = fullname.Length - start;
            }
            return fullname.Substring(start, end);
        }

        /// <summary>
        /// Checks to see if Repository is protected by password
        /// </summary>
        /// <returns></returns>
        public bool IsPasswordProtected()
        {
            Log("IsPasswordProtected Entry.");
            try
            {
                SendPasswordQueried("");
                // Protection is decided only by whether the password file exists, not by its
                // content.
                if (File.Exists(PasswordFile))
                {                    
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception Ex)
            {
                Log("Exception in IsPasswordProtected: " + Ex.Message);
                return false;
            }
            finally
            {
                Log("IsPasswordProtected Exit");
            }
        }

        /// <summary>
        /// Sets password for repsository
        /// </summary>
        /// <param name="Password"></param>
        /// <returns></returns>
        public bool SetPassword(string Password)
        {
            try
            {
                Log("SetPassword Entry.");

                //Zero out old password file if it exists.
                File.Delete(PasswordFile);

                //Write a new password file.
                string plainPassword = decrypt(Password);
                // A client string whose decoded form is empty leaves no password file, which makes
                // the repository unprotected; because the old file is deleted first, any exception
                // after that point also leaves it unprotected.
                if (plainPassword != null && plainPassword.Length > 0)
                {
                    using (StreamWriter sw = File.CreateText(PasswordFile))
                    {
                        // Stores the encoded string exactly as received; CheckPassword decodes
                        // both sides before comparing.
                        sw.WriteLine(Password);
                        sw.Flush();
                        sw.Close();
                    }                   
                }
                else
                {
                    //Repository becomes unprotected.
                    //since we already deleted the old password file we're done.
                }

                SendPasswordChanged("");
                return true;
            }
            catch (Exception Ex)
            {
                Log("Exception occurred in SetPassword: " + Ex.Message);
                return false;
            }
            finally
            {
                Log("SetPassword Exit");
            }
        }

        /// <summary>
        /// Checks password for repository
        /// </summary>
        /// <param name="Password"></param>
        /// <returns></returns>
        public string CheckPassword(string Password)
        {
            try
            {
                // The result is the text "true" or "false", not a bool, as the contract declares.
                string RetVal = "false";

                Log("CheckPassword Entry.");
                SendPasswordChecked("");
                // A non-empty offer requires the password file; File.OpenText throws when it is
                // missing and the catch returns "false".
                if (Password != null && Password.Length > 0)
                {
                    //non-empty password offered.
                    using (StreamReader sr = File.OpenText(PasswordFile))
                    {
                        if (sr != null)
                        {
                            //read password from file and then close it
                            string PwdFile = sr.ReadLine();
                            sr.Close();

                            // Both sides are decoded, so two different encodings of the same plain
                            // text match; string.Compare here is culture-sensitive.
                            string storedPlain = decrypt(PwdFile);
                            string offeredPlain = decrypt(Password);

                            if ((PwdFile == null || PwdFile.Length == 0) && (Password == null || Password.Length == 0)) 
                            {
                                //both empty. means repository is unprotected.
                                RetVal = "true";
                            }
                            else if (PwdFile != null && PwdFile.Length > 0 && (Password == null || Password.Length == 0)) 
                            {
                                //PwdFile not empty but password is. return false
                                RetVal = "false";
                            }
                            else if ((PwdFile == null || PwdFile.Length == 0) && Password != null && Password.Length > 0) 
                            {
                                //PwdFile empty but password is not. return false
                                RetVal = "false";
                            }
                            else if (string.Compare(storedPlain, offeredPlain) == 0) 
                            {
                                //passwords match.
                                RetVal = "true";
                            }
                        }
                        else
                        {
                            RetVal = "false";
                        }
                    }
                }
                else if (!File.Exists(PasswordFile))
                {
                    // An empty or null offer succeeds only when no password file exists.
                    RetVal = "true";
                }

                return RetVal;
            }
            catch (Exception Ex)
            {
                Log("Exception occurred in CheckPassword " + Ex.Message);
                return "false";
            }
            finally
            {
                Log("CheckPassword Exit.");
            }
        }

        /// <summary>
        /// Decrypt a string encrypted by Repository Manager.
        /// </summary>
        /// <param name="pwd"></param>
        /// <returns></returns>
        private string decrypt(string pwd)
        {
            string plainString = string.Empty;
            // Strings shorter than three characters, or whose header does not match, are returned
            // unchanged, so plain text passes through as is.
            if (pwd.Length >= 3)
            {
                ushort hash = (ushort)(pwd[0] - 32);
                char hash2 = (char)(pwd[1] - 32);
                int strSize = pwd.Length - 3;
                // The first two characters each encode, as their code minus 32, the length of the
                // string minus three; a length-6 string needs both to be code 35.
                if (hash == strSize && hash2 == strSize)
                {
                    string workString = pwd.Substring(2);
                    // The character at the middle of the remaining text is the key and is not part
                    // of the output; with 4 remaining characters the key is at index 1 and indices
                    // 0, 2 and 3 are decoded.
                    int strCntr = (workString.Length - 1) / 2;
                    char xorChar = workString[strCntr];
                    for (int i = 0; i < strCntr; ++i)
                    {
                        // Each character is shifted down by the key's code, and a character below
                        // the key wraps around from the top of the char range.
                        if (workString[i] < xorChar)
                            plainString += (char)(65535 - (xorChar - workString[i]));
                        else
                            plainString += (char)(workString[i] - xorChar);
                    }
                    for (int i = strCntr + 1; i < workString.Length; ++i)
                    {
                        if (workString[i] < xorChar)
                            plainString += (char)(65535 - (xorChar - workString[i]));
                        else
                            plainString += (char)(workString[i] - xorChar);
                    }
                }
                else
                {
                    plainString = pwd;
                }
            }
            else
            {
                plainString = pwd;
            }
            return plainString;
        }

        /// <summary>
        /// Deletes a file - for real.
        /// </summary>
        /// <param name="strFilePath"></param>
        private void DeleteFile(string strFilePath)
        {
            if (File.Exists(strFilePath))
            {
                // Clears the read-only flag first, because File.Delete fails on read-only files; a
                // missing file is skipped.
                FileAttributes attributes = File.GetAttributes(strFilePath);
                File.SetAttributes(strFilePath, attributes & ~FileAttributes.ReadOnly);
                File.Delete(strFilePath);
            }
        }

        /// <summary>
        /// Each Send helper raises its event only when a handler is attached, passing this service
        /// as the sender.
        /// </summary>
        protected void SendFileRequested(string vPath)
        {
            if (FileRequested != null)
            {
                FileRequested.Invoke(this, new VRSRepositoryServerEventArgs(vPath));
            }
        }

        protected void SendFileUploaded(string vPath)
        {
            if (FileUploaded != null)
            {
                FileUploaded.Invoke(this, new VRSRepositoryServerEventArgs(vPath));
            }
        }

        protected void SendFileDeleted(string vPath)
        {
            if (FileDeleted != null)
            {
                FileDeleted.Invoke(this, new VRSRepositoryServerEventArgs(vPath));
            }
        }

        protected void SendPasswordQueried(string info)
        {
            if (PasswordQueried != null)
            {
                PasswordQueried.Invoke(this, new VRSRepositoryServerEventArgs(info));
            }
        }

        protected void SendPasswordChecked(string info)
        {
            if (PasswordChecked != null)
            {
                PasswordChecked.Invoke(this, new VRSRepositoryServerEventArgs(info));
            }
        }

        protected void SendPasswordChanged(string info)
        {
            if (PasswordChanged != null)
            {
                PasswordChanged.Invoke(this, new VRSRepositoryServerEventArgs(info));
            }
        }

        protected void SendProfileListQueried(string info)
        {
            if (ProfileListQueried != null)
            {
                ProfileListQueried.Invoke(this, new VRSRepositoryServerEventArgs(info));
            }
        }

        protected void SendTrainingFileListQueried(string info)
        {
            if (TrainingFileListQueried != null)
            {
                TrainingFileListQueried.Invoke(this, new VRSRepositoryServerEventArgs(info));
            }
        }

        protected void SendLastPublishTimeQueried(string info)
        {
            if (LastPublishTimeQueried != null)
            {
                LastPublishTimeQueried.Invoke(this, new VRSRepositoryServerEventArgs(info));
            }
        }
    }

    /// <summary>
    /// Copies a stream in fixed 2048-byte chunks until Read returns 0, writing only the bytes
    /// actually read each time.
    /// </summary>
    public static class StreamExtensions
    {
        public static void CopyTo(this Stream input, Stream output)
        {
            byte[] buffer = new byte[2048];
            int bytesRead;
            while ((bytesRead = input.Read(buffer, 0, 2048)) > 0)
            {
                output.Write(buffer, 0, bytesRead);
            }
        }
    }

    /// <summary>
    /// The path travels as a SOAP header that the receiver must understand, leaving the stream as
    /// the message body so uploads can be streamed.
    /// </summary>
    [MessageContract]
    public class FileUploadMessage
    {
        [MessageHeader(MustUnderstand = true)]
        public string VirtualPath { get; set; }
        [MessageBodyMember(Order = 1)]
        public Stream DataStream { get; set; }
    }

    /// <summary>
    /// The same shape is used both in requests and in List results; Profile selects .cps profiles
    /// over APC training data, and ScannerName selects the folder.
    /// </summary>
    [Serializable]
    public class StorageFileInfo
    {
        public string VirtualPath { get; set; }
        public Int64 Size { get; set; }
        public string ScannerName { get; set; }
        public bool Profile { get; set; }
    }

    /// <summary>
    /// WCF contract that clients call; the service class above implements every operation.
    /// </summary>
    [ServiceContract]
    public interface IVRSRepositoryService
    {
        [OperationContract]
        Stream GetFile(StorageFileInfo getFileInfo);

        [OperationContract]
        void PutFile(FileUploadMessage msg);

        [OperationContract]
        void DeleteFile(StorageFileInfo deleteFileInfo);

        [OperationContract]
        StorageFileInfo[] List(string virtualPath);

        [OperationContract]
        bool IsPasswordProtected();

        [OperationContract]
        bool SetPassword(string password);

        [OperationContract]    
        string CheckPassword(string password);

        [OperationContract]
        DateTime LastPublish(string scannerName);
    }
}
