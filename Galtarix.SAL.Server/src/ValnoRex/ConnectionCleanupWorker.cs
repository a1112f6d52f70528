/*
 * Runs a background worker that repeatedly asks the license interface to clean up its license
 * connections. Any exception from a cycle is swallowed by the empty handler, so a failed cleanup
 * never ends the worker.
 */
using System.Threading;
using Galtarix.SAL.Common;
using Galtarix.SAL.Server;
using Galtarix.SAL.Inf;
using System;

namespace ValnoRex
{
    /// <summary>
    ///  for cleanup TCP socket
    /// </summary>
    internal class ConnectionCleanupWorker : SABackgroundWorker
    {
        private readonly SALicInterface _oLicInf;


        internal ConnectionCleanupWorker(SALicInterface oLicInf, TimeSpan oDelayTime)
            : base(oDelayTime, ThreadPriority.Normal)
        {
            _oLicInf = oLicInf;
            // _oLicInf is assigned before OnStart so DoWork never finds it unset once the worker
            // has been started.
            OnStart();
        }

        protected override void HandleException(Exception oException)
        {
            // Not allowed to throw any Exception
        }


        protected override string GetBackgroundThreadName()
        {
            return "Activation LicenseConnectionCleanupBackgroundWorker";
        }


        protected override bool DoWork()
        {
            _oLicInf.LicConnectionCleanup();

            return false;
        }
    }
}
