/*
 * Builds the request to delete one board result as four bytes: the two-byte header whose second
 * byte is DeleteBoardResult, then the round number and the board number.
 */
using System.Collections.Generic;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class DeleteBoardResultEmulationRequest : EmulationRequest
    {
        public DeleteBoardResultEmulationRequest(byte roundNumber, byte boardNumber)
        {
            RoundNumber = roundNumber;
            BoardNumber = boardNumber;
        }

        // ReSharper disable once MemberCanBePrivate.Global
        public byte RoundNumber { get; }

        // ReSharper disable once MemberCanBePrivate.Global
        public byte BoardNumber { get; }

        #region Properties and indexers

        public override EventQueueItemType EmulatedType => EventQueueItemType.DeleteBoardResult;

        #endregion

        public override byte[] GetBytes()
        {
            var result = new List<byte>();
            result.AddRange(GetHeader());
            // Round comes before board, so round 2, board 17 gives the header bytes, then 0x02,
            // then 0x11.
            result.Add(RoundNumber);
            result.Add(BoardNumber);
            return result.ToArray();
        }
    }
}
