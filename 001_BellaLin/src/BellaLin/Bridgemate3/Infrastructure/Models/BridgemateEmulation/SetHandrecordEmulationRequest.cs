/*
 * Serializes a hand record for one board. The packet is the header, the board number byte, and
 * then whatever Handrecord.ToBytes yields, in that order.
 */
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Interfaces;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class SetHandrecordEmulationRequest : EmulationRequest
    {
        public override EventQueueItemType EmulatedType => EventQueueItemType.SetHandrecord;

        public SetHandrecordEmulationRequest(byte boardNumber, BridgeHandrecord handRecord)
        {
            BoardNumber = boardNumber;
            Handrecord = handRecord;
        }

        public byte BoardNumber { get; }
        public BridgeHandrecord Handrecord { get; }

        public override byte[] GetBytes()
        {
            List<byte> bytes = new List<byte>();

            bytes.AddRange(GetHeader());
            bytes.Add(BoardNumber);
            // The hand record's layout and length are decided entirely by ToBytes. No length
            // prefix or terminator is added after it here.
            bytes.AddRange(Handrecord.ToBytes());
            

            return bytes.ToArray();
        }
    }
}
