using System;

namespace BackgroundUpdater.Models;

/// <summary>
/// Represents the result of an update check.
/// </summary>
public class UpdateResult : EventArgs
{
    /// <summary>
    /// Gets or sets the status of the update check.
    /// </summary>
    public UpdateStatus Status { get; set; }

    /// <summary>
    /// Gets or sets the latest available version.
    /// </summary>
    public Version? LatestVersion { get; set; }

    /// <summary>
    /// Gets or sets the path to the downloaded file.
    /// </summary>
    public string? DownloadedFilePath { get; set; }

    /// <summary>
    /// Gets or sets the release notes.
    /// </summary>
    public string? ReleaseNotes { get; set; }

    /// <summary>
    /// Gets or sets the release notes URL.
    /// </summary>
    public string? ReleaseNotesUrl { get; set; }

    /// <summary>
    /// Gets or sets a value indicating whether the update is required.
    /// </summary>
    public bool IsRequired { get; set; }

    /// <summary>
    /// Gets or sets a value indicating whether the current connection is metered.
    /// </summary>
    public bool IsMeteredConnection { get; set; }

    /// <summary>
    /// Gets or sets the error message if the update check failed.
    /// </summary>
    public string? ErrorMessage { get; set; }
}
