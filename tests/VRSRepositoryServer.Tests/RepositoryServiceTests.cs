/*
 * Starts the repository service the way the server program does, on a fresh temporary directory
 * and loopback port per test. The tests call it through a WCF channel built with the program's
 * binding. Put and Get wrap the upload and download messages, and paths are joined with the
 * platform's directory separator. The tests cover upload and download, listing of profiles and
 * training files, deletion with a .deleted mark for profiles, last-publish times, the password,
 * and the refusal of paths that climb out of the repository. Dispose aborts the client factory,
 * closes the host and deletes the directory.
 */
using System;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Text;
using VRSRepositoryServer.Services;
using Xunit;

namespace VRSRepositoryServer.Tests
{
    /// <summary>
    /// The repository service as its start hosts it, reached by a WCF client on loopback.
    /// </summary>
    public class RepositoryServiceTests : IDisposable
    {
        /// <summary>
        /// Interlocked.Increment gives each test instance its own port, from 18734 upward, so one
        /// test's host never reuses the port of an earlier one.
        /// </summary>
        private static int sm_nPort = 18733;
        private readonly string m_strRepository = Path.Combine(Path.GetTempPath(), "vrsrepo-" + Guid.NewGuid().ToString("N"));
        private readonly VRSRepositoryService m_service;
        private readonly ServiceHost m_host;
        private readonly ChannelFactory<IVRSRepositoryService> m_factory;
        private readonly IVRSRepositoryService m_client;

        public RepositoryServiceTests()
        {
            Directory.CreateDirectory(m_strRepository);
            string url = $"http://localhost:{System.Threading.Interlocked.Increment(ref sm_nPort)}/VRSRepositoryService";
            m_service = new VRSRepositoryService { RepositoryDirectory = m_strRepository };
            m_host = Program.CreateHost(m_service, url);
            m_host.Open();
            m_factory = new ChannelFactory<IVRSRepositoryService>(Program.CreateBinding(), url);
            m_client = m_factory.CreateChannel();
        }

        public void Dispose()
        {
            // Abort does not throw on a faulted factory, as Close can after a call that failed, so
            // the host is still closed and the directory deleted.
            m_factory.Abort();
            m_host.Close();
            Directory.Delete(m_strRepository, true);
        }

        private static string VPath(params string[] parts) => string.Join(Path.DirectorySeparatorChar.ToString(), parts);

        private void Put(string virtualPath, string content)
        {
            m_client.PutFile(new FileUploadMessage { VirtualPath = virtualPath, DataStream = new MemoryStream(Encoding.UTF8.GetBytes(content)) });
        }

        private string Get(string scanner, string name, bool profile)
        {
            // A profile is asked for by scanner path and bare name. With Profile true the service
            // returns the .cps file, as the first test shows.
            using (StreamReader reader = new StreamReader(m_client.GetFile(new StorageFileInfo { ScannerName = scanner, VirtualPath = name, Profile = profile })))
            {
                return reader.ReadToEnd();
            }
        }

        [Fact]
        public void PutFileStoresTheProfileAndGetFileReturnsIt()
        {
            string uploaded = null;
            // The FileUploaded event reports the stored path, which ends in the uploaded file
            // name.
            m_service.FileUploaded += (s, e) => uploaded = e.Info;

            Put(VPath("Top", "Scan1", "Front.cps"), "front settings");

            Assert.Equal("front settings", Get(VPath("Top", "Scan1"), "Front", true));
            Assert.EndsWith("Front.cps", uploaded);

            // An upload that cannot be written fails at the client too.
            Directory.CreateDirectory(Path.Combine(m_strRepository, "Top", "Scan1", "Back.cps"));
            // A directory with the file's name stops the write, and the failure reaches the client
            // as an exception.
            Assert.ThrowsAny<Exception>(() => Put(VPath("Top", "Scan1", "Back.cps"), "back settings"));
        }

        [Fact]
        public void GetFileOfAMissingProfileFails()
        {
            Assert.ThrowsAny<Exception>(() => Get(VPath("Top", "Scan1"), "Nothing", true));
        }

