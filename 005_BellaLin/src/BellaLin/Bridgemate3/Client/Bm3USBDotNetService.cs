/*
 * Manages a single USB link to a Bridgemate server device through LibUsbDotNet, held in a lazily
 * created shared instance. A caller first runs ConnectToServiceAsync. It polls
 * IsBM3ServerConnected until a device matching one of the two vendor/product pairs opens.
 * ConnectToBm3Service then opens endpoint 1 for writing and reading and records each endpoint's
 * max packet size. ReadBytes and WriteBytes move bulk data through those endpoints. An exception
 * in either sets _connectionIsSuspect, and the next IsBM3ServerConnected call closes the device
 * and clears the endpoints before searching again. InvalidateConnection and the static Dispose
 * close the device and drop the references to it.
 */
using System.Diagnostics;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using LibUsbDotNet;
using LibUsbDotNet.Main;

namespace BellaLin.Bridgemate3.Client;

public class Bm3USBDotNetService : IBm3Services
{
    /// <summary>
    /// IsBM3ServerConnected tries the v1 vendor/product pair first and falls back to the v2 pair
    /// only when nothing opened.
    /// </summary>
    public static readonly int USB_VIDv2 = 0x16D0;
    public static readonly int USB_PIDv2 = 0x11C0;
    public static readonly int USB_VIDv1 = 0x16D0;
    public static readonly int USB_PIDv1 = 0x11C1;
    public static readonly int BM3_InterfaceId = 0;
    public static readonly int Stx = 0x03;

    /// <summary>
    /// This per-transfer timeout is passed to every endpoint Read and to the main Write; the
    /// trailing zero-length write uses DeviceArrivalTimeOutInMs instead.
    /// </summary>
    private static readonly int _timeOut = 2000; // ms
    private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
    private static readonly ILoggingService ErrorLogger = LoggingProvider.GetLogger("ErrorLogger");
    public static readonly ILoggingService CompositeErrorLogger =
        new CompositeLogger(DebugLogger, ErrorLogger);
    /// <summary>
    /// Instance() creates this object. Dispose resets it to null only when a device was open, so a
    /// later Instance() call then builds a fresh object with default fields.
    /// </summary>
    private static Bm3USBDotNetService _instance = null;
    private UsbDevice? _bm3Server;

    /// <summary>
    /// This is the whole polling budget ConnectToServiceAsync gives WaitForConnectionAsync; with
    /// RetryDelayInMs of 100 it allows roughly five polls after the first check.
    /// </summary>
    private const int DeviceArrivalTimeOutInMs = 500;
    private const int RetryDelayInMs = 100;
    /// <summary>
    /// The 512 defaults apply only until ConnectToBm3Service overwrites them with the descriptors'
    /// MaxPacketSize. ReadBytes uses the in size as its buffer length and end-of-data test.
    /// WriteBytes uses the out size to decide on a zero-length packet.
    /// </summary>
    private int _maxOutPackageLength = 512;
    private int _maxInPackageLength = 512;
    private UsbEndpointWriter? _writer = null;
    private UsbEndpointReader? _reader = null;

    // Tracks whether the connection should be considered suspect due to IO errors.
    private bool _connectionIsSuspect = false;

    // Tracks whether a connect retry has been attempted (single retry flag).
    private bool _retryConnectAttempted = false;

    /// <summary>
    /// Creates the instance on first call and returns the same object afterwards, until Dispose
    /// clears it.
    /// </summary>
    public static Bm3USBDotNetService Instance()
    {
        if (_instance == null)
        {
            _instance = new Bm3USBDotNetService();
        }

        return _instance;
    }

    private Bm3USBDotNetService()
    {
    }

    /// <summary>
    /// This method is static, so it needs no reference. It closes the open device and nulls both
    /// the device and the singleton. When no device is open, the singleton and its endpoint fields
    /// are kept as they are.
    /// </summary>
    public static void Dispose()
    {
        try
        {
            DebugLogger.Debug($"{nameof(Bm3USBDotNetService)}.{nameof(Dispose)}");

            if (_instance?._bm3Server != null)
            {
                DebugLogger.Debug($"Disposing {nameof(Bm3USBDotNetService)}");
                _instance._bm3Server.Close();
                _instance._bm3Server = null;
                _instance = null; // optional: reset singleton after dispose
            }
            else
            {
                DebugLogger.Debug($"{nameof(Bm3USBDotNetService)} already disposed or not initialized.");
            }
        }
        catch (Exception e)
        {
            CompositeErrorLogger.Error(e);
        }
    }

