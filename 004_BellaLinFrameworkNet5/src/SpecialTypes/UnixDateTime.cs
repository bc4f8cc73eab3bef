/*
 * Converts times to and from Unix seconds; converting back always gives local time.
 */
using System;

namespace BellaLin.Framework.Net5.SpecialTypes
{
    /// <summary>
    /// Conversions between local times and Unix seconds.
    /// </summary>
    public static class UnixDateTime
    {
        public static long ToUnixTimeSeconds(DateTimeOffset time) => time.ToUnixTimeSeconds();

        /// <summary>
        /// The DateTimeOffset constructor takes a DateTime of Unspecified kind as local time.
        /// </summary>
        public static long ToUnixTimeSeconds(DateTime time) => new DateTimeOffset(time).ToUnixTimeSeconds();

        public static DateTime FromUnixTimeSeconds(long seconds) => DateTimeOffset.FromUnixTimeSeconds(seconds).LocalDateTime;
    }
}
