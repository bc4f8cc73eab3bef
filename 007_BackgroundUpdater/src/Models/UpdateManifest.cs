using System;
using System.Text.Json.Serialization;

namespace BackgroundUpdater.Models;

/// <summary>
/// Represents the server-side manifest describing the latest update.
/// </summary>
public class UpdateManifest
{
    /// <summary>
    /// Gets or sets the app identifier.
    /// </summary>
    [JsonPropertyName("appIdentifier")]
    public string? AppIdentifier { get; set; }

    /// <summary>
    /// Gets or sets the latest version string.
    /// </summary>
    [JsonPropertyName("latestVersion")]
    public string? LatestVersion { get; set; }

    /// <summary>
    /// Gets or sets the minimum required version string.
    /// </summary>
    [JsonPropertyName("minimumRequiredVersion")]
    public string? MinimumRequiredVersion { get; set; }

    /// <summary>
    /// Gets or sets a value indicating whether the update is required.
    /// </summary>
    [JsonPropertyName("isRequired")]
    public bool IsRequired { get; set; }

    /// <summary>
    /// Gets or sets the download URL.
    /// </summary>
    [JsonPropertyName("downloadUrl")]
    public string? DownloadUrl { get; set; }

    /// <summary>
    /// Gets or sets the SHA256 hash of the file.
    /// </summary>
    [JsonPropertyName("sha256Hash")]
    public string? Sha256Hash { get; set; }

    /// <summary>
    /// Gets or sets the file size in bytes.
    /// </summary>
    [JsonPropertyName("fileSizeBytes")]
    public long FileSizeBytes { get; set; }

    /// <summary>
    /// Gets or sets the release notes.
    /// </summary>
    [JsonPropertyName("releaseNotes")]
    public string? ReleaseNotes { get; set; }

    /// <summary>
    /// Gets or sets the release notes URL.
    /// </summary>
    [JsonPropertyName("releaseNotesUrl")]
    public string? ReleaseNotesUrl { get; set; }

    /// <summary>
    /// Gets or sets the published date in UTC.
    /// </summary>
    [JsonPropertyName("publishedDateUtc")]
    public DateTime PublishedDateUtc { get; set; }
}
