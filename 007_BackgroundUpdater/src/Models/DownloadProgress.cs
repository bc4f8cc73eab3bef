using System;

namespace BackgroundUpdater.Models;

/// <summary>
/// Represents download progress.
/// </summary>
public class DownloadProgress : EventArgs
{
    /// <summary>
    /// Gets or sets the number of bytes downloaded.
    /// </summary>
    public long BytesDownloaded { get; set; }

    /// <summary>
    /// Gets or sets the total number of bytes to download.
    /// </summary>
    public long TotalBytes { get; set; }

    /// <summary>
    /// Gets or sets the percentage complete (0-100).
    /// </summary>
    public int PercentComplete { get; set; }
}
