// Stand-in for the SharePoint connector's interface library: the connector and the list and field
// descriptions that the database lookup reads (see stubs/Galtarix.SharePoint.Connector).
using System;
using System.Collections.Generic;
using System.Data;
using System.Net;

namespace Galtarix.SharePoint.ConnectorInterface
{
    public interface IBackendField
    {
        /// <summary>
        /// The field's internal name.
        /// </summary>
        string Name { get; }
        TypeEnum Type { get; }
        /// <summary>
        /// The value to match, as text.
        /// </summary>
        string ValueString { get; set; }

        enum TypeEnum
        {
            Text,
            DateTime,
            Number,
            Currency,
            Boolean
        }
    }

    public interface IBackendLibrary
    {
        string Id { get; }
        IEnumerable<IBackendField> Fields { get; }
    }

    public interface IConnector
    {
        bool IsConnected { get; }
        string SiteURL { get; }
        void Connect(string strUserName, string strPassword, Uri oSite, string strDomain, bool bDefaultCredentials, string strAuthenticationType,
            CookieCollection oCookies, bool bRemember);
        /// <summary>
        /// For each value a table named after it, with the list items whose match field holds that value and
        /// the given fields as columns.
        /// </summary>
        DataSet GetListItems(string strSiteURL, string strListId, IBackendField oMatchField, string[] arrValues, IEnumerable<IBackendField> oFields,
            int nRowLimit, string strQuery, bool bRecursive);
    }
}
