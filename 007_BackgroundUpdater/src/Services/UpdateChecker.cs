using System;
using System.Diagnostics;
using System.IO;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using BackgroundUpdater.Abstractions;
using BackgroundUpdater.Logging;
using BackgroundUpdater.Models;

namespace BackgroundUpdater.Services;

/// <summary>
/// Checks for and downloads application updates.
/// </summary>
public class UpdateChecker : IUpdateChecker
{
    private readonly UpdateConfiguration _config;
    private readonly IUpdateLogger _logger;
    private readonly HttpClient _httpClient;
    private readonly ManifestFetcher _manifestFetcher;
    private readonly IUpdateDownloader _downloader;
    private readonly bool _isFileBased;
    private readonly SemaphoreSlim _semaphore = new(1, 1);

    /// <summary>
    /// Gets the staging folder path.
    /// </summary>
    public string StagingFolder => _config.StagingFolder;

    /// <summary>
    /// Occurs when download progress changes.
    /// </summary>
    public event EventHandler<DownloadProgress>? ProgressChanged;

    /// <summary>
    /// Occurs when an update check completes.
    /// </summary>
    public event EventHandler<UpdateResult>? UpdateCheckCompleted;

    /// <summary>
    /// Initializes a new instance of the <see cref="UpdateChecker"/> class.
    /// </summary>
    /// <param name="config">Update configuration.</param>
    /// <param name="logger">Optional logger.</param>
    public UpdateChecker(
        UpdateConfiguration config,
        IUpdateLogger? logger = null)
    {
        _config = config ?? throw new ArgumentNullException(nameof(config));

        if (string.IsNullOrEmpty(config.ServerBaseUrl))
        {
            throw new ArgumentException("ServerBaseUrl must be specified.", nameof(config));
        }

        if (string.IsNullOrEmpty(config.AppIdentifier))
        {
            throw new ArgumentException("AppIdentifier must be specified.", nameof(config));
        }

        if (config.CurrentVersion == null)
        {
            throw new ArgumentException("CurrentVersion must be specified.", nameof(config));
        }

        _logger = logger ?? new NullLogger();
        _isFileBased = PathHelper.IsFileBasedPath(config.ServerBaseUrl);

        if (_isFileBased)
        {
            _manifestFetcher = new ManifestFetcher(null, _logger);
            _downloader = new FileShareCopier(_logger);
        }
        else
        {
            var handler = new HttpClientHandler();
            if (config.Proxy != null)
            {
                handler.Proxy = config.Proxy;
            }

            _httpClient = new HttpClient(handler)
            {
                Timeout = config.Timeout
            };
            _manifestFetcher = new ManifestFetcher(_httpClient, _logger);
            _downloader = new FileDownloader(_httpClient, _logger);
        }
    }

    /// <summary>
    /// Checks for updates without downloading.
    /// </summary>
    /// <param name="cancellationToken">Cancellation token.</param>
    /// <returns>Update result.</returns>
    public async Task<UpdateResult> CheckForUpdateAsync(CancellationToken cancellationToken = default)
    {
        await _semaphore.WaitAsync(cancellationToken).ConfigureAwait(false);
        try
        {
            var manifest = await FetchManifestAsync(cancellationToken).ConfigureAwait(false);

            if (manifest == null)
            {
                return new UpdateResult
                {
                    Status = UpdateStatus.Error,
                    ErrorMessage = "Failed to fetch manifest."
                };
            }

            return EvaluateManifest(manifest);
        }
        catch (Exception ex)
        {
            _logger.LogError("Failed to check for updates.", ex);
            return new UpdateResult
            {
                Status = UpdateStatus.Error,
                ErrorMessage = ex.Message
            };
        }
        finally
        {
            _semaphore.Release();
        }
    }

    /// <summary>
    /// Checks and downloads updates if available.
    /// </summary>
    /// <param name="cancellationToken">Cancellation token.</param>
    /// <returns>Update result.</returns>
    public async Task<UpdateResult> CheckAndDownloadAsync(CancellationToken cancellationToken = default)
    {
        await _semaphore.WaitAsync(cancellationToken).ConfigureAwait(false);
        try
        {
            var manifest = await FetchManifestAsync(cancellationToken).ConfigureAwait(false);

            if (manifest == null)
            {
                var errorResult = new UpdateResult
                {
                    Status = UpdateStatus.Error,
                    ErrorMessage = "Failed to fetch manifest."
                };
                OnUpdateCheckCompleted(errorResult);
                return errorResult;
            }

            var result = EvaluateManifest(manifest);

            if (result.Status == UpdateStatus.UpdateAvailable)
            {
                var downloadResult = await DownloadUpdateAsync(manifest, result, cancellationToken).ConfigureAwait(false);
                result = downloadResult;
            }

            OnUpdateCheckCompleted(result);
            return result;
        }
        catch (Exception ex)
        {
            _logger.LogError("Failed to check and download update.", ex);
            var errorResult = new UpdateResult
            {
                Status = UpdateStatus.Error,
                ErrorMessage = ex.Message
            };
            OnUpdateCheckCompleted(errorResult);
            return errorResult;
        }
        finally
        {
            _semaphore.Release();
        }
    }