    /// <summary>
    /// Returns true only when a device shows up within DeviceArrivalTimeOutInMs, both endpoints
    /// open, and one ReadBytes call completes. Any exception, including one thrown by that read,
    /// tears the connection down and yields false instead of propagating.
    /// </summary>
    public async Task<bool> ConnectToServiceAsync()
    {
        DebugLogger.Debug($"{nameof(Bm3USBDotNetService)}.{nameof(ConnectToServiceAsync)}");

        try
        {
            var connected = await WaitForConnectionAsync(DeviceArrivalTimeOutInMs).ConfigureAwait(false);
            var isConnected = connected ? ConnectToBm3Service() : false;
            if (!isConnected)
            {
                return false;
            }

            // Reads once right after the endpoints open and does not keep the returned bytes; if
            // this read throws, the catch below invalidates the connection.
            await ReadBytes();

            return isConnected;
        }
        catch (Exception e)
        {
            CompositeErrorLogger.Warn(
                $"{nameof(Bm3USBDotNetService)}.{nameof(ConnectToServiceAsync)} failed: {e.Message}");
            // Invalidate connection so the next call re-connects cleanly
            InvalidateConnection();
            return false;
        }
    }

    /// <summary>
    /// Throws a clear, named exception when an I/O endpoint is null, so a caller that calls
    /// <see cref="ReadBytes"/> or <see cref="WriteBytes"/> without a successful
    /// <see cref="ConnectToServiceAsync"/> gets an actionable error.
    /// </summary>
    private static void ThrowIfNotConnected(object? endpoint, string operation)
    {
        if (endpoint == null)
        {
            throw new InvalidOperationException(
                $"{nameof(Bm3USBDotNetService)}.{operation}: not connected. " +
                $"{nameof(ConnectToServiceAsync)} must have been called and must have returned true.");
        }
    }

    /// <summary>
    /// Invalidates the current connection (clears endpoints, closes device).
    /// </summary>
    private void InvalidateConnection()
    {
        DebugLogger.Debug($"{nameof(Bm3USBDotNetService)}.{nameof(InvalidateConnection)}");

        // Endpoints are dropped first, so ReadBytes and WriteBytes fail in ThrowIfNotConnected
        // until ConnectToBm3Service succeeds again. Clearing the suspect flag stops
        // IsBM3ServerConnected from invalidating a second time.
        _writer = null;
        _reader = null;
        _connectionIsSuspect = false;

        try
        {
            _bm3Server?.Close();
        }
        catch (Exception ex)
        {
            DebugLogger.Error(ex);
        }
        finally
        {
            // This runs in finally so the reference is cleared even when Close throws; the next
            // IsBM3ServerConnected then searches for the device afresh.
            _bm3Server = null;
        }
    }

    /// <summary>
    /// Reads packets of _maxInPackageLength bytes until a read returns fewer bytes than that,
    /// returns none, or reports a non-success status. Example with 512-byte packets: reads of 512,
    /// 512 and 100 give 1124 bytes in three cycles. Reads of 512 and then a timeout with 0 bytes
    /// give 512 bytes, ending on IoTimedOut in cycle 2, which logs the warning below. When the data
    /// is an exact multiple of the packet size, only a further read returning no bytes, such as a
    /// zero-length packet or a 2000 ms timeout, ends the loop.
    /// </summary>
    public async Task<byte[]> ReadBytes()
    {
        ThrowIfNotConnected(_reader, nameof(ReadBytes));

        int length = _maxInPackageLength;
        int totalLengthRead;
        try
        {
            List<byte> result = new List<byte>();

            totalLengthRead = 0;

            ErrorCode err = 0;
            int bytesRead = 0;
            int cycleCount = 0;

            var sw = Stopwatch.StartNew();
            do
            {
                // A fresh buffer is used on each cycle, and only its first bytesRead bytes are
                // copied into result.
                var readBuf = new byte[length];
                cycleCount++;
                err = _reader.Read(readBuf, _timeOut, out bytesRead);

                // Only a genuine error aborts. A timeout (-16371) is not thrown here:
                // the bytes received so far are kept and returned to the caller.
                ThrowOnError(err);
                totalLengthRead += bytesRead;
                if (bytesRead == 0)
                {
                    break; // Timeout with no data read; stop reading more packages.
                }

                var bytes = readBuf.Take(bytesRead);
                result.AddRange(bytes);
            } while (err == ErrorCode.Success && bytesRead == length);

            sw.Stop();

            if (err != ErrorCode.Success && err != ErrorCode.IoTimedOut)
            {
                DebugLogger.Error(
                    $"{nameof(Bm3USBDotNetService)}.{nameof(ReadBytes)} failed with errorcode '{err}' " +
                    $"at read cycle {cycleCount}, discarding {result.Count} bytes already read.");
                return Array.Empty<byte>();
            }

            var readBytes = result.ToArray();
            if (err == ErrorCode.IoTimedOut && cycleCount > 1 && readBytes.Length > 0)
            {
                ErrorLogger.Warn(
                    $"{nameof(Bm3USBDotNetService)}.{nameof(ReadBytes)}: the read ended on a timeout at " +
                    $"cycle {cycleCount}, with {readBytes.Length} bytes received. They are returned.");
            }

            if (cycleCount > 5)
            {
                DebugLogger.Debug($"Multiple reads ({cycleCount}) required to read {readBytes.Length} bytes from server.");
            }

            if (readBytes.Length == 0)
            {
                DebugLogger.Warn("No data received from server in ReadBytes.");
            }

            return readBytes;
        }
        catch (Exception e)
        {
            // Mark connection as suspect; it is invalidated on the next connection check.
            CompositeErrorLogger.Error(e);
            // Only the flag is set here and the endpoints stay in place; the actual teardown
            // happens the next time IsBM3ServerConnected runs.
            _connectionIsSuspect = true;
            throw;
        }
    }

