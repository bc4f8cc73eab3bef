/*
 * Queues raw command bytes with their callbacks and, every 100 ms, sends each one as a packet
 * through the shared Bm3ServerClass.Bm3Server host, then passes the received reply or null to the
 * callback. Callers get the one instance through Instance, call StartProcessing before anything is
 * drained, and add pairs with Enqueue. StopProcessing halts the timer. The timer is stopped while
 * the queue drains and restarted only if the stop flag is still clear.
 */
using System;
using System.Collections.Concurrent;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using bm3dotnet;
using Timer = System.Timers.Timer;

namespace BM3Infrastructure.Services;

public class CommandProcessor
{
    private static CommandProcessor _instance;
    private static readonly ILoggingService DebugLogger = LoggingProvider.GetLogger("DebugLogger");

    /// <summary>
    /// Each entry pairs the bytes to send with the callback that gets the reply packet, or null
    /// when there is none.
    /// </summary>
    private readonly ConcurrentQueue<(byte[], Action<CDataPacket>)> _queue;
    /// <summary>
    /// Set by StopProcessing and checked at the end of each tick to decide whether the timer
    /// restarts.
    /// </summary>
    private bool _isStopped;
    private Timer _processingTimer;

    /// <summary>
    ///     Singleton Instance.
    /// </summary>
    public static CommandProcessor Instance
    {
        get
        {
            try
            {
                // The single instance is created lazily on first access.
                if (_instance == null)
                {
                    _instance = new CommandProcessor();
                }

                return _instance;
            }
            catch
            {
                var code = AppDomain.CurrentDomain.GetAssemblies();

                return null;
            }
        }
    }

    /// <summary>
    ///     CommandProcessor.
    /// </summary>
    private CommandProcessor()
    {
        _queue = new ConcurrentQueue<(byte[], Action<CDataPacket>)>();
    }

    /// <summary>
    ///     Start Processing.
    /// </summary>
    public void StartProcessing()
    {
        _isStopped = false;

        // System.Timers.Timer raises Elapsed on a thread-pool thread, so ticks run apart from the
        // caller.
        _processingTimer = new Timer();
        _processingTimer.Interval = 100;
        _processingTimer.Elapsed += _processingTimer_Tick;
        _processingTimer.Start();
    }

    /// <summary>
    ///     Timer tick.
    /// </summary>
    private void _processingTimer_Tick(object sender, System.Timers.ElapsedEventArgs e)
    {
        // Stopping first keeps the next Elapsed event from overlapping a long drain.
        _processingTimer.Stop();
        // Draining continues until the queue is empty, including items enqueued while the drain
        // runs.
        while (_queue.TryDequeue(out var item))
        {
            var p = new CDataPacket(item.Item1);
            try
            {
                // With no host set, the callback gets null and the item is dropped without
                // sending.
                if (Bm3ServerClass.Bm3Server != null)
                    Bm3ServerClass.Bm3Server.send(p);
                else
                {
                    item.Item2(null);
                    continue;
                }
            }
            catch (Exception ex)
            {
                DebugLogger.Error(ex);
                // A failed send skips the receive block, so the callback is invoked once with null.
                item.Item2(null);
                continue;
            }

            // Each reply is read right after its own send, so responses pair with requests in
            // queue order.
            try
            {
                if (Bm3ServerClass.Bm3Server != null)
                {
                    var r = Bm3ServerClass.Bm3Server.receive();
                    item.Item2(r);
                }
                else
                {
                    item.Item2(null);
                }
            }
            catch (Exception ex)
            {
                var code = ex.Message;
                item.Item2(null);
            }
        }

        // A StopProcessing call made during the drain keeps the timer from restarting here.
        if (!_isStopped)
        {
            _processingTimer.Start();
        }
    }

    /// <summary>
    ///     Stop Processing.
    /// </summary>
    public void StopProcessing()
    {
        // The flag is set before the timer stops, so a tick already running does not restart it.
        _isStopped = true;
        _processingTimer.Stop();
    }

    /// <summary>
    ///     Enqueue.
    /// </summary>
    public bool Enqueue((byte[], Action<CDataPacket>) data)
    {
        try
        {
            // A null callback is rejected. The exception is caught below, so the caller just gets
            // false.
            if (data.Item2 == null)
                throw new ArgumentNullException("callback");

            _queue.Enqueue(data);

            return true;
        }
        catch (Exception)
        {
            return false;
        }
    }
}
