/*
 * Checks that a composite logger forwards each call to two file loggers set up through the
 * process-wide logging provider, and that each file keeps its own level filter and layout.
 */
using System.IO;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using Xunit;

namespace BellaLin.Tests.Framework004
{
    // LoggingProvider's configuration is process-wide: tests that set it run alone in this collection.
    [CollectionDefinition("LoggingProvider", DisableParallelization = true)]
    public class LoggingProviderCollection { }

    [Collection("LoggingProvider")]
    public class LoggingTests
    {
        [Fact]
        public void CompositeLoggerWritesEachNamedLogFileAtItsOwnLevel()
        {
            // A fresh temp folder keeps the file searches below from matching logs left by other
            // runs. The folder is deleted only when every assert passes.
            var dir = Directory.CreateTempSubdirectory("fw004").FullName;
            LoggingProvider.SetLoggingConfiguration(new[]
            {
                ("Fw004Debug", dir, true, LogLevel.Debug, true),
                ("Fw004Warn", dir, false, LogLevel.Warn, false),
            });
            var debugLog = LoggingProvider.GetLogger("Fw004Debug");
            var warnLog = LoggingProvider.GetLogger("Fw004Warn");
            var composite = new CompositeLogger(debugLog, warnLog);

            composite.Debug("debug {0}", 1);
            composite.Warn("warn {0}", 2);
            composite.Error(this, new InvalidOperationException("boom"));
            // Flushing before the files are read makes buffered entries reach the disk.
            LoggingProvider.LogFactory.Flush();

            var debugText = File.ReadAllText(Directory.GetFiles(dir, "Fw004Debug_*.log").Single());
            var warnLines = File.ReadAllLines(Directory.GetFiles(dir, "Fw004Warn_*.log").Single());
            Assert.Matches(@"^\d{4}-\d\d-\d\d [\d:.]+\|DEBUG\|debug 1", debugText);
            Assert.Contains("|WARN |warn 2", debugText);
            Assert.Contains("|ERROR|", debugText);
            // The Warn file holds bare message lines with a trailing space, while the Debug file
            // prefixes each entry with a timestamp and a padded level.
            Assert.Equal("warn 2 ", warnLines[0]);
            Assert.Contains(warnLines, line => line.Contains("InvalidOperationException: boom"));
            Assert.DoesNotContain(warnLines, line => line.Contains("debug 1"));
            Directory.Delete(dir, true);
        }
    }
}