    /// <summary>
    /// Sends the whole array in one Write with the 2000 ms timeout. A zero-length packet follows
    /// when the length is a non-zero exact multiple of the out packet size. Example with 64-byte
    /// packets: 128 bytes adds the empty packet, 100 bytes does not, and 0 bytes does not because 0
    /// is below 64.
    /// </summary>
    public async Task WriteBytes(byte[] bytes)
    {
        ThrowIfNotConnected(_writer, nameof(WriteBytes));

        try
        {
            ErrorCode ec = 0;
            // A zero-length packet ends a transfer whose last packet is full, so the receiving
            // side does not wait for more data in that transfer.
            bool trailingNullPackageNecessary = (
                (bytes.Length % _maxOutPackageLength == 0) &&
                !(bytes.Length < _maxOutPackageLength));

            int bytesWritten = 0;
            ec = _writer.Write(bytes, _timeOut, out bytesWritten);
            ThrowOnError(ec);

            if (trailingNullPackageNecessary)
            {
                // The empty packet gets the shorter 500 ms timeout rather than _timeOut.
                ec = _writer.Write(Array.Empty<byte>(), DeviceArrivalTimeOutInMs, out bytesWritten);
                ThrowOnError(ec);
            }// End if
        }
        catch (Exception e)
        {
            // Mark connection as suspect; it is invalidated on the next connection check.
            CompositeErrorLogger.Error(e);
            _connectionIsSuspect = true;
            throw;
        }// End try/catch
    }

    /// <summary>
    /// Needs _bm3Server already opened by IsBM3ServerConnected; when it is null, returns false and
    /// changes nothing. The fields are assigned only after both endpoints open, so a failure
    /// partway keeps the previous values. On an exception, the first attempt closes the device,
    /// waits 100 ms, reopens it through IsBM3ServerConnected and recurses once.
    /// _retryConnectAttempted blocks a second recursion and is reset to false on success and before
    /// each false returned from the catch.
    /// </summary>
    public bool ConnectToBm3Service()
    {
        DebugLogger.Debug($"{nameof(Bm3USBDotNetService)}.{nameof(ConnectToBm3Service)}");
        try
        {
            if (_bm3Server == null)
            {
                return false;
            }

            UsbEndpointWriter writer = _bm3Server.OpenEndpointWriter(WriteEndpointID.Ep01);
            short outMaxPackage = writer.EndpointInfo.Descriptor.MaxPacketSize;

            UsbEndpointReader reader = _bm3Server.OpenEndpointReader(ReadEndpointID.Ep01);
            short inMaxPackageLength = reader.EndpointInfo.Descriptor.MaxPacketSize;

            _writer = writer;
            _reader = reader;
            _maxOutPackageLength = outMaxPackage;
            _maxInPackageLength = inMaxPackageLength;

            // Reset retry flag on success
            _retryConnectAttempted = false;

            return true;
        }
        catch (Exception e)
        {
            if (!_retryConnectAttempted)
            {
                CompositeErrorLogger.Warn("Bm3USBDotNetService.ConnectToBm3Service Enter retry");
                _retryConnectAttempted = true;
                InvalidateConnection();
                // Blocks the calling thread for 100 ms between closing and reopening the device.
                System.Threading.Thread.Sleep(RetryDelayInMs);
                if (IsBM3ServerConnected())
                {
                    return ConnectToBm3Service();
                }
                else
                {
                    CompositeErrorLogger.Error(e);
                    _retryConnectAttempted = false;
                    return false;
                }
            }

            // This is reached inside the recursive call when the retry itself failed. The device
            // is closed and the flag cleared before the outer call returns this false.
            CompositeErrorLogger.Error(e);
            InvalidateConnection();
            _retryConnectAttempted = false;
            return false;
        }
    }

