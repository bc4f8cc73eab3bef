// The BM3 files name the command table PacketCommands under five other names; they all point at it,
// and the names they use that the table lacks are added to it here.
global using CommandType = BM3Infrastructure.Services.PacketServices.PacketCommands;
global using PacketType = BM3Infrastructure.Services.PacketServices.PacketCommands;
global using CommandCode = BM3Infrastructure.Services.PacketServices.PacketCommands;
global using Bm3Constants = BM3Infrastructure.Services.PacketServices.PacketCommands;
global using NetworkCommand = BM3Infrastructure.Services.PacketServices.PacketCommands;
using BellaLin.Bridgemate3.Infrastructure.Models;

namespace BM3Infrastructure.Services.PacketServices
{
    public static partial class PacketCommands
    {
        /// <summary>Index of the command byte in a frame (after Stx).</summary>
        public const int PacketCommandIndex = 1;

        /// <summary>A reply whose first byte is this (ASCII NAK) rejects the request's structure.</summary>
        public const byte InvalidCommand = 0x15;

        public const byte Ack = AckResponse;
        public const byte AckCommand = AckResponse;
        public const byte ScalarResponse = AckResponse;
        public const byte Nack = NackResponse;
        public const byte NackCommand = NackResponse;
        public const byte SoftReset = SoftResetRequest;
        public const byte SuspendToRam = SystemMaintenanceRequest;
        public const byte SetDateTime = SetDateTimeRequest;
        public const byte DeviceRegistration = ManageDeviceRegistrationRequest;
        public const byte WifiCertificationRequest = WifiCertificationTest;
        public const byte GetConfiguredNetworks = GetConfiguredWifiNetworks;
        public const byte GetCurrentWifiNetworkID = GetCurrentWifiNetworkInfo;
        public const byte DeleteTeamMemberRequest = DeleteTeamMembersRequest;
        public const byte GetTotalNumberOfPlayersResponse = GetTotalPlayerNumberResponse;
        public const byte PutMovementRequest = PutMovementsRequest;
        public const byte AckNewEventDataRequest = AckEventDataRequest;
        public const byte PollNewEventDataResponse = PollNewEventDataRequest;
        public const byte DeleteBarItem = DeleteBarItemRequest;
        public const byte DeleteBarOrders = DeleteBarOrdersRequest;

        public const int BarCategoryMinId = BarConstants.MinCategoryId;
        public const int BarCategoryMaxId = BarConstants.MaxCategoryId;
        public const int BarItemMinId = BarConstants.MinItemId;
        public const int BarItemMaxId = BarConstants.MaxItemId;
        public const int BarItemMaxPrice = BarConstants.MaxPriceExclusive;
        public const int BarItemBitSize = 24;
    }
}
