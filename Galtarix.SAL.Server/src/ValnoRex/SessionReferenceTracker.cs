/*
 * Counts how many references each session holds against one shared tracker. When a session's last
 * reference is released, the session is removed and SessionReleased is raised, except for cluster
 * sessions. The event's flag says whether other sessions still hold references. The event is
 * raised after the lock is released.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Galtarix.SAL.Common;
using Galtarix.SAL.SALicImpLib;
namespace ValnoRex
{
    internal class SessionReferenceTracker : LicenseTracker
    {
        private readonly Dictionary<SALicSession, long> sessionReferences = new Dictionary<SALicSession, long>();

        internal SessionReferenceTracker(
            ILicInterfaceImp imp,
            SALicSession session) : base(imp, session)
        {
        }

        internal event EventHandler<SessionReleasedEventArgs> SessionReleased;

        public void AddSessionReference(SALicSession oSession)
        {
            lock (this.sessionReferences)
            {
                if (!this.sessionReferences.ContainsKey(oSession))
                {
                    this.sessionReferences.Add(oSession, 1L);
                }
                else
                {
                    this.sessionReferences[oSession]++;
                }
            }
        }

        /// <summary>
        /// The dictionary indexer throws KeyNotFoundException for a session that was never added.
        /// Because the handler is copied to a local first, an unsubscribe between the check and the
        /// call cannot cause a null call.
        /// </summary>
        public void ReleaseSessionReference(SALicSession oSession)
        {
            bool flag = false;
            int num = 0;
            
            lock (this.sessionReferences)
            {
                if ((this.sessionReferences[oSession] -= 1L) == 0L)
                {
                    this.sessionReferences.Remove(oSession);
                    num = this.sessionReferences.Count;
                    flag = true;
                }
            }

            EventHandler<SessionReleasedEventArgs> handler = this.SessionReleased;
            if (handler != null && flag)
            {
                if (oSession.IsCluster) return;
                handler(this, new SessionReleasedEventArgs(oSession, num != 0));
            }
        }

        /// <summary>
        /// Hides the base client-name count with the total of all session reference counts, read
        /// without locking.
        /// </summary>
        internal new long GetClientCount()
        {
            return this.sessionReferences.Values.Sum();
        }

        internal class SessionReleasedEventArgs : EventArgs
        {
            private readonly SALicSession session;

            private readonly bool hasRemainingReferences;

            public SessionReleasedEventArgs(SALicSession session, bool hostHasRemainingReferences)
            {
                this.session = session;
                this.hasRemainingReferences = hostHasRemainingReferences;
            }

            public SALicSession GetSession()
            {
                return this.session;
            }

            public bool GetHasRemainingReferences() => this.hasRemainingReferences;
        }
    }
}
