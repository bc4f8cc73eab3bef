/*
 * Turns an exception chain into one string. The messages run from the outermost exception to the
 * innermost, joined by " --> ", followed by the outermost exception's stack trace only. A null
 * exception gives an empty string.
 */
using System;
using System.Text;

namespace BellaLin.Framework.Net5.Extensions
{
    public static class ExceptionExtensions
    {
        [System.Diagnostics.DebuggerStepThrough()]
        public static string CreateFullErrorMessage(this Exception exception)
        {
            if (exception == null)
            {
                return string.Empty;
            }
            var fullStacktrace = exception.StackTrace;
            var combinedMessage = exception.Message;
            while (exception.InnerException is not null)
            {
                exception = exception.InnerException;
                combinedMessage = $"{combinedMessage} --> {exception.Message}";
            }
            var sb = new StringBuilder();
            sb.AppendLine(combinedMessage);
            sb.AppendLine(fullStacktrace);
            // Doubling the braces lets the text be used as a composite format string without any
            // brace being read as a placeholder.
            return sb.ToString().Replace("{", "{{").Replace("}", "}}");
        }
    }
}
