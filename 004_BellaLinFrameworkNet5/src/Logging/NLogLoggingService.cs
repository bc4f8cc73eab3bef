/*
 * A logger built on NLog.Logger that adds the ILoggingService members NLog lacks. Each
 * exception-only overload logs the exception with its own Message as the text.
 */
using System;
using BellaLin.Framework.Net5.Interfaces;

namespace BellaLin.Framework.Net5.Logging
{
    /// <summary>
    /// NLog logger handed out by LoggingProvider; adds the exception-only overloads of ILoggingService.
    /// </summary>
    public class NLogLoggingService : NLog.Logger, ILoggingService
    {
        public bool SupportsDynamicLoggingPath => true;

        /// <summary>
        /// A null exception is logged with a null message instead of throwing at this call.
        /// </summary>
        public void Debug(Exception exception) => Debug(exception, exception?.Message);
        public void Error(Exception exception) => Error(exception, exception?.Message);
        /// <summary>
        /// For example, a sender whose text is "Reader" and a message "Timeout" give "Reader:
        /// Timeout".
        /// </summary>
        public void Error(object sender, Exception exception) => Error(exception, "{0}: {1}", sender, exception?.Message);
        public void Fatal(Exception exception) => Fatal(exception, exception?.Message);
        public void Info(Exception exception) => Info(exception, exception?.Message);
        public void Trace(Exception exception) => Trace(exception, exception?.Message);
        public void Warn(Exception exception) => Warn(exception, exception?.Message);
    }
}
