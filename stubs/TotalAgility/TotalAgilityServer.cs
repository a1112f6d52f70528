// Stand-in for a TotalAgility server, which can't be had here. It answers the licence proxy's
// connection test only: 200 for a request that carries the expected system session id, 401
// for any other. It answers no licence request.
using System;
using System.Net;

namespace TotalAgility.StandIn
{
    public sealed class TotalAgilityServer : IDisposable
    {
        private readonly HttpListener m_listener = new HttpListener();
        private readonly string m_strSystemSessionId;

        /// <param name="strPrefix">Listener prefix ending in "/", e.g. http://localhost:8091/TotalAgility/.</param>
        public TotalAgilityServer(string strPrefix, string strSystemSessionId)
        {
            m_strSystemSessionId = strSystemSessionId;
            m_listener.Prefixes.Add(strPrefix);
            m_listener.Start();
            m_listener.BeginGetContext(OnRequest, null);
        }

        private void OnRequest(IAsyncResult result)
        {
            HttpListenerContext context;
            try
            {
                context = m_listener.EndGetContext(result);
                m_listener.BeginGetContext(OnRequest, null);
            }
            catch (Exception)
            {
                return; // stopped
            }
            bool bKnown = context.Request.Headers["SystemSessionId"] == m_strSystemSessionId;
            context.Response.StatusCode = bKnown ? 200 : 401;
            context.Response.Close();
        }

        public void Dispose()
        {
            m_listener.Close();
        }

        /// <summary>Usage: TotalAgility.StandIn.exe prefix systemSessionId; runs until Enter.</summary>
        private static void Main(string[] args)
        {
            using (new TotalAgilityServer(args[0], args[1]))
            {
                Console.WriteLine("TotalAgility stand-in at {0}; press Enter to stop.", args[0]);
                Console.ReadLine();
            }
        }
    }
}
