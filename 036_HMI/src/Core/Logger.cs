/*
 * Debug, Info and Error all pass through Log, which takes the local time once and hands the same
 * timestamp, level, text and exception first to the default handler, then to the registered
 * handlers in the order they were added. The handler list is copied under its lock, so the
 * handlers run outside the lock. A handler registered while a line is being logged only receives
 * later lines. SetDefaultLogHandler replaces any earlier default, and passing null removes it.
 */
using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Core
{
    /// <summary>
    /// The log of the HMI: every line goes to the default handler and to each registered handler
    /// (e.g. LogHandler, which writes through log4net). Without a handler nothing is written.
    /// </summary>
    public static class Logger
    {
        /// <summary>
        /// Registering the same handler twice makes it receive every line twice.
        /// </summary>
        private static readonly List<ILogHandler> handlers = new List<ILogHandler>();
        private static ILogHandler defaultHandler;

        public static bool IsDefaultLogHandlerSet
        {
            get { return defaultHandler != null; }
        }

        public static void SetDefaultLogHandler(ILogHandler handler)
        {
            defaultHandler = handler;
        }

        public static void RegisterHandler(ILogHandler handler)
        {
            lock (handlers)
            {
                handlers.Add(handler);
            }
        }

        public static void Debug(string text)
        {
            Log(LogLevel.DEBUG, text, null);
        }

        public static void Info(string text)
        {
            Log(LogLevel.INFO, text, null);
        }

        public static void Error(string text, Exception e = null)
        {
            Log(LogLevel.ERROR, text, e);
        }

        private static void Log(LogLevel level, string text, Exception e)
        {
            // Read once, so all handlers log the same time for one line.
            DateTime timeStamp = DateTime.Now;
            ILogHandler[] targets;
            lock (handlers)
            {
                targets = handlers.ToArray();
            }

            defaultHandler?.Log(timeStamp, level, text, e);
            foreach (ILogHandler handler in targets)
            {
                handler.Log(timeStamp, level, text, e);
            }
        }
    }
}
