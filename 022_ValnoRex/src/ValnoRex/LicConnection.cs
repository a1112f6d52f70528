using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using ACLicInf;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using Galtarix.SAL.Server;
using Galtarix.SAL.Server.Constants;

namespace ValnoRex
{
    /// <summary>
    /// One client connection: runs its operations against its host's licence tracker and the
    /// engine, and keeps the licences it holds so that Dispose releases them.
    /// </summary>
    internal class LicConnection : IDisposable
    {
        internal class LicConnectionShuttingDownArgs : EventArgs
        {
            public LicConnectionShuttingDownArgs(long lLicConnectionKey, LicenseTracker oLicHost, SALicSession oSession)
            {
                LicConnectionKey = lLicConnectionKey;
                LicHost = oLicHost;
                Session = oSession;
            }

            public long LicConnectionKey { get; }
            public LicenseTracker LicHost { get; }
            public SALicSession Session { get; }
        }

        private readonly ILicInterfaceImp m_oImp;
        private readonly SALicSession m_oSession;
        private readonly string m_strName;
        /// <summary>
        /// Feature licences requested and not yet released, one entry per request.
        /// </summary>
        private readonly List<int> m_lstFeatures = new List<int>();
        private bool m_bClusterClient;

        internal LicConnection(ILicInterfaceImp oImp, LicenseTracker oLicHost, SALicSession oSession, string strName, long lLicConnectionKey)
        {
            m_oImp = oImp;
            LicHost = oLicHost;
            m_oSession = oSession;
            m_strName = strName;
            LicConnectionKey = lLicConnectionKey;
            LastUsed = DateTime.Now;
        }

        internal event EventHandler<LicConnectionShuttingDownArgs> EvtConnectionShuttingDown;

        internal static string GetAppVersion()
        {
            return Assembly.GetExecutingAssembly().GetName().Version.ToString();
        }

        internal LicenseTracker LicHost { get; }

        internal long LicConnectionKey { get; }

        internal string MachineName => m_oSession.MachineName;

        internal bool IsDisposed { get; private set; }

        /// <summary>
        /// Time of the last operation; the cleanup worker disposes connections idle too long.
        /// </summary>
        internal DateTime LastUsed { get; set; }

        /// <summary>
        /// Feature licences held, plus one while the connection uses its host's cluster licences.
        /// </summary>
        internal int LicUseCount
        {
            get
            {
                lock (m_lstFeatures)
                {
                    return m_lstFeatures.Count + (m_bClusterClient ? 1 : 0);
                }
            }
        }

        public override string ToString()
        {
            return $"CONNECTION={LicConnectionKey};NAME={m_strName};{m_oSession}";
        }

        /// <summary>
        /// Returns null on success, else the serialized SALicSrvException.
        /// </summary>
        internal byte[] Execute(LicOperationEnum eOperation, object[] oArgArray, ref object oReturn, ref object[] oRefArgArray)
        {
            LastUsed = DateTime.Now;
            try
            {
                int nGraceDays = 0;
                switch (eOperation)
                {
                    case LicOperationEnum.LIC_OPERATION_DISPOSE:
                        Dispose();
                        break;

                    case LicOperationEnum.LIC_OPERATION_REQUEST_FEATURE_LICENSE:
                        LicHost.RequestFeatureLicense((int)oArgArray[0], ref nGraceDays);
                        lock (m_lstFeatures)
                        {
                            m_lstFeatures.Add((int)oArgArray[0]);
                        }
                        oReturn = nGraceDays;
                        break;

                    case LicOperationEnum.LIC_OPERATION_RELEASE_FEATURE_LICENSE:
                        lock (m_lstFeatures)
                        {
                            if (m_lstFeatures.Remove((int)oArgArray[0]))
                            {
                                LicHost.ReleaseFeatureLicense((int)oArgArray[0]);
                            }
                        }
                        break;

                    case LicOperationEnum.LIC_OPERATION_CHECK_FEATURE_LICENSE:
                        int nCurrentUsage = 0;
                        m_oImp.CheckFeatureLicense((int)oArgArray[0], ref nCurrentUsage);
                        oReturn = nCurrentUsage;
                        break;

                    case LicOperationEnum.LIC_OPERATION_REQUEST_CLUSTER_LICENSE:
                        oReturn = LicHost.RequestClusterLicense((int)oArgArray[0], (int)oArgArray[1], ref nGraceDays, out int nReserveId, out int nExpireTime, out int nUsedLicenses);
                        oRefArgArray = new object[] { nGraceDays, nReserveId, nExpireTime, nUsedLicenses };
                        // The host releases its cluster licences when its last client is gone.
                        lock (m_lstFeatures)
                        {
                            if (!m_bClusterClient)
                            {
                                LicHost.AddClientName(m_strName);
                                m_bClusterClient = true;
                            }
                        }
                        break;

                    case LicOperationEnum.LIC_OPERATION_REQUEST_NAMED_USER_LICENSE:
                        LicHost.RequestNamedUserLicense((int)oArgArray[0], (string)oArgArray[1], (string)oArgArray[2], (string)oArgArray[3], ref nGraceDays);
                        oReturn = nGraceDays;
                        break;

                    case LicOperationEnum.LIC_OPERATION_GET_LICENSE_INFO:
                        CLicenseInfoImp oInfo = m_oImp.GetLicenseInfoFromID((int)oArgArray[0]);
                        using (new SAComDisposer(oInfo))
                        {
                            oReturn = SALicObjectSerializer.SerializeObject(LicenseInfoFactory.GetLicenseInfoObject(oInfo));
                        }
                        break;

                    case LicOperationEnum.LIC_OPERATION_GET_LICENSE_INFO_ALL:
                        ArrayList lstInfos = new ArrayList();
                        int nLicenseCount = m_oImp.GetLicenseCount();
                        for (int i = 0; i < nLicenseCount; i++)
                        {
                            CLicenseInfoImp oIndexInfo = m_oImp.GetLicenseInfoFromIndex(i);
                            using (new SAComDisposer(oIndexInfo))
                            {
                                lstInfos.Add(LicenseInfoFactory.GetLicenseInfoObject(oIndexInfo));
                            }
                        }
                        oRefArgArray = new object[] { lstInfos };
                        break;

                    default:
                        throw new SALicSrvException(this, (int)SALogErrorEnum.LIC_SERVER_ERROR_UNKNOWN, SALicClientErrResponseEnum.EDRT_FATAL_ERROR, "Unknown operation " + eOperation);
                }
            }
            catch (Exception ex)
            {
                return SALicObjectSerializer.SerializeObject(SALicInterface.TranslateToLicSrvException(this, ex, m_oImp));
            }
            return null;
        }

        /// <summary>
        /// Releases the licences still held and tells the server that the connection is gone.
        /// </summary>
        public void Dispose()
        {
            lock (m_lstFeatures)
            {
                if (IsDisposed) return;
                IsDisposed = true;
                foreach (int nFeature in m_lstFeatures)
                {
                    LicHost.ReleaseFeatureLicense(nFeature);
                }
                m_lstFeatures.Clear();
                if (m_bClusterClient)
                {
                    LicHost.RemoveClientName(m_strName);
                    m_bClusterClient = false;
                }
            }
            EvtConnectionShuttingDown?.Invoke(this, new LicConnectionShuttingDownArgs(LicConnectionKey, LicHost, m_oSession));
        }
    }
}
