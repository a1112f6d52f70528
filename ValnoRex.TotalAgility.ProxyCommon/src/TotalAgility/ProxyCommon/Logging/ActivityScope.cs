/*
 * Brackets a unit of work for System.Diagnostics tracing. The constructor emits a transfer to a
 * new activity GUID, makes it the current correlation activity, pushes a logical operation and
 * traces Start. Dispose traces Stop, transfers back, pops the operation and restores the previous
 * activity ID. Scopes must be disposed exactly once and in reverse order of creation, because both
 * the operation stack and the restored ID depend on nesting. NullScope stands in when tracing
 * cannot start.
 */
using System;
using System.Diagnostics;

namespace ValnoRex.TotalAgility.ProxyCommon.Logging
{
    public class ActivityScope : IDisposable
    {
        private static readonly ActivityScope _nullScope = new NullActivityScope();
        private static readonly object _correlationLock = new object();
        private readonly TraceSource _ts;
        private readonly Guid _oldActivityId;
        private readonly Guid _newActivityId;
        private readonly string _activityName;

        public ActivityScope(TraceSource ts, string activityName)
        {
            this._ts = ts;
            this._activityName = activityName;
            this._newActivityId = Guid.NewGuid();
            ts.TraceTransfer(0, StringDecoder.Decode("ᒽᓛᓊᓗᓜᓏᓎᓛᓛᓒᓗᓐᒉᓝᓘᒉᓗᓎᓠᒉᓊᓌᓝᓒᓟᓒᓝᓢᒗᒗᒗ"), this._newActivityId);

            // The swap of ActivityId and the push happen as one step under a lock shared by all
            // scopes.
            lock (_correlationLock)
            {
                this._oldActivityId = Trace.CorrelationManager.ActivityId;
                Trace.CorrelationManager.ActivityId = this._newActivityId;
                Trace.CorrelationManager.StartLogicalOperation(activityName);
            }

            ts.TraceEvent(TraceEventType.Start, 0, activityName);
        }

        /// <summary>
        /// Leaves every field unset; only NullActivityScope uses it, and its Dispose never reads
        /// them.
        /// </summary>
        protected ActivityScope() { }

        /// <summary>
        ///     An activity scope that does not log, and can be used if logging fails
        /// </summary>
        /// <value>The null scope.</value>
        public static ActivityScope NullScope => _nullScope;

        public string ActivityName => _activityName;

        /// <summary>Handles tracing.</summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this._ts.TraceEvent(TraceEventType.Stop, 0, this._activityName);
                this._ts.TraceTransfer(0, StringDecoder.Decode("ᒽᓛᓊᓗᓜᓏᓎᓛᓛᓒᓗᓐᒉᓋᓊᓌᓔᒉᓝᓘᒉᓝᓑᓎᒉᓙᓛᓎᓟᓒᓘᓞᓜᒉᓊᓌᓝᓒᓟᓒᓝᓢᒗᒗᒗ"), this._oldActivityId);

                lock (_correlationLock)
                {
                    Trace.CorrelationManager.StopLogicalOperation();
                    Trace.CorrelationManager.ActivityId = this._oldActivityId;
                }
            }
        }

        /// <summary>
        /// Overrides Dispose with an empty body, so disposing it never calls into the unset trace
        /// source.
        /// </summary>
        private class NullActivityScope : ActivityScope
        {
            protected override void Dispose(bool disposing)
            {
            }
        }
    }
}
