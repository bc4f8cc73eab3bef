/*
 * Manages a USB connection to a BM3 host through a static CUsbHost shared by all instances,
 * separate from Bm3ServerClass.Bm3Server. ConnectToServiceAsync disposes any existing host and
 * polls for up to 5 s until a device with either known vendor/product id pair appears. It then
 * creates and readies a new host, retrying once on failure, and does one initial receive.
 * WriteBytes and ReadBytes then send and receive packets on that host, logging failures and
 * rethrowing them.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services;
using BM3Infrastructure.Services.PacketServices;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using bm3dotnet;

namespace BellaLin.Bridgemate3.Client;

/// <summary>
/// BM3 USB Service.
/// </summary>
public class Bm3USBService : IBm3Services
{
    private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");
    private readonly Stopwatch readSww = new Stopwatch();

    // ReSharper disable once InconsistentNaming
    private static CUsbHost service = null;
    /// <summary>
    /// IsBM3ServerConnected checks the v2 pair first and the v1 pair second. Both use vendor id
    /// 0x16D0 and differ only in product id.
    /// </summary>
    public static readonly uint USB_VIDv2 = 0x16D0;
    public static readonly uint USB_PIDv2 = 0x11C0;

    public static readonly uint USB_VIDv1 = 0x16D0;
    public static readonly uint USB_PIDv1 = 0x11C1;

    public static readonly uint USB_MI = 0x0000;
    private int _readLogCounter;

    private int _writeLogCounter;
    private Stopwatch writeSww = new Stopwatch();
    /// <summary>
    /// Limits ConnectToBm3Service to one retry after a failure. It is cleared again after a
    /// success.
    /// </summary>
    private Boolean _retryConnectAttempted;

    /// <summary>
    ///     Connects to service.
    /// </summary>
    public async Task<bool> ConnectToServiceAsync()
    {
        DebugLogger.Debug("Enter ConnectToServiceAsync");

        // Disposing the old host makes ConnectToBm3Service build a fresh one and run setup.
        if (service != null)
        {
            service.Dispose();
            service = null;
        }

        // If no device shows up within 5000 ms, no host is created and false is returned.
        var isConnected = await WaitForConnectionAsync(5000);
        var connected = isConnected ? ConnectToBm3Service() : false;
        // The first packet after connecting is read and discarded. If that read throws, the
        // exception leaves ConnectToServiceAsync.
        if (connected) await ReadBytes();

        return connected;
    }
    
    public async Task<byte[]> ReadBytes()
    {
	    try
	    {
                // If no host has been created, service is null and this throws; the exception is
                // logged and rethrown below.
                var readBytes = service.receive().getData();
                
                // An empty reply is only logged; the empty array is still returned.
                if (readBytes.Length == 0)
                {
                    DebugLogger.Warn("No data received from server in ReadBytes.");
                }

                var responseLength = readBytes.Length;

                return readBytes;
            
	    }
	    catch (Exception ex)
	    {
		    DebugLogger.Error(ex);
		    DebugLogger.Error(ex.Message);

		    throw;
	    }
    }

    /// <summary>
    ///     Writes the bytes.
    /// </summary>
    public async Task WriteBytes(byte[] bytes)
    {
        var p = new CDataPacket(bytes);

        try
        {
            // A missing host becomes an explicit exception, so it takes the same log-and-rethrow
            // path as a failed send.
            if (service != null)
            {
                service.send(p);
            }
            else
            {
                throw new NullReferenceException("Service is  null");
            }
        }
        catch (Exception ex)
        {
            DebugLogger.Error(ex);
            DebugLogger.Error(ex.Message);
            
            throw;
        }
    }

    /// <summary>
    ///     Connects to the BM3Service.
    /// </summary>
    public bool ConnectToBm3Service()
    {
	    DebugLogger.Debug("Enter: ConnectToBm3Service");

	    try
	    {
		    // An existing host is reused; only a new one runs setup before waitReady.
		    if (service is null)
		    {
			    DebugLogger.Debug("New service");
			    service = new CUsbHost();
			    DebugLogger.Debug("Setup new service.");
			    service.setup();
		    }

		    service.waitReady();

            // Clearing the flag on success lets a later failure retry once again.
            _retryConnectAttempted = false;
           
		    return true;
	    }
	    catch (Exception ex)
	    {
		    var d = ex.Message;
		    // A retry happens only if a host existed to dispose. Example: on the first failure the
		    // host is disposed, the flag is set, and after 100 ms a new host is built. If that
		    // fails too, the flag is already true, so the error is logged and false returned.
		    if (service != null)
		    {
			    service.Dispose();
			    service = null;
			    if (_retryConnectAttempted == false)
			    {
                    DebugLogger.Debug("Enter retry");
                    _retryConnectAttempted = true;
				    Thread.Sleep(100);
				    return ConnectToBm3Service();
			    }
		    }
            
		    DebugLogger.Error(ex.Message);

		    return false;
	    }
    }

    /// <summary>
    ///     Waits for connection.
    /// </summary>
    public async Task<bool> WaitForConnectionAsync(int timeOut)
    {
        DebugLogger.Debug("Enter WaitForConnectionAsync");

        try
        {
            // A device that is already present returns true before any polling starts.
            if (IsBM3ServerConnected()) return true;


            var connectSw = new Stopwatch();
            connectSw.Start();

            // The do-while makes at least one check even when timeOut is zero or negative.
            var attempt = 1;
            // Polls with 100 ms sleeps until timeOut milliseconds have elapsed.
            do
            {
                if (IsBM3ServerConnected())
                {
                    DebugLogger.Debug($"Connection succeeded at attempt {attempt}");
                    return true;
                }

                DebugLogger.Warn($"Connection failed at attempt {attempt}");
                attempt++;
                Thread.Sleep(100);
            } while (connectSw.ElapsedMilliseconds < timeOut);

            // attempt was incremented after each failed check, so after three failed checks this
            // logs 4.
            DebugLogger.Error($"Connection failed after {attempt} attempts.");

            return false;
        }
        catch (Exception ex)
        {
            DebugLogger.Error(ex.Message);
            return false;
        }
    }

    /// <summary>
    ///     Determines whether [is BM3 server connected].
    /// </summary>
    /// <returns>
    ///     <c>true</c> if [is BM3 server connected]; otherwise, <c>false</c>.
    /// </returns>
    public static bool IsBM3ServerConnected()
    {
        var sw = new Stopwatch();
        sw.Start();
        DebugLogger.Debug("Enter: IsBM3ServerConnected");

        // The same list is passed by ref to both lookups; its contents are not read here.
        var deviceProperties = new List<USBClass.DeviceProperties>();
        if (USBClass.GetUSBDevice(USB_VIDv2, USB_PIDv2, ref deviceProperties, false, "BM3"))
        {
            sw.Stop();
            DebugLogger.Debug($"Server found with VID: {USB_VIDv2} PID: {USB_PIDv2}");
            return true;
        }

        if (USBClass.GetUSBDevice(USB_VIDv1, USB_PIDv1, ref deviceProperties, false, "BM3"))
        {
            sw.Stop();
            DebugLogger.Debug($"Server found with VID: {USB_VIDv1} PID: {USB_PIDv1}");
            return true;
        }

        DebugLogger.Debug($"Server not found with VID: {USB_VIDv2} PID: {USB_PIDv2}, nor with with VID: {USB_VIDv1} PID: {USB_PIDv1}.");
        
        return false;
    }
}
