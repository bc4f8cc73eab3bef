/*
 * Fans each log call out to a list of ILoggingService instances, so one logger object can write to
 * several sinks. The constructor copies the given loggers into IncorporatedLoggers, and every
 * later call reads that list as it stands, so loggers added afterwards also receive messages. Each
 * Is*Enabled property is true when at least one member has that level on, and false for an empty
 * list. Calls for most levels reach only the members whose matching flag is on.
 */
namespace BellaLin.Framework.Net5.Logging
{
    using Interfaces;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Net.NetworkInformation;

    public class CompositeLogger : ILoggingService
    {
        /// <summary>
        /// Passing a null array, as in new CompositeLogger(null), leaves the list empty instead of
        /// throwing, and passing no arguments gives an empty array with the same result. Null
        /// elements inside the array are still added.
        /// </summary>
        public CompositeLogger(params ILoggingService[] incorporatedLoggers) : base()
        {
            IncorporatedLoggers = new List<ILoggingService>();
            if (incorporatedLoggers != null)
            {
                IncorporatedLoggers.AddRange(incorporatedLoggers);
            }
        }

        public string Name { get { return "CompositeLogger"; } }

        /// <summary>
        /// The list reference is fixed but its contents are mutable: callers can add or remove
        /// loggers after construction. Every log method enumerates it, so changing it from another
        /// thread during a call makes the foreach throw InvalidOperationException.
        /// </summary>
        public List<ILoggingService> IncorporatedLoggers { get; }

        public bool IsDebugEnabled
        {
            // With one member that has Debug on and one that has it off, this is true, and Debug
            // calls then reach only the first member.
            get { return this.IncorporatedLoggers.Any(item => item.IsDebugEnabled); }
        }

        public bool IsErrorEnabled
        {
            get { return this.IncorporatedLoggers.Any(item => item.IsErrorEnabled); }
        }

        public bool IsFatalEnabled
        {
            get { return this.IncorporatedLoggers.Any(item => item.IsFatalEnabled); }
        }

        public bool IsInfoEnabled
        {
            get { return this.IncorporatedLoggers.Any(item => item.IsInfoEnabled); }
        }

        public bool IsTraceEnabled
        {
            get { return this.IncorporatedLoggers.Any(item => item.IsTraceEnabled); }
        }

        public bool IsWarnEnabled
        {
            get { return this.IncorporatedLoggers.Any(item => item.IsWarnEnabled); }
        }

        public bool SupportsDynamicLoggingPath
        {
            get { return this.IncorporatedLoggers.Any(item => item.SupportsDynamicLoggingPath); }
        }

        public event EventHandler<string> MessageLogged;

        public void Debug(Exception exception)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                // The flag is checked per member so each keeps its own threshold. The composite's
                // IsDebugEnabled only says whether any member would accept the call.
                if (item.IsDebugEnabled)
                {
                    item.Debug(exception);
                }
            }
        }

        public void Debug(string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsDebugEnabled)
                {
                    // The format and args go through unformatted, so each member does its own
                    // formatting.
                    item.Debug(format, args);
                }
            }
        }

        public void Debug(Exception exception, string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsDebugEnabled)
                {
                    item.Debug(exception, format, args);
                }
            }
        }

        public void Error(Exception exception)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsErrorEnabled)
                {
                    item.Error(exception);
                }
            }
        }

        public void Error(string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsErrorEnabled)
                {
                    item.Error(format, args);
                }
            }
        }

        public void Error(Exception exception, string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsErrorEnabled)
                {
                    item.Error(exception, format, args);
                }
            }
        }

        /// <summary>
        /// The sender is not forwarded. Members get the plain Error(Exception) call, so only the
        /// exception reaches their output.
        /// </summary>
        public void Error(object sender, Exception exception)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsErrorEnabled)
                {
                    item.Error(exception);
                }
            }
        }

        public void Fatal(Exception exception)
        {
            // The Fatal overloads skip the IsFatalEnabled check, so a member that reports fatal as
            // disabled is still called and its own implementation decides whether to write.
            foreach (var item in this.IncorporatedLoggers)
            {
                item.Fatal(exception);
            }
        }

        public void Fatal(string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                item?.Fatal(format, args);
            }
        }

        public void Fatal(Exception exception, string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                item.Fatal(exception, format, args);
            }
        }

        public void Info(Exception exception)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsInfoEnabled)
                {
                    item.Info(exception);
                }
            }
        }

        public void Info(string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsInfoEnabled && item != null)
                {
                    item.Info(format, args);
                }
            }
        }

        public void Info(Exception exception, string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsInfoEnabled)
                {
                    item.Info(exception, format, args);
                }
            }
        }

        public void Trace(Exception exception)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsTraceEnabled)
                {
                    item.Trace(exception);
                }
            }
        }

        public void Trace(string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsTraceEnabled)
                {
                    item.Trace(format, args);
                }
            }
        }

        public void Trace(Exception exception, string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsTraceEnabled)
                {
                    item.Trace(exception, format, args);
                }
            }
        }

        public void Warn(Exception exception)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsWarnEnabled)
                {
                    item.Warn(exception);
                }
            }
        }

        public void Warn(string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsWarnEnabled)
                {
                    item.Warn(format, args);
                }
            }
        }

        public void Warn(Exception exception, string format, params object[] args)
        {
            foreach (var item in this.IncorporatedLoggers)
            {
                if (item.IsWarnEnabled)
                {
                    item.Warn(exception, format, args);
                }
            }
        }
    }
}
