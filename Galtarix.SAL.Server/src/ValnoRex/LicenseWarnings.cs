/*
 * Logs license warnings to the registered sinks and to the event log while suppressing repeats per
 * id. LogWarning and LogWarningMessage each keep their own map from id to the last logged state id
 * and the UTC time it was logged. CheckLogState allows a repeat only when the id is new, its state
 * id has risen, or LoggingTimeout has passed.
 */
using Galtarix.SAL.Common;
using System;
using System.Collections.Concurrent;
using System.Configuration;
using System.Diagnostics;
using System.Threading.Tasks;

namespace ValnoRex
{
    internal class LicenseWarnings
    {
        private static readonly ConcurrentDictionary<int, Tuple<long, DateTime>> prevState = new ConcurrentDictionary<int, Tuple<long, DateTime>>();

        private static readonly ConcurrentDictionary<int, Tuple<long, DateTime>> prevWarningState = new ConcurrentDictionary<int, Tuple<long, DateTime>>();

        private static readonly object Lock = new object();

        private static readonly TimeSpan LoggingTimeout = GetLoggingTimeout();

        /// <summary>
        /// Starts as a no-op delegate so it can be invoked even when no sink is registered.
        /// InitializeWarningSink restores that no-op and drops every sink.
        /// </summary>
        private static event Action<string> WarningSink = _ => { };

        internal static void AddWarningSink(Action<string> sink)
        {
            WarningSink += sink;
        }

        internal static void RemoveWarningSink(Action<string> sink)
        {
            WarningSink -= sink;
        }

        internal static void InitializeWarningSink()
        {
            WarningSink = _ => { };
        }

        /// <summary>
        /// Reads EventLogRepeatTimeout in TimeSpan format. A value that fails to parse is reported
        /// as a warning, and both that case and a missing value give 24 hours.
        /// </summary>
        private static TimeSpan GetLoggingTimeout()
        {
            var timeout = ConfigurationManager.AppSettings["EventLogRepeatTimeout"];
            if (!String.IsNullOrEmpty(timeout))
            {
                try
                {
                    return TimeSpan.Parse(timeout);
                }
                catch (Exception e)
                {
                    SAEventLogger.WriteToEventLog(e.Message, EventLogEntryType.Warning);
                }
            }
            return TimeSpan.FromHours(24);
        }

        /// <summary>
        /// Use this method to log license warning in event log.
        /// This method uses notification timeout to suppress duplicated notifications.
        /// </summary>
        internal static void LogWarningMessage(int logId, string message, bool clearTimeout = false)
        {
            // The state id is fixed at -1, so only a new id or an elapsed timeout passes. Passing
            // clearTimeout logs right away and leaves the stored state unchanged. The sink runs on
            // the caller's thread, while the event log write runs on a task.
            if (clearTimeout || CheckLogState(logId, -1L, prevWarningState))
            {
                WarningSink(message);
                Task.Factory.StartNew(() =>
                    SAEventLogger.WriteToEventLog(message, EventLogEntryType.Warning));
            }
        }
        internal static void LogWarning(int logId, long errorStateId = -1L)
        {
            if (CheckLogState(logId, errorStateId, prevState))
            {
                // The state id is appended only when it is positive.
                var log = String.Format($"License validation failed. Error Id={logId}{(errorStateId > 0 ? $";{errorStateId}" : String.Empty)}");
                WarningSink(log);
                Task.Factory.StartNew(() =>
                    SAEventLogger.WriteToEventLog(log, EventLogEntryType.Warning));
            }
        }

        /// <summary>
        /// If logId or errorStateId is different then the last state of this logId then we should log the event right away.
        /// If eventlog timeout is expired then we log the event right away.
        /// Otherwise we abandon logging
        /// </summary>
        private static bool CheckLogState(int logId, long errorStateId, ConcurrentDictionary<int, Tuple<long, DateTime>> localPrevState)
        {
            Tuple<long, DateTime> prev;
            // A state id counts as new only when it is greater than the stored one. Example:
            // stored 3, then 5 logs but 2 is held back until the timeout passes. The check is
            // repeated under Lock, so two threads cannot both log and record the same change.
            var isNew = !localPrevState.TryGetValue(logId, out prev) ||
                        errorStateId > prev.Item1 ||
                        prev.Item2.Add(LoggingTimeout) < DateTime.UtcNow;
            if (isNew)
            {
                lock (Lock)
                {
                    Tuple<long, DateTime> prevInLock;
                    isNew = !localPrevState.TryGetValue(logId, out prevInLock) ||
                             errorStateId > prevInLock.Item1 ||
                             prevInLock.Item2.Add(LoggingTimeout) < DateTime.UtcNow;
                    if (isNew)
                    {
                        localPrevState[logId] = new Tuple<long, DateTime>(errorStateId, DateTime.UtcNow);
                    }
                }
            }

            return isNew;
        }
    }
}
