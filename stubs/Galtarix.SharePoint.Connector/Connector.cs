// Stand-in for the SharePoint connector. There is no SharePoint server here: a site is a folder, the site URL's
// host and path under GALTARIX_SHAREPOINT_PATH (else "Galtarix SharePoint" in the home folder), or the folder a
// file: URL names; each list is an XML file in it, named after the list's id:
//   <List Id="customers" Title="Customers">
//     <Field Name="Title" Title="Customer Id" Type="Text"/> ...      (Type: an IBackendField.TypeEnum name)
//     <Item Title="1001" City="Berlin" Balance="1234.5"/> ...         (numbers and dates culture-independent)
//   </List>
// No site asks for a login, so UnauthorizedException is never thrown.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.Serialization;
using System.Xml.Linq;
using Galtarix.SharePoint.ConnectorInterface;

namespace Galtarix.SharePoint.Connector
{
    public class Connector : IConnector
    {
        private string m_strSiteFolder;

        public bool IsConnected
        {
            get { return m_strSiteFolder != null; }
        }

        public string SiteURL { get; private set; }

        public void Connect(string strUserName, string strPassword, Uri oSite, string strDomain, bool bDefaultCredentials, string strAuthenticationType,
            CookieCollection oCookies, bool bRemember)
        {
            string strFolder = oSite.IsFile ? oSite.LocalPath : Path.Combine(Environment.GetEnvironmentVariable("GALTARIX_SHAREPOINT_PATH") ??
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Galtarix SharePoint"), oSite.Host, oSite.AbsolutePath.Trim('/'));
            if (!Directory.Exists(strFolder))
            {
                throw new WebException(string.Format("The SharePoint site {0} was not found ({1}).", oSite, strFolder), WebExceptionStatus.NameResolutionFailure);
            }
            m_strSiteFolder = strFolder;
            SiteURL = oSite.ToString();
        }

        /// <summary>
        /// The lists of the connected site.
        /// </summary>
        public List<BackendLibrary> GetLibraries()
        {
            return Directory.GetFiles(m_strSiteFolder, "*.xml").OrderBy(strFile => strFile).Select(strFile => ReadLibrary(XElement.Load(strFile))).ToList();
        }

        public DataSet GetListItems(string strSiteURL, string strListId, IBackendField oMatchField, string[] arrValues, IEnumerable<IBackendField> oFields,
            int nRowLimit, string strQuery, bool bRecursive)
        {
            XElement oList = XElement.Load(Path.Combine(m_strSiteFolder, strListId + ".xml"));
            DataSet oResult = new DataSet();
            foreach (string strValue in arrValues)
            {
                DataTable oTable = oResult.Tables.Add(strValue);
                foreach (IBackendField oField in oFields)
                {
                    oTable.Columns.Add(oField.Name, ClrType(oField.Type));
                }
                foreach (XElement oItem in oList.Elements("Item").Where(oItem => Matches(oMatchField, (string) oItem.Attribute(oMatchField.Name), strValue)).Take(nRowLimit))
                {
                    oTable.Rows.Add(oFields.Select(oField => Value(oField.Type, (string) oItem.Attribute(oField.Name))).ToArray());
                }
            }
            return oResult;
        }

        private static BackendLibrary ReadLibrary(XElement oList)
        {
            return new BackendLibrary
            {
                Id = (string) oList.Attribute("Id"),
                Title = (string) oList.Attribute("Title"),
                FieldList = oList.Elements("Field").Select(oField => (IBackendField) new BackendField
                {
                    Name = (string) oField.Attribute("Name"),
                    Title = (string) oField.Attribute("Title"),
                    Type = (IBackendField.TypeEnum) Enum.Parse(typeof(IBackendField.TypeEnum), (string) oField.Attribute("Type") ?? "Text")
                }).ToList()
            };
        }

        /// <summary>
        /// Numbers and dates match by value, other fields by their text.
        /// </summary>
        private static bool Matches(IBackendField oField, string strItemValue, string strValue)
        {
            if (strItemValue == null)
            {
                return false;
            }
            switch (oField.Type)
            {
                case IBackendField.TypeEnum.Number:
                case IBackendField.TypeEnum.Currency:
                case IBackendField.TypeEnum.DateTime:
                    return Value(oField.Type, strItemValue).Equals(Value(oField.Type, strValue));
                default:
                    return strItemValue == strValue;
            }
        }

        private static Type ClrType(IBackendField.TypeEnum eType)
        {
            switch (eType)
            {
                case IBackendField.TypeEnum.Number:
                case IBackendField.TypeEnum.Currency:
                    return typeof(decimal);
                case IBackendField.TypeEnum.DateTime:
                    return typeof(DateTime);
                case IBackendField.TypeEnum.Boolean:
                    return typeof(bool);
                default:
                    return typeof(string);
            }
        }

        private static object Value(IBackendField.TypeEnum eType, string strValue)
        {
            if (string.IsNullOrEmpty(strValue))
            {
                return DBNull.Value;
            }
            return Type.GetTypeCode(ClrType(eType)) == TypeCode.String ? strValue : Convert.ChangeType(strValue, ClrType(eType), CultureInfo.InvariantCulture);
        }
    }

    [DataContract]
    public class BackendContainer
    {
        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public string Title { get; set; }
    }

    /// <summary>
    /// A list: its id, title and fields.
    /// </summary>
    [DataContract]
    public class BackendLibrary : BackendContainer, IBackendLibrary
    {
        [DataMember]
        public List<IBackendField> FieldList { get; set; }

        public IEnumerable<IBackendField> Fields
        {
            get { return FieldList; }
        }
    }

    [DataContract]
    public class BackendField : IBackendField
    {
        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// The field's display name.
        /// </summary>
        [DataMember]
        public string Title { get; set; }

        [DataMember]
        public IBackendField.TypeEnum Type { get; set; }

        public string ValueString { get; set; }
    }

    [Serializable]
    public class UnauthorizedException : Exception
    {
    }

    /// <summary>
    /// The site paths used lately in this process.
    /// </summary>
    public static class RecentlyUsedPathList
    {
        private static readonly List<string> sm_oPaths = new List<string>();

        public static void Remove(string strPath)
        {
            lock (sm_oPaths)
            {
                sm_oPaths.Remove(strPath);
            }
        }
    }
}

namespace Galtarix.SharePoint.Connector.UI
{
    /// <summary>
    /// The claims-based login window. The sites here ask for no login, so there is nothing to show.
    /// </summary>
    public class Login
    {
        public System.Net.CookieCollection ClaimsBasedWebLogin(Uri oSite)
        {
            return null;
        }
    }
}
