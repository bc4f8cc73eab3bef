namespace BackgroundUpdater.Models;

/// <summary>
/// Represents the status of an update check.
/// </summary>
public enum UpdateStatus
{
    /// <summary>
    /// No update available.
    /// </summary>
    NoUpdateAvailable,

    /// <summary>
    /// Update available.
    /// </summary>
    UpdateAvailable,

    /// <summary>
    /// A download is currently in progress or was interrupted (partial file in staging).
    /// </summary>
    DownloadInProgress,

    /// <summary>
    /// Update downloaded successfully.
    /// </summary>
    Downloaded,

    /// <summary>
    /// An error occurred during the update check or download.
    /// </summary>
    Error
}
