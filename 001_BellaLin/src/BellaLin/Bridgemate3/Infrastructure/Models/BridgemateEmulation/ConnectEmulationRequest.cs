/*
 * Connect request. Field storage and the five-byte encoding come from ConnectionEmulationRequest;
 * this type only sets EmulatedType to Connect, which becomes the second header byte.
 */
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class ConnectEmulationRequest : ConnectionEmulationRequest
    {
        public ConnectEmulationRequest(byte sectionNumber, short tableNumber,
            EmulationDirection direction = EmulationDirection.North)
            : base(sectionNumber, tableNumber, direction)
        {
        }

        public override EventQueueItemType EmulatedType => EventQueueItemType.Connect;
    }
}
