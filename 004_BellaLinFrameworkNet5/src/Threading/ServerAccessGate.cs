using System;
using System.Threading;
using System.Threading.Tasks;

namespace BellaLin.Framework.Net5.Threading
{
    /// <summary>
    /// Lets one caller at a time talk to a server.
    /// </summary>
    public class ServerAccessGate
    {
        private readonly SemaphoreSlim _semaphore = new SemaphoreSlim(1, 1);
        private readonly int _defaultTimeOutInMs;

        public ServerAccessGate(int defaultTimeOutInMs = 1000)
        {
            _defaultTimeOutInMs = defaultTimeOutInMs;
        }

        /// <summary>
        /// The caller that holds the gate, or null.
        /// </summary>
        public string Holder { get; private set; }

        /// <summary>
        /// False when the gate stays taken for the time-out.
        /// </summary>
        public async Task<bool> GetServerAccessAsync(int? timeOutInMs, string caller)
        {
            if (!await _semaphore.WaitAsync(timeOutInMs ?? _defaultTimeOutInMs).ConfigureAwait(false))
            {
                return false;
            }

            Holder = caller;
            return true;
        }

        public void ThrowOnUnlockedServer()
        {
            if (_semaphore.CurrentCount != 0)
            {
                throw new InvalidOperationException("The server is accessed without holding its access gate.");
            }
        }

        public void ReleaseServerAccess()
        {
            Holder = null;
            _semaphore.Release();
        }
    }
}
