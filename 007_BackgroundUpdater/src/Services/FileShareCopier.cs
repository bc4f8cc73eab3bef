/*
 * Copies an installer from a local or share path to the destination in 81,920-byte chunks,
 * reporting progress against expectedSize or, when that is not positive, against the source file's
 * length. Unlike the HTTP downloader it writes straight into destinationPath with no partial file
 * and no resume, so each call starts from byte zero and FileMode.Create overwrites whatever an
 * earlier interrupted copy left behind.
 */
using System;
using System.IO;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using BackgroundUpdater.Abstractions;
using BackgroundUpdater.Models;

namespace BackgroundUpdater.Services
{
    /// <summary>
    /// Copies the installer from a network or local file path.
    /// </summary>
    internal class FileShareCopier : IUpdateDownloader
    {
        private const int BufferSize = 81920;
        private readonly IUpdateLogger _logger;

        public FileShareCopier(IUpdateLogger logger)
        {
            _logger = logger ?? throw new ArgumentNullException(nameof(logger));
        }

        public async Task<string> DownloadAsync(
            string sourcePath,
            string destinationPath,
            long expectedSize,
            System.IProgress<DownloadProgress> progress,
            CancellationToken cancellationToken = default(CancellationToken))
        {
            var directory = Path.GetDirectoryName(destinationPath);
            if (!Directory.Exists(directory))
            {
                Directory.CreateDirectory(directory);
            }

            _logger.LogInfo($"Copying from {sourcePath} to {destinationPath}");

            // For example, an expectedSize of 0 with a 3 MiB source gives a total of 3,145,728. A
            // negative expectedSize also falls back to the real length.
            var totalBytes = expectedSize > 0 ? expectedSize : new FileInfo(sourcePath).Length;

            // FileShare.Read on the source lets other readers open the installer while it is
            // copied. The destination is locked with FileShare.None.
            using (var sourceStream = new FileStream(sourcePath, FileMode.Open, FileAccess.Read, FileShare.Read, BufferSize, useAsync: true))
            using (var destStream = new FileStream(destinationPath, FileMode.Create, FileAccess.Write, FileShare.None, BufferSize, useAsync: true))
            {
                var buffer = new byte[BufferSize];
                long totalRead = 0;
                int bytesRead;

                while ((bytesRead = await sourceStream.ReadAsync(buffer, 0, buffer.Length, cancellationToken).ConfigureAwait(false)) > 0)
                {
                    await destStream.WriteAsync(buffer, 0, bytesRead, cancellationToken).ConfigureAwait(false);
                    totalRead += bytesRead;

                    // A zero-length source, or one whose total is 0, yields no progress reports,
                    // which avoids dividing by zero.
                    if (progress != null && totalBytes > 0)
                    {
                        progress.Report(new DownloadProgress
                        {
                            BytesDownloaded = totalRead,
                            TotalBytes = totalBytes,
                            PercentComplete = (int)(totalRead * 100 / totalBytes)
                        });
                    }
                }
            }

            _logger.LogInfo($"Copy completed: {destinationPath}");
            return destinationPath;
        }
    }
}
