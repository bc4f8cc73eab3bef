using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using BM3Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;

namespace BellaLin.Bridgemate3.Client;

/// <summary>
/// TCP transport that reads one framed response at a time: Stx, a variant byte, a four-byte
/// big-endian payload length, then payload and trailer ending in Etx.
/// </summary>
public class Bm3TCPService : IBm3Services
{
    private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");

    public const int Kilobyte = 1024;
    public const byte Etx = 3;
    public const byte Stx = 2;

    private const int HeaderLength = 6;
    /// <summary>
    /// The whole frame is the length field plus 7 bytes. The device's length field counts the payload
    /// and its two checksum bytes, so a payload of 10 bytes (length 12) makes a 19-byte frame of which
    /// the 6 header bytes are read first.
    /// </summary>
    private const int FrameOverhead = 7;

    public IPAddress ipAddress { get; private set; }
    public IPEndPoint remoteEP { get; private set; }

    private TcpClient _client;
    private NetworkStream _stream;

    /// <summary>
    /// Gets or sets the PortNumber of the Bridgemate 3 application
    /// </summary>
    public int PortNumber { get; set; }

    /// <summary>
    /// Constructs a new instance with the specified Port number
    /// </summary>
    public Bm3TCPService(int portNumber)
    {
        PortNumber = portNumber;
    }

    /// <summary>
    /// Tries to connect to the Bridgemate 3 ports and returns if this succeeded
    /// </summary>
    public async Task<bool> ConnectToServiceAsync()
    {
        DebugLogger.Debug($"{nameof(Bm3TCPService)}.{nameof(ConnectToServiceAsync)}({PortNumber})");
        // Any earlier stream and client are disposed first, so a reconnect never leaves two open
        // sockets.
        InvalidateConnection();
        // Create the client we will use for PM3.
        ipAddress = IPAddress.Loopback;
        remoteEP = new IPEndPoint(ipAddress, PortNumber);
        
        // Initialize the client for TCP Communication
        var client = new TcpClient(ipAddress.AddressFamily);

        try
        {
            // Connect the client
            await client.ConnectAsync(ipAddress, PortNumber).ConfigureAwait(false);
            _client = client;
            _stream = client.GetStream();
            return true;
        }
        catch (Exception e)
        {
            DebugLogger.Warn($"{nameof(Bm3TCPService)}.{nameof(ConnectToServiceAsync)} failed on {remoteEP}: {e.Message}");
            // A failed connect leaves both fields null, so reads and writes throw until a later
            // connect succeeds.
            client.Close();
            return false;
        }
    }

    private void InvalidateConnection()
    {
        try
        {
            _stream?.Dispose();
            _client?.Close();
        }
        catch (Exception e)
        {
            DebugLogger.Error(e);
        }
        finally
        {
            _stream = null;
            _client = null;
        }
    }

    /// <summary>
    /// Reads the response as received from the BM3 application
    /// </summary>
    /// <returns>A byte array holding the complete response as received</returns>
    public async Task<byte[]> ReadBytes()
    {
        var stream = ConnectedStream();
        var totalBytes = new List<byte>();
        int counter = 0;
        int zeroBytesReceivedCounter = 0;
        var delay = new TimeSpan(0, 0, 0, 0, 5);

        var header = new byte[HeaderLength];
        // The header is read in full before the length is trusted, because one ReadAsync may
        // return fewer bytes than asked.
        if (!await ReadIntoAsync(stream, header, HeaderLength).ConfigureAwait(false))
        {
            DebugLogger.Error($"Connection closed before the {HeaderLength} header bytes had arrived.");
            return Array.Empty<byte>();
        }
        if (header[0] != Stx)
        {
            DebugLogger.Error("Bytes:" + BitConverter.ToString(header) + " ");
            throw new InvalidOperationException("Stream does not start with Stx");
        }
        // header[1] is the variant byte, header[2..5] is the payload body length
        var payloadLength = Mono.DataConverter.BigEndian.GetInt32(header, 2);
        // Negative lengths and lengths whose total frame would overflow int are rejected before
        // the total is computed.
        if (payloadLength < 0 || payloadLength > int.MaxValue - FrameOverhead)
        {
            DebugLogger.Error("Bytes:" + BitConverter.ToString(header) + " ");
            throw new InvalidOperationException($"Invalid payload length {payloadLength} in header");
        }
        var totalLength = payloadLength + FrameOverhead;
        totalBytes.AddRange(header);
        do
        {
            // Each read asks for at most 2048 bytes and never more than what is left of this
            // frame, so bytes of a following frame stay in the stream.
            var toBeRead = Math.Min(2 * Kilobyte, totalLength - totalBytes.Count);
            var bytes = new byte[toBeRead];
            var bytesReceived = 0;
            counter++;
            try
            {
                bytesReceived = await stream.ReadAsync(bytes, 0, toBeRead).ConfigureAwait(false);
                // A zero-byte read adds a 5 ms pause before the next try, to avoid a tight loop.
                if (bytesReceived == 0)
                    zeroBytesReceivedCounter++;
                else
                    zeroBytesReceivedCounter = 0;

                if (zeroBytesReceivedCounter > 0)
                    await Task.Delay(delay).ConfigureAwait(false);
            }
            catch (Exception e)
            {
                DebugLogger.Error(e);
                throw;
            }
            if (bytesReceived > 0)
            {
                totalBytes.AddRange(bytes.SubArray(0, bytesReceived));
            }

            // After 101 reads an empty array is returned; SendPacket treats that as no answer and
            // waits again.
            if (counter > 100)
            {
                DebugLogger.Error($"Message not retrieved after {counter} cycles.");
                return Array.Empty<byte>();
            }
        } while (totalBytes.Count < totalLength);

        // A frame of the stated length must end with Etx, otherwise the length and data are out of
        // step.
        if (totalBytes.Last() != Etx)
            throw new InvalidOperationException("Stream did not end with Etx");

        return totalBytes.ToArray();
    }

    private static async Task<bool> ReadIntoAsync(NetworkStream stream, byte[] buffer, int count)
    {
        int read = 0;
        while (read < count)
        {
            var bytesReceived = await stream.ReadAsync(buffer, read, count - read).ConfigureAwait(false);
            // A zero-byte read means the peer closed the connection, so the buffer cannot be
            // filled.
            if (bytesReceived == 0)
                return false; // connection closed before Length field satisfied
            read += bytesReceived;
        }
        return true;
    }

    /// <summary>
    /// Writes the given array of bytes to the BM3 application
    /// </summary>
    public async Task WriteBytes(byte[] bytes)
    {
        var stream = ConnectedStream();
        try
        {
            await stream.WriteAsync(bytes, 0, bytes.Count()).ConfigureAwait(false);
            // The stream is flushed so the whole request is sent before the response is read.
            await stream.FlushAsync().ConfigureAwait(false);
        }
        catch (Exception e)
        {
            DebugLogger.Error(e);
            throw;
        }
    }

    /// <summary>
    /// Reading or writing before a successful connect throws here.
    /// </summary>
    private NetworkStream ConnectedStream() =>
        _stream ?? throw new InvalidOperationException($"{nameof(Bm3TCPService)} is not connected. Call {nameof(ConnectToServiceAsync)} first.");
}
