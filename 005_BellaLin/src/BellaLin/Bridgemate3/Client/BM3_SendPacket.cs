/*
 * Sends one request packet to the Bridgemate 3 over the injected service and returns the raw reply
 * bytes. Calls are serialized by a shared semaphore, so only one write-and-read exchange runs at a
 * time. The request is built with a new Checksum and written, with one reconnect-and-resend if the
 * write throws an SEHException. Empty reads are retried on a fixed 100 ms delay. A reply that is
 * not framed by Stx and Etx is extended with further reads until the line stays quiet.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client
{
    public partial class BM3
    {
        /**************************** Send and receive *************************/

        /// <summary>
        /// Sends a request to the Bridgemate 3
        /// </summary>
        public async Task<byte[]> SendPacket<T>(Packet<T> packet, [CallerMemberName] string caller = null) where T : DataPayload
        {
            // If the semaphore cannot be taken within 2000 ms, a TimeoutException is thrown before
            // the try block, so the finally block never releases a semaphore this call does not
            // hold.
            var acquired = await _semaphore.WaitAsync(2000);
            if (!acquired)
                throw new TimeoutException("Could not access the Bridgemate 3 server within 2000 milliseconds");
            try
            {
                if (LogBytes)
                    BM3ByteLogger.Debug(caller, $"{typeof(T).Name}");

                string request = string.Empty;
                string total = string.Empty;

                var req = _builder.Build(packet, new Checksum());
                // The hex form of the request is only used for byte logging.
                request = BitConverter.ToString(req);

                int maxEmptyReads = 0;

                try
                {
                    if (LogBytes)
                        BM3ByteLogger.Debug($"req: {request}");

                    await _bm3Service.WriteBytes(req).ConfigureAwait(false);
                }
                catch (SEHException e)
                {
                    if (LogBytes)
                        BM3ByteLogger.Error(e.Message);
                    // After a failed write the connection is rebuilt and the request is written
                    // once more. If reconnecting fails, the original SEHException is rethrown with
                    // its stack trace kept.
                    Thread.Sleep(100);
                    if (!await _bm3Service.ConnectToServiceAsync())
                        ExceptionDispatchInfo.Capture(e).Throw();

                    await _bm3Service.WriteBytes(req).ConfigureAwait(false);
                }

                var response = await _bm3Service.ReadBytes().ConfigureAwait(false);
                int repetition = 0;
                // An empty first read is retried every 100 ms up to 20 more times, so there are at
                // most 21 reads before "Server did not respond." is thrown.
                if (response.Length == 0)
                do
                {
                    if (LogBytes)
                        BM3ByteLogger.Warn($"No response at {repetition + 1}th attempt");
                    await Task.Delay(100);
                    response = await _bm3Service.ReadBytes().ConfigureAwait(false);
                    repetition++;
                } while (response.Length == 0 && repetition < 20);

                if (response.Length == 0)
                {
                    if (LogBytes)
                        BM3ByteLogger.Error("No response obtained.");

                    throw new Exception("Server did not respond.");
                }

                if (repetition == 0)
                    total = BitConverter.ToString(response);
                else
                {
                    total = BitConverter.ToString(response);
                    DebugLogger.Warn($"Response of {response.Length} bytes obtained at the {repetition}st try.");
                }

                if (LogBytes)
                    BM3ByteLogger.Debug($"rsp: {total}");

                // A reply longer than one byte that does not start with Stx or does not end with
                // Etx is treated as incomplete, and more bytes are read and appended to it.
                if (response.Length > 1 && (response[0] != PacketConstants.Stx || response.Last() != PacketConstants.Etx))
                {
                    List<byte> trailingResponse = new List<byte>();
                    var bytes = await _bm3Service.ReadBytes();
                    var next = bytes.LastOrDefault();
                    trailingResponse.AddRange(bytes);
                    // The trailing loop stops after maxEmptyReads consecutive empty reads, each
                    // 100 ms apart, and any non-empty read resets the count. For example, a reply
                    // that arrived on the third retry (repetition 2) needs 7 empty reads, about
                    // 700 ms of silence, before the loop ends.
                    maxEmptyReads = repetition + 5;
                    repetition = 0;

                    while (bytes.Any() || repetition < maxEmptyReads)
                    {
                        await Task.Delay(100);
                        repetition++;
                        bytes = await _bm3Service.ReadBytes();
                        if (bytes.Length > 0)
                        {
                            repetition = 0;
                            trailingResponse.AddRange(bytes);
                            if (LogBytes)
                            {
                                BM3ByteLogger.Debug($"   trailing: {BitConverter.ToString(bytes)}");
                            }

                            next = bytes.LastOrDefault();
                        }
                    }

                    response = response.Concat(trailingResponse).ToArray();
                    ErrorLogger.Warn($"While processing '{caller}' {trailingResponse.Count} bytes added to original response in {repetition - 1} round trips.");
                    trailingResponse = null;
                }

                return response;
            }
            catch (Exception e)
            {
                // Any failure after the semaphore is taken is logged here and then rethrown
                // unchanged.
                DebugLogger.Error($"Error found: {e.Message}");
                DebugLogger.Error(e);
                throw;
            }
            finally
            {
                _semaphore.Release();
            }
        }

        public enum SystemMaintenanceOption
        {
            None = 0,
            Reboot = 1,
            ShutDown = 2,
            FullDataWipe = 3,
            EnableMTP = 32,
        }
    }
}