    private async Task<UpdateManifest?> FetchManifestAsync(CancellationToken cancellationToken)
    {
        try
        {
            return await _manifestFetcher.FetchAsync(
                _config.ServerBaseUrl!,
                _config.AppIdentifier!,
                cancellationToken).ConfigureAwait(false);
        }
        catch (Exception ex)
        {
            _logger.LogError("Failed to fetch update manifest.", ex);
            return null;
        }
    }

    private bool CheckIsMeteredConnection()
    {
        if (_config.ConnectionCostProvider == null)
        {
            return false;
        }

        try
        {
            var isMetered = _config.ConnectionCostProvider.IsMeteredConnection();
            if (isMetered)
            {
                _logger.LogInfo("Current connection is metered.");
            }
            return isMetered;
        }
        catch (Exception ex)
        {
            _logger.LogError("Failed to check connection cost.", ex);
            return false;
        }
    }

    private UpdateResult EvaluateManifest(UpdateManifest manifest)
    {
        // Parse version from manifest
        if (!Version.TryParse(manifest.LatestVersion, out var latestVersion))
        {
            return new UpdateResult
            {
                Status = UpdateStatus.Error,
                ErrorMessage = $"Invalid version format in manifest: {manifest.LatestVersion}"
            };
        }

        // Populate release notes URL from convention if enabled
        if (!string.IsNullOrEmpty(_config.ReleaseNotesBaseUrl) &&
            !string.IsNullOrEmpty(_config.ReleaseNotesFileNameRoot))
        {
            manifest.ReleaseNotesUrl = BuildReleaseNotesUrl(latestVersion);
        }

        // Check if update is required based on minimum version
        var isRequired = manifest.IsRequired;
        if (!isRequired && !string.IsNullOrEmpty(manifest.MinimumRequiredVersion))
        {
            if (Version.TryParse(manifest.MinimumRequiredVersion, out var minVersion))
            {
                isRequired = _config.CurrentVersion < minVersion;
            }
        }

        // Check if connection is metered
        var isMetered = CheckIsMeteredConnection();

        // Compare versions
        if (latestVersion <= _config.CurrentVersion)
        {
            _logger.LogInfo("No update available. Current version is up to date.");
            return new UpdateResult
            {
                Status = UpdateStatus.NoUpdateAvailable,
                LatestVersion = latestVersion,
                IsMeteredConnection = isMetered
            };
        }

        _logger.LogInfo($"Update available: {latestVersion} (current: {_config.CurrentVersion}, required: {isRequired})");

        return new UpdateResult
        {
            Status = UpdateStatus.UpdateAvailable,
            LatestVersion = latestVersion,
            ReleaseNotes = manifest.ReleaseNotes,
            ReleaseNotesUrl = manifest.ReleaseNotesUrl,
            IsRequired = isRequired,
            IsMeteredConnection = isMetered
        };
    }

    /// <summary>
    /// Builds the release notes URL from convention.
    /// </summary>
    private string BuildReleaseNotesUrl(Version version)
    {
        // Normalize version: ensure minor/build/revision default to 0 if -1
        var major = version.Major;
        var minor = version.Minor < 0 ? 0 : version.Minor;
        var build = version.Build < 0 ? 0 : version.Build;
        var revision = version.Revision < 0 ? 0 : version.Revision;

        // Sanitize base URL by removing only trailing separators, preserving case and query strings
        var sanitizedBaseUrl = _config.ReleaseNotesBaseUrl!.TrimEnd('/', '\\');

        // Build URL: {base}/{root}_{major}.{minor}.{build}.{revision}.html
        return $"{sanitizedBaseUrl}/{_config.ReleaseNotesFileNameRoot}_{major}.{minor}.{build}.{revision}.html";
    }

