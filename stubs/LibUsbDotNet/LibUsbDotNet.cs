// Stand-in for the LibUsbDotNet USB library (no package registry serves it), with only the members
// Bm3USBDotNetService calls. It also stands in for the USB device: when the environment variable
// BM3_USB_STANDIN names an address (e.g. 127.0.0.1:8999) of the device stand-in, OpenUsbDevice opens a
// TCP connection there and the endpoints carry the same frames over it; with no setting, or nothing
// listening there, no device is found (null), as with none plugged in.
using System.Buffers.Binary;
using System.Net;
using System.Net.Sockets;
using LibUsbDotNet.Main;

namespace LibUsbDotNet
{
    public class UsbDevice
    {
        public const string StandInVariable = "BM3_USB_STANDIN";
        private readonly TcpClient _client;

        private UsbDevice(TcpClient client) => _client = client;

        public static UsbDevice OpenUsbDevice(UsbDeviceFinder finder)
        {
            var address = Environment.GetEnvironmentVariable(StandInVariable);
            if (string.IsNullOrWhiteSpace(address))
                return null;
            var client = new TcpClient();
            try
            {
                client.Connect(IPEndPoint.Parse(address));
                return new UsbDevice(client);
            }
            catch (SocketException)
            {
                client.Dispose();
                return null;
            }
        }

        public UsbEndpointReader OpenEndpointReader(ReadEndpointID endpoint) => new UsbEndpointReader(_client);

        public UsbEndpointWriter OpenEndpointWriter(WriteEndpointID endpoint) => new UsbEndpointWriter(_client);

        public void Close() => _client.Close();
    }

    public abstract class UsbEndpointBase
    {
        protected readonly TcpClient Client;

        protected UsbEndpointBase(TcpClient client) => Client = client;

        public UsbEndpointInfo EndpointInfo { get; } = new UsbEndpointInfo(new UsbEndpointDescriptor(64));
    }

    public class UsbEndpointWriter : UsbEndpointBase
    {
        internal UsbEndpointWriter(TcpClient client) : base(client) { }

        public ErrorCode Write(byte[] buffer, int timeout, out int transferLength)
        {
            transferLength = 0;
            try
            {
                var stream = Client.GetStream();
                stream.WriteTimeout = timeout;
                stream.Write(buffer);
                transferLength = buffer.Length;
                return ErrorCode.Success;
            }
            catch (Exception e) when (e is IOException or InvalidOperationException or ObjectDisposedException)
            {
                return ErrorCode.Error;
            }
        }
    }

    /// <summary>
    /// Takes one frame at a time from the stand-in (Stx, command, 4-byte big-endian length L, then L + 1 bytes
    /// ending in Etx, as the device writes them) and hands it out in packets of MaxPacketSize bytes, ending with
    /// a zero-length packet when the frame fills its last packet, as a USB device does.
    /// </summary>
    public class UsbEndpointReader : UsbEndpointBase
    {
        private byte[] _frame = Array.Empty<byte>();
        private int _position;
        private bool _zeroLengthPacketDue;

        internal UsbEndpointReader(TcpClient client) : base(client) { }

        public ErrorCode Read(byte[] buffer, int timeout, out int transferLength)
        {
            transferLength = 0;
            if (_position == _frame.Length)
            {
                if (_zeroLengthPacketDue)
                {
                    _zeroLengthPacketDue = false;
                    return ErrorCode.Success;
                }
                try
                {
                    if (!Client.Client.Poll(timeout * 1000, SelectMode.SelectRead))
                        return ErrorCode.IoTimedOut;
                    var stream = Client.GetStream();
                    stream.ReadTimeout = timeout;
                    var header = new byte[6];
                    stream.ReadExactly(header);
                    var frame = new byte[header.Length + BinaryPrimitives.ReadInt32BigEndian(header.AsSpan(2)) + 1];
                    header.CopyTo(frame, 0);
                    stream.ReadExactly(frame, header.Length, frame.Length - header.Length);
                    (_frame, _position) = (frame, 0);
                }
                catch (Exception e) when (e is IOException or InvalidOperationException or ObjectDisposedException or SocketException)
                {
                    return ErrorCode.Error;
                }
            }
            transferLength = Math.Min(buffer.Length, _frame.Length - _position);
            Array.Copy(_frame, _position, buffer, 0, transferLength);
            _position += transferLength;
            _zeroLengthPacketDue = _position == _frame.Length && transferLength == buffer.Length;
            return ErrorCode.Success;
        }
    }
}

namespace LibUsbDotNet.Main
{
    /// <summary>The stand-in device answers to any vendor and product id.</summary>
    public class UsbDeviceFinder
    {
        public UsbDeviceFinder(int vid, int pid)
        {
        }
    }

    public enum ReadEndpointID : byte { Ep01 = 0x81 }

    public enum WriteEndpointID : byte { Ep01 = 0x01 }

    public enum ErrorCode
    {
        Success = 0,
        Error = -1,
        IoTimedOut = -16371,
    }

    public record UsbEndpointInfo(UsbEndpointDescriptor Descriptor);

    public record UsbEndpointDescriptor(short MaxPacketSize);
}
