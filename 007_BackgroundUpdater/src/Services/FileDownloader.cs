/*
 * Streams an installer from a URL into a ".partial" file beside the destination, then renames it
 * onto the destination once the body has been fully written. When a partial file from an earlier
 * attempt exists, DownloadAsync asks for the remaining bytes with an HTTP Range request. It picks
 * the write mode and starting offset from the response status, and DownloadToFileAsync copies the
 * body in chunks while reporting cumulative progress. The partial file is the only state carried
 * between calls: a thrown error or cancellation leaves it in place for the next call to resume
 * from.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading;
using System.Threading.Tasks;
using BackgroundUpdater.Abstractions;
using BackgroundUpdater.Models;

namespace BackgroundUpdater.Services
{
    /// <summary>
    /// Downloads the installer via <see cref="HttpClient"/> with resumable byte-range support.
    /// On transient network failures, the partial file is preserved so the next attempt picks up where it left off.
    /// </summary>
    internal class FileDownloader : IUpdateDownloader
    {
        /// <summary>
        /// Used both as the FileStream buffer size and as the read buffer length, so each loop pass
        /// moves at most 81,920 bytes.
        /// </summary>
        private const int BufferSize = 81920;
        /// <summary>
        /// Bytes go to destinationPath plus this suffix until the copy ends, so an interrupted
        /// download never occupies destinationPath itself.
        /// </summary>
        private const string PartialFileExtension = ".partial";
        private readonly HttpClient _httpClient;
        private readonly IUpdateLogger _logger;

        public FileDownloader(HttpClient httpClient, IUpdateLogger logger)
        {
            _httpClient = httpClient ?? throw new ArgumentNullException(nameof(httpClient));
            _logger = logger ?? throw new ArgumentNullException(nameof(logger));
        }

        public async Task<string> DownloadAsync(
            string downloadUrl,
            string destinationPath,
            long expectedSize,
            System.IProgress<DownloadProgress> progress,
            CancellationToken cancellationToken)
        {
            // The parent folder must exist before the FileStream in DownloadToFileAsync can create
            // the partial file.
            var directory = Path.GetDirectoryName(destinationPath);
            if (!Directory.Exists(directory))
            {
                Directory.CreateDirectory(directory);
            }

            var partialPath = destinationPath + PartialFileExtension;
            long existingLength = 0;

            if (File.Exists(partialPath))
            {
                // The bytes already on disk become the resume offset; for example, 1,000 bytes
                // present leads to a request for "bytes=1000-".
                existingLength = new FileInfo(partialPath).Length;
                _logger.LogInfo($"Found partial download ({existingLength} bytes), attempting to resume from {downloadUrl}");
            }
            else
            {
                _logger.LogInfo($"Downloading update from {downloadUrl}");
            }

            var request = new HttpRequestMessage(HttpMethod.Get, downloadUrl);

            if (existingLength > 0)
            {
                // An open-ended range with no upper bound asks for everything from the offset to
                // the end of the body.
                request.Headers.Range = new RangeHeaderValue(existingLength, null);
            }

            // ResponseHeadersRead returns as soon as headers arrive, so the status can be checked
            // first and the body is streamed to disk instead of being buffered in memory.
            using (var response = await _httpClient.SendAsync(request, HttpCompletionOption.ResponseHeadersRead, cancellationToken).ConfigureAwait(false))
            {
                if (existingLength > 0 && response.StatusCode == HttpStatusCode.PartialContent)
                {
                    // A 206 reply's Content-Length counts only the remaining bytes, so the
                    // existing length is added back: 1,000 on disk plus 4,000 sent gives 5,000.
                    // Without that header the sum works out to expectedSize.
                    var totalBytes = existingLength + (response.Content.Headers.ContentLength ?? (expectedSize - existingLength));
                    _logger.LogInfo($"Resuming download from byte {existingLength} of {totalBytes}");
                    // Append places the new bytes after the existing ones, and progress starts
                    // counting from the existing length.
                    await DownloadToFileAsync(response, partialPath, FileMode.Append, existingLength, totalBytes, progress, cancellationToken).ConfigureAwait(false);
                }
                else if (existingLength > 0 && response.StatusCode == HttpStatusCode.OK)
                {
                    _logger.LogWarning("Server does not support range requests, restarting download from the beginning");
                    // A 200 reply carries the whole body, so FileMode.Create truncates the stale
                    // partial file and progress restarts at zero.
                    var totalBytes = response.Content.Headers.ContentLength ?? expectedSize;
                    await DownloadToFileAsync(response, partialPath, FileMode.Create, 0, totalBytes, progress, cancellationToken).ConfigureAwait(false);
                }
                else if (existingLength > 0
                    && response.StatusCode == HttpStatusCode.RequestedRangeNotSatisfiable
                    && (response.Content.Headers.ContentRange?.Length ?? expectedSize) == existingLength)
                {
                    // The partial file already holds the whole body; only the rename remains.
                    _logger.LogInfo($"Partial download already complete ({existingLength} bytes)");
                }
                else
                {
                    // Reached for fresh downloads and for other resume replies than 206, 200 or a
                    // 416 for a complete file; an error status throws here and leaves any partial
                    // file untouched for the next attempt.
                    response.EnsureSuccessStatusCode();
                    // Fresh downloads take the total from Content-Length, or from expectedSize
                    // when the header is absent.
                    var totalBytes = response.Content.Headers.ContentLength ?? expectedSize;
                    await DownloadToFileAsync(response, partialPath, FileMode.Create, 0, totalBytes, progress, cancellationToken).ConfigureAwait(false);
                }
            }

            // The two-argument File.Move throws when the target exists, so an older installer at
            // destinationPath is removed first.
            if (File.Exists(destinationPath))
            {
                File.Delete(destinationPath);
            }

            // This runs only after the response and file streams are disposed, so the renamed file
            // is complete and no longer open.
            File.Move(partialPath, destinationPath);
            _logger.LogInfo($"Download completed: {destinationPath}");
            return destinationPath;
        }

        /// <summary>
        /// Copies the response body into filePath with the given mode. Progress counts from
        /// alreadyDownloaded, so resumed bytes are included in BytesDownloaded.
        /// </summary>
        private async Task DownloadToFileAsync(
            HttpResponseMessage response,
            string filePath,
            FileMode fileMode,
            long alreadyDownloaded,
            long totalBytes,
            System.IProgress<DownloadProgress> progress,
            CancellationToken cancellationToken)
        {
            using (var contentStream = await response.Content.ReadAsStreamAsync().ConfigureAwait(false))
            using (var fileStream = new FileStream(filePath, fileMode, FileAccess.Write, FileShare.None, BufferSize, useAsync: true))
            {
                var buffer = new byte[BufferSize];
                var totalRead = alreadyDownloaded;
                int bytesRead;

                while ((bytesRead = await contentStream.ReadAsync(buffer, 0, buffer.Length, cancellationToken).ConfigureAwait(false)) > 0)
                {
                    await fileStream.WriteAsync(buffer, 0, bytesRead, cancellationToken).ConfigureAwait(false);
                    totalRead += bytesRead;

                    // When the size is unknown and totalBytes is 0 or less, no progress is
                    // reported, which also avoids dividing by zero.
                    if (progress != null && totalBytes > 0)
                    {
                        // The percentage uses long arithmetic and truncates; for example, 2,500 of
                        // 5,000 bytes gives 50, and 4,999 of 5,000 gives 99.
                        progress.Report(new DownloadProgress
                        {
                            BytesDownloaded = totalRead,
                            TotalBytes = totalBytes,
                            PercentComplete = (int)(totalRead * 100 / totalBytes)
                        });
                    }
                }
            }
        }
    }
}
