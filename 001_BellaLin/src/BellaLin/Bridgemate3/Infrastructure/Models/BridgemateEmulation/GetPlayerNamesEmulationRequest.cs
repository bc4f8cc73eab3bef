/*
 * Builds the request packet that reads player names for one round and seat. The packet is the base
 * header, the round number, then one byte that packs direction and moment together.
 */
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class GetPlayerNamesEmulationRequest : EmulationRequest
    {
        public GetPlayerNamesEmulationRequest(byte roundNumber, ExtendedEmulationDirection direction, EmulationMoment moment)
        {
            RoundNumber = roundNumber;
            Direction = direction;
            Moment = moment;
        }

        public byte RoundNumber { get; }
        public ExtendedEmulationDirection Direction { get; }
        public EmulationMoment Moment { get; }

        public override EventQueueItemType EmulatedType => EventQueueItemType.GetPlayerNames;

        public override byte[] GetBytes()
        {
            List<byte> bytes = new List<byte>();


            bytes.AddRange(GetHeader());
            bytes.Add(RoundNumber);
            int directionMoment = (int)Direction;
            // Direction goes in the bits above the lowest two, and moment is OR-ed into the lowest
            // two. For example, direction 3 and moment 1 give (3 << 2) | 1 = 13.
            directionMoment = (directionMoment << 2);
            directionMoment |= (int) Moment;
            bytes.Add((byte)directionMoment);
            return bytes.ToArray();
        }
    }
}
