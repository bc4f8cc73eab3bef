using System;
using System.Threading;
using System.Threading.Tasks;
using BackgroundUpdater.Models;

namespace BackgroundUpdater.Abstractions;

/// <summary>
/// Provides methods for downloading update files with progress reporting.
/// </summary>
public interface IUpdateDownloader
{
    /// <summary>
    /// Downloads a file from the specified URL to the destination path with progress reporting.
    /// </summary>
    /// <param name="downloadUrl">The URL to download from.</param>
    /// <param name="destinationPath">The local path to save the file to.</param>
    /// <param name="expectedSize">The expected file size in bytes.</param>
    /// <param name="progress">Optional progress reporter.</param>
    /// <param name="cancellationToken">Cancellation token.</param>
    /// <returns>The actual path where the file was saved.</returns>
    Task<string> DownloadAsync(
        string downloadUrl,
        string destinationPath,
        long expectedSize,
        IProgress<DownloadProgress>? progress,
        CancellationToken cancellationToken = default);
}
