/*
 * Implements IErrorHandler by passing each handled error to an injected logger's Error(sender,
 * exception).
 */
using BellaLin.Framework.Net5.Interfaces;
using System;

namespace BellaLin.Framework.Net5.Services
{

    public class ErrorLogger : IErrorHandler
    {
        private readonly ILoggingService _logger;

        public ErrorLogger(ILoggingService logger)
        {
            // Rejecting null here means HandleError needs no null check.
            _logger = logger ?? throw new ArgumentNullException("logger");
        }

        public void HandleError(object sender, Exception ex)
        {
            _logger.Error(sender, ex);
        }
    }
}