    private async Task<UpdateResult> DownloadUpdateAsync(
        UpdateManifest manifest,
        UpdateResult checkResult,
        CancellationToken cancellationToken)
    {
        try
        {
            // Ensure staging folder exists
            var stagingFolder = _config.StagingFolder;
            if (!Directory.Exists(stagingFolder))
            {
                Directory.CreateDirectory(stagingFolder);
            }

            // Build destination path
            var fileName = PathHelper.IsFileBasedPath(manifest.DownloadUrl)
                ? Path.GetFileName(manifest.DownloadUrl)
                : Path.GetFileName(new Uri(manifest.DownloadUrl!).LocalPath);
            var destinationPath = Path.Combine(stagingFolder, fileName);

            // Create progress reporter
            var progress = new SyncProgress(p =>
            {
                OnProgressChanged(p);
            });

            // Download
            await _downloader.DownloadAsync(
                manifest.DownloadUrl!,
                destinationPath,
                manifest.FileSizeBytes,
                progress,
                cancellationToken).ConfigureAwait(false);

            // Verify hash if present
            if (!string.IsNullOrEmpty(manifest.Sha256Hash))
            {
                _logger.LogInfo("Verifying file hash...");
                if (!HashVerifier.Verify(destinationPath, manifest.Sha256Hash))
                {
                    _logger.LogError("Hash verification failed. Deleting downloaded file.", null);
                    File.Delete(destinationPath);
                    return new UpdateResult
                    {
                        Status = UpdateStatus.Error,
                        LatestVersion = checkResult.LatestVersion,
                        ReleaseNotes = checkResult.ReleaseNotes,
                        ReleaseNotesUrl = checkResult.ReleaseNotesUrl,
                        IsRequired = checkResult.IsRequired,
                        ErrorMessage = "Downloaded file failed hash verification."
                    };
                }
                _logger.LogInfo("Hash verification passed.");
            }

            // Preserve update metadata for restart scenarios
            return new UpdateResult
            {
                Status = UpdateStatus.Downloaded,
                LatestVersion = checkResult.LatestVersion,
                DownloadedFilePath = destinationPath,
                ReleaseNotes = checkResult.ReleaseNotes,
                ReleaseNotesUrl = checkResult.ReleaseNotesUrl,
                IsRequired = checkResult.IsRequired
            };
        }
        catch (Exception ex)
        {
            _logger.LogError("Failed to download update.", ex);
            return new UpdateResult
            {
                Status = UpdateStatus.Error,
                LatestVersion = checkResult.LatestVersion,
                ReleaseNotes = checkResult.ReleaseNotes,
                ReleaseNotesUrl = checkResult.ReleaseNotesUrl,
                IsRequired = checkResult.IsRequired,
                ErrorMessage = ex.Message
            };
        }
    }

    /// <summary>
    /// Checks the staging folder for previously downloaded installer or zip files with a version newer than the current application version.
    /// </summary>
    /// <param name="currentVersion">The current application version.</param>
    /// <returns>A tuple of (version, filePath) if a newer downloaded version is found; otherwise null.</returns>
    /// <exception cref="ArgumentNullException">Thrown if <paramref name="currentVersion"/> is null.</exception>
    public (Version Version, string FilePath)? CheckForNewerDownloadedVersion(Version currentVersion)
    {
        if (currentVersion == null)
        {
            throw new ArgumentNullException(nameof(currentVersion));
        }

        var stagingFolder = _config.StagingFolder;
        if (!Directory.Exists(stagingFolder))
        {
            _logger.LogInfo($"Staging folder does not exist: {stagingFolder}");
            return null;
        }

        // Find both .exe and .zip files in the staging folder
        var exeFiles = Directory.GetFiles(stagingFolder, "*.exe");
        var zipFiles = Directory.GetFiles(stagingFolder, "*.zip");
        var allFiles = new string[exeFiles.Length + zipFiles.Length];
        exeFiles.CopyTo(allFiles, 0);
        zipFiles.CopyTo(allFiles, exeFiles.Length);

        if (allFiles.Length == 0)
        {
            _logger.LogInfo("No downloaded update found in staging folder.");
            return null;
        }

        // Regex to extract 4-part version from filename (e.g. "MyApp_1.2.3.4.exe" or "MyApp_1.2.3.4.zip")
        var versionRegex = new Regex(@"(\d+)\.(\d+)\.(\d+)\.(\d+)");

        foreach (var filePath in allFiles)
        {
            var fileName = Path.GetFileNameWithoutExtension(filePath);
            var match = versionRegex.Match(fileName);
            if (match.Success)
            {
                var downloadedVersion = new Version(
                    int.Parse(match.Groups[1].Value),
                    int.Parse(match.Groups[2].Value),
                    int.Parse(match.Groups[3].Value),
                    int.Parse(match.Groups[4].Value));
                if (downloadedVersion > currentVersion)
                {
                    _logger.LogInfo($"Found newer downloaded version {downloadedVersion} at {filePath}");
                    return (downloadedVersion, filePath);
                }
                else
                {
                    _logger.LogInfo($"Downloaded version {downloadedVersion} is not newer than current {currentVersion}.");
                }
            }
            else
            {
                _logger.LogWarning($"Could not extract version from filename: {fileName}");
            }
        }

        return null;
    }


