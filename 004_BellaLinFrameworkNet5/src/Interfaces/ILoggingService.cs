using System;

namespace BellaLin.Framework.Net5.Interfaces
{
    public enum LogLevel { Trace, Debug, Info, Warn, Error, Fatal }

    public interface ILoggingService
    {
        string Name { get; }
        bool IsDebugEnabled { get; }
        bool IsErrorEnabled { get; }
        bool IsFatalEnabled { get; }
        bool IsInfoEnabled { get; }
        bool IsTraceEnabled { get; }
        bool IsWarnEnabled { get; }
        bool SupportsDynamicLoggingPath { get; }
        event EventHandler<string> MessageLogged;
        void Debug(Exception exception);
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
        void Debug(TSource source, TCategory category, string message);
        void Error(TSource source, TCategory category, string message);
        void Error(TSource source, TCategory category, Exception ex);
        void Fatal(TSource source, TCategory category, string message);
        void Fatal(TSource source, TCategory category, Exception ex);
        void Info(TSource source, TCategory category, string message);
        void Trace(TSource source, TCategory category, string message);
        void Warn(TSource source, TCategory category, string message);
        void Warn(TSource source, TCategory category, Exception ex);
    }

    public interface IErrorHandler
    {
        void HandleError(object sender, Exception ex);
    }

    public interface IGlobalEventConsumer<TEventArgs> where TEventArgs : EventArgs
    {
    }

    public interface IEventNotification<TEventArgs> where TEventArgs : EventArgs
    {
        void Subscribe(IGlobalEventConsumer<TEventArgs> subscriber);
        void Unsubscribe(IGlobalEventConsumer<TEventArgs> subscriber);
        System.Threading.Tasks.Task Notify(TEventArgs args);
    }
}
