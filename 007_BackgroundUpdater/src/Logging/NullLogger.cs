using System;
using BackgroundUpdater.Abstractions;

namespace BackgroundUpdater.Logging;

/// <summary>
/// A no-op logger that does nothing.
/// </summary>
public class NullLogger : IUpdateLogger
{
    /// <inheritdoc/>
    public void LogInfo(string message)
    {
    }

    /// <inheritdoc/>
    public void LogWarning(string message)
    {
    }

    /// <inheritdoc/>
    public void LogError(string message, Exception? ex = null)
    {
    }
}
