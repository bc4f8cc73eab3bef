/*
 * Tests for the Bridgemate 3 client BM3 against an in-memory transport, and for the TCP and UDP
 * transports against real loopback sockets. FakeTransport records each frame BM3 writes and hands
 * back queued replies in order, so the replies given to Client must follow the order of the calls
 * made on bm3. Reply frames come from Frame with a zero checksum and a length that counts the two
 * checksum bytes. Request frames are compared byte for byte, including their CRC.
 */
using System.Buffers.Binary;
using System.Net;
using System.Net.Sockets;
using System.Text;
using BellaLin.Bridgemate3.Client;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BM3Infrastructure.Enums;
using Xunit;

namespace BellaLin.Tests.Client005;

public class Bm3ClientTests
{
    /// <summary>Transport that keeps the frames BM3 writes and answers each with the next queued reply.</summary>
    private sealed class FakeTransport : IBm3Services
    {
        public readonly List<byte[]> Written = new();
        public readonly Queue<byte[]> Replies = new();
        public Task<bool> ConnectToServiceAsync() => Task.FromResult(true);
        public Task WriteBytes(byte[] bytes) { Written.Add(bytes); return Task.CompletedTask; }
        /// <summary>
        /// Once the queue is empty, ReadBytes returns an empty array rather than waiting.
        /// </summary>
        public Task<byte[]> ReadBytes() => Task.FromResult(Replies.Count > 0 ? Replies.Dequeue() : []);
    }

    /// <summary>A reply frame, its length counting the checksum as the device writes it; the client does not check the checksum.</summary>
    private static byte[] Frame(byte command, params byte[] payload)
    {
        // The layout is Stx, command, 4-byte length, payload, two checksum bytes left zero, then
        // Etx, which is 9 bytes beyond the payload.
        var frame = new byte[payload.Length + 9];
        frame[0] = 2;
        frame[1] = command;
        BinaryPrimitives.WriteInt32BigEndian(frame.AsSpan(2), payload.Length + 2);
        payload.CopyTo(frame, 6);
        frame[^1] = 3;
        return frame;
    }

    /// <summary>
    /// Strings go out as a one-byte byte count followed by UTF-8, so "A" becomes 01 41.
    /// </summary>
    private static byte[] S8(string s) => [(byte)Encoding.UTF8.GetByteCount(s), .. Encoding.UTF8.GetBytes(s)];
    private static byte[] I32(int v) { var b = new byte[4]; BinaryPrimitives.WriteInt32BigEndian(b, v); return b; }
    /// <summary>
    /// A NACK reply carries a 16-bit big-endian code and then a text, under command E1.
    /// </summary>
    private static byte[] Nack(short code, string text) => Frame(0xE1, [(byte)(code >> 8), (byte)code, .. S8(text)]);

    private static (BM3, FakeTransport) Client(params byte[][] replies)
    {
        var transport = new FakeTransport();
        foreach (var reply in replies) transport.Replies.Enqueue(reply);
        return (new BM3(transport), transport);
    }

    [Fact]
    public async Task Requests_are_framed_with_big_endian_length_and_crc16()
    {
        // Each request consumes one reply, so three acknowledgements are queued for the three
        // calls.
        var (bm3, transport) = Client(Frame(0xE0), Frame(0xE0), Frame(0xE0));
        await bm3.DeleteSectionAsync("A");
        await bm3.GetVariablesAsync(["RfChannel"]);
        await bm3.HeartbeatAsync(0x0102030405060708);

        // Requests carry the payload length itself, unlike replies. The first frame's length is 2
        // for the payload 01 41, the section name "A", followed by its CRC and Etx. The
        // heartbeat's 8-byte argument appears unchanged in big-endian order.
        Assert.Equal(
            ["02-1A-00-00-00-02-01-41-30-4F-03",
             "02-01-00-00-00-0C-00-01-09-52-66-43-68-61-6E-6E-65-6C-25-23-03",
             "02-D7-00-00-00-09-00-01-02-03-04-05-06-07-08-30-F8-03"],
            transport.Written.Select(b => BitConverter.ToString(b)));
    }

