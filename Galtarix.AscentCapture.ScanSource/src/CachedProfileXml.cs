/*
 * Keeps an in-memory copy of a profile XML file as serialized text and deserializes that copy
 * instead of the file while neither the file's last write time nor the requested sharing flag has
 * changed. Read asks IsChanged first. On a miss it loads the file unless sharing is disabled or
 * the file is absent, reserializes the object as indented UTF-8 XML, and stores the text, the file
 * timestamp and the flag together under a write lock. CachedContents hands the text out under a
 * read lock.
 */
using System;
using System.IO;
using System.Text;
using System.Threading;
using System.Xml;
using System.Xml.Serialization;

namespace Galtarix.AscentCapture.ScanSource
{
    // Added for in-memory caching of Profile.xml file content for Performance Improvements
    internal class CachedProfileXml
    {
        private readonly string m_strFilePath;
        private string m_strCachedContents;
        /// <summary>
        /// Ticks of the file's last write time when the cache was filled. This is zero when the
        /// file was absent, so a missing file counts as unchanged until it appears.
        /// </summary>
        private long m_lFileTimeTicks;
        /// <summary>
        /// The flag value the cached text was built for. Requesting a different value forces a
        /// rebuild.
        /// </summary>
        private int m_nDisableSharingProfiles;
        private readonly ReaderWriterLockSlim m_oDataLock = new ReaderWriterLockSlim();

        internal CachedProfileXml(string strFilePath)
        {
            m_strFilePath = strFilePath;
        }


        ~CachedProfileXml()
        {
            if (m_oDataLock != null)
                m_oDataLock.Dispose();
        }

        public string CachedContents
        {
            get
            {
                m_oDataLock.EnterReadLock();
                try
                {
                    return (string)m_strCachedContents.Clone();
                }
                finally
                {
                    m_oDataLock.ExitReadLock();
                }
            }
        }

        public SharedProfileFolders Read(int nDisableSharingProfiles)
        {
            var oSerializer = new XmlSerializer(typeof(SharedProfileFolders));
            string strContents;
            // On a cache hit the cached string is deserialized, so each caller gets its own
            // object.
            if (!IsChanged(nDisableSharingProfiles))
            {
                using (var oStringReader = new StringReader(CachedContents))
                    return (SharedProfileFolders)oSerializer.Deserialize(oStringReader);
            }

            var oSharedProfileFolder = new SharedProfileFolders { DisableSharingProfiles = nDisableSharingProfiles };
            long lTicks = 0;
            // With the flag at 1 the file is not read, and the cache holds an otherwise empty
            // object carrying only the flag.
            if (oSharedProfileFolder.DisableSharingProfiles != 1 && File.Exists(m_strFilePath))
            {
                using (var oStreamReader = new StreamReader(m_strFilePath, new UTF8Encoding()))
                {
                    oSharedProfileFolder = (SharedProfileFolders)oSerializer.Deserialize(oStreamReader);
                    // The caller's flag replaces whatever value the file stored.
                    oSharedProfileFolder.DisableSharingProfiles = nDisableSharingProfiles;
                }
            }

            // The object is reserialized rather than the raw file text copied, so the cache
            // reflects the applied flag and the default object.
            using (var oMemoryStream = new MemoryStream())
            {
                using (var oXmlTextWriter = new XmlTextWriter(oMemoryStream, new UTF8Encoding()))
                {
                    oXmlTextWriter.Formatting = Formatting.Indented;
                    oSerializer.Serialize(oXmlTextWriter, oSharedProfileFolder);
                    strContents = Encoding.UTF8.GetString(oMemoryStream.ToArray());
                }
            }

            m_oDataLock.EnterWriteLock();
            try
            {
                m_strCachedContents = strContents;
                // Contents, timestamp and flag change under one write lock, so readers never see a
                // mismatched set.
                lTicks = SafeGetLastFileTime().Ticks;
                Interlocked.Exchange(ref m_lFileTimeTicks, lTicks);
                m_nDisableSharingProfiles = nDisableSharingProfiles;
                return oSharedProfileFolder;
            }
            finally
            {
                m_oDataLock.ExitWriteLock();
            }
        }

        /// <summary>
        /// Returns DateTime(0) when the file is absent or GetLastWriteTime throws IOException.
        /// Other exceptions propagate.
        /// </summary>
        private DateTime SafeGetLastFileTime()
        {
            if (File.Exists(m_strFilePath))
            {
                try
                {
                    return File.GetLastWriteTime(m_strFilePath);
                }
                catch (IOException)
                {
                }
            }

            return new DateTime(0);
        }

        public bool IsChanged(int nDisableSharingProfiles)
        {
            // Nothing is cached yet, or the cache was built for another flag value.
            if (string.IsNullOrEmpty(m_strCachedContents) || m_nDisableSharingProfiles != nDisableSharingProfiles)
                return true;

            var oFileTime = SafeGetLastFileTime();
            return oFileTime != new DateTime(Interlocked.Read(ref m_lFileTimeTicks));
        }

    }
}
