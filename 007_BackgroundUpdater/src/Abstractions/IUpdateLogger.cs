using System;

namespace BackgroundUpdater.Abstractions;

/// <summary>
/// Provides logging capabilities for the update checker.
/// </summary>
public interface IUpdateLogger
{
    /// <summary>
    /// Logs an informational message.
    /// </summary>
    /// <param name="message">The message to log.</param>
    void LogInfo(string message);

    /// <summary>
    /// Logs a warning message.
    /// </summary>
    /// <param name="message">The message to log.</param>
    void LogWarning(string message);

    /// <summary>
    /// Logs an error message with optional exception.
    /// </summary>
    /// <param name="message">The message to log.</param>
    /// <param name="ex">Optional exception associated with the error.</param>
    void LogError(string message, Exception? ex = null);
}
