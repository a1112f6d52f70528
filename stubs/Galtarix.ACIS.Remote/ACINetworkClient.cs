// Stand-in for the ACI service's network client: sends a database validation lookup to the central site's
// ACI service, a form POST of the custom storage and the index value to its URL, and returns the answer.
// stubs/ACIService stands in for that service; it answers a failed lookup with status 500 and the message.
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Text;

namespace Galtarix.ACIS.Remote
{
    public class ACINetworkClient
    {
        private string m_strURL;

        public string URL
        {
            set { m_strURL = value; }
        }

        public string Lookup(string strCustomStorage, string strIndexValue)
        {
            using (WebClient oClient = new WebClient())
            {
                NameValueCollection oForm = new NameValueCollection();
                oForm.Add("CustomStorage", strCustomStorage);
                oForm.Add("IndexValue", strIndexValue);
                try
                {
                    return Encoding.UTF8.GetString(oClient.UploadValues(m_strURL, oForm));
                }
                catch (WebException oError) when (oError.Response != null)
                {
                    using (StreamReader oReader = new StreamReader(oError.Response.GetResponseStream()))
                    {
                        throw new WebException(oReader.ReadToEnd(), oError);
                    }
                }
            }
        }
    }
}
