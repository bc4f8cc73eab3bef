/*
 * Loads the update manifest from "{base}/{appIdentifier}.json", either by reading a file or by
 * issuing an HTTP GET. FetchAsync chooses the route with PathHelper.IsFileBasedPath, and both
 * routes end in DeserializeManifest, which turns the JSON into an UpdateManifest, rejects a null
 * result and logs the latest version.
 */
using System;
using System.IO;
using System.Net.Http;
using System.Text.Json;
using System.Threading;
using System.Threading.Tasks;
using BackgroundUpdater.Abstractions;
using BackgroundUpdater.Models;

namespace BackgroundUpdater.Services
{
    /// <summary>
    /// Retrieves the update manifest either via HTTP(S) or from a file share path.
    /// </summary>
    internal class ManifestFetcher
    {
        private readonly HttpClient _httpClient;
        private readonly IUpdateLogger _logger;

        public ManifestFetcher(HttpClient httpClient, IUpdateLogger logger)
        {
            // This client is used only on the HTTP route; file-based base paths never touch it.
            _httpClient = httpClient;
            _logger = logger ?? throw new ArgumentNullException(nameof(logger));
        }

        public async Task<UpdateManifest> FetchAsync(
            string serverBaseUrl,
            string appIdentifier,
            CancellationToken cancellationToken)
        {
            var manifestLocation = serverBaseUrl.TrimEnd('/', '\\') + "/" + appIdentifier + ".json";

            if (PathHelper.IsFileBasedPath(serverBaseUrl))
            {
                // Share paths get the platform's separator throughout, so on Windows
                // "\\srv\app/x.json" becomes "\\srv\app\x.json".
                var filePath = manifestLocation.Replace('/', Path.DirectorySeparatorChar);
                return FetchFromFile(filePath);
            }

            _logger.LogInfo($"Fetching update manifest from {manifestLocation}");
            var response = await _httpClient.GetAsync(manifestLocation, cancellationToken).ConfigureAwait(false);
            // A non-success status throws HttpRequestException before the body is read.
            response.EnsureSuccessStatusCode();

            var json = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
            return DeserializeManifest(json);
        }

        private UpdateManifest FetchFromFile(string filePath)
        {
            _logger.LogInfo($"Reading update manifest from {filePath}");

            // The explicit check gives the error message the full path that was tried.
            if (!File.Exists(filePath))
            {
                throw new FileNotFoundException($"Manifest file not found: {filePath}", filePath);
            }

            var json = File.ReadAllText(filePath);
            return DeserializeManifest(json);
        }

        private UpdateManifest DeserializeManifest(string json)
        {
            // Deserialize returns null for the JSON literal "null", and that case is turned into
            // an exception; malformed JSON throws JsonException from this call instead.
            var manifest = JsonSerializer.Deserialize<UpdateManifest>(json);
            if (manifest == null)
            {
                throw new InvalidOperationException("Failed to deserialize update manifest.");
            }

            _logger.LogInfo($"Manifest fetched: latest version = {manifest.LatestVersion}");
            return manifest;
        }
    }
}
