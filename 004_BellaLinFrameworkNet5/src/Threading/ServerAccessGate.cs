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
        private const int DefaultTimeOutInMs = 1000;

        /// <summary>
        /// False when the gate stays taken for the time-out.
        /// </summary>
        public async Task<bool> GetServerAccessAsync(int? timeOutInMs, string caller)
        {
            return await _semaphore.WaitAsync(timeOutInMs ?? DefaultTimeOutInMs).ConfigureAwait(false);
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
            _semaphore.Release();
        }
    }
}
