/*
 * Two TimeSpan helpers return new spans: one is the input plus one minute, the other is the input
 * minus a given number of milliseconds. TimeSpan is an immutable struct, so the input itself never
 * changes.
 */
using System;

namespace BellaLin.Framework.Net5.Extensions
{
    public static class TimeSpanExtensions
    {
        public static TimeSpan AddMinute(this TimeSpan span)
        {
            return span.Add(TimeSpan.FromMinutes(1));
        }

        public static TimeSpan SubstractMilliSeconds(this TimeSpan span, long milliSeconds)
        {
            var milliSecondsSpan = TimeSpan.FromMilliseconds(milliSeconds);
            return span.Subtract(milliSecondsSpan);
        }
    }
}