    [Fact]
    public async Task Responses_are_read_back_into_their_records()
    {
        // Replies are queued in the order of the calls below, and each payload lays out the fields
        // of its record in wire order.
        var (bm3, _) = Client(
            Frame(0x19, [0, 1, .. S8("guid-1"), .. S8("A"), .. S8("Main"), .. I32(2), .. I32(3), 0, 1, 1, 0, .. S8(""), 0]),
            Frame(0x26, [1, 0, .. S8("B"), .. I32(7), 2, .. S8("00:11"), 80, 1, 0, .. I32(0)]),
            Frame(0x00, [.. I32(5), .. I32(42), .. S8("HwVersion:3;Serial:X1"), .. S8("opt")]),
            Frame(0x01, [0, 2, .. S8("11"), .. S8("EU")]),
            Frame(0x45, [0, 1, .. S8("A"), .. I32(1), .. I32(2), 1, .. I32(0), .. I32(0), .. I32(11), .. I32(22), .. I32(33), .. I32(44), .. I32(0), .. I32(0), .. S8(""), .. I32(0), .. I32(0)]),
            Frame(0xF2, [.. I32(0), .. I32(1700000000), 1, 50]));

        var section = Assert.Single(await bm3.GetSectionsAsync());
        Assert.Equal(("guid-1", "A", "Main", 2, 3), (section.SessionGuid, section.SectionLetterId, section.SectionName, section.ScoringGroupId, section.MovingGroupId));

        var bridgemate = Assert.Single(await bm3.GetBridgematesAsync("", null, null));
        Assert.Equal(("B", 7, "00:11", (byte)80, true, false), (bridgemate.SectionLetterId, bridgemate.TableNumberId, bridgemate.Mac, (byte)bridgemate.BatteryLevel, bridgemate.ConnectedState, bridgemate.LockedState));

        var info = await bm3.GetServerInfoAsync();
        // FirmwareProperties is filled from the semicolon-separated key:value string, so Serial
        // gives X1.
        Assert.Equal((42, 5, "X1", "opt"), (info.ServerVersion, info.ProtocolVersion, info.FirmwareProperties["Serial"], info.ServerOptions));

        Assert.Equal(["11", "EU"], (await bm3.GetVariablesAsync(["RfChannel", "RfRegion"])).values);

        // Seats come in the order PutMovementRequest writes them: N, E, S, W.
        var movement = Assert.Single(await bm3.GetMovementsAsync("A", null, null));
        Assert.Equal((11, 22, 33, 44), (movement.North, movement.East, movement.South, movement.West));

        // The reply's length counts the checksum too, so the 10-byte inquiry reply ends after the progress byte.
        var update = await bm3.SystemUpdateAsync(BellaLin.Bridgemate3.Client.Requests.SystemUpdateRequest.SystemUpdateAction.Inquiry);
        Assert.Equal((BellaLin.Bridgemate3.Client.Responses.SystemUpdateResponse.SystemUpdateResult.UpdateAvailable, 50, false), (update.UpdateResult, update.Progress, update.HasError));
    }

    [Fact]
    public async Task Scalar_replies_map_to_results()
    {
        // The four replies are an acknowledgement, a NACK, a reply of a different command, and
        // three bytes too short to form a frame. The last makes DeleteSectionAsync throw instead
        // of returning a result.
        var (bm3, _) = Client(Frame(0xE0), Nack(7, "table busy"), Frame(0x19), [0x15, 0, 0]);

        Assert.Equal(CommunicationResult.Success, (await bm3.DeleteSectionAsync("A")).Result);
        var nack = await bm3.DeleteSectionAsync("A");
        Assert.Equal(CommunicationResult.SpecificError, nack.Result);
        Assert.Contains("table busy", nack.ErrorMessage);
        Assert.Equal(CommunicationResult.GeneralError, (await bm3.DeleteSectionAsync("A")).Result);
        await Assert.ThrowsAsync<InvalidOperationException>(() => bm3.DeleteSectionAsync("A"));
    }

    [Fact]
    public async Task Tcp_service_reads_one_frame_and_refuses_one_without_etx()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        try
        {
            var service = new Bm3TCPService(((IPEndPoint)listener.LocalEndpoint).Port);
            Assert.True(await service.ConnectToServiceAsync());
            using var server = await listener.AcceptTcpClientAsync();
            // A good NACK frame is followed by a copy whose last byte is 4 instead of Etx. The
            // first read must return exactly one frame and leave the bad copy for the second read,
            // which throws.
            var frame = Nack(7, "busy");
            var bad = frame.ToArray();
            bad[^1] = 4;
            await server.GetStream().WriteAsync(frame.Concat(bad).ToArray());

            Assert.Equal(frame, await service.ReadBytes());
            await Assert.ThrowsAsync<InvalidOperationException>(service.ReadBytes);
        }
        finally
        {
            listener.Stop();
        }
    }

    [Fact]
    public async Task Udp_service_gives_an_empty_response_when_no_datagram_comes()
    {
        // The peer is bound but never answers, so ReadBytes must give up on its own. The 10-second
        // wait keeps a hanging read from stalling the test run.
        using var silentPeer = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0));
        var service = new Bm3UDPService(((IPEndPoint)silentPeer.Client.LocalEndPoint!).Port);
        Assert.True(await service.ConnectToServiceAsync());

        var read = Task.Run(service.ReadBytes);

        Assert.True(read.Wait(TimeSpan.FromSeconds(10)));
        Assert.Empty(read.Result);
    }
}
