/*
 * Serves one client connection: Execute maps each LicOperationEnum value onto its host's
 * LicenseTracker or straight onto the licence engine, and returns any failure as a serialized
 * exception instead of throwing. The connection keeps one entry per feature licence it was granted
 * and whether it has registered with its host as a cluster client; both are guarded by the lock on
 * the features list. Dispose gives back everything still held, runs its release only once, and
 * then raises EvtConnectionShuttingDown so the owner can drop the connection.
 */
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
        /// <summary>
        /// Carries the key, tracker and session of the connection being disposed, so a subscriber
        /// has what it needs without asking the connection again.
        /// </summary>
        internal class LicConnectionShuttingDownArgs : EventArgs
        {
            public LicConnectionShuttingDownArgs(long licConnectionKey, LicenseTracker licHost, SALicSession session)
            {
                LicConnectionKey = licConnectionKey;
                LicHost = licHost;
                Session = session;
            }

            public long LicConnectionKey { get; }
            public LicenseTracker LicHost { get; }
            public SALicSession Session { get; }
        }

        private readonly ILicInterfaceImp licenseImp;
        private readonly SALicSession session;
        private readonly string name;
        /// <summary>
        /// Feature licences requested and not yet released, one entry per request.
        /// </summary>
        private readonly List<int> features = new List<int>();
        /// <summary>
        /// Set on the first cluster request and cleared only by Dispose; it is read and written
        /// under the lock on features.
        /// </summary>
        private bool isClusterClient;

        /// <summary>
        /// LastUsed starts at the time of creation, so a new connection does not look idle before
        /// its first operation.
        /// </summary>
        internal LicConnection(ILicInterfaceImp imp, LicenseTracker licHost, SALicSession session, string name, long licConnectionKey)
        {
            licenseImp = imp;
            LicHost = licHost;
            this.session = session;
            this.name = name;
            LicConnectionKey = licConnectionKey;
            LastUsed = DateTime.Now;
        }

        internal event EventHandler<LicConnectionShuttingDownArgs> EvtConnectionShuttingDown;

        internal static string GetAppVersion()
        {
            return Assembly.GetExecutingAssembly().GetName().Version.ToString();
        }

        internal LicenseTracker LicHost { get; }

        internal long LicConnectionKey { get; }

        internal string MachineName => session.MachineName;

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
                // The same lock guards isClusterClient, so the sum is taken from one consistent
                // state.
                lock (features)
                {
                    return features.Count + (isClusterClient ? 1 : 0);
                }
            }
        }

        public override string ToString()
        {
            return $"CONNECTION={LicConnectionKey};NAME={name};{session}";
        }

        /// <summary>
        /// Returns null on success, else the serialized SALicSrvException.
        /// </summary>
        internal byte[] Execute(LicOperationEnum operation, object[] args, ref object returnValue, ref object[] refArgs)
        {
            // Stamped before the operation runs, so a failed operation also counts as use.
            LastUsed = DateTime.Now;
            try
            {
                int graceDays = 0;
                switch (operation)
                {
                    case LicOperationEnum.LIC_OPERATION_DISPOSE:
                        Dispose();
                        break;

                    case LicOperationEnum.LIC_OPERATION_REQUEST_FEATURE_LICENSE:
                        // The tracker is asked first; if it throws, nothing is added, and Dispose
                        // never releases a licence that was not granted. Two requests for id 5 add
                        // two entries.
                        LicHost.RequestFeatureLicense((int)args[0], ref graceDays);
                        lock (features)
                        {
                            features.Add((int)args[0]);
                        }
                        returnValue = graceDays;
                        break;

                    case LicOperationEnum.LIC_OPERATION_RELEASE_FEATURE_LICENSE:
                        lock (features)
                        {
                            // Remove drops a single entry, so with two entries for id 5 one
                            // release leaves one. An id this connection does not hold is ignored
                            // without error and is not released.
                            if (features.Remove((int)args[0]))
                            {
                                LicHost.ReleaseFeatureLicense((int)args[0]);
                            }
                        }
                        break;

                    case LicOperationEnum.LIC_OPERATION_CHECK_FEATURE_LICENSE:
                        int currentUsage = 0;
                        // The check goes to the engine directly and does not pass through the
                        // host's tracker.
                        licenseImp.CheckFeatureLicense((int)args[0], ref currentUsage);
                        returnValue = currentUsage;
                        break;

                    case LicOperationEnum.LIC_OPERATION_REQUEST_CLUSTER_LICENSE:
                        returnValue = LicHost.RequestClusterLicense((int)args[0], (int)args[1], ref graceDays, out int reserveId, out int expireTime, out int usedLicenses);
                        refArgs = new object[] { graceDays, reserveId, expireTime, usedLicenses };
                        // The host releases its cluster licences when its last client is gone.
                        lock (features)
                        {
                            // The tracker is called on every request, but the client name is
                            // registered only on the first one, so repeated requests add no extra
                            // names.
                            if (!isClusterClient)
                            {
                                LicHost.AddClientName(name);
                                isClusterClient = true;
                            }
                        }
                        break;

                    case LicOperationEnum.LIC_OPERATION_REQUEST_NAMED_USER_LICENSE:
                        LicHost.RequestNamedUserLicense((int)args[0], (string)args[1], (string)args[2], (string)args[3], ref graceDays);
                        returnValue = graceDays;
                        break;

                    case LicOperationEnum.LIC_OPERATION_GET_LICENSE_INFO:
                        CLicenseInfoImp info = licenseImp.GetLicenseInfoFromID((int)args[0]);
                        // The disposer frees the engine's info object when the block ends, also
                        // when serialization throws.
                        using (new SAComDisposer(info))
                        {
                            returnValue = SALicObjectSerializer.SerializeObject(LicenseInfoFactory.GetLicenseInfoObject(info));
                        }
                        break;

                    case LicOperationEnum.LIC_OPERATION_GET_LICENSE_INFO_ALL:
                        ArrayList infos = new ArrayList();
                        int licenseCount = licenseImp.GetLicenseCount();
                        for (int i = 0; i < licenseCount; i++)
                        {
                            CLicenseInfoImp indexInfo = licenseImp.GetLicenseInfoFromIndex(i);
                            using (new SAComDisposer(indexInfo))
                            {
                                infos.Add(LicenseInfoFactory.GetLicenseInfoObject(indexInfo));
                            }
                        }
                        // refArgs gets one element: an ArrayList of licence infos in index order 0
                        // to count-1, empty when the count is 0.
                        refArgs = new object[] { infos };
                        break;

                    default:
                        // Every value not handled above ends here, for example
                        // GET_USED_LICENSE_MACHINES, and comes back as a fatal error.
                        throw new SALicSrvException(this, (int)SALogErrorEnum.LIC_SERVER_ERROR_UNKNOWN, SALicClientErrResponseEnum.EDRT_FATAL_ERROR, "Unknown operation " + operation);
                }
            }
            catch (Exception ex)
            {
                // Any exception, including a failed cast or a too-short args array, is translated
                // and returned as bytes, not thrown.
                return SALicObjectSerializer.SerializeObject(SALicInterface.TranslateToLicSrvException(this, ex, licenseImp));
            }
            // A null result means success; returnValue and refArgs change only for operations that
            // set them.
            return null;
        }

        /// <summary>
        /// Releases the licences still held and tells the server that the connection is gone.
        /// </summary>
        public void Dispose()
        {
            lock (features)
            {
                // Checked under the lock, so a second call, such as the DISPOSE operation followed
                // by the idle cleanup, neither releases again nor raises the event twice.
                if (IsDisposed) return;
                IsDisposed = true;
                foreach (int feature in features)
                {
                    LicHost.ReleaseFeatureLicense(feature);
                }
                features.Clear();
                if (isClusterClient)
                {
                    LicHost.RemoveClientName(name);
                    isClusterClient = false;
                }
            }
            // Raised after the lock is left, so handlers do not run while features is locked.
            EvtConnectionShuttingDown?.Invoke(this, new LicConnectionShuttingDownArgs(LicConnectionKey, LicHost, session));
        }
    }
}
