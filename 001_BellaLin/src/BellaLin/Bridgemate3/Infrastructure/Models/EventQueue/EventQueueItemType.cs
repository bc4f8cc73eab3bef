using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    /// <summary>
    /// Enumerates the different types of queued command we can send to the 
    /// Infrastructure's event queue.
    /// </summary>
    public enum EventQueueItemType
    {
        /// <summary>
        /// Indicate the value has not (yet) been set
        /// </summary>
        NotSet,

        /// <summary>
        /// Request to scan the network for Bridgemate Servers. 
        /// </summary>
        ScanServer,

        /// <summary>
        /// Request to connect to a Bridgemate Server using a machine name or an IP address
        /// </summary>
        Connect,

        /// <summary>
        /// Request to disconnect from a Bridgemate Server using a machine name or an IP address
        /// </summary>
        Disconnect,

        /// <summary>
        /// Request to get the settings
        /// </summary>
        GetSettings,

        /// <summary>
        /// Request to get a Bridgemate round information
        /// </summary>
        GetRoundInfo,

        /// <summary>
        /// Request playernumber(s) for the given section and table number(s)
        /// </summary>
        GetPlayerNumbers,

        /// <summary>
        /// Request to register a player number
        /// </summary>
        SetPlayerNumber,

        /// <summary>
        /// Request to get the player name(s)
        /// </summary>
        GetPlayerNames,

        /// <summary>
        /// Request to set a player name(s)
        /// </summary>
        SetPlayerName,

        /// <summary>
        /// Request to set complete player data
        /// </summary>
        SetPlayerData = 21,

        /// <summary>
        /// Request to swap player data (numbers and names)
        /// </summary>
        SwapPlayers = 22,

        /// <summary>
        /// Request to check for the presence of a particular board result
        /// </summary>
        CheckForExistingBoard = 10,

        /// <summary>
        /// Request to check for missing boards result (if possible)
        /// </summary>
        CheckForMissingBoards,

        /// <summary>
        /// Request to save a new board result
        /// </summary>
        SaveBoardResult,

        /// <summary>
        /// Request to delete a board result
        /// </summary>
        DeleteBoardResult,

        /// <summary>
        /// Request boardresults
        /// </summary>
        RequestBoardResults,

        /// <summary>
        /// request to set a hand record
        /// </summary>
        SetHandrecord = 16,

        /// <summary>
        /// request to delete a hand record
        /// </summary>
        DeleteHandrecord,

        /// <summary>
        /// request to call the TD
        /// </summary>
        CallTD = 19,

        /// <summary>
        /// Test event
        /// </summary>
        TestEvent = 0xfe, //254

        // The other names callers use for the same requests.
        ConnectBridgemate = Connect,
        DisconnectBridgemate = Disconnect,
        SetHandRecord = SetHandrecord,
        DeleteHandRecord = DeleteHandrecord,
        CallTd = CallTD
    }
}
