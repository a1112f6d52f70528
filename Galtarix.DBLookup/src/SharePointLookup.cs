/*
 * Runs lookups against a SharePoint list through an IConnector. The constructor connects to the
 * site, trying interactive login when plain access is refused. GetTableCommand deserializes a list
 * description and picks its match and select fields into a SharePointCommand. ExecuteCommand
 * writes the lookup value into that command's match field and asks the connector for matching
 * items. Custom queries are not supported.
 */
using Galtarix.ASBU.Xml;
using Galtarix.SharePoint.Connector;
using Galtarix.SharePoint.ConnectorInterface;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;
using System.Xml;
using CookieCollection = System.Net.CookieCollection;
using Login = Galtarix.SharePoint.Connector.UI.Login;
using UnauthorizedException = Galtarix.SharePoint.Connector.UnauthorizedException;
using IEnumerableBackendField = System.Collections.Generic.IEnumerable<Galtarix.SharePoint.ConnectorInterface.IBackendField>;

namespace Galtarix.DBLookup
{
    class SharePointLookup : IDbLookup
    {

        #region ODBC

        public static string GetConnectionIdentifier(string dataSource)
        {
            return dataSource;
        }

        #endregion ODBC

        private readonly IConnector _connector = new Connector();

        internal SharePointLookup(string connectionId)
        {
            // The connection id must be an absolute URI, or the Uri constructor throws. Its string
            // form is removed from RecentlyUsedPathList before any connection attempt.
            Uri uri = new Uri(connectionId);
            RecentlyUsedPathList.Remove(uri.ToString());

            if (_connector.IsConnected)
            {
                return;
            }

            try
            {
                // The first attempt passes true and no credentials. On UnauthorizedException, an
                // interactive claims login supplies cookies, and if it returns none the original
                // exception is rethrown.
                _connector.Connect(null, null, uri, null, true, null, null, false);
            }
            catch (UnauthorizedException)
            {
                Login login = new Login();
                CookieCollection cred = login.ClaimsBasedWebLogin(uri);
                if (cred != null)
                {
                    try
                    {
                        // With cookies the attempts run in order: no authentication type, then
                        // "Claim", then "Claim ADFS". An UnauthorizedException from the last one
                        // reaches the caller.
                        _connector.Connect(null, null, uri, null, false, null, cred, false);
                    }
                    catch (UnauthorizedException)
                    {
                        try
                        {
                            _connector.Connect(null, null, uri, null, false, "Claim", cred, false);
                        }
                        catch (UnauthorizedException)
                        {
                            _connector.Connect(null, null, uri, null, false, "Claim ADFS", cred, false);
                        }
                    }
                }
                else
                {
                    throw;
                }
            }

        }

        public void Dispose()
        {
            // NOP.
        }

        public bool IsValid()
        {
            return _connector.IsConnected;
        }

        /// <summary>
        /// The match field is the first list field whose Name equals strMatchColumn, or null.
        /// Select fields come from joining each column element's InternalName to field names, in
        /// element order. Elements with no such field are dropped, and a name shared by several
        /// fields yields each of them.
        /// </summary>
        public DbLookupCommand GetTableCommand(string strTableOwner, string strTableName, string strTableData, string strMatchColumn, List<DataElement> oColumnElements)
        {
            IBackendLibrary oSPList = DeserializeLibrary(strTableData);

            IBackendField matchField = oSPList.Fields
                .Where(f => f.Name == strMatchColumn)
                .FirstOrDefault();

            List<IBackendField> selectFields = oColumnElements                
                .Join(oSPList.Fields, 
                    c => c.GetStringAttribute("InternalName"),  // Outer key
                    f => f.Name,                  // Inner key
                    (c, f) => f)                // Result selector
                .ToList();

            return new SharePointCommand(oSPList, matchField, selectFields);
        }


        public DbLookupCommand GetCustomCommand(string strTableData, string strCommandText, string strDataType)
        {
            throw new NotSupportedException();
        }

        public DataTable ExecuteCommand(DbLookupCommand oCommand, object oValue)
        {
            SharePointCommand command = (SharePointCommand)oCommand;
            // The value is stored on the command's match field object, which GetListItems reads,
            // so each call overwrites the value left by the previous call on the same command.
            if (oValue == null)
            {
                command.MatchField.ValueString = null;
            }
            else
            {
                command.MatchField.ValueString = oValue.ToString();
            }

            // A null value or one whose text is empty returns an empty table without querying.
            if (string.IsNullOrEmpty(command.MatchField.ValueString))
            {
                return new DataTable();
            }
            // Requests at most 2000 items and returns the table named after the value text; for
            // value 42 that is Tables["42"], which is null when the set has no such table.
            DataSet dataSet = _connector.GetListItems(_connector.SiteURL, command.ListId, command.MatchField, 
                new string[]{command.MatchField.ValueString }, command.SelectFields, 2000, string.Empty, false);
            return dataSet.Tables[command.MatchField.ValueString];
        }

        #region Constructor helper methods

        private static IBackendLibrary DeserializeLibrary(string data)
        {
            if (string.IsNullOrEmpty(data))
            {
                return null;
            }
            // BackendField and BackendContainer are registered as known types so the serializer
            // can rebuild those members of the BackendLibrary graph from the UTF-8 XML text.
            Type[] types = new[] { typeof(BackendField), typeof(BackendContainer) };
            DataContractSerializer dcs = new DataContractSerializer(typeof(BackendLibrary), types);
            MemoryStream ms = new MemoryStream(Encoding.UTF8.GetBytes(data));
            XmlDictionaryReader reader = XmlDictionaryReader.CreateTextReader(ms, new XmlDictionaryReaderQuotas());
            return (IBackendLibrary)dcs.ReadObject(reader);

        } 

        #endregion Constructor helper methods
    }
}
