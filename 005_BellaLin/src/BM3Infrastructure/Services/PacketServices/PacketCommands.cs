/*
 * Holds the one-byte command codes that tag packets, of the kind IPacketBuilder.CreateEmptyPayload
 * takes as its command argument. Request codes are grouped by data entity, and most entities use a
 * run of consecutive values. Response codes mostly reuse the value of the matching request.
 * Several names share one value, so a byte read off the wire can match more than one constant. All
 * members are const, so their values are copied into every assembly that uses them, and changing a
 * value takes effect in those assemblies only after they are rebuilt.
 */
namespace BM3Infrastructure.Services.PacketServices
{
    /// <summary>
    /// Constants definitions for packetcommands
    /// </summary>
    public static partial class PacketCommands
    {
        /// <summary>
        /// AckRequest and NackRequest hold the same values as AckResponse (0xE0) and NackResponse
        /// (0xE1) further down, so acknowledge and negative acknowledge use one code in both
        /// directions.
        /// </summary>
        public const byte AckRequest = 0xE0;

        public const byte NackRequest = 0xE1;

        /// <summary>
        /// Same value as HeartbeatResponse, so a heartbeat reply carries the code of the request.
        /// </summary>
        public const byte HeartbeatRequest = 0xD7;

        /// <summary>
        /// Wi-Fi commands fill the consecutive block 0xC0 to 0xC8, and GetWifiScanResultsResponse
        /// reuses 0xC5 from GetWifiScanResults.
        /// </summary>
        public const byte WifiPower = 0xC0;

        public const byte SetWifiNetworkConfig = 0xC1;

        public const byte WifiConnect = 0xC2;

        public const byte StartWifiScan = 0xC3;

        public const byte StopWifiScan = 0xC4;

        public const byte GetWifiScanResults = 0xC5;

        public const byte GetConfiguredWifiNetworks = 0xC6;

        public const byte ForgetWifiNetwork = 0xC7;

        public const byte GetCurrentWifiNetworkInfo = 0xC8;

        /// <summary>
        /// The lowest codes are ServerInfo 0x00 and the variables commands, with GetVariables 0x01,
        /// SetVariables 0x02 and RemoveVariables 0x03. ServerInfoResponse and GetVariablesResponse
        /// reuse 0x00 and 0x01.
        /// </summary>
        public const byte ServerInfoRequest = 0x00;

        public const byte SetVariablesRequest = 0x02;

        /// <summary>
        /// System commands sit in the 0xF0 to 0xF8 range. ManageDeviceRegistrationRequest 0xF5 is
        /// echoed by DeviceRegistrationResponse.
        /// </summary>
        public const byte SoftResetRequest = 0xF0;

        public const byte SpeedTestRequest = 0xD8;

        public const byte DoLogRequest = 0xD9;

        public const byte ExportDatabaseRequest = 0xF2;

        public const byte SystemMaintenanceRequest = 0xF1;

        public const byte UpdateRequest = 0xF2;

        public const byte SetDateTimeRequest = 0xF3;

        public const byte SetupWifiRequest = 0xF4;

        public const byte ManageDeviceRegistrationRequest = 0xF5;

        public const byte WifiCertificationTest = 0xF7;

        public const byte StartRfTest = 0xF8;

        /// <summary>
        /// The update sequence uses the consecutive codes 0xD0 (begin), 0xD1 (end) and 0xD2
        /// (cancel).
        /// </summary>
        public const byte BeginUpdateRequest = 0xD0;

        public const byte EndUpdateRequest = 0xD1;

        public const byte CancelUpdateRequest = 0xD2;

        /// <summary>
        /// From here on the constants are sorted by name, not by value. Each entity has Put as its
        /// lowest code, then Get, then Delete. For example, Board uses 0x40, 0x41 and 0x42, and
        /// Section uses 0x18, 0x19 and 0x1A.
        /// </summary>
        public const byte DeleteBoardRequest = 0x42;

        public const byte DeleteBoardResultRequest = 0x4A;

        public const byte DeleteBridgemateRequest = 0x27;

        public const byte DeleteBridgemateSettingsRequest = 0x32;

        public const byte DeleteBridgeTableRequest = 0x22;

        public const byte DeleteEventRequest = 0x13;

        public const byte DeleteHandRecordRequest = 0x2A;

        public const byte DeleteRoundRequest = 0x2B;

        public const byte DeleteMovementRequest = 0x46;

        public const byte DeleteParticipationRequest = 0x4E;

        public const byte DeletePlayerRequest = 0x36;

        public const byte DeleteScoringGroupRequest = 0x1E;

        public const byte DeleteSectionRequest = 0x1A;

        public const byte DeleteTeamMembersRequest = 0x3E;

        public const byte DeleteTeamRequest = 0x3A;

        /// <summary>
        /// Within the Event block, Find takes 0x11, between PutEvent 0x10 and GetEvents 0x12, with
        /// DeleteEvent at 0x13.
        /// </summary>
        public const byte FindEventRequest = 0x11;

        public const byte GetBoardRequest = 0x41;

        public const byte GetBoardResultRequest = 0x49;

        public const byte GetBoardScoreRequest = 0x4b;

        public const byte GetBridgemateRequest = 0x25;

        /// <summary>
        /// Adds a lookup by MAC at 0x26 to the Bridgemate block, which also has Put 0x24, Get 0x25
        /// and Delete 0x27.
        /// </summary>
        public const byte GetBridgemateByMacRequest = 0x26;

        public const byte GetBridgemateSettingsRequest = 0x31;

        public const byte GetBridgeTableRequest = 0x21;

        public const byte GetEventsRequest = 0x12;