    /// <summary>
    /// Convenience method: cleans up stale staged files, then checks for a pending (already downloaded)
    /// installer and for partial downloads.
    /// If none found, performs a normal update check.
    /// Returns the appropriate UpdateResult.
    /// </summary>
    public async Task<UpdateResult> CheckForPendingOrNewUpdateAsync(CancellationToken cancellationToken = default)
    {
        CleanupStaleStagedFiles();
        // First look for a finished download newer than current version
        var pending = CheckForNewerDownloadedVersion(_config.CurrentVersion);
        if (pending.HasValue)
        {
            _logger.LogInfo($"Pending installer found: version {pending.Value.Version} at {pending.Value.FilePath}");
            return new UpdateResult
            {
                Status = UpdateStatus.Downloaded,
                LatestVersion = pending.Value.Version,
                DownloadedFilePath = pending.Value.FilePath,
                IsMeteredConnection = CheckIsMeteredConnection()
            };
        }

        // Check for partial download newer than current version
        var partialDownload = CheckForPartialDownload(_config.CurrentVersion);
        if (partialDownload.HasValue)
        {
            _logger.LogInfo($"Partial download found: version {partialDownload.Value.Version} at {partialDownload.Value.FilePath} ({partialDownload.Value.FileSizeBytes} bytes)");
            return new UpdateResult
            {
                Status = UpdateStatus.DownloadInProgress,
                LatestVersion = partialDownload.Value.Version,
                IsMeteredConnection = CheckIsMeteredConnection()
            };
        }

        // No pending or partial download — perform a normal remote update check
        var result = await CheckForUpdateAsync(cancellationToken).ConfigureAwait(false);
        return result;
    }

