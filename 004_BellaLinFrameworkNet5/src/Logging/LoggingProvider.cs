/*
 * Creates NLog-backed loggers from one private LogFactory and builds file-logging configuration
 * for them at runtime. GetLogger and GetClassLogger ask that factory for NLogLoggingService
 * instances, so whatever configuration is assigned to LogFactory decides where they write. The
 * list overload first resets the global LogManager configuration, so all its entries accumulate on
 * one fresh configuration.
 */
using BellaLin.Framework.Net5.Interfaces;
using NLog;
using System;
using System.Collections.Generic;
using LogLevel = BellaLin.Framework.Net5.Interfaces.LogLevel;

namespace BellaLin.Framework.Net5.Logging
{
    public static class LoggingProvider
    {
        private static readonly LogFactory _logFactory = new LogFactory();

        public static LogFactory LogFactory => _logFactory;

        /// <summary>
        /// Uses Type.Name, so classes with the same short name in different namespaces share one
        /// logger. A null type throws NullReferenceException.
        /// </summary>
        public static ILoggingService GetClassLogger(Type ofType)
        {
            return _logFactory.GetLogger<NLogLoggingService>(ofType.Name);
        }

        public static ILoggingService GetLogger(string name)
        {
            return _logFactory.GetLogger<NLogLoggingService>(name);
        }

        /// <summary>
        /// Any value outside the six named levels falls back to Info.
        /// </summary>
        private static NLog.LogLevel ToNlogLogLevel(LogLevel frameworkLogLevel)
{

    switch (frameworkLogLevel)
    {
        case LogLevel.Trace: return NLog.LogLevel.Trace;
        case LogLevel.Debug: return NLog.LogLevel.Debug;
        case LogLevel.Info: return NLog.LogLevel.Info;
        case LogLevel.Warn: return NLog.LogLevel.Warn;
        case LogLevel.Error:
            return NLog.LogLevel.Error;
        case LogLevel.Fatal:
            return NLog.LogLevel.Fatal;
    }

    return NLog.LogLevel.Info;
}
        public static void SetLoggingConfiguration(string loggerName, string newPath, bool includeLevel = true, LogLevel minLevel = LogLevel.Debug,  bool includeDateTime = true)
        {
            var nLogLevel = ToNlogLogLevel(minLevel);

            // Starts from LogManager's global configuration, or from an empty one when none is
            // loaded. The result is given to LogFactory.
            var currentConfig = LogManager.Configuration ?? new NLog.Config.LoggingConfiguration();

            // For newPath "C:/logs" the file name becomes "C:/logs/${logger}_${shortdate}.log",
            // which NLog expands per logger and per day. The doubled braces make literal ${...}
            // tokens. With both flags on, each line holds the long date, the padded uppercase
            // level and the message, separated by |.
            var fileTarget = new NLog.Targets.FileTarget()
            {
                Name = loggerName,
                FileName = $"{newPath}/${{logger}}_${{shortdate}}.log",
                Layout = ((includeDateTime ? "${longdate}|" : "") + (includeLevel ? "${level:uppercase=true:padding=-5}|" : "") + "${message} ${exception:format=ToString,StackTrace}"),
            };

            var rule = new NLog.Config.LoggingRule(loggerName, nLogLevel, fileTarget);

            currentConfig.AddTarget("file", fileTarget);

            currentConfig.LoggingRules.Add(rule);

            LogFactory.Configuration = currentConfig;
        }


        public static void SetLoggingConfiguration(IEnumerable<(string loggerName, string newPath, bool includeLevel, LogLevel minLevel, bool includeDateTime)> paths)
        {
            NLog.LogManager.Configuration = new NLog.Config.LoggingConfiguration();

            foreach (var item in paths)
            {
                SetLoggingConfiguration(item.loggerName, item.newPath, item.includeLevel, item.minLevel, item.includeDateTime);
            }
        }
    }
}
