using System;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using System.Linq;
using System.Collections.Generic;
using BM3Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;

namespace BellaLin.Bridgemate3.Client;

/// <summary>
/// Class used as the Infrastructure service for the UDP library
/// </summary>
public class Bm3UDPService : IBm3Services
{
    private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
    public IPHostEntry ipHostInfo { get; set; }
    public IPAddress[] addr { get; set; }
    public IPAddress ipAddress { get; set; }
    public IPEndPoint remoteEP { get; set; }

    public const int Kilobyte = 1024;
    public const byte Etx = 3;
    public const byte Stx = 2;

    /// <summary>
    /// The socket is static, so every instance shares the last connected socket.
    /// </summary>
    public static Socket Service = null;

    /// <summary>
    /// Gets or sets the PortNumber of the PM3 application
    /// </summary>
    public int PortNumber { get; set; }

    /// <summary>
    /// Constructs a new instance with the specified Port number
    /// </summary>
    public Bm3UDPService(int portNumber)
    {
        PortNumber = portNumber;
    }

    /// <summary>
    /// Tries to connect to the PM3 ports and returns if this succeeded
    /// </summary>
    public async Task<bool> ConnectToServiceAsync()
    {
        // Connect to a remote device.  
        // Establish the remote endpoint for the socket.
        ipHostInfo = Dns.GetHostEntry(Dns.GetHostName());
        addr = ipHostInfo.AddressList;
        ipAddress = addr.Where(x => x.AddressFamily == AddressFamily.InterNetwork).FirstOrDefault();

        // The host lookup above is overwritten: the endpoint is always the IPv4 loopback address.
        ipAddress = new IPAddress(new byte[] { 127, 0, 0, 1 });
        remoteEP = new IPEndPoint(ipAddress, PortNumber);

        // Create a UDP socket.  
        Socket sender = new Socket(ipAddress.AddressFamily, SocketType.Dgram, ProtocolType.Udp);
        // A lost datagram must not block Receive for ever: after 2000 ms ReadBytes gives an empty
        // response, as the USB service's reads do.
        sender.ReceiveTimeout = 2000;

        // Connect to the remote endpoint.  
        try
        {
            // Connect on a UDP socket only fixes the default peer, so Send and Receive need no
            // endpoint and no packet is sent here.
            sender.Connect(remoteEP);
            Service = sender;
        }
        catch (Exception e)
        {
            DebugLogger.Error(e);
        }

        return sender.Connected;
    }

    /// <summary>
    /// Reads the response as received from the PM3 application
    /// </summary>
    /// <returns>A byte array holding the complete response as received</returns>
    public async Task<byte[]> ReadBytes()
    {
        var totalBytes = new List<byte>();
        // Get raw input from the answer
        var bytes = new byte[64 * Kilobyte];
        try
        {
            // One Receive returns a single datagram; the buffer is large enough for any UDP
            // datagram.
            int numBytes = Service.Receive(bytes);
            bytes = bytes.SubArray(0, numBytes);
        }
        catch (Exception ex)
        {
            DebugLogger.Error(ex.Message);
            // A receive error is logged and reported as an empty response, which SendPacket
            // handles as no answer and retries.
            return new byte[0];
        }
        return bytes;
    }

    /// <summary>
    /// Writes the given array of bytes to the PM3 application
    /// </summary>
    public async Task WriteBytes(byte[] bytes)
    {
        try
        {
            _ = Service.Send(bytes);
        }
        catch (Exception ex)
        {
            // Send failures are logged and not rethrown, so SendPacket only notices them through a
            // missing response.
            DebugLogger.Error(ex.Message);
        }
    }
}