    /// <summary>
    /// Checks the staging folder for any partial download files (*.partial or *.zip.partial etc.)
    /// Returns the version and file path if one is found and is newer than the current version.
    /// </summary>
    private (Version Version, string FilePath, long FileSizeBytes)? CheckForPartialDownload(Version currentVersion)
    {
        var stagingFolder = _config.StagingFolder;
        if (!Directory.Exists(stagingFolder))
        {
            return null;
        }

        var partialFiles = Directory.GetFiles(stagingFolder, "*.partial");
        if (partialFiles.Length == 0)
        {
            return null;
        }

        // Regex to extract 4-part version from filename (e.g. "MyApp_1.2.3.4.zip.partial")
        var versionRegex = new Regex(@"(\d+)\.(\d+)\.(\d+)\.(\d+)");

        foreach (var filePath in partialFiles)
        {
            var fileName = Path.GetFileNameWithoutExtension(filePath);
            // Remove the .exe extension if present
            if (fileName.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
            {
                fileName = Path.GetFileNameWithoutExtension(fileName);
            }
            var match = versionRegex.Match(fileName);
            if (match.Success)
            {
                var partialVersion = new Version(
                    int.Parse(match.Groups[1].Value),
                    int.Parse(match.Groups[2].Value),
                    int.Parse(match.Groups[3].Value),
                    int.Parse(match.Groups[4].Value));
                if (partialVersion > currentVersion)
                {
                    var fileInfo = new FileInfo(filePath);
                    return (partialVersion, filePath, fileInfo.Length);
                }
            }
        }

        return null;
    }


    /// <summary>
    /// Launches the installer for a downloaded version if one is found in the staging folder.
    /// The application should exit after calling this method.
    /// </summary>
    /// <returns>The launched <see cref="Process"/> or null if no installer was found or the launch failed.</returns>
    public Process? LaunchInstaller()
    {
        var checkResult = CheckForNewerDownloadedVersion(_config.CurrentVersion);
        if (!checkResult.HasValue)
        {
            _logger.LogError("LaunchInstaller called but no newer installer found in staging folder.", null);
            return null;
        }

        try
        {
            _logger.LogInfo($"Launching installer: {checkResult.Value.FilePath}");
            var process = Process.Start(new ProcessStartInfo
            {
                FileName = checkResult.Value.FilePath,
                UseShellExecute = true
            });
            return process;
        }
        catch (Exception ex)
        {
            _logger.LogError("Failed to launch installer.", ex);
            return null;
        }
    }

    /// <summary>
    /// Manually triggers cleanup of stale staged files (installers and zips with version ≤ current version).
    /// Safe to call at any time.
    /// </summary>
    public void CleanupStaleStagedFiles()
    {
        var stagingFolder = _config.StagingFolder;
        if (!Directory.Exists(stagingFolder))
        {
            return;
        }

        var versionRegex = new Regex(@"(\d+)\.(\d+)\.(\d+)\.(\d+)");
        var exeFiles = Directory.GetFiles(stagingFolder, "*.exe");
        var zipFiles = Directory.GetFiles(stagingFolder, "*.zip");
        var allFiles = new string[exeFiles.Length + zipFiles.Length];
        exeFiles.CopyTo(allFiles, 0);
        zipFiles.CopyTo(allFiles, exeFiles.Length);

        var allCleaned = true;

        foreach (var filePath in allFiles)
        {
            var fileName = Path.GetFileNameWithoutExtension(filePath);
            var match = versionRegex.Match(fileName);
            if (match.Success)
            {
                var fileVersion = new Version(
                    int.Parse(match.Groups[1].Value),
                    int.Parse(match.Groups[2].Value),
                    int.Parse(match.Groups[3].Value),
                    int.Parse(match.Groups[4].Value));
                if (fileVersion <= _config.CurrentVersion)
                {
                    try
                    {
                        File.Delete(filePath);
                        _logger.LogInfo($"Cleaned up stale update file: {fileName} (version {fileVersion})");
                    }
                    catch (Exception ex)
                    {
                        _logger.LogError($"Failed to delete stale update file: {filePath}", ex);
                        allCleaned = false;
                    }
                }
                else
                {
                    allCleaned = false;
                }
            }
            else
            {
                allCleaned = false;
            }
        }

        // Also clean up any .partial files that belong to stale versions
        var partialFiles = Directory.GetFiles(stagingFolder, "*.partial");
        foreach (var filePath in partialFiles)
        {
            var fileName = Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(filePath)); // removes both .partial and .exe/.zip
            var match = versionRegex.Match(fileName);
            if (match.Success)
            {
                var partialVersion = new Version(
                    int.Parse(match.Groups[1].Value),
                    int.Parse(match.Groups[2].Value),
                    int.Parse(match.Groups[3].Value),
                    int.Parse(match.Groups[4].Value));
                if (partialVersion <= _config.CurrentVersion)
                {
                    try
                    {
                        File.Delete(filePath);
                        _logger.LogInfo($"Cleaned up stale partial download: {Path.GetFileName(filePath)} (version {partialVersion})");
                    }
                    catch (Exception ex)
                    {
                        _logger.LogError($"Failed to delete partial file: {filePath}", ex);
                        allCleaned = false;
                    }
                }
                else
                {
                    allCleaned = false;
                }
            }
            else
            {
                allCleaned = false;
            }
        }

        // Attempt to remove the staging folder if it is now empty
        if (allCleaned)
        {
            try
            {
                var remainingFiles = Directory.GetFiles(stagingFolder);
                if (remainingFiles.Length == 0)
                {
                    Directory.Delete(stagingFolder);
                    _logger.LogInfo($"Removed empty staging folder: {stagingFolder}");
                }
            }
            catch (Exception ex)
            {
                _logger.LogError($"Failed to remove staging folder: {stagingFolder}", ex);
            }
        }
    }

    /// <summary>
    /// Applies a zip update by looking for a newer downloaded zip in the staging folder.
    /// Extracts the zip to an Unzip folder beside it and creates a script to replace the target folder files.
    /// Returns the launched script process or null if failed.
    /// </summary>
    public Process? ApplyZipUpdate(string targetFolder, string executableName)
    {
        var checkResult = CheckForNewerDownloadedVersion(_config.CurrentVersion);
        if (!checkResult.HasValue)
        {
            _logger.LogError("ApplyZipUpdate called but no newer download found in staging folder.", null);
            return null;
        }

        return ZipUpdateApplier.ApplyUpdate(
            checkResult.Value.FilePath,
            targetFolder,
            executableName,
            _logger);
    }

    // Reports on the downloading thread; Progress<T> would post each report to the thread pool, out of order and after completion.
    private sealed class SyncProgress(Action<DownloadProgress> report) : IProgress<DownloadProgress>
    {
        public void Report(DownloadProgress value) => report(value);
    }

    private void OnProgressChanged(DownloadProgress progress)
    {
        ProgressChanged?.Invoke(this, progress);
    }

    private void OnUpdateCheckCompleted(UpdateResult result)
    {
        UpdateCheckCompleted?.Invoke(this, result);
    }
}
