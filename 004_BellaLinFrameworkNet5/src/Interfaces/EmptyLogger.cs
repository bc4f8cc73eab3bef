/*
 * A do-nothing ILoggingService. Every log method and path setup call discards its arguments, and
 * the level flags are plain properties that no member reads. MessageLogged is never raised.
 */
using System;
using System.Collections.Generic;

namespace BellaLin.Framework.Net5.Interfaces
{
	public class EmptyLogger : ILoggingService
	{
		public string Name => "EmptyLogger";
		/// <summary>
		/// Setting these flags changes nothing, because all log methods are empty regardless of
		/// their value.
		/// </summary>
		public bool IsDebugEnabled { get; set; }
		public bool IsErrorEnabled { get; set; }
		public bool IsFatalEnabled { get; set; }
		public bool IsInfoEnabled { get; set; }
		public bool IsTraceEnabled { get; set; }
		public bool IsWarnEnabled { get; set; }
		/// <summary>
		/// Reports that dynamic logging paths are not supported, which fits AddLoggingPath and
		/// SetLoggingPaths being empty.
		/// </summary>
		public bool SupportsDynamicLoggingPath => false;
		/// <summary>
		/// Subscribers are kept but never notified, since no member invokes this event.
		/// </summary>
		public event EventHandler<string> MessageLogged;

		public void Debug(Exception exception) { }
		public void Debug(string format, params object[] args) { }
		public void Debug(Exception exception, string format, params object[] args) { }
		public void Error(Exception exception) { }
		public void Error(string format, params object[] args) { }
		public void Error(Exception exception, string format, params object[] args) { }
		public void Error(object sender, Exception exception) { }
		public void Fatal(Exception exception) { }
		public void Fatal(string format, params object[] args) { }
		public void Fatal(Exception exception, string format, params object[] args) { }
		public void Info(Exception exception) { }
		public void Info(string format, params object[] args) { }
		public void Info(Exception exception, string format, params object[] args) { }
		public void AddLoggingPath(string loggerName, string path, bool includeLevel = true, LogLevel minLevel = LogLevel.Debug, bool includeDateTime = true) { }
		public void Trace(Exception exception) { }
		public void Trace(string format, params object[] args) { }
		public void Trace(Exception exception, string format, params object[] args) { }
		public void Warn(Exception exception) { }
		public void Warn(string format, params object[] args) { }
		public void Warn(Exception exception, string format, params object[] args) { }

		/// <summary>
		/// Each tuple is ignored, and the sequence is never enumerated.
		/// </summary>
		public void SetLoggingPaths(IEnumerable<(string, string, bool, LogLevel, bool)> paths)
		{
		}
	}
}
