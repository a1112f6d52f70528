/*
 * Runs a single shared WCF and remoting service that issues license connection keys and routes
 * license operations to an implementation object held in m_oImp. GetLicSrvKey checks the caller's
 * host, gets or creates a per-machine LicenseSessionManager, and registers a new LicConnection
 * under an ever-increasing key. Execute checks the boot GUID, answers the two host-listing
 * operations itself, and forwards all other operations to that connection. The WithException,
 * FaultException and Execute2 wrappers turn the serialized error bytes into WCF fault data or
 * thrown faults. Init starts background workers that Shutdown stops, and every error is mapped to
 * SALicSrvException, using the low 16 bits of a COM HRESULT.
 */
using ACLicInf;
using Galtarix.SAL.Common.Attributes;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.Server;
using Galtarix.SAL.Server.Constants;
using Galtarix.SAL.SALicImpLib;
using ValnoRex;
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.ServiceModel;
using System.Text;
using System.Threading;
using ValnoRex.DataReport;

namespace Galtarix.SAL.Server
{
    /// <summary>
    /// One instance serves every call and calls may run at the same time, which is why the shared
    /// maps are concurrent dictionaries and keys come from Interlocked.
    /// </summary>
    [ServiceBehavior(Namespace = "sal.galtarix.com", InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class SALicInterface : MarshalByRefObject, ISALicInterface, ILicInterface, ISALicMetaInterface
    {
        #region Activator/Vivisectionist Declarations
        /// <summary>
        /// Created once, when the type is first used, apart from the per-instance m_oActivator that
        /// Shutdown disposes.
        /// </summary>
        private static ManifestActivateLicInterfaceImp sm_oActivator = new ManifestActivateLicInterfaceImp();
        #endregion

        #region Member Declarations

        /// <summary>
        /// Set by the constructor and cleared by Shutdown. Most methods call it without a null
        /// check, so they are only valid between construction and Shutdown.
        /// </summary>
        private ILicInterfaceImp m_oImp = null;
        private LicenseWarningWorker m_oFlusher;
        /// <summary>
        /// Keyed by the session's MachineKey. Entries are added in GetLicHost and removed when that
        /// manager raises its sessions-closed event.
        /// </summary>
        internal ConcurrentDictionary<string, LicenseSessionManager> m_oHostMap = new ConcurrentDictionary<string, LicenseSessionManager>();
        /// <summary>
        /// Fresh for each instance and handed to clients with their key. Execute rejects a GUID
        /// that does not match, so clients can tell that the server was restarted.
        /// </summary>
        private Guid m_oBootGuid = Guid.NewGuid();
        /// <summary>
        /// Maps each key issued by GetLicSrvKey to its connection. An entry is removed when its
        /// connection raises EvtConnectionShuttingDown.
        /// </summary>
        private readonly ConcurrentDictionary<Int64, LicConnection> m_oLicConnections = new ConcurrentDictionary<Int64, LicConnection>();
        private WhiteListWatcherWorker m_oLicUserManagement;
        private RegularReportWorker m_oLicReportsGeneration;
        /// <summary>
        /// Counter behind connection keys. It is read only through Interlocked.Increment, so the
        /// keys start at 0.
        /// </summary>
        private Int64 m_lLicConnHashKey;
        private ConnectionCleanupWorker m_oLicConnCleanup;
        /// <summary>
        /// Session threshold used by ExceededMaxSessions.
        /// </summary>
        private int m_nMaxSessionsNonEnterprise;
        /// <summary>
        /// When true, GetLicSrvKey accepts only sessions whose machine name matches the local host.
        /// </summary>
        private bool m_bIsStandaloneServer = false;
        /// <summary>
        /// Computed once per instance and returned unchanged by GetServerVersion.
        /// </summary>
        private readonly string m_strServerVersion = LicConnection.GetAppVersion();
        private ManifestActivateLicInterfaceImp m_oActivator = null;

        /// <summary>
        /// Static, so it is shared by all instances. It is written only after a successful Init2 in
        /// InitWithoutBackgroundWorkers.
        /// </summary>
        public static bool IsUsingDatabase
        {
            get;
            private set;
        }

        #endregion

        #region SALicenseServer API

        /// <summary>
        /// WrapLicSrvException always throws, so a failure here fails the construction itself with
        /// the init error code, not a half-built object.
        /// </summary>
        internal SALicInterface()
        {
            try {
                m_oActivator = new ManifestActivateLicInterfaceImp();

                // The implementation is the COM class {D3F96FCF-2D4A-42C0-9D96-2A0A8ABD1BF9}; there is
                // no COM here, so its managed stand-in is created. Any failure is rethrown by
                // WrapLicSrvException as a LIC_SERVER_ERROR_INIT exception.
                m_oImp = new LicInterfaceImp();
            } catch (Exception libEx) {
                WrapLicSrvException(this, libEx, m_oImp, (int)SALogErrorEnum.LIC_SERVER_ERROR_INIT);
            }
        }

        /// <summary>
        /// The finally block creates the workers even when initialization throws. Shutdown then
        /// still has workers to stop, and the cleanup worker runs even when m_oImp is null.
        /// </summary>
        public void Init(bool bIsStandaloneServer, int nMaxSessionNonEnterprise)
        {
            try {
                InitWithoutBackgroundWorkers(bIsStandaloneServer, nMaxSessionNonEnterprise);

                //start license server data reporting
                try {
                    // A failure to start data reporting is only logged, so it does not fail Init.
                    SALicBackgroundDataReport.Start(m_oImp);
                } catch (Exception ex) {
                    //consume and log
                    SAEventLogger.WriteErrorToEventLog(ex.Message);
                }
            } finally {
                // Set up periodic stale connection cleanup.
                m_oLicConnCleanup = new ConnectionCleanupWorker(this, TimeSpan.FromMinutes(2));

                // If the .NET licensing implementation successfully loaded,
                // let it kick off its worker thread.
                if (m_oImp != null) {
                    // Set up periodic buffered data writes.
                    m_oFlusher = new LicenseWarningWorker(m_oImp, TimeSpan.FromMinutes(5));

                    // Set up periodic user management checks.
                    m_oLicUserManagement = new WhiteListWatcherWorker(m_oImp, TimeSpan.FromDays(1));

                    // Set up periodic license reports generation and cleanup.
                    m_oLicReportsGeneration = new RegularReportWorker(m_oImp, TimeSpan.FromDays(1));
                }
            }
        }

        /// <summary>
        /// The two settings are stored before Init2 is called, so they hold even if initialization
        /// fails.
        /// </summary>
        internal void InitWithoutBackgroundWorkers(bool bIsStandaloneServer, int nMaxSessionNonEnterprise)
        {
            m_bIsStandaloneServer = bIsStandaloneServer;
            m_nMaxSessionsNonEnterprise = nMaxSessionNonEnterprise;

            try {
                //Perform the validation of the database connection, retry once again if failed.
                //Log exception message to EventLog
                bool isUsingDatabase = false;
                // The lambda writes into the captured local, so the value from the Init2 call that
                // ends the retry reaches IsUsingDatabase. The property is set only when no
                // exception escapes.
                RetryHelper.RetryOnException(TimeSpan.FromMinutes(2), TimeSpan.FromSeconds(1), () =>
                {
                    m_oImp.Init2(m_oBootGuid.ToString(), out isUsingDatabase);
                });
                IsUsingDatabase = isUsingDatabase;
            } catch (Exception initEx) {
                //Log exception message to EventLog
                SAEventLogger.WriteErrorToEventLog(initEx.Message);

                //Throw exception if failed for the second time
                SALicInterface.ThrowLicSrvException(this, initEx, m_oImp);
            }
        }

        /// <summary>
        /// Each worker is stopped only if it exists and is then nulled, so a second call skips it.
        /// The workers were given m_oImp, so they are stopped before m_oImp is disposed further
        /// down.
        /// </summary>
        internal void Shutdown()
        {
            if (m_oFlusher != null) {
                m_oFlusher.OnStop();
                m_oFlusher = null;
            }

            if (m_oLicConnCleanup != null) {
                m_oLicConnCleanup.OnStop();
                m_oLicConnCleanup = null;
            }

            if (m_oLicReportsGeneration != null) {
                m_oLicReportsGeneration.OnStop();
                m_oLicReportsGeneration = null;
            }

            if (m_oLicUserManagement != null) {
                m_oLicUserManagement.OnStop();
                m_oLicUserManagement = null;
            }

            //kill license server data reporting
            try {
                // Like its start, a failure to stop data reporting is only logged, so the server
                // still shuts down.
                SALicBackgroundDataReport.Stop();
            } catch (Exception ex) {
                SAEventLogger.WriteErrorToEventLog(ex.Message);
            }

            // DebugInfo
            DebugConnections();

            if (m_oImp != null) {
                m_oImp.Dispose();
                // IsComObject is true only for a runtime-callable wrapper. Releasing it drops the
                // COM reference instead of leaving it to the finalizer.
                if (Marshal.IsComObject(m_oImp)) Marshal.ReleaseComObject(m_oImp);
                m_oImp = null;

                // The activator is disposed only inside this branch, so a second Shutdown, which
                // finds m_oImp null, leaves it alone.
                m_oActivator.Dispose();
                m_oActivator = null;
            }
        }

        /// <summary>
        /// Returning null gives the remoted object an unlimited lease, so remoting never
        /// disconnects it for being idle.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        /// <summary>
        /// A new manager gets CheckLicenseIfExceededMaxSessions as its session-count callback and a
        /// handler that drops it from the map. GetOrCreateHost then returns the tracker for this
        /// session.
        /// </summary>
        internal LicenseTracker GetLicHost(SALicSession oSession)
        {
            return m_oHostMap.GetOrAdd(oSession.MachineKey, key =>
            {
                var licHost = new LicenseSessionManager(m_oImp, CheckLicenseIfExceededMaxSessions, key);
                licHost.AddSessionsClosedHandler(HostOnEvtHostShuttingDown);
                return licHost;
            }).GetOrCreateHost(oSession);
        }
        /// <summary>
        /// Unsubscribes first and then removes the entry, so the next session from that machine
        /// builds a new manager.
        /// </summary>
        private void HostOnEvtHostShuttingDown(object sender, LicenseSessionManager.MachineKeyEventArgs args)
        {
            ((LicenseSessionManager)sender).RemoveSessionsClosedHandler(HostOnEvtHostShuttingDown);
            LicenseSessionManager licHost;
            m_oHostMap.TryRemove(args.MachineKey, out licHost);
        }

        /// <summary>
        /// Releases the session reference only when the host is a SessionReferenceTracker. For any
        /// other host, the as cast gives null and ?. skips the call.
        /// </summary>
        private void OnConnectionShuttingDown(object sender, LicConnection.LicConnectionShuttingDownArgs args)
        {
            ((LicConnection)sender).EvtConnectionShuttingDown -= OnConnectionShuttingDown;
            LicConnection removedConnection;
            m_oLicConnections.TryRemove(args.LicConnectionKey, out removedConnection);
            (args.LicHost as SessionReferenceTracker)?.ReleaseSessionReference(args.Session);
        }

        /// <summary>
        /// Any exception from the license check passes back to the manager that reported the count.
        /// </summary>
        private void CheckLicenseIfExceededMaxSessions(int nSessionCount)
        {
            if (ExceededMaxSessions(nSessionCount))
                CheckEnterpriseOrStandardUpgradeLicense();
        }

        /// <summary>
        /// Throws a fatal max-session error unless an Enterprise or a StandardEditionUpgrade
        /// license checks out. The Enterprise license is tried first.
        /// </summary>
        protected virtual void CheckEnterpriseOrStandardUpgradeLicense()
        {
            if (!CheckLicense(SALicenseIds.Enterprise) && !CheckLicense(SALicenseIds.StandardEditionUpgrade))
                throw new SALicSrvException(this, (int)SALogErrorEnum.LIC_SERVER_ERROR_SAL_MAX_SESSION_EXCEEDED, SALicClientErrResponseEnum.EDRT_FATAL_ERROR);
        }

        /// <summary>
        /// With a limit of 2, a count of 1 gives 1 + 1 &gt; 2, which is false and allowed. A count
        /// of 2 gives 3 &gt; 2, which triggers the license check.
        /// </summary>
        private bool ExceededMaxSessions(int nSessionCount)
        {
            // To support 1 local and X remote sessions per workstation.
            return nSessionCount + 1 > m_nMaxSessionsNonEnterprise;
        }

        /// <summary>
        /// Returns true when the feature check passes and false only for an expired or unknown
        /// license. Any other failure propagates.
        /// </summary>
        private bool CheckLicense(SALicenseIds eLicense)
        {
            try {
                int nCurrentUsage = 0;
                m_oImp.CheckFeatureLicense((int)eLicense, ref nCurrentUsage);
                return true;
            } catch (Exception ex) {
                switch (TranslateToLicSrvException(this, ex, m_oImp).Error)
                {
                    case (int) SALogErrorEnum.LIC_SERVER_ERROR_LIC_EXPIRED:
                    case (int) SALogErrorEnum.LIC_SERVER_ERROR_LIC_FEATURE_NAME_UNKNOWN:
                        return false;
                    default:
                        // A bare throw rethrows the original exception, not the translated
                        // SALicSrvException that was only used to read the code.
                        throw;
                }
            }
        }

        internal void LicConnectionCleanup()
        {
            RemoveDeadConnections();
        }

        // Removes any dead connections from licensing connection list
        private void RemoveDeadConnections()
        {
            // Holds the ToString of each connection disposed in this pass, for the log.
            var lstDeadConnections = new List<string>();
            // Connections whose LastUsed is more than 20 minutes older than local now count as
            // dead.
            var connectionTimeout = DateTime.Now - TimeSpan.FromMinutes(20);

            foreach (var connection in m_oLicConnections) {
                var licConnection = connection.Value;
                // Skipping connections that are already disposed keeps each one from being
                // disposed and logged again on later passes.
                if (!licConnection.IsDisposed && licConnection.LastUsed < connectionTimeout) {
                    lstDeadConnections.Add(licConnection.ToString());
                    licConnection.Dispose();
                }
            }

            // Splits the log into entries of at most 100 names. For 250 dead connections, i is 0,
            // 100 and 200, giving entries of 100, 100 and 50 names.
            if (lstDeadConnections.Count > 0) {
                // Log in groups of 100.
                for (var i = 0; i < lstDeadConnections.Count; i += 100) {
                    // Prepend the total number of dead connections found,
                    // even if they would not all fit in 1 log entry.
                    var strDisposingConnections = "Disposing connections due to inactivity: " +
                                                  Environment.NewLine +
                                                  string.Join(Environment.NewLine, lstDeadConnections.Skip(i).Take(100));
                    SAEventLogger.WriteErrorToEventLog($"{strDisposingConnections}");
                }
            }

            DebugConnections();
        }

        private void DebugConnections()
        {}

        /// <summary>
        /// Returns null on success and a serialized SALicSrvException on failure. The key and boot
        /// GUID come back through the ref parameters.
        /// </summary>
        public byte[] GetLicSrvKey(string strHost, string strName, ref Int64 lLicServerKey, ref Guid oBootGuid)
        {
            try {
                // Set before anything can fail, so even an error reply carries the current boot
                // GUID.
                oBootGuid = m_oBootGuid;
                SALicSession oSession = new SALicSession(strHost);

                if (m_bIsStandaloneServer) {
                    // Check that it is from the local machine.
                    var machineName = "";
                    try {
                        // Uses the fully qualified name of localhost. If the lookup throws, the
                        // plain host name is used instead.
                        var localMachine = Dns.GetHostEntry("localhost");
                        machineName = localMachine.HostName;

                    } catch (Exception)
                    {
                        // If there's an issues with composing fully-qualified host name,
                        // compare with just the machine host name
                        machineName = Dns.GetHostName();
                    }

                    // The comparison is ordinal and ignores case, so "PC1" and "pc1" match.
                    if (!oSession.MachineName.Equals(machineName, StringComparison.OrdinalIgnoreCase))
                        throw new SALicSrvException(this, (int)SALogErrorEnum.LIC_SERVER_ERROR_STANDALONE_SERVER_WRONG_HOST, SALicClientErrResponseEnum.EDRT_FATAL_ERROR);
                }

                // Gets or creates the host tracker before the connection exists, because the
                // connection is built around it.
                LicenseTracker oHost = GetLicHost(oSession);

                // Create a new connection.
                lLicServerKey = Interlocked.Increment(ref m_lLicConnHashKey) - 1;

                // The increment returns the new value, so subtracting 1 gives each caller a unique
                // key of 0, 1, 2 and so on, even under concurrent calls.
                LicConnection oConnection = new LicConnection(m_oImp, oHost, oSession, strName, lLicServerKey);
                // Lets the connection remove itself from m_oLicConnections through
                // OnConnectionShuttingDown.
                oConnection.EvtConnectionShuttingDown += OnConnectionShuttingDown;

                // Only the first key issued by this instance, 0, writes this informational event
                // log entry.
                if (lLicServerKey == 0) {
                    SAEventLogger.WriteToEventLog(new SALicSrvException(this, (int)SALogErrorEnum.LIC_SERVER_ERROR_MAX_SESSION_EXCEEDED, SALicClientErrResponseEnum.EDRT_OK).Message, System.Diagnostics.EventLogEntryType.Information);
                }

                if (!m_oLicConnections.TryAdd(lLicServerKey, oConnection))
                {
                    SAEventLogger.WriteErrorToEventLog("lockGuid.cs" + ":Error adding connection to licensing connection list");
                    throw new Exception("lockGuid.cs" + ":Error adding connection to licensing connection list");
                }
            } catch (Exception ex) {
                // Any failure, including the host check and the add, is translated and returned as
                // bytes, not thrown. The counter has already moved on by then.
                return SALicObjectSerializer.SerializeObject(TranslateToLicSrvException(this, ex, m_oImp));
            }
            return null;
        }

        /// <summary>
        /// Returns null on success or serialized exception bytes. Results travel in oReturn and
        /// oRefArgArray.
        /// </summary>
        public byte[] Execute(Int64 lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation, object[] oArgArray, ref object oReturn,
            ref object[] oRefArgArray)
        {
            // A GUID that does not match belongs to a different instance. The reply asks the
            // client to treat the server as restarted.
            if (oBootGuid.CompareTo(m_oBootGuid) != 0)
                return SALicObjectSerializer.SerializeObject(new SALicSrvException(this, (int)SALogErrorEnum.LIC_SERVER_ERROR_INCOMPATIBLE_VERSION, SALicClientErrResponseEnum.EDRT_SERVER_RESTARTED));

            try {
                switch (eOperation)
                {
                    // These operations do not require a LicConnection.
                    case LicOperationEnum.LIC_OPERATION_GET_USED_LICENSE_MACHINES:
                        // Left as a raw string[], not serialized; ExecuteWithException moves it
                        // into oRefArgArray.
                        oReturn = GetLicHosts();
                        return null;

                    case LicOperationEnum.LIC_OPERATION_GET_DETAILED_USED_LICENSE_MACHINES:
                        // The detailed list is serialized to a byte[] before it goes into oReturn.
                        oReturn = SALicObjectSerializer.SerializeObject(GetConnectedStationLicenses().ToArray());
                        return null;
                }
            } catch (Exception e) {
                // The exception is serialized as caught. Both helpers above already throw
                // SALicSrvException through ThrowLicSrvException.
                return SALicObjectSerializer.SerializeObject(e);
            }

            // All of the other operations require a LicConnection.
            LicConnection licConnection;
            m_oLicConnections.TryGetValue(lLicServerKey, out licConnection);
            // An unknown key leaves licConnection null. Both that case and a disposed connection
            // get the same server-restarted reply as a GUID mismatch, so the client asks for a new
            // key.
            if (licConnection == null || licConnection.IsDisposed)
                return SALicObjectSerializer.SerializeObject(new SALicSrvException(this, (int)SALogErrorEnum.LIC_SERVER_ERROR_INCOMPATIBLE_VERSION, SALicClientErrResponseEnum.EDRT_SERVER_RESTARTED));

            // The connection returns its own serialized error, or null.
            byte[] bRtv = licConnection.Execute(eOperation, oArgArray, ref oReturn, ref oRefArgArray);


            // When the first ref argument is an ArrayList, a ServerData with this server's host
            // list is added to it. If building the list fails, an empty ServerData carrying the
            // exception is added instead.
            if (eOperation == LicOperationEnum.LIC_OPERATION_GET_LICENSE_INFO_ALL)
            {
                ArrayList licServers = oRefArgArray[0] as ArrayList;
                if (licServers != null)
                {
                    try
                    {
                        string[] licHosts = GetLicHosts();
                        licServers.Add(new ServerData(licHosts));
                    }
                    catch (Exception licEx)
                    {
                        licServers.Add(new ServerData(new string[0]) {Exception = licEx});
                    }

                    // The ArrayList is turned back into an object[] so the caller receives the
                    // added entry.
                    oRefArgArray = licServers.ToArray();
                }
            }

            return bRtv;
        }

        /// <summary>
        /// Clients compare this value with the GUID they received, to detect a restart without an
        /// operation.
        /// </summary>
        public Guid Ping()
        {
            return m_oBootGuid;
        }

        // Returns unique connected hosts.
        private string[] GetLicHosts()
        {
            // Local machines are listed once each, skipping connections that are disposed or have
            // no license use. Each remote site is added once per license it holds, with no
            // deduplication, so a site with features holding 3 and 2 licenses adds 5 entries.
            try {
                var hosts = new StringCollection();

                // Hosts count for connections from THIS application server
                //--------------------------------
                var licConnections = m_oLicConnections.Values;

                foreach (var licConnection in licConnections)
                {
                    if (licConnection.IsDisposed || licConnection.LicUseCount <= 0) continue;

                    var hostName = licConnection.MachineName;
                    if (!hosts.Contains(hostName))
                        hosts.Add(hostName);
                }

                // Add the count for connections from other App Servers
                //-----------------------------------------------------
                int remoteClienthostCount = m_oImp.GetRemoteClientCount();
                for (int i = 0; i < remoteClienthostCount; i++)
                {
                    string clientID = "";
                    string clientSiteName = "";
                    string centralSiteGuid = "";
                    int featureID = 0;
                    int licCount = 0;
                    // The implementation fills the site's ID, name and central site GUID by index.
                    m_oImp.GetRemoteClientInfo(i, ref clientID, ref clientSiteName, ref centralSiteGuid);

                    int remoteClientFeatureCount = m_oImp.GetRemoteClientFeatureCount(clientID, centralSiteGuid);
                    for (int j = 0; j < remoteClientFeatureCount; j++)
                    {
                        m_oImp.GetRemoteClientFeature(clientID, centralSiteGuid, j, ref featureID, ref licCount);
                        // The post-decrement loop runs licCount times. A count of 0 or less adds
                        // nothing.
                        while (licCount-- > 0) {
                            hosts.Add(clientSiteName);
                        }
                    }
                }

                var hostsArray = new string[hosts.Count];
                hosts.CopyTo(hostsArray, 0);

                return hostsArray;
            } catch (Exception ex) {
                // ThrowLicSrvException always throws, so a failure reaches the caller as a
                // SALicSrvException.
                ThrowLicSrvException(this, ex, m_oImp);
            }

            return null;
        }

        internal List<IConnectedStationLicense> GetConnectedStationLicenses()
        {
            try {
                // Works on a snapshot of live connections, so connections added or removed during
                // the loop do not affect it.
                var licConnections = m_oLicConnections.Values.Where(licConnection => !licConnection.IsDisposed).ToList();
                var lstLicense = new List<IConnectedStationLicense>();

                // Removes duplicated connection entries from the list
                // To support multiple joined clusters.
                var connsForCluster = new Dictionary<LicenseTracker, string>();

                foreach (var licConnection in licConnections)
                {
                    // The first connection of each tracker records that tracker's HostKey. Later
                    // connections of the same tracker go to the merge branch.
                    if (!connsForCluster.ContainsKey(licConnection.LicHost))
                        connsForCluster.Add(licConnection.LicHost, licConnection.LicHost.HostKey);
                    else
                    {
                        // If a second connection was found,
                        // reset the key to remove cluster id references,
                        // and add the machine name
                        var strHostKey = connsForCluster[licConnection.LicHost];
                        // Parses the recorded key back into a session, so its remaining fields can
                        // be reused in the rebuilt key.
                        var sessionHost = new SALicSession(strHostKey);

                        // Keep track of merged machine names.
                        var mergedMachines =
                            sessionHost.MachineName.Split(new[] { ',' }).ToList();
                        // Recorded names "A,B" plus "B" stay "A,B" after Distinct, while "A" plus
                        // "C" becomes "A,C".
                        mergedMachines.Add(licConnection.LicHost.MachineName);

                        var clusterDetails = new SALicSession(
                            String.Join(",", mergedMachines.Distinct()),
                            sessionHost.SessionID,
                            sessionHost.InstanceID,
                            sessionHost.IsMerge,
                            sessionHost.ClusterID,
                            sessionHost.User,
                            sessionHost.UniqueUserName,
                            sessionHost.WSID);

                        // The merged key replaces the recorded one only when the recorded key
                        // already differs from the tracker's own HostKey.
                        if (strHostKey != licConnection.LicHost.HostKey)
                            connsForCluster[licConnection.LicHost] = clusterDetails.HostKey;
                    }
                }

                // Adds machine info and license usages for local server.
                foreach (var keyValuePair in connsForCluster) {
                    // Each tracker reports its license usage under the key recorded for it.
                    lstLicense.AddRange(keyValuePair.Key.GetConnectedStationLicenses(keyValuePair.Value));
                }

                // App Servers
                //------------

                int remoteClienthostCount = m_oImp.GetRemoteClientCount();
                for (int i = 0; i < remoteClienthostCount; i++) {
                    string clientID = "";
                    string clientSiteName = "";
                    string centralSiteGuid = "";

                    int featureID = 0;
                    int licCount = 0;

                    m_oImp.GetRemoteClientInfo(i, ref clientID, ref clientSiteName, ref centralSiteGuid);
                    int remoteClientFeatureCount = m_oImp.GetRemoteClientFeatureCount(clientID, centralSiteGuid);

                    for (int j = 0; j < remoteClientFeatureCount; j++) {
                        m_oImp.GetRemoteClientFeature(clientID, centralSiteGuid, j, ref featureID, ref licCount);

                        // Each remote site feature gives one HostOnly entry, with the feature's
                        // license count as its usage.
                        lstLicense.Add(new SALicConnectedStationLicense(clientSiteName, featureID, m_oImp.GetSystemLicenseName(featureID), licCount, ConnectedStationType.HostOnly));
                    }
                }

                return lstLicense;
            } catch (Exception ex) {
                ThrowLicSrvException(this, ex, m_oImp);
            }
            return null;
        }

        /// <summary>
        /// Turns the byte[] error from GetLicSrvKey into WCF fault data. A null retEx means
        /// success. The cast holds because GetLicSrvKey only serializes translated
        /// SALicSrvExceptions.
        /// </summary>
        public void GetLicSrvKeyWithException(string strHost, string strName, ref Int64 lLicServerKey, ref Guid oBootGuid, ref SALicSrvExceptionWcf retEx)
        {
            retEx = null;
            byte[] exByteArray = GetLicSrvKey(strHost, strName, ref lLicServerKey, ref oBootGuid);
            if (exByteArray != null)
            {
                SALicSrvException libSrvException = (SALicSrvException)SALicObjectSerializer.DeserializeObject(exByteArray);
                retEx = new SALicSrvExceptionWcf(libSrvException);
            }
        }

        /// <summary>
        /// Calls Execute and turns its error bytes into a SALicSrvExceptionWcf in retEx. Errors
        /// that are not SAL errors are wrapped as non-fatal.
        /// </summary>
        public void ExecuteWithException(Int64 lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray, ref object oReturn,
            ref object[] oRefArgArray, ref SALicSrvExceptionWcf retEx)
        {
            retEx = null;

            LicOperationEnum licOperation = (LicOperationEnum)eOperation;
            byte[] exByteArray = Execute(lLicServerKey, oBootGuid, licOperation, oArgArray, ref oReturn, ref oRefArgArray);

            if (licOperation == LicOperationEnum.LIC_OPERATION_GET_USED_LICENSE_MACHINES || eOperation == 850)
            {
                // Moves the raw string[] into oRefArgArray as object[] and clears oReturn. If
                // oReturn is null, ?. makes oRefArgArray null.
                oRefArgArray = ((string[])oReturn)?.Cast<object>().ToArray();
                oReturn = null;
            }

            if (exByteArray != null) {
                // Raw exceptions come back here from the operation switch in Execute.
                Exception libEx = (Exception)SALicObjectSerializer.DeserializeObject(exByteArray);
                SALicSrvException libSrvException = null;
                if (libEx is SALicSrvException) {
                    libSrvException = (SALicSrvException)libEx;
                } else {
                    //add up the fault exception here...
                    libSrvException = new SALicSrvException(this, 7002, SALicClientErrResponseEnum.EDRT_PREV_NON_FATAL_ERROR,
                        libEx, "");
                }

                retEx = new SALicSrvExceptionWcf(libSrvException);
            }
        }

        /// <summary>
        /// Send a request to license server and get back a response
        /// </summary>
        public object Execute2(string strHost, string strName, ref Int64 lLicServerKey, ref Guid oBootGuid, DateTime clientDate, LicOperationEnum eOperation, bool bDisposeConnection, object[] oArgArray, ref object[] oRefArgArray)
        {
            // Checks the client date before any other work, so a bad clock fails without creating
            // a key.
            ValidateDateDiff(clientDate);
            bool bTriedOnce = false;
            object oRetVal;

            // -1 means the caller holds no key yet. A new one is requested, and its errors are
            // thrown as a fault.
            if (lLicServerKey == -1)
            {
                SALicSrvExceptionWcf retEx = null;
                GetLicSrvKeyWithException(strHost, strName, ref lLicServerKey, ref oBootGuid, ref retEx);
                if (retEx != null)
                {
                    throw new System.ServiceModel.FaultException<SALicSrvExceptionWcf>(retEx);
                }

                bTriedOnce = true;
            }

            try
            {
                oRetVal = ExecuteWithFaultException(lLicServerKey, oBootGuid, eOperation, oArgArray, ref oRefArgArray);
            } catch (Exception)
            {
                // A key created by this call is disposed on failure as well, so it is not left
                // open.
                if (bTriedOnce)
                {
                    bDisposeConnection = true;
                }
                throw;
            } finally
            {
                // Also runs on success when the caller asks for it. Setting the ref key back to -1
                // makes the next call request a new key.
                if (bDisposeConnection)
                {
                    object[] retArray = null;
                    ExecuteWithFaultException(lLicServerKey, oBootGuid, LicOperationEnum.LIC_OPERATION_DISPOSE,
                        null, ref retArray);
                    lLicServerKey = -1;
                }
            }

            return oRetVal;
        }

        public string GetServerVersion()
        {
            return m_strServerVersion;
        }

        /// <summary>
        /// Builds debug data with host and user details masked. Connections come first, then each
        /// host manager, then usage for the collected feature IDs.
        /// </summary>
        public DebugInfo GetConnectedStationsDebugInfo()
        {

            var licConnectionInfos = m_oLicConnections.Values
                .Where(conn => !conn.IsDisposed)
                .Select(conn =>
                {
                    // MaskText is applied to each string that may carry identifying sections.
                    var connKey = MaskText(conn.ToString());
                    var hostName = MaskText(conn.MachineName);
                    var hostKeyWithCluster = MaskText("cluster:" + conn.LicHost.ClusterID + ",hostkey:" + conn.LicHost.HostKey);
                    var licenseNames = conn.LicHost.GetConnectedStationLicenses(conn.LicHost.MachineName).ToList();
                    return new ConnectionDebugInfo(connKey, conn.LicConnectionKey, hostName, hostKeyWithCluster, licenseNames);
                })
                .ToList();

            var featureIds = new List<int>();
            var hostMapsInfos = new List<HostMapsDebugInfo>();

            foreach (var map in m_oHostMap)
            {
                var licHost = map.Value;
                // The same featureIds list goes to every manager and is read afterwards for the
                // usage lookups.
                hostMapsInfos.Add(licHost.GetDebugInfo(featureIds));
            }

            var featureUsages = new List<string>();

            featureIds.ForEach(i =>
            {
                var featureInfo = m_oImp.GetLicenseInfoFromID(i);
                // The using block disposes the feature info through SAComDisposer as soon as its
                // fields have been read.
                using (new SAComDisposer(featureInfo))
                {
                    featureUsages.Add(String.Format("Name:{0} MaxUsage:{1}, CurrentUsage:{2}", featureInfo.Name,
                        featureInfo.FeatureCountMax, featureInfo.FeatureCountCurrent));
                }
            });


            return new DebugInfo(licConnectionInfos, hostMapsInfos, featureUsages.ToList());


        }

        /// <summary>
        /// Splits on ';' and then '='. Each section whose key starts with MACHINENAME, IP, HOST or
        /// USER, ignoring case, keeps only its key plus a marker. For example,
        /// "MACHINENAME=pc1;SID=5" becomes "MACHINENAME&lt;= MASKED =&gt;;SID=5". A section with
        /// zero or several '=' signs is kept as it is.
        /// </summary>
        public static string MaskText(string value)
        {
            var maskedText = new StringBuilder();

            // Mask other info if logging to debugInfo
            var sections = value.Split(';');
            var i = 0;
            foreach (var section in sections)
            {
                var keyValPair = section.Split('=');
                i++;
                if (keyValPair.Length == 2 && (keyValPair[0].StartsWith("MACHINENAME", true, CultureInfo.InvariantCulture)
                                                || keyValPair[0].StartsWith("IP", true, CultureInfo.InvariantCulture)
                                                || keyValPair[0].StartsWith("HOST", true, CultureInfo.InvariantCulture)
                                                || keyValPair[0].StartsWith("USER", true, CultureInfo.InvariantCulture)))
                {
                    maskedText.Append(keyValPair[0] + "<= MASKED =>");
                } else
                {
                    maskedText.Append(section);
                }

                // Adds a ';' between sections but not after the last one, so the section count is
                // preserved.
                if (i < sections.Length)
                    maskedText.Append(";");
            }
            return maskedText.ToString();
        }


        #endregion

        #region          Utilities <<WCF FAULT EXCEPTIONS> >



        /// <summary>
        /// Calls ExecuteWithException and rethrows any returned error as a
        /// FaultException&lt;SALicSrvExceptionWcf&gt;, for Execute2.
        /// </summary>
        private object ExecuteWithFaultException(Int64 lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation,
           object[] oArgArray, ref object[] oRefArgArray)
        {
            SALicSrvExceptionWcf retEx = null;
            object oReturn = null;
            ExecuteWithException(lLicServerKey, oBootGuid, (int)eOperation, oArgArray, ref oReturn, ref oRefArgArray, ref retEx);
            if (retEx != null)
            {
                throw new System.ServiceModel.FaultException<SALicSrvExceptionWcf>(retEx);
            }

            return oReturn;
        }

        /// <summary>
        /// Both times are compared in UTC. Days truncates toward zero, so a gap of 2 days 23 hours
        /// passes and 3 days fails, and a client 19 hours ahead gives 0.
        /// </summary>
        private static void ValidateDateDiff(DateTime clientDate)
        {
            TimeSpan diff = DateTime.Now.ToUniversalTime() - clientDate.ToUniversalTime();

            // 2 days max (foreign office customer works in timezone 19h future
            if (Math.Abs(diff.Days) > 2)
            {
                // The message carries the server date and the client date as short date strings in
                // the current culture.
                var dateErr = new SALicSrvExceptionWcf()
                {
                    Error = (int)SALogErrorEnum.LIC_SERVER_ERROR_SAL_DATE_CHECK_FAILED,
                    Message = DateTime.Now.ToShortDateString() + "," + clientDate.ToShortDateString()
                };

                throw new System.ServiceModel.FaultException<SALicSrvExceptionWcf>(dateErr);
            }
        }

        /// <summary>
        /// On success, oReturn must hold a serialized SALicenseInfo. Any other result, and any
        /// error that is not a SAL error, becomes a protocol-mismatch message in retEx, with
        /// licInfo set to null.
        /// </summary>
        public void GetLicenseInfo(Int64 lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray,
            ref object oReturn, ref object[] oRefArgArray, ref SALicenseInfo licInfo,
            ref SALicSrvExceptionWcf retEx)
        {
            var exByteArray = Execute(lLicServerKey, oBootGuid, (LicOperationEnum)eOperation, oArgArray, ref oReturn,
                    ref oRefArgArray);

            if (exByteArray == null)
            {
                var deserializedReturn = SALicObjectSerializer.DeserializeObject(oReturn as byte[]);
                if (deserializedReturn is SALicenseInfo)
                {
                    licInfo = (SALicenseInfo)deserializedReturn;
                    retEx = null;
                } else
                {
                    retEx = new SALicSrvExceptionWcf();
                    retEx.Message = "SALicenseInfo not returned by the server, potential protocol mismatch";
                    licInfo = null;
                }

                return;
            } else
            {
                object libEx = SALicObjectSerializer.DeserializeObject(exByteArray);
                if (libEx is SALicSrvException)
                {
                    retEx = new SALicSrvExceptionWcf((SALicSrvException)libEx);
                    licInfo = null;
                    return;
                } else
                {
                    retEx = new SALicSrvExceptionWcf
                    {
                        Message = "Got Byte[] but not an Exception - SALicObjectSerializer.DeserializeObject((byte[])oReturn) not returned SALicenseInfo, potential protocol mismatch"
                    };
                    licInfo = null;
                    return;
                }
            }
        }

        #endregion

        #region Error Handling
        /*
        * It isn't safe to cross an AppDomain boundary with an exception, so all we cross with is "text".
        * An AppDomain boundary is crossed when going from the UI to a Local Server/service,
        * and when going from a Service/Server to the Licensing OCX.
        * 
        * Begin error code format:
        * aaaabbb, where aaaa is the COM error code, and bbb is the SAL error code.
        * If a SAL specific error is detected (eg LIC_SERVER_ERROR_LIC_NOT_FOUND),
        * we transfer back a SAL error code (8023) for the UI, which will look up the correct error code. 
        * 
        * 
        * Layers involved, all involving the boundary conditions above.
        *		Wire: A System exception which the UI (and anything else) should handle.
        *		LIC Validation Layer (VLayer) and Client connector Layer (CLayer):
        *			ClientCheck --> LAYER1 --> LAYERn --> LibExceptionCheck
        *		ServerOCXConnection Class
        *			LIC Layer: LAYER1 --> Layer2 --> Layer N
        *	    	OCX Layer: LAYER 1 --> Layer 2 --> Layer N
        *	    	
        */

        //Map a COM or normal exception to a SALicServerException
        internal static SALicSrvException TranslateToLicSrvException(object oSource, Exception oException, ILicInterfaceImp oImp, string extraInfo = "")
        {
            // Handles three cases. A SALicSrvException passes through unchanged. A COM error in
            // the SAL range keeps its code, a COM error outside it becomes a fatal COM error, and
            // anything else becomes a fatal unknown error.
            if (oException is SALicSrvException) {
                //Already the desired sal exception
                return (SALicSrvException)oException;
            }

            if (oException is COMException) {
                var cEx = (COMException)oException;
                // For example, an ErrorCode of 0x80041F57 masks to 0x1F57, which is 8023. That is
                // within 8000 to 9999, so it is kept as a SAL code.
                var errCode = GetLicSrvError(cEx.ErrorCode);
                if (errCode != 0) {
                    //case 1) a sal server error   e.g. LIC_SERVER_ERROR_LIC_NOT_FOUND
                    //        determine error call back for the client
                    var clientResponse = DetermineClientResponse(oImp, errCode);
                    // The client response depends on whether the implementation reports a
                    // background failure.
                    return new SALicSrvException(oSource, errCode, clientResponse, cEx.Message, extraInfo);
                }
                // case 2) normal COM exception which not converted into SA code;
                return new SALicSrvException(oSource, (int)SALogErrorEnum.LIC_SERVER_ERROR_COM, SALicClientErrResponseEnum.EDRT_FATAL_ERROR, (cEx.ErrorCode.ToString() + "," + cEx.Message), extraInfo);
            }
            // case 3) Non-com, non thread exceptions.
            return new SALicSrvException(oSource, (int)SALogErrorEnum.LIC_SERVER_ERROR_UNKNOWN, SALicClientErrResponseEnum.EDRT_FATAL_ERROR, oException, "");
        }

        //Translate a COM error into a SALicServerException, throwing the new exception
        public static void ThrowLicSrvException(object oSource, Exception oException, ILicInterfaceImp oImp, string extraInfo = "")
        {
            // Always throws, so code after a call to it is never reached.
            throw TranslateToLicSrvException(oSource, oException, oImp, extraInfo);
        }

        //Wrap a base exception (i.e. COM or unknown) within a more specific message
        internal static void WrapLicSrvException(object oSource, Exception oException, ILicInterfaceImp oImp, int nCode)
        {
            // Always throws a SALicSrvException carrying the caller's nCode. The original error's
            // code, source and message are folded into its text.
            string strAppendMsg;
            // Fatal unless a SAL exception brings its own response, or a COM error in the SAL
            // range gets one from DetermineClientResponse.
            SALicClientErrResponseEnum clientResponse = SALicClientErrResponseEnum.EDRT_FATAL_ERROR;

            if (oException is SALicSrvException) {
                var srvEx = (SALicSrvException)oException;
                strAppendMsg = srvEx.Error + "," + srvEx.Source + "," + srvEx.Message;
                clientResponse = srvEx.ClientResponse;
            } else if (oException is COMException) {
                var comEx = (COMException)oException;
                strAppendMsg = comEx.ErrorCode + "," + comEx.Source + "," + comEx.Message;

                int errCode = GetLicSrvError(comEx.ErrorCode);
                if (errCode != 0) {
                    //determine error call back for the client
                    clientResponse = DetermineClientResponse(oImp, errCode);
                }
            } else {
                // case 3) Non-com, non thread exceptions.
                strAppendMsg = oException.Source + "," + oException.Message;
            }

            throw new SALicSrvException(oSource, nCode, clientResponse, strAppendMsg);
        }

        //Determine the error response for the client based on the error.
        private static SALicClientErrResponseEnum DetermineClientResponse(ILicInterfaceImp oImp, int eError)
        {
            // The result depends only on whether CheckForBackgroundException throws. It is
            // non-fatal if the check passes and fatal if it throws.
            var licClientErrResponseEnum = SALicClientErrResponseEnum.EDRT_PREV_NON_FATAL_ERROR;
            //update result for some special code
            if (licClientErrResponseEnum == SALicClientErrResponseEnum.EDRT_PREV_NON_FATAL_ERROR)
            {
                try
                {
                    oImp.CheckForBackgroundException();
                }
                catch
                {
                    licClientErrResponseEnum = SALicClientErrResponseEnum.EDRT_FATAL_ERROR;
                }
            }

            return licClientErrResponseEnum;
        }

        //Only return a code >8000 if the COM error is SA licensing.
        private static int GetLicSrvError(int nComErrorCode)
        {
            // Keeps only the low 16 bits of the HRESULT and returns them when they fall within
            // 8000 to 9999. Otherwise it returns 0, which callers read as not a SAL error.
            var nServerErrorCode = nComErrorCode & 0xffff;
            if (nServerErrorCode >= 8000 && nServerErrorCode <= 9999)
                return nServerErrorCode;
            return 0;
        }
        #endregion
    }
}
