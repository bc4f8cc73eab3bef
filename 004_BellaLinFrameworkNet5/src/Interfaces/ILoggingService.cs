/*
 * Declares the logging contract. LogLevel lists six levels. ILoggingService has one IsXEnabled
 * flag per level, and three overloads per level: exception only, format with arguments, and
 * exception with format. Error also has a fourth overload that takes a sender. The generic
 * ILoggingService<TSource, TCategory> adds no members, and the three event and error interfaces
 * below declare none either.
 */
using System;

namespace BellaLin.Framework.Net5.Interfaces
{
    /// <summary>
    /// Declaration order gives Trace the value 0 and Fatal the value 5.
    /// </summary>
    public enum LogLevel { Trace, Debug, Info, Warn, Error, Fatal }

    public interface ILoggingService
    {
        bool IsDebugEnabled { get; }
        bool IsErrorEnabled { get; }
        bool IsFatalEnabled { get; }
        bool IsInfoEnabled { get; }
        bool IsTraceEnabled { get; }
        bool IsWarnEnabled { get; }
        /// <summary>
        /// NLogLoggingService reports true here.
        /// </summary>
        bool SupportsDynamicLoggingPath { get; }
        void Debug(Exception exception);
        /// <summary>
        /// The format holds numbered placeholders filled from args, such as the "{0}: {1}" that
        /// NLogLoggingService passes for Error(sender, exception).
        /// </summary>
        void Debug(string format, params object[] args);
        void Debug(Exception exception, string format, params object[] args);
        void Error(Exception exception);
        void Error(string format, params object[] args);
        void Error(Exception exception, string format, params object[] args);
        void Error(object sender, Exception exception);
        void Fatal(Exception exception);
        void Fatal(string format, params object[] args);
        void Fatal(Exception exception, string format, params object[] args);
        void Info(Exception exception);
        void Info(string format, params object[] args);
        void Info(Exception exception, string format, params object[] args);
        void Trace(Exception exception);
        void Trace(string format, params object[] args);
        void Trace(Exception exception, string format, params object[] args);
        void Warn(Exception exception);
        void Warn(string format, params object[] args);
        void Warn(Exception exception, string format, params object[] args);
    }

    public interface ILoggingService<TSource, TCategory> : ILoggingService
    {
    }

    public interface IErrorHandler
    {
    }

    public interface IGlobalEventConsumer<TEventArgs> where TEventArgs : EventArgs
    {
    }

    public interface IEventNotification<TEventArgs> where TEventArgs : EventArgs
    {
    }
}
