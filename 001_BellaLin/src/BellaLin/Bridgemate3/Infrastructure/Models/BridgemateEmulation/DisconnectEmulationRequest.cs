/*
 * Disconnect request. It shares the five-byte layout and the North default of the connect request
 * through ConnectionEmulationRequest, and differs only in the Disconnect EmulatedType in the
 * second header byte.
 */
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class DisconnectEmulationRequest : ConnectionEmulationRequest
    {
        public DisconnectEmulationRequest(byte sectionNumber, short tableNumber,
            EmulationDirection direction = EmulationDirection.North)
            : base(sectionNumber, tableNumber, direction)
        {
        }

        public override EventQueueItemType EmulatedType => EventQueueItemType.Disconnect;
    }
}