        [Fact]
        public void ListGivesProfilesAndTrainingFiles()
        {
            Put(VPath("Top", "Scan1", "Front.cps"), "1234");
            Put(VPath("Top", "Scan1", "Back.cps"), "12");
            Put(VPath("Top", "Scan1", "APC", "t1.dat"), "ab");

            // Listing the scanner path gives profiles named without extension, with Profile true.
            // Listing its APC folder gives training files with their extension, with Profile
            // false. Size is the byte count: 4 for "1234".
            StorageFileInfo[] profiles = m_client.List(VPath("Top", "Scan1"));
            StorageFileInfo[] training = m_client.List(VPath("Top", "Scan1", "APC"));

            Assert.Equal(new[] { "Back", "Front" }, profiles.Select(p => p.VirtualPath).OrderBy(n => n));
            Assert.All(profiles, p => Assert.True(p.Profile));
            Assert.Equal(4, profiles.Single(p => p.VirtualPath == "Front").Size);
            Assert.Equal("t1.dat", training.Single().VirtualPath);
            Assert.False(training.Single().Profile);
            // The repository root lists every file under its path in the repository.
            Assert.Contains(VPath("Top", "Scan1", "APC", "t1.dat"), m_client.List("").Select(p => p.VirtualPath));
        }

        [Fact]
        public void ListOfAnEmptyRepositoryIsEmpty()
        {
            Assert.Empty(m_client.List(VPath("Top", "Scan1")));
            Assert.Empty(m_client.List(VPath("Top", "Scan1") + ".deleted"));
        }

        [Fact]
        public void DeleteFileLeavesTheDeletedMarkAndListsIt()
        {
            Put(VPath("Top", "Scan1", "Front.cps"), "old");
            Put(VPath("Top", "Scan1", "Front.cps"), "new");

            // Two uploads of one profile leave the last content. Deleting it renames the file to
            // Front.deleted, which is listed under the scanner path plus .deleted.
            m_client.DeleteFile(new StorageFileInfo { ScannerName = VPath("Top", "Scan1"), VirtualPath = "Front.cps", Profile = true });

            Assert.Empty(m_client.List(VPath("Top", "Scan1")));
            StorageFileInfo deleted = m_client.List(VPath("Top", "Scan1") + ".deleted").Single();
            Assert.Equal("Front", deleted.VirtualPath);
            Assert.Equal("new", File.ReadAllText(Path.Combine(m_strRepository, "Top", "Scan1", "Front.deleted")));
        }

        [Fact]
        public void DeleteFileOfTrainingDataRemovesIt()
        {
            Put(VPath("Top", "Scan1", "APC", "t1.dat"), "ab");

            // Training files are removed outright, leaving no .deleted file anywhere in the
            // repository.
            m_client.DeleteFile(new StorageFileInfo { ScannerName = VPath("Top", "Scan1"), VirtualPath = "t1.dat", Profile = false });

            Assert.Empty(m_client.List(VPath("Top", "Scan1", "APC")));
            Assert.Empty(Directory.GetFiles(m_strRepository, "*.deleted", SearchOption.AllDirectories));
        }

        [Fact]
        public void LastPublishIsTheTimeOfTheLastUpload()
        {
            // A scanner with no uploads reports DateTime.MinValue. After one upload, the time
            // falls within two seconds either side of the call.
            Assert.Equal(DateTime.MinValue, m_client.LastPublish(VPath("Top", "Scan1")));

            DateTime before = DateTime.Now.AddSeconds(-2);
            Put(VPath("Top", "Scan1", "Front.cps"), "x");

            DateTime published = m_client.LastPublish(VPath("Top", "Scan1"));
            Assert.InRange(published, before, DateTime.Now.AddSeconds(2));
        }

        [Fact]
        public void PasswordIsSetCheckedAndRemoved()
        {
            Assert.False(m_client.IsPasswordProtected());
            // CheckPassword answers with the strings "true" and "false"; without a password only
            // the empty string passes.
            Assert.Equal("true", m_client.CheckPassword(""));
            Assert.Equal("false", m_client.CheckPassword("secret"));

            Assert.True(m_client.SetPassword("secret"));

            Assert.True(m_client.IsPasswordProtected());
            Assert.Equal("true", m_client.CheckPassword("secret"));
            Assert.Equal("false", m_client.CheckPassword("wrong"));
            Assert.Equal("false", m_client.CheckPassword(""));

            // Setting the empty password removes the protection.
            Assert.True(m_client.SetPassword(""));
            Assert.False(m_client.IsPasswordProtected());
        }

        [Fact]
        public void PathsOutsideTheRepositoryAreRejected()
        {
            // A path starting with .. is not written beside the repository and lists nothing, and
            // the refusal is logged in the repository's ServiceLog.txt.
            Put(VPath("..", "Scan1", "Front.cps"), "x");

            Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(m_strRepository), "Scan1", "Front.cps")));
            Assert.Empty(m_client.List(".."));
            Assert.Contains("outside the repository", File.ReadAllText(Path.Combine(m_strRepository, "ServiceLog.txt")));
        }
    }
}
