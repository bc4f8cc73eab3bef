using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BellaLin.Bridgemate3.Infrastructure.ValueTypes;
using static BellaLin.Bridgemate3.Infrastructure.ValueTypes.ServerInfo;
using BM3Infrastructure.Enums;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    /// <summary>
    /// Members shared by every Bridgemate server implementation, whatever kind of connection it
    /// uses.
    /// </summary>
    public interface IBridgemateServer
    {
        // Retrieve and clear server log
        Task<List<EventQueueItem>> GetNewServerDataAsync();

        BridgemateServerType ServerType { get; }
        string TypeDescription { get; }
        ServerSyncStatus SyncStatus { get; set; }
        // Settings that can be shared between different server implementations
        bool IsRegistered { get; set; }
        string Registree { get; set; }
        bool EnableMTP { get; set; }
        bool PermanentMtpState { get; set; }
        // Used for blocking requests while server boots up
        bool IsInitialized { get; }
        // Used for pausing communication while server is waiting for maintenance activities to complete
        bool IsPaused { get; set; }
        bool HasError { get; set; }
    }
}