        public const byte GetHandRecordRequest = 0x29;

        public const byte GetMovementRequest = 0x45;

        public const byte GetParticipationRequest = 0x4D;

        public const byte GetPlayerRequest = 0x35;

        public const byte GetScoringGroupRequest = 0x1D;

        public const byte GetSectionRequest = 0x19;

        public const byte GetTDCallsRequest = 0x33;

        public const byte GetTeamRequest = 0x39;

        public const byte GetTeamMemberRequest = 0x3D;

        public const byte GetTotalNumberOfPlayersRequest = 0x37;

        public const byte GetVariablesRequest = 0x01;

        public const byte RemoveVariablesRequest = 0x03;

        /// <summary>
        /// Same value as GetEventsRequest (0x12), so the two names send the same byte.
        /// </summary>
        public const byte ListEventsRequest = 0x12;

        public const byte LogoffBridgemateRequest = 0x51;

        public const byte PutBoardRequest = 0x40;

        public const byte PutBoardResultRequest = 0x48;

        public const byte PutBridgemateLockRequest = 0x50;

        public const byte PutBridgemateRequest = 0x24;

        public const byte PutBridgemateSettingsRequest = 0x30;

        public const byte PutBridgeTableRequest = 0x20;

        public const byte ForceBridgemateRefreshRequest = 0x55;

        public const byte PutEventRequest = 0x10;

        public const byte PutHandRecordRequest = 0x28;

        public const byte PutMovementsRequest = 0x44;

        public const byte PutParticipationRequest = 0x4C;

        public const byte PutPlayerRequest = 0x34;

        public const byte PutScoringGroupRequest = 0x1C;

        public const byte PutSectionRequest = 0x18;

        public const byte PutTeamRequest = 0x38;

        public const byte PutTeamMemberRequest = 0x3C;

        /// <summary>
        /// Timer state uses Set 0x56 and Get 0x57, and GetTimerStateResponse reuses 0x57.
        /// </summary>
        public const byte SetTimerStateRequest = 0x56;

        public const byte GetTimerStateRequest = 0x57;

        /// <summary>
        /// Bar codes use Put, Get, Delete triples, 0x04 to 0x06 for categories and 0x07 to 0x09 for
        /// items, with DeleteBarOrders at 0x0A. The Get responses reuse the Get request codes.
        /// </summary>
        public const byte PutBarCategoryRequest = 0x04;

        public const byte GetBarCategoryRequest = 0x05;

        public const byte GetBarCategoryResponse = 0x05;

        public const byte DeleteBarCategoryRequest = 0x06;

        public const byte PutBarItemRequest = 0x07;

        public const byte GetBarItemRequest = 0x08;

        public const byte GetBarItemResponse = 0x08;

        public const byte DeleteBarItemRequest = 0x09;

        public const byte DeleteBarOrdersRequest = 0x0A;

        /// <summary>
        /// Event-data polling is a pair: poll at 0x60, then acknowledge at 0x61.
        /// </summary>
        public const byte PollNewEventDataRequest = 0x60;

        public const byte AckEventDataRequest = 0x61;


        // Single responses (ungrouped)
        public const byte GetWifiScanResultsResponse = 0xC5;
        public const byte DeviceRegistrationResponse = 0xF5;
        /// <summary>
        /// ExportDatabaseResponse, PutScoreGroupResponse and RebootResponse all equal AckResponse
        /// (0xE0), so these replies carry the acknowledge code rather than a code of their own.
        /// </summary>
        public const byte ExportDatabaseResponse = 0xE0;
        /// <summary>
        /// From here each Get or Find response reuses its request code. For example,
        /// GetBoardResponse and GetBoardRequest are both 0x41.
        /// </summary>
        public const byte FindEventResponse = 0x11;
        public const byte GetBoardResponse = 0x41;
        public const byte GetBoardResultResponse = 0x49;
        public const byte GetBoardScoreResponse = 0x4B;
        public const byte GetBridgemateResponse = 0x26;
        public const byte GetBridgemateSettingsResponse = 0x31;
        public const byte GetBridgeTableResponse = 0x21;
        public const byte GetEventsResponse = 0x12;
        public const byte GetHandRecordResponse = 0x29;
        public const byte GetMovementResponse = 0x45;
        public const byte GetParticipationResponse = 0x4D;
        public const byte GetPlayerResponse = 0x35;
        public const byte GetScoringGroupResponse = 0x1D;
        public const byte GetSectionResponse = 0x19;
        public const byte GetTDCallsResponse = 0x33;
        public const byte GetTeamResponse = 0x39;
        public const byte GetTeamMemberResponse = 0x3D;
        /// <summary>
        /// Named differently from GetTotalNumberOfPlayersRequest but holds the same value, 0x37.
        /// </summary>
        public const byte GetTotalPlayerNumberResponse = 0x37;
        public const byte ServerInfoResponse = 0x00;
        public const byte GetVariablesResponse = 0x01;
        /// <summary>
        /// Equal to GetEventsResponse (0x12), mirroring the two request aliases.
        /// </summary>
        public const byte ListEventsResponse = 0x12;
        public const byte PutScoreGroupResponse = 0xE0;
        public const byte RebootResponse = 0xE0;
        public const byte GetTimerStateResponse = 0x57;

        // Ungrouped
        public const byte AckResponse = 0xE0;
        public const byte NackResponse = 0xE1;
        public const byte HeartbeatResponse = 0xD7;
        /// <summary>
        /// InputErrorResponse 0xBD has no request constant with the same value in this class.
        /// </summary>
        public const byte InputErrorResponse = 0xBD;
    }
}
