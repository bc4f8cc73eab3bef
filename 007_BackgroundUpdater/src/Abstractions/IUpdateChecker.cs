using System;
using System.Threading;
using System.Threading.Tasks;
using BackgroundUpdater.Models;

namespace BackgroundUpdater.Abstractions;

/// <summary>
/// Provides methods for checking and downloading application updates.
/// </summary>
public interface IUpdateChecker
{
    /// <summary>
    /// Occurs when download progress changes.
    /// </summary>
    event EventHandler<DownloadProgress>? ProgressChanged;

    /// <summary>
    /// Occurs when an update check completes.
    /// </summary>
    event EventHandler<UpdateResult>? UpdateCheckCompleted;

    /// <summary>
    /// Gets the staging folder where updates are downloaded.
    /// </summary>
    string StagingFolder { get; }

    /// <summary>
    /// Checks for updates without downloading.
    /// </summary>
    /// <param name="cancellationToken">Cancellation token.</param>
    /// <returns>Update result.</returns>
    Task<UpdateResult> CheckForUpdateAsync(CancellationToken cancellationToken = default);

    /// <summary>
    /// Checks and downloads updates if available.
    /// </summary>
    /// <param name="cancellationToken">Cancellation token.</param>
    /// <returns>Update result.</returns>
    Task<UpdateResult> CheckAndDownloadAsync(CancellationToken cancellationToken = default);

    /// <summary>
    /// Checks the staging folder for previously downloaded installer or zip files with a version
    /// newer than the provided version. Use this on startup to detect an installer that was
    /// downloaded but never executed (e.g., due to a previous failed run).
    /// </summary>
    /// <param name="currentVersion">The current application version.</param>
    /// <returns>
    /// A tuple containing the version and file path of the first downloaded file found that is newer, or null if none found.
    /// </returns>
    (Version Version, string FilePath)? CheckForNewerDownloadedVersion(Version currentVersion);

    /// <summary>
    /// Convenience method that first checks for a pending (already downloaded) installer newer than
    /// the current version. If found, returns an UpdateResult with Status = Downloaded.
    /// Otherwise, if a newer partial download is found, returns Status = DownloadInProgress.
    /// If neither is found, performs a normal remote update check.
    /// </summary>
    /// <param name="cancellationToken">Cancellation token.</param>
    /// <returns>
    /// An UpdateResult indicating either a pending download (Status = Downloaded), a partial download
    /// (Status = DownloadInProgress) or the result of the remote update check (UpdateAvailable, NoUpdateAvailable, etc.).
    /// </returns>
    Task<UpdateResult> CheckForPendingOrNewUpdateAsync(CancellationToken cancellationToken = default);

    /// <summary>
    /// Launches the installer for a downloaded version if one is found in the staging folder.
    /// The application should exit after calling this method to allow the installer to run.
    /// </summary>
    /// <returns>The launched <see cref="System.Diagnostics.Process"/> or null if no installer was found or the launch failed.</returns>
    System.Diagnostics.Process? LaunchInstaller();

    /// <summary>
    /// Manually triggers cleanup of stale staged files (installers and zips with version ≤ current version).
    /// Safe to call at any time.
    /// </summary>
    void CleanupStaleStagedFiles();

    /// <summary>
    /// Applies a zip update by extracting the downloaded zip to an Unzip folder beside it and creating
    /// a script to replace the target folder files and restart the application.
    /// </summary>
    /// <param name="targetFolder">The folder to update (where the application resides).</param>
    /// <param name="executableName">The name of the executable to restart after update.</param>
    /// <returns>The launched script process, or null if the update could not be applied.</returns>
    System.Diagnostics.Process? ApplyZipUpdate(string targetFolder, string executableName);
}
