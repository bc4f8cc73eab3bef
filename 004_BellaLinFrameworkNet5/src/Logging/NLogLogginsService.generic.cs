/*
 * Adds log methods tagged with a source and category on top of NLogLoggingService, and defines an
 * NLog layout renderer for UTC timestamps. Each typed method builds one line of text with
 * FormatMessage and passes it to the matching base method. The overloads that take an exception
 * pass it along with a message holding only the padded source and category.
 */
using System;
using System.Text;

namespace BellaLin.Framework.Net5.Logging
{
    using BellaLin.Framework.Net5.Interfaces;
    using NLog.LayoutRenderers;
    using NLog.Targets;
    using System.Linq;


    public class NLogLogginsService<TSource, TCategory> : NLogLoggingService, ILoggingService<TSource, TCategory>
    {
        /// <summary>
        /// The widths only pad: PadRight never shortens, so a longer source or category is written
        /// in full and breaks the column alignment.
        /// </summary>
        public NLogLogginsService(int sourceMaxLength, int categoryMaxLength) : base()
        {
            this.SourceMaxLength = sourceMaxLength;
            this.CategoryMaxLength = categoryMaxLength;
        }

        public int SourceMaxLength { get; }

        public int CategoryMaxLength { get; }

        public void Debug(TSource source, TCategory category, string message)
        {
            message = FormatMessage(source, category, message);
            base.Debug(message);
        }

        public void Error(TSource source, TCategory category, string message)
        {
            message = FormatMessage(source, category, message);
            base.Error(message);
        }

        public void Error(TSource source, TCategory category, Exception ex)
        {
            var msg = FormatMessage(source, category, "");
            base.Error(ex, msg);
        }

        public void Fatal(TSource source, TCategory category, string message)
        {

            message = FormatMessage(source, category, message);
            base.Fatal(message);
        }

        public void Fatal(TSource source, TCategory category, Exception ex)
        {
            var msg = FormatMessage(source, category, "");
            base.Fatal(ex, msg);
        }

        public void Info(TSource source, TCategory category, string message)
        {
            message = FormatMessage(source, category, message);
            base.Info(message);
        }

        public void Trace(TSource source, TCategory category, string message)
        {
            message = FormatMessage(source, category, message);
            base.Trace(message);
        }

        public void Warn(TSource source, TCategory category, string message)
        {
            message = FormatMessage(source, category, message);
            base.Warn(message);
        }

        public void Warn(TSource source, TCategory category, Exception ex)
        {
            var msg = FormatMessage(source, category, "");
            base.Warn(ex, msg);
        }

        private string FormatMessage(TSource source, TCategory category, string message)
        {
            // Example: source "Db", category "Read", widths 5 and 6 and message "ok" give "Db
            // Read   ok". A null source or category throws NullReferenceException from ToString.
            message = $"{source.ToString().PadRight(SourceMaxLength)} {category.ToString().PadRight(CategoryMaxLength)} {message}";
            return message;
        }

    }

    /// <summary>
    /// Registered under the name utc_date, so layouts can use ${utc_date} or ${utc_date:format}.
    /// DefaultParameter lets the unnamed argument set Format, which otherwise defaults to "G" in
    /// the invariant culture.
    /// </summary>
    [LayoutRenderer("utc_date")]
    public class UtcDateRenderer : LayoutRenderer
    {
        public UtcDateRenderer()
        {
            Format = "G";
            Culture = System.Globalization.CultureInfo.InvariantCulture;
        }

        [NLog.Config.DefaultParameter]
        public string Format { get; set; }
        public System.Globalization.CultureInfo Culture { get; set; }
        protected override void Append(System.Text.StringBuilder builder, NLog.LogEventInfo logEvent)
        {
            // Converts the event timestamp to UTC before formatting, so the output does not depend
            // on the machine's time zone.
            builder.Append(logEvent.TimeStamp.ToUniversalTime().ToString(Format, Culture));
        }
    }

}
