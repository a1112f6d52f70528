using System;
using System.Diagnostics;

namespace ValnoRex.TotalAgility.ProxyCommon.Logging
{
    /// <summary>
    /// Called with a failure inside logging. Return true to rethrow it, false to suppress it.
    /// </summary>
    public delegate bool LoggerFailExceptionCallback(Exception exception);

    /// <summary>
    /// Writes to one TraceSource. Logger overrides the virtual members to hand failures to its
    /// handler.
    /// </summary>
    public abstract class LoggerBase
    {
        private readonly TraceSource _ts;

        protected LoggerBase(TraceSource trace)
        {
            _ts = trace;
        }

        public virtual ActivityScope StartNewActivity(string activityName)
        {
            return new ActivityScope(_ts, activityName);
        }

        public ActivityScope StartNewActivity(string format, params object[] args)
        {
            return StartNewActivity(string.Format(format, args));
        }

        public void LogError(string format, params object[] args)
        {
            LogMessage(TraceEventType.Error, format, args);
        }

        public void LogWarning(string format, params object[] args)
        {
            LogMessage(TraceEventType.Warning, format, args);
        }

        public void LogVerbose(string format, params object[] args)
        {
            LogMessage(TraceEventType.Verbose, format, args);
        }

        protected virtual void LogMessage(TraceEventType eventType, string message)
        {
            _ts.TraceEvent(eventType, 0, message);
        }

        protected virtual void LogMessage(TraceEventType eventType, string format, params object[] args)
        {
            _ts.TraceEvent(eventType, 0, format, args);
        }
    }
}
