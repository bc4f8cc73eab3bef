using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.Models.EventQueue
{
    /// <summary>
    /// Enumerates the different types of possibly responses that a PushEventQueueItem for a  
    /// Infrastructure's HandlEventQueueItem. Each enum value typically corresponds 
    /// to a single value in the EventQueueItemType enum plus some others that indicates an error
    /// </summary>
    public enum PushEventQueueItemResponse
    {
        /// <summary>
        /// Indicate the value has not (yet) been set
        /// </summary>
        NotSet,

        /// <summary>
        /// Bridgemate protocol error: This error number is sent when a packet is sent to the server, which
        /// is not properly built. Look for error "badpacketerror". Eg. is there a missing 
        /// CR LF at the end of the packet, then this error number is returned by the server
        /// </summary>
        BadPacketError,

        /// <summary>
        /// Bridgemate protocol error: There is a parameter missing or it is not in the correct format.
        /// The parameter order is as follows: request (command), section+table, pairnNum and direction,
        /// finally name, separated by commas. The name parameter is optional.
        /// Direction: E, W, NS or OW.section, table: Section must be between ‘a’ and ‘z’ (lower
        /// case). Table must be a number between 1 and 127. pairnum: EW or NS number. Either
        /// numeric or alphanumeric, 1 to 7 characters long
        /// </summary>
        WrongParameterError,

        /// <summary>
        /// Bridgemate Protocol error: The server receives a request number that is not implemented or
        /// not recognized by the server(always uses protocol version 1.0)
        /// </summary>
        BadProtocolVersion,

        /// <summary>
        /// General protocol error: This indicates an error was sent to the server. This error is similar
        /// to the ‘Connect error’ message. Mostly this error can be resolved by pressing ‘Connect’
        /// button again. Probably restarts the service.
        /// </summary>
        GeneralProtocolError = 15,

        /// <summary>
        /// If the Device ID is not known by the Bridgemate Server then this error is returned. Mostly
        /// this error can be resolved by pressing the ‘Connect’ button again
        /// </summary>
        ClientNotConnectedError,

        /// <summary>
        /// Bridgemate Protocol Error: Round information query from a table with a Bridgemate device could
        /// not be processed because the Bridgemate device or the table cannot be found, or no movement was loaded for this table.
        /// </summary>
        RoundInfoFailNoMovement = 21,

        /// <summary>
        /// Bridgemate Protocol Error: Round information query from a table with a Bridgemate device could
        /// not be processed because the Bridgemate device or the table cannot be found, or the movement was loaded for this table is a movement with Sit-out tables.
        /// </summary>
        RoundInfoFailSitOut = 22,

        /// <summary>
        /// The response of a ScanServer request
        /// </summary>
        ScanServerResponse = 0x40,

        /// <summary>
        /// The response of a Connect request
        /// </summary>
        ConnectResponse = 0x41,

        /// <summary>
        /// The response of a Disconnect request
        /// </summary>
        DisconnectResponse = 0x42,

        /// <summary>
        /// The response of a GetSettings request
        /// </summary>
        GetSettingsResponse = 0x43,

        /// <summary>
        /// The response of a GetRoundInfo request
        /// </summary>
        GetRoundInfoResponse = 0x44,

        /// <summary>
        /// The response of a GetPlayerNumbers request
        /// </summary>
        GetPlayerNumbersResponse = 0x45,

        /// <summary>
        /// The response of a SetPlayerNumber request
        /// </summary>
        SetPlayerNumbersResponse = 0x46,

        /// <summary>
        /// The response of a GetPlayerNames request
        /// </summary>
        GetPlayerNamesResponse = 0x47,

        /// <summary>
        /// The response of a SetPlayerNames request
        /// </summary>
        SetPlayerNamesResponse = 0x48,

        /// <summary>
        /// The response of a check for existing board request
        /// </summary>
        CheckExistingBoardResponse = 0x49,

        /// <summary>
        /// The response of a check for missing boards request
        /// </summary>
        CheckForMissingBoardsResponse = 0x4a,

        /// <summary>
        /// The response of a save board result request
        /// </summary>
        SaveBoardResult = 12,

        /// <summary>
        /// The response of a delete board result request
        /// </summary>
        DeleteBoardResult = 13,

        /// <summary>
        /// The response of a request board results request
        /// </summary>
        RequestBoardResults = 14,

        /// <summary>
        /// The response of a set handrecord request
        /// </summary>
        SetHandrecord = 16,

        /// <summary>
        /// The response of a delete handrecord request
        /// </summary>
        DeleteHandrecord = 17,

        /// <summary>
        /// The response of a calltd request
        /// </summary>
        CallTD = 19,

        /// <summary>
        /// response to a test event
        /// </summary>
        TestEvent = 0xfe,
    }
}
