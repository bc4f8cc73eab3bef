/*
 * Holds a round, a board, a contract and a switched flag. It serializes them as the header, the
 * round byte, the board byte and the three contract bytes produced by Contract.ToByte. The
 * constructor requires an opponent artificial result whenever the contract level is Artificial.
 * That result is then handed to ToByte together with IsSwitched.
 */
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Interfaces;
using BM3Infrastructure.Enums;
using BM3Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using System;
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    public class SaveBoardResultEmulationRequest : EmulationRequest
    {
        /// <summary>
        /// Set once in the constructor and read only in GetBytes. It is null unless a caller
        /// supplied one.
        /// </summary>
        private EmulationArtificialResult? _opponentArtificialResult;
        public SaveBoardResultEmulationRequest(byte roundNumber, byte boardNumber, BridgeContract contract, bool isSwitched = false, EmulationArtificialResult? oppponentArtificialResult = null)
        {
            // Rejects an artificial contract that has no opponent result, so GetBytes never sees
            // that combination. For non-artificial contracts, a supplied result is still stored
            // and passed on.
            if (contract.Level == ContractLevel.Artificial && !oppponentArtificialResult.HasValue) {
                throw new ArgumentNullException("The value of oppponentArtificialResult cannot be null when the contract level represents an artificial result.");
            }
            RoundNumber = roundNumber;
            BoardNumber = boardNumber;
            Contract = contract;
            IsSwitched = isSwitched;
            _opponentArtificialResult = oppponentArtificialResult;
        }

        public override EventQueueItemType EmulatedType => EventQueueItemType.SaveBoardResult;
        public byte RoundNumber { get; }
        public byte BoardNumber { get; }
        public BridgeContract Contract { get; }
        public bool IsSwitched { get; }

        public override byte[] GetBytes()
        {
            List<byte> bytes = new List<byte>();

            bytes.AddRange(GetHeader());
            bytes.Add(RoundNumber);
            bytes.Add(BoardNumber);
            // The contract always adds exactly three bytes, so the packet is the header plus five
            // bytes.
            var (b1, b2, b3) = Contract.ToByte(IsSwitched, (Bridgemate3Protocol.ProtocolArtificialResult?)_opponentArtificialResult);
            bytes.Add(b1);
            bytes.Add(b2);
            bytes.Add(b3);

            return bytes.ToArray();
        }
    }
}