    /// <summary>
    /// Checks once, then polls every RetryDelayInMs until timeOut milliseconds have passed, so a
    /// device already present returns true with no delay. Elapsed time is tested only after each
    /// delay, so at least one extra attempt runs even for timeOut 0. The total can overrun timeOut
    /// by one delay plus a check. Exceptions are logged and reported as false.
    /// </summary>
    public async Task<bool> WaitForConnectionAsync(int timeOut)
    {
        try
        {
            DebugLogger.Debug($"{nameof(Bm3USBDotNetService)}.{nameof(WaitForConnectionAsync)}({timeOut})");
            if (IsBM3ServerConnected())
            {
                return true;
            }

            var sw = Stopwatch.StartNew();
            int attemptCounter = 1;

            do
            {
                if (IsBM3ServerConnected())
                {
                    DebugLogger.Debug($"Connection succeeded at attempt {attemptCounter}");
                    return true;
                }

                DebugLogger.Warn($"Connection failed at attempt {attemptCounter}");
                attemptCounter++;

                await Task.Delay(RetryDelayInMs).ConfigureAwait(false);
            } while (sw.ElapsedMilliseconds < timeOut);

            DebugLogger.Error($"Connection failed after {attemptCounter} attempts in {sw.ElapsedMilliseconds} ms.");
            return false;
        }
        catch (Exception e)
        {
            CompositeErrorLogger.Error(e.Message);
            return false;
        }
    }

    /// <summary>
    /// While a device reference is held, returns true at once without probing the hardware. A
    /// connection flagged suspect by ReadBytes or WriteBytes is torn down first, so the search runs
    /// again and ConnectToBm3Service must be called to reopen the endpoints. An exception closes
    /// and clears any device opened before it and returns false.
    /// </summary>
    public bool IsBM3ServerConnected()
    {
        try
        {
            var sw = new System.Diagnostics.Stopwatch();
            sw.Start();
            DebugLogger.Debug($"{nameof(Bm3USBDotNetService)}.{nameof(IsBM3ServerConnected)}");

            if (_connectionIsSuspect)
            {
                // If we previously detected a connection error, invalidate and re-open
                InvalidateConnection();
            }

            if (_bm3Server != null)
            {
                return true;
            }

            UsbDeviceFinder bm3Finder = new UsbDeviceFinder(USB_VIDv1, USB_PIDv1);
            _bm3Server = UsbDevice.OpenUsbDevice(bm3Finder);

            if (_bm3Server == null)
            {
                // Some versions of BM3 software use different PID, so check also for this PID
                bm3Finder = new UsbDeviceFinder(USB_VIDv2, USB_PIDv2);
                _bm3Server = UsbDevice.OpenUsbDevice(bm3Finder);
            }// End if

            if (_bm3Server == null)
            {
                return false;
            }// End if

            return true;
        }
        catch (Exception e)
        {
            CompositeErrorLogger.Error(e.Message);

            // _bm3Server has been found before this particular exception
            if (_bm3Server != null)
            {
                try
                {
                    _bm3Server.Close();
                    _bm3Server = null;
                }
                catch (Exception ex)
                {
                    DebugLogger.Error(ex);
                }// End try/catch
            }// End if

            return false;
        }// End try/catch  
    }// End function

    /// <summary>
    /// Success and IoTimedOut pass through. Any other ErrorCode becomes a plain Exception whose
    /// message is the code's name, which ReadBytes and WriteBytes catch, log and rethrow.
    /// </summary>
    private void ThrowOnError(ErrorCode errorCode)
    {
        // A timeout (status negative 16371) is not thrown: the caller decides
        // success/failure from the response length encoded in the payload.
        // A genuine USB/device error still throws.
        if (errorCode == ErrorCode.Success ||
            errorCode == ErrorCode.IoTimedOut)
        {
            return;
        }

        throw new Exception(errorCode.ToString());
    } 
}
