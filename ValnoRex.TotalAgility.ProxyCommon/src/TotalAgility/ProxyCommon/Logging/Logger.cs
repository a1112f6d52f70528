/*
 * Sealed wrapper around LoggerBase whose factories each build a new TraceSource named after an
 * assembly or a type. It routes activity starts and messages through a static failure callback. If
 * the callback returns true, which is the default, the exception is rethrown. If the callback
 * returns false, the failure is suppressed: StartNewActivity then returns ActivityScope.NullScope,
 * and the message is dropped.
 */
using System;
using System.Diagnostics;
using System.Reflection;

namespace ValnoRex.TotalAgility.ProxyCommon.Logging
{
    public sealed class Logger : LoggerBase
    {
        private Logger(TraceSource trace) : base(trace) { }

        public static Logger GetAssemblyLogger<T>()
        {
            return new Logger(new TraceSource(GetAssemblyName<T>()));
        }

        public static Logger GetCurrentAssemblyLogger()
        {
            // Uses the assembly of the code that calls this method, not the Logger assembly.
            return new Logger(new TraceSource(Assembly.GetCallingAssembly().GetName().Name));
        }

        public static Logger GetTypeLogger<T>()
        {
            // Uses the type's short name without namespace, so types in different namespaces with
            // the same name share one source name.
            return new Logger(new TraceSource(typeof(T).Name));
        }

        /// <summary>
        /// Static and shared by every Logger instance, so an override applies to all loggers in the
        /// process.
        /// </summary>
        private static LoggerFailExceptionCallback _loggerFailExceptionHandler = exception => true;

        /// <summary>Overrides the default exception handler. This will allow the developer to suppress exceptions</summary>
        /// <param name="handler">The handler.</param>
        public static void OverrideDefaultExceptionHandler(LoggerFailExceptionCallback handler)
        {
            if (handler == null)
            {
                throw new ArgumentNullException("handler");
            }

            _loggerFailExceptionHandler = handler;
        }

        public override ActivityScope StartNewActivity(string activityName)
        {
            try
            {
                return base.StartNewActivity(activityName);
            }
            catch (Exception ex)
            {
                if (_loggerFailExceptionHandler(ex))
                {
                    throw;
                }
            }

            // Reached only when the handler suppressed the failure, so callers can still dispose
            // the result in a using block.
            return ActivityScope.NullScope;
        }

        protected override void LogMessage(TraceEventType eventType, string message)
        {
            try
            {
                base.LogMessage(eventType, message);
            }
            catch (Exception ex)
            {
                if (_loggerFailExceptionHandler(ex))
                {
                    throw;
                }
            }
        }

        protected override void LogMessage(TraceEventType eventType, string format, params object[] args)
        {
            try
            {
                base.LogMessage(eventType, format, args);
            }
            catch (Exception ex)
            {
                if (_loggerFailExceptionHandler(ex))
                {
                    throw;
                }
            }
        }

        private static string GetAssemblyName<T>()
        {
            return typeof(T).Assembly.GetName().Name;
        }
    }
}
