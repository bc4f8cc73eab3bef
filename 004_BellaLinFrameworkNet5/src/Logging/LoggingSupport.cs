using System;
using static System.DateTime;

namespace BellaLin.Framework.Net5.Logging
{
    /// <summary>
    /// Utility functions for Logging
    /// </summary>
    public static class LoggingSupport
    {
        /// <summary>
        /// Returns a logging string prefix containing the date and time
        /// </summary>
        /// <returns></returns>
        public static string DateTimeText()
        {
            // Uses the current culture's formats. Now is read twice, so the date and the time can
            // come from different seconds.
            return "" + Now.ToShortDateString() + "   " + Now.ToLongTimeString() + "    ";
        }
    }



}
