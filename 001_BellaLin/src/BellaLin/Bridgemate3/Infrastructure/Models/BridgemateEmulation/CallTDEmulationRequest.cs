/*
 * Builds the CallTD request as three bytes: the two-byte header from GetHeader, then the round
 * number.
 */
using System.Collections.Generic;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class CallTDEmulationRequest : EmulationRequest
    {
        public CallTDEmulationRequest(byte roundNumber)
        {
            RoundNumber = roundNumber;
        }

        #region Properties and indexers

        public override EventQueueItemType EmulatedType => EventQueueItemType.CallTD;

        // ReSharper disable once MemberCanBePrivate.Global
        public byte RoundNumber { get; }

        #endregion

        public override byte[] GetBytes()
        {
            var result = new List<byte>();
            result.AddRange(GetHeader());
            // The round goes in as one raw byte, so round 3 gives the two header bytes and then
            // 0x03.
            result.Add(RoundNumber);
            return result.ToArray();
        }
    }
}
