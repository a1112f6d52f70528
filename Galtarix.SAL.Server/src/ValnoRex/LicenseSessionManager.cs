/*
 * Maps license sessions to shared SessionReferenceTracker hosts and keeps that map consistent as
 * trackers release their sessions. GetOrCreateHost chooses or creates a tracker: all cluster
 * sessions share one tracker, and mergeable sessions may share one through mergeSession,
 * keySession and the mergeReused flag. Each new tracker's SessionReleased event routes back to
 * HostOnReleasing, which removes the entry, repairs the merge state and raises SessionsClosed once
 * the map is empty. The callback passed in is told the count of virtual (activation client) hosts
 * as they are created. All map access is guarded by locking the sessions dictionary itself.
 */
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using Galtarix.SAL.Server;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ValnoRex
{
    internal class LicenseSessionManager
    {
        internal class MachineKeyEventArgs : EventArgs
        {
            private readonly string key;

            public MachineKeyEventArgs(string key)
            {
                this.key = key;
            }

            public string MachineKey
            {
                get { return this.key; }
            }
        }

        protected readonly ILicInterfaceImp licImp;
        private readonly Action<int> checkSessionCountChanged;
        private readonly SALicSession keySession;
        /// <summary>
        /// Keyed by SALicSession equality. For cluster sessions only the first cluster session's
        /// key is stored, and later cluster sessions reuse its tracker.
        /// </summary>
        protected readonly Dictionary<SALicSession, SessionReferenceTracker> sessions = new Dictionary<SALicSession, SessionReferenceTracker>();

        /// <summary>
        /// The mergeable session whose tracker other mergeable sessions with SessionID 0 reuse;
        /// mergeReused records that some session has shared a tracker this way.
        /// </summary>
        protected SALicSession mergeSession;
        protected bool mergeReused;
        /// <summary>
        /// Number of live virtual hosts, raised in CreateHostInfo and lowered in HostOnReleasing.
        /// </summary>
        protected int sessionCount;

        public LicenseSessionManager(ILicInterfaceImp imp, Action<int> checkSessionCountFunc, string key)
        {
            this.licImp = imp;
            this.checkSessionCountChanged = checkSessionCountFunc;
            // A placeholder session that carries only the machine key; it serves as a lookup key
            // for a mergeable tracker and supplies the key for SessionsClosed.
            this.keySession = new SALicSession(key, 0, 0, true, "", "", "", "");
        }

        private event EventHandler<MachineKeyEventArgs> SessionsClosed;

        public void AddSessionsClosedHandler(EventHandler<MachineKeyEventArgs> handler)
        {
            SessionsClosed += handler;
        }

        public void RemoveSessionsClosedHandler(EventHandler<MachineKeyEventArgs> handler)
        {
            SessionsClosed -= handler;
        }


        /// <summary>
        /// The tracker is found or created under the lock, but the reference is added after the
        /// lock is released. Every call adds one reference, including calls that reuse an existing
        /// tracker.
        /// </summary>
        public SessionReferenceTracker GetOrCreateHost(SALicSession session)
        {
            SessionReferenceTracker host = null;
            lock (sessions)
            {
                if (session.IsCluster)
                {
                    // Any stored cluster key matches, so every cluster session shares the same
                    // tracker no matter which cluster session created it.
                    host = sessions.FirstOrDefault(h => h.Key.IsCluster).Value;
                    if (host == null)
                    {
                        host = CreateHostInfo(session);
                        sessions.Add(session, host);
                    }
                }
                else
                {
                    if (sessions.ContainsKey(session))
                    {
                        host = sessions[session];
                    }
                    else
                    {
                        host = CreateClusterHost(session);
                        sessions.Add(session, host);
                    }
                }
            }
            host.AddSessionReference(session);
            return host;
        }

        /// <summary>
        /// Reached only for non-cluster sessions that are not yet in the map. Example: a mergeable
        /// session with a nonzero SessionID arrives while mergeSession is null; it becomes
        /// mergeSession and takes over the tracker stored under keySession if there is one. A later
        /// mergeable session with SessionID 0 then gets the tracker stored under mergeSession, with
        /// mergeReused set. A non-mergeable session always gets a new tracker.
        /// </summary>
        private SessionReferenceTracker CreateClusterHost(SALicSession session)
        {
            if (session.IsMergable && session.SessionID == 0)
            {
                if (this.mergeSession != null)
                {
                    var mergedHost = sessions[this.mergeSession];
                    mergeReused = true;
                    return mergedHost;
                }
                return CreateHostInfo(session);
            }
            else if (session.IsMergable && this.mergeSession == null)
            {
                this.mergeSession = session;
                SessionReferenceTracker mergableHost;
                if (sessions.TryGetValue(keySession, out mergableHost))
                {
                    mergeReused = true;
                    return mergableHost;
                }
            }

            return CreateHostInfo(session);
        }

        /// <summary>
        /// Our logic for counting sessions works fine for the real stations. However, the activation client uses a virtual hostname and doesn't have session and instance on creation.
        /// This has to happen after we get the units result, so specifying a hostname at setup is too early.
        /// countSessionCount indicates whether this is the virtual hostname of the activation client. This can be told from session and instance being zero and the user being empty.
        /// </summary>
        private static bool isVirtual(SALicSession session)
        {
            // A non-cluster session with InstanceID 0 and no user counts as the virtual activation
            // client host.
            return session.InstanceID == 0 && !session.IsCluster && string.IsNullOrEmpty(session.User);
        }

        private SessionReferenceTracker CreateHostInfo(SALicSession session)
        {
            // Post-increment: when sessionCount is 2, the callback receives 2 and the count
            // becomes 3.
            if (isVirtual(session))
                this.checkSessionCountChanged(this.sessionCount++);

            var host = new SessionReferenceTracker(this.licImp, session);
            host.SessionReleased += HostOnReleasing;
            return host;
        }

        /// <summary>
        /// Runs for every release raised by a tracker this manager created. It removes the released
        /// session's key even when the tracker still has other references.
        /// </summary>
        private void HostOnReleasing(object sender, SessionReferenceTracker.SessionReleasedEventArgs e)
        {
            SessionReferenceTracker host = (SessionReferenceTracker)sender;
            SALicSession hostSession = e.GetSession();
            bool notReleaseMap = false;

            lock (sessions)
            {
                this.sessions.Remove(hostSession);
                if (hostSession.IsMergable)
                {
                    if (hostSession.Equals(this.keySession))
                    {
                        this.mergeReused = false;
                    }
                    else if (hostSession.Equals(this.mergeSession))
                    {
                        // If the merge tracker was being shared, the merge state is reset.
                        // Otherwise another stored mergeable session with a nonzero SessionID
                        // takes its place, or null if there is none.
                        if (this.mergeReused)
                        {
                            this.mergeReused = false;
                            this.mergeSession = null;
                        }
                        else
                        {
                            this.mergeSession = this.sessions.Keys.FirstOrDefault(h => h.IsMergable && h.SessionID != 0);
                        }
                    }
                }

                // The handler is detached and the virtual count lowered only when the tracker has
                // no references left, so each virtual host is subtracted once.
                if (!e.GetHasRemainingReferences())
                {
                    host.SessionReleased -= HostOnReleasing;
                    if (isVirtual(hostSession))
                        this.sessionCount--;
                }

                this.NotifyChanged();

                notReleaseMap = this.sessions.Count == 0;
            }

            // The event is raised outside the lock, so handlers never run while the map is locked.
            if (notReleaseMap)
            {
                SessionsClosed?.Invoke(this, new MachineKeyEventArgs(this.keySession.MachineKey));
            }
        }

        internal void NotifyChanged()
        {
        }

        /// <summary>
        /// Entries are listed in HostKey order, and the host and summary texts pass through
        /// MaskText. As a side effect, the LicenseId of every connected license is appended to the
        /// caller's featureIds list.
        /// </summary>
        internal HostMapsDebugInfo GetDebugInfo(List<int> featureIds)
        {
            var hostsDebugInfo = new List<HostDebugInfo>();
            lock (this.sessions)
            {
                foreach (var kvp in this.sessions.OrderBy(i => i.Key.HostKey))
                {
                    LicenseTracker hostInfo = kvp.Value;
                    if(hostInfo != null)
                    {
                        var connected = hostInfo.GetConnectedStationLicenses("");
                        var connectedLicenses = new List<string>();
                        foreach (var conl in connected)
                        {
                            featureIds.Add(conl.LicenseId);
                            connectedLicenses.Add($"licenseId = '{conl.LicenseId}', name = '{conl.LicenseName}', units = {conl.Units}, type = '{conl.Type}'");

                        }
                        var sessionKey = hostInfo.GetSession();
                        hostsDebugInfo.Add(new HostDebugInfo(SALicInterface.MaskText(sessionKey.ToString()), SALicInterface.MaskText(hostInfo.ToString()), sessionKey.IsCluster, connectedLicenses));
                    }
                }
            }
            return new HostMapsDebugInfo(SALicInterface.MaskText($"Active Hosts Count = {this.sessions.Count}; Machine key = {this.keySession.MachineKey}" +
                                                                 $"Multi session host: {this.mergeSession}; in use: {this.mergeReused}" +
                                                                 $"Maximum supported station count: {this.sessionCount}")
                , hostsDebugInfo);
        }

        /// <summary>
        /// Builds a lookup session from the key string and relies on SALicSession equality to find
        /// the entry. Returns null when there is no match.
        /// </summary>
        internal LicenseTracker FindHost(string sessionKey)
        {
            SessionReferenceTracker ret;
            SALicSession session = new SALicSession(sessionKey);
            lock (this.sessions)
            {
                if (this.sessions.TryGetValue(session, out ret))
                {
                    return ret;
                }
            }
            return null;
        }
    }
}
