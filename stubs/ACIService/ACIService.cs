// Stand-in for the central site's ACI service, which can't be had here: answers the remote database validation
// lookups that workstations send through ACINetworkClient (a form POST of CustomStorage and IndexValue) with the
// database lookup library running as on a server (DBLookupMgr.Init(true)). A failed lookup is answered with
// status 500 and its message. At start it enters its URL as the primary central site in the admin database,
// where workstations look it up. Run: ACIService.exe http://localhost:PORT/ACI/ (until Enter).
using System;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Web;
using Galtarix.DBLookup;
using Galtarix.IKdoLib;

namespace ACIService
{
    public class CentralSite : IDisposable
    {
        private readonly HttpListener m_oListener = new HttpListener();
        private readonly DBLookupMgr m_oLookup = new DBLookupMgr();

        public static void Main(string[] args)
        {
            using (new CentralSite(args[0]))
            {
                Console.WriteLine("ACI service stand-in at {0}; Enter stops it.", args[0]);
                Console.ReadLine();
            }
        }

        public CentralSite(string strURL)
        {
            MonoFixes.OdbcSchema.Apply();
            m_oLookup.Init(true);
            m_oListener.Prefixes.Add(strURL);
            m_oListener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
            KdoDatabaseClass oDatabase = new KdoDatabaseClass();
            oDatabase.ActivatePassword = "";
            oDatabase.Open();
            KdoCommand oRegister = oDatabase.GetNewCommand("DELETE FROM CentralSite; INSERT INTO CentralSite(SiteURL, IsPrimary) VALUES(@URL, 1)", CommandType.kdoCmdSQLStatement);
            oRegister.AddParameter("URL", strURL, 0, ParameterType.kdoParamInput);
            oRegister.Execute(false);
        }

        private void Serve()
        {
            while (m_oListener.IsListening)
            {
                HttpListenerContext oContext;
                try
                {
                    oContext = m_oListener.GetContext();
                }
                catch (HttpListenerException)
                {
                    return;
                }
                string strAnswer;
                using (StreamReader oReader = new StreamReader(oContext.Request.InputStream))
                {
                    NameValueCollection oForm = HttpUtility.ParseQueryString(oReader.ReadToEnd());
                    try
                    {
                        strAnswer = m_oLookup.Lookup(oForm["CustomStorage"], oForm["IndexValue"] ?? "");
                    }
                    catch (Exception oError)
                    {
                        oContext.Response.StatusCode = 500;
                        strAnswer = oError.Message;
                    }
                }
                byte[] arrAnswer = Encoding.UTF8.GetBytes(strAnswer);
                oContext.Response.OutputStream.Write(arrAnswer, 0, arrAnswer.Length);
                oContext.Response.Close();
            }
        }

        public void Dispose()
        {
            m_oListener.Close();
        }
    }
}
