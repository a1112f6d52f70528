/*
 * Turns one custom storage XML definition into a ready database query and runs it. The constructor
 * reads the Database element for the type, connection and credentials, builds a connection
 * identifier, takes a connection from the static pool or creates a private one, and builds a
 * command from either a RuntimeParameter query or the Table element's match column. Lookup runs
 * that command for an index value and renders the rows as Result XML; ClearCache disposes and
 * empties the shared pool.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using Galtarix.ACConfiguration;
using Galtarix.ASBU.Xml;

namespace Galtarix.DBLookup
{
    internal class DbLookup
    {
        /// <summary>
        /// Values match the numeric Type attribute of the Database element.
        /// </summary>
        internal enum DorvolinDbType
        {
            DorvolinDbTypeAccess = 1,
            DorvolinDbTypeODBC = 2,
            DorvolinDbTypeSharePoint = 3
        };

        #region Static
        private const string cm_strInit = "p#obst%er9";
        private const int cm_nDecrypt = 0;

        /// <summary>
        /// Shared by every instance and keyed by connection identifier; each access locks the
        /// dictionary itself.
        /// </summary>
        private static readonly IDictionary<string, IDbLookup> sm_oConnectionPool =
            new Dictionary<string, IDbLookup>();
        #endregion Static

        private readonly bool m_bUseCachedConnection;
        private IDbLookup m_oLookup;
        private DbLookupCommand m_oCommand;
        private DorvolinDbType m_dbType;
        private string m_strConnId;
        

        /// <summary>
        /// bUseCachedConnection selects the shared pool; CachedLookup passes true only when not
        /// running on a server.
        /// </summary>
        public DbLookup(string strCustomStorage, bool bUseCachedConnection)
        {
            m_bUseCachedConnection = bUseCachedConnection;

            var cDataElement = new DataElement();
            cDataElement.SetXmlString(strCustomStorage);

            var oDatabaseElm = cDataElement.FindChildElementByName("Database");
            m_dbType = (DorvolinDbType)oDatabaseElm.GetLongAttribute("Type");

            var strConnection = oDatabaseElm.GetStringAttribute("Connection");
            var strWorkgroup = oDatabaseElm.GetStringAttribute("Workgroup");

            var oUtil = new ACConfigUtil {};

            // An encrypted attribute wins; the plain one is read only when the encrypted form is
            // empty.
            var strUserName = oDatabaseElm.GetStringAttribute("UserNameEnc");
            if (strUserName != string.Empty)
            {
                strUserName = oUtil.ACUtil(cm_nDecrypt, cm_strInit, strUserName);
            }
            else
            {
                strUserName = oDatabaseElm.GetStringAttribute("UserName");
            }

            var strPassword = oDatabaseElm.GetStringAttribute("PasswordEnc");
            if (strPassword != string.Empty)
            {
                strPassword = oUtil.ACUtil(cm_nDecrypt, cm_strInit, strPassword);
            }
            else
            {
                strPassword = oDatabaseElm.GetStringAttribute("Password");
            }

            // SharePoint identifiers come from the connection alone; every other type, Access
            // included, builds its identifier from the connection, workgroup and credentials.
            switch (m_dbType)
            {
                case DorvolinDbType.DorvolinDbTypeSharePoint:
                    m_strConnId = SharePointLookup.GetConnectionIdentifier(strConnection);
                    break;
                default:
                    m_strConnId = OdbcDbLookup.GetConnectionIdentifier(
                        m_dbType, strConnection, strWorkgroup, strUserName, strPassword);
                    break;
            }

            m_oLookup = GetCachedConnection(m_bUseCachedConnection, m_dbType, m_strConnId);

            var oTableElm = oDatabaseElm.FindChildElementByName("Table");
            var strName = oTableElm.GetStringAttribute("Name");
            var strData = oTableElm.GetStringAttribute("Data");
            var strOwner = oTableElm.GetStringAttribute("Owner");
            var lstColumns = GetColumns(oTableElm).ToList();

			// Picks the first column whose Match is "1", preferring its InternalName and falling
			// back to Name; null when no column matches.
			var strKey = (from c in lstColumns
				where c.GetStringAttribute("Match") == "1"
				select new { Column = c, ColumnName = c.GetStringAttribute("Name") } into x
				select new { x, ColumnInternalName = x.Column.GetStringAttribute("InternalName") } into y
				select string.IsNullOrEmpty(y.ColumnInternalName) ? y.x.ColumnName : y.ColumnInternalName).FirstOrDefault();

		    // A RuntimeParameter's text is itself XML holding a CommandText element; any exception
		    // while parsing it or building the custom command falls back to the table command.
		    var oQueryElement = cDataElement.FindChildElementByName("RuntimeParameter");
		    if(oQueryElement != null && !oQueryElement.IsNull())
		    {
			    try
			    {
				    oQueryElement.SetXmlString(oQueryElement.ElementText);
				    var oCommandElement = oQueryElement.FindChildElementByName("CommandText");
				    m_oCommand = m_oLookup.GetCustomCommand(strData, oCommandElement.ElementText,
					    oCommandElement.GetStringAttribute("ParameterDataType"));
			    }
				catch //If RuntimeParameter is not correct then we should use default query.
			    {
				    m_oCommand = m_oLookup.GetTableCommand(strOwner, strName, strData,
					    strKey, lstColumns);
			    }
		    }
		    else
		    {
				m_oCommand = m_oLookup.GetTableCommand(strOwner, strName, strData,
					strKey, lstColumns);
			}
            
        }

	    #region Helpers

	    private IEnumerable<DataElement> GetColumns(DataElement oTableElm)
        {
            var lstDataElements = new List<DataElement>();
            var oColumnsElementsEnum = oTableElm.FindChildElementsByQuery("Columns//Column");

            while (oColumnsElementsEnum.MoveNext())
            {
                lstDataElements.Add((DataElement)(oColumnsElementsEnum.Current));
            }

            return lstDataElements;
        }

        #endregion

        #region Destructor
        /// <summary>
        /// Only a private connection is disposed here; pooled connections are shared and are
        /// disposed by ClearCache or when found invalid.
        /// </summary>
        ~DbLookup()
        {
            if (!m_bUseCachedConnection && m_oLookup != null)
            {
                m_oLookup.Dispose();
            }
        }
        #endregion

        #region Operations
        /// <summary>
        /// Replaces a connection that is no longer valid before querying. For an empty value that
        /// counts as null, the command runs with null first; if that yields no rows, or the value
        /// was not null, it runs with the formatted value, which stays string.Empty in the null
        /// case.
        /// </summary>
        public string Lookup(string strIndexValue, bool bInvariantValue)
        {
            if (!m_oLookup.IsValid())
            {
                m_oLookup.Dispose();
                m_oLookup = GetCachedConnection(m_bUseCachedConnection, m_dbType, m_strConnId);
            }
            object oQueryResult = string.Empty;
            var oResult = new DataTable();

            var bIsValueNull = m_oCommand.IsValueNull(strIndexValue);
            if (bIsValueNull)
                oResult = m_oLookup.ExecuteCommand(m_oCommand, null);
            else
                oQueryResult = m_oCommand.FormatForDataType(strIndexValue, bInvariantValue);

            if (oResult.Rows.Count == 0)
                oResult = m_oLookup.ExecuteCommand(m_oCommand, oQueryResult);

            return CreateResultXml(strIndexValue, oResult);
        }

	    #endregion

	    #region Helpers

        /// <summary>
        /// Returns an empty string for no rows, which CachedLookup and DBLookupMgr take as nothing
        /// to cache. Otherwise builds Result with IndexValue and ReadFromDb attributes, then
        /// Rows/Row/Columns/Column elements carrying each column's name and .NET type; a database
        /// null leaves the text empty.
        /// </summary>
        private static string CreateResultXml(
            string strIndexValue, DataTable table)
        {
            if (table.Rows.Count == 0)
            {
                return String.Empty;
            }

            var rootElm = new DataElement("Result");
            rootElm.SetStringAttribute("IndexValue", strIndexValue);
            rootElm.SetDateAttribute("ReadFromDb", DateTime.Now.ToUniversalTime());
            var rowsElm = rootElm.CreateChildElement("Rows");

            foreach (DataRow oRow in table.Rows)
            {
                var oRowElm = rowsElm.CreateChildElement("Row");
                var oColumns = oRowElm.CreateChildElement("Columns");

                foreach (DataColumn oColumn in table.Columns)
                {
                    var oColumnElm = oColumns.CreateChildElement("Column");
                    oColumnElm.SetStringAttribute("Name", oColumn.ColumnName);

                    var strDataType = oColumn.DataType.ToString();

                    oColumnElm.SetStringAttribute("DBDataType", strDataType);

                    if (!oRow.IsNull(oColumn))
                    {
                        // The continue skips the generic ToString below for types with a fixed
                        // text form: numbers through FormatNumber and dates in DataElement's date
                        // format.
                        switch (strDataType)
                        {
                            case "System.Single":
                            case "System.Double":
                                var dblValue = Convert.ToDouble(oRow[oColumn]);
                                oColumnElm.ElementText = FormatNumber(dblValue);
                                continue;
                            case "System.Decimal":
                                var decValue = (decimal)oRow[oColumn];
                                oColumnElm.ElementText = FormatNumber(decValue);
                                continue;
                            case "System.DateTime":
                                oColumnElm.ElementText =
                                    ((DateTime)oRow[oColumn]).ToString(
                                        DataElement.GetDateFormat());
                                continue;
                        }

                        oColumnElm.ElementText = oRow[oColumn].ToString();
                    }
                }
            }

            return rootElm.GetXmlString();
        }

        private static CultureInfo _cultureInfo;
        /// <summary>
        /// Formats with "N", no group separator, '.' as the decimal point and the current culture's
        /// decimal digit count; with 2 digits, 1234.5 becomes "1234.50".
        /// </summary>
        public static string FormatNumber(object val)
        {
            if (_cultureInfo == null)
            {
                _cultureInfo = new CultureInfo("en-us");
                _cultureInfo.NumberFormat.NumberGroupSeparator = string.Empty;
                _cultureInfo.NumberFormat.NumberDecimalDigits = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalDigits;
                _cultureInfo.NumberFormat.NumberDecimalSeparator = ".";
            }

            return string.Format(_cultureInfo.NumberFormat, "{0:N}", val);
        }

        /// <summary>
        /// Pooled mode reuses the entry for the identifier and replaces it with a new lookup when
        /// IsValid fails; unpooled mode creates a fresh lookup on every call.
        /// </summary>
        private static IDbLookup GetCachedConnection(bool bUseCachedConnection, DorvolinDbType eDbType, string strConnection)
        {
            IDbLookup oLookup = null;
            if (bUseCachedConnection)
            {
                lock (sm_oConnectionPool)
                {
                    if (sm_oConnectionPool.ContainsKey(strConnection))
                    {
                        oLookup = sm_oConnectionPool[strConnection];

                        if (!oLookup.IsValid())
                        {
                            oLookup.Dispose();
                            oLookup = null;
                        }

                        if (oLookup == null)
                        {
                            oLookup = CreateLookup(eDbType, strConnection);
                            sm_oConnectionPool[strConnection] = oLookup;
                        }
                    }
                    else
                    {
                        oLookup = CreateLookup(eDbType, strConnection);
                        sm_oConnectionPool.Add(strConnection, oLookup);
                    }
                }
            }
            else
            {
                oLookup = CreateLookup(eDbType, strConnection);
            }

            return oLookup;
        }


        /// <summary>
        /// Every type except SharePoint goes to OdbcDbLookup.
        /// </summary>
        private static IDbLookup CreateLookup(DorvolinDbType eDbType, string strConnection)
        {
            switch (eDbType)
            {
                case DorvolinDbType.DorvolinDbTypeSharePoint:
                    return new SharePointLookup(strConnection);

                default:
                    return new OdbcDbLookup(eDbType, strConnection);
            }
        }

        #endregion Helper
        #region ICacheableService - Operations
        /// <summary>
        /// Disposes every pooled connection before clearing, under the same lock
        /// GetCachedConnection takes.
        /// </summary>
        public static void ClearCache()
        {
            lock (sm_oConnectionPool)
            {
                foreach (var value in sm_oConnectionPool.Values)
                {
                    value.Dispose();
                }

                sm_oConnectionPool.Clear();
            }
        }
        #endregion 
    }
}
