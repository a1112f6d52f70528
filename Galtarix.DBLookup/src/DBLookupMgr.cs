/*
 * Serves lookups keyed by a custom storage XML string, keeping one CachedLookup per distinct
 * string. Init must run first to record whether the code is on a server. Lookup then rejects
 * strings whose DbChecksum attribute no longer matches GenerateChecksum, reuses or builds a
 * CachedLookup, and chooses a remote central site lookup only on a workstation whose storage asks
 * for it and when a central site URL is found. CachedLookups idle for over an hour are dropped
 * when a new one is added.
 */
using System;
using System.Collections;
using System.Text.RegularExpressions;
using System.Xml;
using Galtarix.ASBU.Error;
using Galtarix.ASBU.Xml;
using Galtarix.IKdoLib;

namespace Galtarix.DBLookup
{
	public class DBLookupMgr : object
	{
		/// <summary>
		/// Used both as the idle limit for a cached lookup and as the time after m_dtmLastClear
		/// before TrashOldCache is run.
		/// </summary>
		private readonly TimeSpan m_oHoursBeforeClear = TimeSpan.FromHours(1);
		/// <summary>
		/// Central site URL loaded by CentralSiteURL; null until loaded, empty when no central site
		/// was found.
		/// </summary>
		private string m_strURL;
		
		/// <summary>
		/// Maps a custom storage string, without its "^" prefix, to its CachedLookup.
		/// </summary>
		private Hashtable m_oCachedLookupHash;
		private DateTime m_dtmLastClear;

		private const string cm_strModuleID = "DBLMgr";
		private const string cm_strKEY = "<CHECKSUM-KEY>";

		private bool m_bRunningOnServer = false;
		private bool m_bLocationInitialized = false;
			
		/// <summary>
		/// Returns result XML or an empty string. The ClearConnectionCache command works even
		/// before Init and disposes every pooled connection.
		/// </summary>
		public string Lookup(string strCustomStorage, string strIndexValue)
		{
			if (strCustomStorage.CompareTo("ClearConnectionCache") == 0)
			{
                DbLookup.ClearCache();
				return("");
			}
			
            string strLookupResult = String.Empty;
			bool bInvariantValue = false;

			// A leading "^" marks the index value as written in invariant culture form; it is
			// removed before the checksum and cache steps, so "^X" and "X" share one CachedLookup.
			if (strCustomStorage.StartsWith("^"))
			{
				bInvariantValue = true;
				strCustomStorage = strCustomStorage.Substring(1);
			}

			// Don't allow lookups before the location has been initialized.
			if (!m_bLocationInitialized)
			{
				throw new DBLookupException(
					this, DBLookupException.ErrorsENUM.UninitializedCallError);
			}

			// Runs on the stripped string, so the stored checksum must have been computed without
			// the marker.
			if (CustomStorageStringAltered(strCustomStorage))
			{
				throw new DBLookupException(this, DBLookupException.ErrorsENUM.ChecksumError);
			}

			if (m_oCachedLookupHash == null)
			{
				m_oCachedLookupHash = new Hashtable();
				m_dtmLastClear = DateTime.Now.ToUniversalTime();
			}

			CachedLookup oCachedLookup;

			if (m_oCachedLookupHash.ContainsKey(strCustomStorage))
			{
				oCachedLookup = (CachedLookup)m_oCachedLookupHash[strCustomStorage];
                strLookupResult = oCachedLookup.Lookup(strIndexValue, bInvariantValue);				
			}
			else
			{
				if (UseRemoteLookup(strCustomStorage))
				{
					oCachedLookup = new CachedLookup(CentralSiteURL, strCustomStorage);
				}
				else
				{
					oCachedLookup = new CachedLookup(strCustomStorage, m_bRunningOnServer);
				}

                // A new lookup is queried before it is stored and is kept only if this first
                // result is non-empty; otherwise the next call builds it again.
                strLookupResult = oCachedLookup.Lookup(strIndexValue, bInvariantValue);

				lock (m_oCachedLookupHash.SyncRoot)
				{
					// Add this cached lookup to the cache
					DateTime dtmNow = DateTime.Now.ToUniversalTime();
					// Example: m_dtmLastClear is set when the table is created, so the first new
					// lookup more than an hour after that runs TrashOldCache.
					if (m_dtmLastClear.Add(m_oHoursBeforeClear) < dtmNow)
					{
						TrashOldCache(ref dtmNow);
					}

					// Checked again under the lock because another thread may have added the same
					// string after the ContainsKey test above.
					if (strLookupResult != String.Empty && 
						!m_oCachedLookupHash.Contains(strCustomStorage))
					{
						m_oCachedLookupHash.Add(strCustomStorage, oCachedLookup);
					}
				}
			}

			return strLookupResult;
		}

		public void Init(bool bRunningOnServer)
		{
			m_bRunningOnServer = bRunningOnServer;
			m_bLocationInitialized = true;
		}

