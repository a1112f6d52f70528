/*
 * Caches lookup results per index value for one custom storage definition, fetching misses either
 * from a remote central site client or from a local DbLookup. CachedLookup reads its cache size
 * and timeout from the custom storage XML at construction, choosing the Workstation or Service
 * settings by where it runs. Lookup first tries the Hashtable of CachedResult entries keyed by the
 * lowercased index value, then queries the source, then evicts expired and least recently used
 * entries before storing a non-empty result. CachedResult records when its result was read and
 * refreshes its last-used time whenever its XML is read.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Galtarix.ACIS.Remote;
using Galtarix.ASBU.Xml;

namespace Galtarix.DBLookup
{
	internal class CachedLookup
	{
		#region Fields
		/// <summary>
		/// Upper bound on cached entries; 0 turns off the size-based eviction in
		/// RemoveExpiredOrOldestResult.
		/// </summary>
		private int m_nMaxCachedResults;
		private ACINetworkClient m_oACINetworkClient;
		private DbLookup m_oOdbcDbLookup;
		private bool m_bRunRemote;
		private bool m_bIsNumeric;
		private bool m_bIsDate;
		/// <summary>
		/// Lifetime of an entry; a zero span also turns off cache hits in Lookup, because its
		/// TotalMinutes is then not above 0.
		/// </summary>
		private TimeSpan m_oDiscardAfter;
		/// <summary>
		/// Set only when a new result enters the cache; DBLookupMgr.TrashOldCache drops lookups
		/// whose value is more than an hour old.
		/// </summary>
		private DateTime m_dtmLastUsed;
		private DorvolinLocationType m_eLocationType;
		private string m_strCustomStorage = string.Empty;
		/// <summary>
		/// Keyed by the lowercased index value, so index values differing only in letter case share
		/// one entry.
		/// </summary>
		private Hashtable m_oResultsCache = new Hashtable();
		#endregion

		#region Properties
		public DateTime LastUsed
		{
			get
			{
				return m_dtmLastUsed;
			}
		}
		#endregion
		#region Constructors
		/// <summary>
		/// Local constructor: DbLookup uses its shared connection pool only when not running on a
		/// server, and the location type picks the Workstation or Service cache settings.
		/// </summary>
		public CachedLookup(string strCustomStorage, bool bRunningOnServer)
		{
            var isLocal = !bRunningOnServer;
			m_oOdbcDbLookup = new DbLookup(strCustomStorage, isLocal);
			m_bRunRemote = false;
			if (bRunningOnServer)
			{
				m_eLocationType = DorvolinLocationType.DorvolinLocationTypeServer;
			}
			else
			{
				m_eLocationType = DorvolinLocationType.DorvolinLocationTypeWorkstation;
			}

			InitializeCachedLookup(ref strCustomStorage);
		}

		/// <summary>
		/// Remote constructor: always reads the Workstation cache settings, and keeps the custom
		/// storage string because it is sent with each remote lookup.
		/// </summary>
		public CachedLookup(string strURL, string strCustomStorage)
		{
			m_oACINetworkClient = new ACINetworkClient();
			m_oACINetworkClient.URL = strURL;
			m_bRunRemote = true;
			m_strCustomStorage = strCustomStorage;
			m_eLocationType = DorvolinLocationType.DorvolinLocationTypeWorkstation;

			InitializeCachedLookup(ref strCustomStorage);
		}
		#endregion

		#region Operations
		/// <summary>
		/// Returns the result XML or an empty string; bInvariantValue is passed only to the local
		/// DbLookup.
		/// </summary>
		public string Lookup(
			string strIndexValue, bool bInvariantValue)
		{
			string strLookupResult = String.Empty;

			if (m_oResultsCache == null)
			{
				m_oResultsCache = new Hashtable();
			}
			

			if (m_oDiscardAfter.TotalMinutes > 0 && m_oResultsCache.ContainsKey(strIndexValue.ToLower()))
			{
				// If we've been instructed to cache results and we've already cached this specific
				// index value then see if it has expired and we should discard it and get a new one.
				// If it hasn't expired then return the cached result.
				
				CachedResult oCachedResult =
					(CachedResult)m_oResultsCache[strIndexValue.ToLower()];

				// A hit is fresh while LastUsed plus the discard span is later than now, and
				// reading XmlResult moves LastUsed forward. Example: with a 10 minute span and a
				// last read 9 minutes ago, this is a hit and LastUsed becomes now.
				if (oCachedResult.LastUsed.Add(m_oDiscardAfter) 
					> DateTime.Now.ToUniversalTime())
				{
					strLookupResult = oCachedResult.XmlResult;
					return strLookupResult;
				}
			}

			if (m_bRunRemote)
			{
				string strCustomStorage = m_strCustomStorage; 
				// The date is rewritten in DataElement's date format; if it does not parse, the
				// value and the storage string are sent unchanged.
				if (m_bIsDate)
				{
					try
					{
						strIndexValue = 
							DateTime.Parse(strIndexValue).ToString(DataElement.GetDateFormat());
						// The central site needs to know this value represents a date.
						strCustomStorage = "^" + m_strCustomStorage;
					}
					catch(FormatException) {}
				}

				// Example with a culture using '.' for groups and ',' for decimals: "1.234,5"
				// loses the group dot to give "1234,5", then the comma becomes '.' to give
				// "1234.5".
				if (m_bIsNumeric)
				{
					// Prepare the number
					System.Globalization.NumberFormatInfo nfi = System.Globalization.CultureInfo.CurrentCulture.NumberFormat;
					strIndexValue = strIndexValue.Replace(nfi.NumberGroupSeparator, "");
					strIndexValue = strIndexValue.Replace(nfi.NumberDecimalSeparator, ".");

					// The central site needs to know this value represents a number.
					strCustomStorage = "^" + m_strCustomStorage;
				}

				// The "^" prefix added above is the same marker that DBLookupMgr.Lookup strips to
				// set bInvariantValue.
				strLookupResult = m_oACINetworkClient.Lookup(strCustomStorage, strIndexValue);
			}
			else
			{
				strLookupResult = m_oOdbcDbLookup.Lookup(strIndexValue, bInvariantValue);
			}

			// Eviction runs before the insert so the new entry fits within m_nMaxCachedResults.
			// The key uses strIndexValue, which in remote mode may have been rewritten above as a
			// date or number.
			lock (m_oResultsCache.SyncRoot)
			{
				// If we've been instructed to keep a cache of results, and this result is more than 0 length
				// then it is a lookup that will be useful to keep around and we should cache it.
				RemoveExpiredOrOldestResult();

				// Empty results are never cached, and an entry already under this key is kept
				// rather than replaced.
				if (strLookupResult != String.Empty 
					&& !m_oResultsCache.ContainsKey(strIndexValue.ToLower()))
				{
                    var cResult = new CachedResult(strLookupResult, strIndexValue);
					m_oResultsCache.Add(strIndexValue.ToLower(), cResult);
					m_dtmLastUsed = DateTime.Now.ToUniversalTime();
				}
			}

			return strLookupResult;
		}	
		#endregion

		#region Helpers

		/// <summary>
		/// Takes the cache settings from the custom storage attributes; timeouts are whole minutes,
		/// defaulting to one day when no user-defined timeout is set, and a disabled cache gets
		/// size 0 and a zero span.
		/// </summary>
		private void InitializeCachedLookup(ref string strCustomStorage)
		{
			DataElement cDataElement = new DataElement();
			cDataElement.SetXmlString(strCustomStorage);
			switch (m_eLocationType)
			{
				case DorvolinLocationType.DorvolinLocationTypeWorkstation:
					if (cDataElement.GetBooleanAttribute("WorkstationCacheEnabled"))
					{
						m_nMaxCachedResults = 
							cDataElement.GetIntAttribute("WorkstationCacheResults");
						
						if (cDataElement.GetBooleanAttribute("WorkstationCacheUserDefinedTimeout"))
						{
							// TimeSpan(days, hours, minutes, seconds, milliseconds), so a timeout
							// attribute of 30 gives 30 minutes.
							m_oDiscardAfter = new TimeSpan(0, 0, 
								cDataElement.GetIntAttribute("WorkstationCacheTimeout"), 0, 0);

						}
						else
						{
							m_oDiscardAfter = new TimeSpan(1, 0, 0, 0);
						}
					}
					else
					{
						m_nMaxCachedResults = 0;
						m_oDiscardAfter = new TimeSpan(0, 0, 0, 0, 0);
					}
					break;

				case DorvolinLocationType.DorvolinLocationTypeServer:
					if (cDataElement.GetBooleanAttribute("ServiceCacheEnabled"))
					{
						m_nMaxCachedResults = 
							cDataElement.GetIntAttribute("ServiceCacheResults");
						
						if (cDataElement.GetBooleanAttribute("ServiceCacheUserDefinedTimeout"))
						{
							m_oDiscardAfter = new TimeSpan(
								0, 0, cDataElement.GetIntAttribute("ServiceCacheTimeout"), 0, 0);
						}
						else
						{
							// Time out after a day.
							m_oDiscardAfter = new TimeSpan(1, 0, 0, 0);
						}
					}
					else
					{
						m_nMaxCachedResults = 0;
						m_oDiscardAfter = new TimeSpan(0, 0, 0, 0, 0);
					}
					break;
				
				default:
					m_nMaxCachedResults = 0;
					m_oDiscardAfter = new TimeSpan(0, 0, 0, 0, 0);
					break;
			}

			// Remember whether the match column holds a date or a number.
			IEnumerator oElementsEnum = cDataElement.FindChildElementsByQuery("//Column");
			// Each Column marked Match overwrites both flags, so with several match columns the
			// last one found decides.
			while (oElementsEnum.MoveNext())
			{
				DataElement oColumnElm = (DataElement)oElementsEnum.Current;
				if (oColumnElm.GetBooleanAttribute("Match", false))
				{
					m_bIsDate = oColumnElm.GetBooleanAttribute("IsDate", false);
					m_bIsNumeric = oColumnElm.GetBooleanAttribute("IsNumeric", false);
				}
			}
		}

		/// <summary>
		/// Expired keys are collected first and removed after the loop, since a Hashtable can't
		/// change while its keys are enumerated. Expiry counts from ReadFromDb, while the
		/// size-based eviction picks the entry with the smallest LastUsed.
		/// </summary>
		private void RemoveExpiredOrOldestResult()
		{
			CachedResult oOldestCachedResult = null;
			ArrayList oExpiredResultHandles = new ArrayList();
			
			DateTime dtmNow = DateTime.Now.ToUniversalTime();
			CachedResult oCachedResult = null;
			foreach (string strKey in m_oResultsCache.Keys)
			{
				oCachedResult = (CachedResult)m_oResultsCache[strKey];
				if (oOldestCachedResult == null)
				{
					oOldestCachedResult = oCachedResult;
				}
				else
				{
					// We should track the oldest used result so it can be discarded if we've hit
					// our maximum number of results.
					if (oCachedResult.LastUsed < oOldestCachedResult.LastUsed)
					{
						oOldestCachedResult = oCachedResult;
					}

					// And since we're sequencing through the cache, we might as well get rid of any
					// results that have expired too.
					if (oCachedResult.ReadFromDb.Add(m_oDiscardAfter) < dtmNow)
					{
						oExpiredResultHandles.Add(oCachedResult.IndexValue.ToLower());
					}
				}
			}

			foreach(string strResult in oExpiredResultHandles)
			{
				if (m_oResultsCache.ContainsKey(strResult))
				{
					m_oResultsCache.Remove(strResult);
				}
			}

			// Example: with a maximum of 3 and three entries still present, 3 >= 3 removes the
			// least recently used one, and the new result brings the count back to three.
			if (m_oResultsCache.Count >= m_nMaxCachedResults && m_nMaxCachedResults > 0)
			{
				m_oResultsCache.Remove(oOldestCachedResult.IndexValue.ToLower());
			} 
		}

		#endregion

		#region Enums

		private enum DorvolinLocationType
		{
			DorvolinLocationTypeWorkstation = 1,
			DorvolinLocationTypeServer = 2
		}
		#endregion
	}

	/// <summary>
	/// Holds one result XML with its index value in original case, the time it was read and the
	/// time it was last served.
	/// </summary>
	internal class CachedResult
	{
		#region Fields
		private DateTime m_dtmLastUsed;
		private string m_strIndexValue;
		private string m_strXmlResult;
		private DateTime m_dtmReadFromDb;
		#endregion

		#region Constructors
		public CachedResult(string strXmlResult, string strIndexValue)
		{
			m_strIndexValue = strIndexValue;
			m_strXmlResult = strXmlResult;
			m_dtmReadFromDb = DateTime.Now.ToUniversalTime();
			m_dtmLastUsed = m_dtmReadFromDb;
		}
		#endregion

		#region Properties
		public string IndexValue
		{
			get
			{	
				return m_strIndexValue;	
			}
		}
		
		/// <summary>
		/// Reading this property counts as a use and refreshes LastUsed; reading IndexValue or
		/// ReadFromDb does not.
		/// </summary>
		public string XmlResult
		{
			get 
			{
				SetUsed();
				return m_strXmlResult;
			}
		}
		
		public DateTime ReadFromDb
		{
			get
			{
				return m_dtmReadFromDb;
			}
		}
		
		public DateTime LastUsed
		{
			get
			{
				return m_dtmLastUsed;
			}
		}
		#endregion

		#region Helpers

		private void SetUsed()
		{
			m_dtmLastUsed = DateTime.Now.ToUniversalTime();
		}
		#endregion
	}
}
