using System;
using System.IO;
using System.Net;
using BackgroundUpdater.Abstractions;

namespace BackgroundUpdater.Models;

/// <summary>
/// Configuration for the update checker.
/// </summary>
public class UpdateConfiguration
{
    private string? _stagingFolder;

    /// <summary>
    /// Gets or sets the base URL of the update server.
    /// </summary>
    public string? ServerBaseUrl { get; set; }

    /// <summary>
    /// Gets or sets the unique application identifier.
    /// </summary>
    public string? AppIdentifier { get; set; }

    /// <summary>
    /// Gets or sets the current application version.
    /// </summary>
    public Version? CurrentVersion { get; set; }

    /// <summary>
    /// Gets the path to the staging folder where updates are downloaded.
    /// Defaults to Downloads/{AppIdentifier}/{AppIdentifier}{Major}.{Minor}_Updates.
    /// </summary>
    public string StagingFolder
    {
        get
        {
            if (!string.IsNullOrEmpty(_stagingFolder))
            {
                return _stagingFolder;
            }

            var userDir = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile);
            var downloadsFolder = Path.Combine(userDir, "Downloads");

            if (!string.IsNullOrEmpty(AppIdentifier) && CurrentVersion != null)
            {
                return Path.Combine(
                    downloadsFolder,
                    AppIdentifier,
                    $"{AppIdentifier}{CurrentVersion.Major}.{CurrentVersion.Minor}_Updates");
            }

            return Path.Combine(downloadsFolder, "BackgroundUpdater");
        }
        set => _stagingFolder = value;
    }

    /// <summary>
    /// Gets or sets the optional proxy configuration.
    /// </summary>
    public IWebProxy? Proxy { get; set; }

    /// <summary>
    /// Gets or sets the timeout for network operations.
    /// </summary>
    public TimeSpan Timeout { get; set; } = TimeSpan.FromSeconds(30);

    /// <summary>
    /// Gets or sets the provider used to determine whether the current connection is metered.
    /// If null, no metered connection check is performed.
    /// </summary>
    public IConnectionCostProvider? ConnectionCostProvider { get; set; }

    /// <summary>
    /// Gets or sets the base URL for release notes. If set together with ReleaseNotesFileNameRoot,
    /// the release notes URL is built from the version number rather than read from the manifest.
    /// File naming convention: {base}/{root}_{major}.{minor}.{build}.{revision}.html
    /// </summary>
    public string? ReleaseNotesBaseUrl { get; set; }

    /// <summary>
    /// Gets or sets the filename root for release notes (e.g., "MyApp"). Used with ReleaseNotesBaseUrl
    /// to build the release notes URL from version.
    /// </summary>
    public string? ReleaseNotesFileNameRoot { get; set; }
}
