/*
 * Writes the JSON manifest that the updater client reads for a given installer. Publish validates
 * its inputs, hashes the installer with SHA-256 in the same uppercase-hex form HashVerifier
 * compares against, and derives the download and release-notes URLs from the configuration. It
 * then writes the manifest as {AppIdentifier}.json into the installer's own folder and returns
 * that path.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text.Json;
using BackgroundUpdater.Models;

namespace BackgroundUpdater.Services
{
    /// <summary>
    /// Generates the manifest JSON document alongside an installer that has been
    /// placed in the server-side directory.
    /// </summary>
    public static class ManifestPublisher
    {
        /// <summary>
        /// Hashes the supplied installer file, builds an <see cref="UpdateManifest"/> and
        /// writes it to <c>{directory}/{appIdentifier}.json</c> using the naming convention
        /// expected by the updater client.
        /// </summary>
        public static string Publish(
            string installerFilePath,
            Version releaseVersion,
            UpdateConfiguration config,
            string minimumRequiredVersion = "",
            string releaseNotes = "",
            bool isRequired = false)
        {
            if (string.IsNullOrEmpty(installerFilePath))
            {
                throw new ArgumentException("Installer file path must not be empty.", nameof(installerFilePath));
            }
            if (!File.Exists(installerFilePath))
            {
                throw new FileNotFoundException("Installer file not found.", installerFilePath);
            }
            if (releaseVersion == null)
            {
                throw new ArgumentNullException(nameof(releaseVersion));
            }
            if (config == null)
            {
                throw new ArgumentNullException(nameof(config));
            }
            if (string.IsNullOrEmpty(config.AppIdentifier))
            {
                throw new ArgumentException("AppIdentifier must be set on the configuration.", nameof(config));
            }
            if (string.IsNullOrEmpty(config.ServerBaseUrl))
            {
                throw new ArgumentException("ServerBaseUrl must be set on the configuration.", nameof(config));
            }

            // A required release with no minimum gets its own version as the minimum; for example,
            // a required 2.1.0 records MinimumRequiredVersion "2.1.0".
            if (isRequired && string.IsNullOrEmpty(minimumRequiredVersion))
            {
                minimumRequiredVersion = releaseVersion.ToString();
            }

            var fileInfo = new FileInfo(installerFilePath);

            string sha256Hex;
            using (var sha256 = SHA256.Create())
            using (var stream = File.OpenRead(installerFilePath))
            {
                var hashBytes = sha256.ComputeHash(stream);
                sha256Hex = BitConverter.ToString(hashBytes).Replace("-", "");
            }

            var downloadUrl = config.ServerBaseUrl.TrimEnd('/', '\\') + "/" + Path.GetFileName(installerFilePath);

            var notesUrl = string.Empty;
            // The notes URL stays empty unless both settings are present.
            if (!string.IsNullOrEmpty(config.ReleaseNotesBaseUrl) && !string.IsNullOrEmpty(config.ReleaseNotesFileNameRoot))
            {
                notesUrl = config.ReleaseNotesBaseUrl.TrimEnd('/', '\\') + "/" + config.ReleaseNotesFileNameRoot + "_" + releaseVersion + ".html";
            }

            var manifest = new UpdateManifest
            {
                AppIdentifier = config.AppIdentifier,
                LatestVersion = releaseVersion.ToString(),
                MinimumRequiredVersion = minimumRequiredVersion ?? string.Empty,
                IsRequired = isRequired,
                DownloadUrl = downloadUrl,
                Sha256Hash = sha256Hex,
                FileSizeBytes = fileInfo.Length,
                ReleaseNotes = releaseNotes ?? string.Empty,
                ReleaseNotesUrl = notesUrl,
                PublishedDateUtc = DateTime.UtcNow
            };

            // The manifest goes beside the installer, not under ServerBaseUrl, so the installer's
            // folder must be the one the client fetches "{ServerBaseUrl}/{AppIdentifier}.json"
            // from.
            var manifestPath = Path.Combine(fileInfo.DirectoryName, config.AppIdentifier + ".json");
            var json = JsonSerializer.Serialize(
                manifest,
                new JsonSerializerOptions { WriteIndented = true });
            // An existing manifest for the same AppIdentifier is overwritten.
            File.WriteAllText(manifestPath, json);

            return manifestPath;
        }
    }
}
