/*
 * Builds the request to delete the hand record of one board as three bytes: the two-byte header
 * whose second byte is DeleteHandrecord, then the board number.
 */
using System.Collections.Generic;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class DeleteHandrecordEmulationRequest : EmulationRequest
    {
        public DeleteHandrecordEmulationRequest(byte boardNumber)
        {
            BoardNumber = boardNumber;
        }

        #region Properties and indexers

        public override EventQueueItemType EmulatedType => EventQueueItemType.DeleteHandrecord;

        public byte BoardNumber { get; }

        #endregion

        public override byte[] GetBytes()
        {
            var result = new List<byte>();
            result.AddRange(GetHeader());
            // The board number is a single byte, so only boards 0 to 255 can be encoded; board 12
            // becomes 0x0C.
            result.Add(BoardNumber);
            return result.ToArray();
        }
    }
}