		/// <summary>
		/// Sums the element count, the length of strNode with the strAttribute="digits" pair
		/// removed, the character codes of that text, and the key's length and the numeric values
		/// of its characters (-1 for non-numeric ones). Example for "&lt;a/&gt;" with no such
		/// attribute: 1 element + 4 characters + (60+97+47+62) = 271, before the key terms.
		/// </summary>
		public int GenerateChecksum(string strNode, string strAttribute)
		{
			try
			{
				XmlDocument oDom = new XmlDocument();
				oDom.LoadXml(strNode);
				XmlNodeList colNodes;
				XmlElement elRoot;

				elRoot = oDom.DocumentElement;
				// Elements are counted on the unmodified text; removing an attribute does not
				// change the count.
				colNodes = elRoot.SelectNodes("//*");
				int nCountOfNodes = colNodes.Count;

				// Strips the attribute together with at most one whitespace character on each side
				// of it.
				Regex re = new Regex(@"\s?" + strAttribute + @"=\x22\d*\x22\s?");
				strNode = re.Replace(strNode, string.Empty);
				int nLength = strNode.Length;
				int nSum = 0;
				for (int i = 0;i < nLength;i++)
				{
					nSum += System.Convert.ToInt32(System.Convert.ToChar(strNode.Substring(i, 1)));
				}

				int nSecondLength = cm_strKEY.Length;
				int nSecondSum = 0;
				for (int i = 0;i < nSecondLength;i++)
				{
					nSecondSum += (int)Char.GetNumericValue(cm_strKEY, i);
				}
 
				return nCountOfNodes + nLength + nSum + nSecondSum + nSecondLength;
			}
			catch (Exception e)
			{
				// Any parse or regex failure comes back wrapped in a DorvolinException under this
				// module's ID.
				throw new DorvolinException(cm_strModuleID, e);
			}

		}

        #region Helpers


        /// <summary>
        /// True only when a DbChecksum attribute is present and differs from the recomputed value;
        /// a string without one passes.
        /// </summary>
        private bool CustomStorageStringAltered(string strCustomStorage)
        {
            bool bRet = false;

            DataElement cDataElement = new DataElement();
            cDataElement.SetXmlString(strCustomStorage);
            string strChecksum = cDataElement.GetStringAttribute("DbChecksum");
            if (string.Empty != strChecksum)
            {
                string strTestChecksum = GenerateChecksum(strCustomStorage, "DbChecksum").ToString();
                bRet = (strChecksum != strTestChecksum);
            }

            return bRet;
        }

        /// <summary>
        /// On first use, runs procGetPrimaryCentralSite and keeps SiteURL, or an empty string when
        /// no row comes back; each COM object is released by ComDisposer. A failure throws and
        /// leaves m_strURL null, so the next call tries again.
        /// </summary>
        private string CentralSiteURL
        {
            get
            {
                if (m_strURL == null)
                {
                    KdoDatabaseClass kDatabase = new KdoDatabaseClass();
                    using (new ComDisposer(kDatabase))
                    {
                        try
                        {
                            kDatabase.ActivatePassword = "<ACTIVATION-PASSWORD>";
                            kDatabase.Open();

                            KdoCommand kCommand = kDatabase.GetNewCommand("procGetPrimaryCentralSite",
                                CommandType.DorvolinCmdStoredProcedure);
                            using (new ComDisposer(kCommand))
                            {
                                KdoRecordset kRset = kCommand.OpenRecordset();
                                using (new ComDisposer(kRset))
                                {
                                    if (kRset.EOF == false)
                                    {
                                        m_strURL = kRset.get_FieldValueString("SiteURL");
                                    }
                                    else
                                    {
                                        m_strURL = string.Empty;
                                    }
                                }
                            }
                        }
                        catch (Exception e)
                        {
                            throw new DorvolinException(cm_strModuleID, e);
                        }
                    }
                }
                return m_strURL;
            }
        }

        /// <summary>
        /// Evaluated left to right, so the central site query runs only on a workstation whose
        /// storage sets ConnectRemotely.
        /// </summary>
        private bool UseRemoteLookup(string strCustomStorage)
        {
            return ((!m_bRunningOnServer)
                    && (RemoteLookups(strCustomStorage))
                    && (CentralSiteURL.Length > 0));
        }
        
        private bool RemoteLookups(string strCustomStorage)
        {
            DataElement cDataElement = new DataElement();
            cDataElement.SetXmlString(strCustomStorage);

            DataElement oDatabaseElm = cDataElement.FindChildElementByName("Database");
            return (oDatabaseElm.GetBooleanAttribute("ConnectRemotely") == true);
        }

        /// <summary>
        /// Removes lookups idle for over an hour, collecting keys first because the Hashtable can't
        /// change during enumeration. A lookup's LastUsed moves only when it caches a new result.
        /// </summary>
        private void TrashOldCache(ref DateTime dtmNow)
        {
            CachedLookup oCachedLookup;
            ArrayList alExpiredConnections = new ArrayList();

            foreach (string strKey in m_oCachedLookupHash.Keys)
            {
                oCachedLookup = (CachedLookup)m_oCachedLookupHash[strKey];
                if (oCachedLookup.LastUsed.Add(m_oHoursBeforeClear) < dtmNow)
                {
                    alExpiredConnections.Add(strKey);
                }
            }

            foreach (string strExpiredLookupHashKey in alExpiredConnections)
            {
                m_oCachedLookupHash.Remove(strExpiredLookupHashKey);
            }
        }

        #endregion

	}
}
