/*
 * Turns a BridgeContract into five short text fields (contract, result, lead card, direction,
 * remarks) and returns them as a ContractWriteResult. Write builds the natural-contract text from
 * private static lookups that map enum values to codes. It then applies the not-played, artificial
 * and switched flags in that order, and each may overwrite the remarks or direction set before it.
 * The DomainTypes namespace adds BridgeMovementDifference, a plain holder whose constructor starts
 * its dictionary and list empty.
 */
using System.Collections.Generic;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Interfaces;
using static BellaLin.Bridge.Net5.Interfaces.PlayerDirection;

namespace BellaLin.Bridge.Net5
{
    public class BridgeContractWriter
    {
        public ContractWriteResult Write(BridgeContract contract, bool isSwitched = false)
        {
            // All five fields start empty, so a contract that is not natural, not played or
            // artificial yields five empty strings unless isSwitched sets the remarks.
            var boardContract = "";
            var result = "";
            var leadCard = "";
            var direction = "";
            var remarks = "";
            
            if (contract.IsNatural)
            {
                // Level, denomination and stake are joined with single spaces; for example level
                // Four, Hearts and Doubled give "4 H x".
                boardContract = WriteLevelText(contract.Level) + " " +
                                WriteDenominationText(contract.Denomination) + " " +
                                WriteStakeText(contract.Stake);
                // The lookups return "" for unmatched values, most often an undoubled stake, which
                // leaves a separator at the end: "3 NT " becomes "3 NT". Only leading and trailing
                // spaces are removed; an empty middle part still leaves two spaces inside.
                boardContract = boardContract.Trim();
                
                // The result text comes from the contract itself rather than from a lookup in this
                // class.
                result = contract.ResultText();

                // Suit letter followed by rank with no separator: Spades and Ten give "S10", so
                // the lead card is two or three characters, or shorter when either part is
                // unmatched.
                leadCard = WriteSuitText(contract.LeadSuit) + WriteCardText(contract.LeadCard);

                // A Declarer equal to the enum's default value takes the pair-side branch, which
                // writes "NS" or "EW" instead of a single seat.
                if (contract.Declarer == default(PlayerDirection))
                {
                    direction = WritePairDirectionText(contract.DeclaringSide);
                }
                else
                {
                    direction = WritePlayerDirectionText(contract.Declarer);
                }

                // If neither the seat nor the pair maps to text, "N" is used, so a natural
                // contract never ends with an empty direction.
                if (string.IsNullOrEmpty(direction))
                {
                    direction = WritePlayerDirectionText(North);
                }
            }

            // This check is not an else branch, so a natural contract that is also flagged not
            // played keeps its contract, result and lead text but has its direction forced to "N".
            if (contract.IsNotPlayed)
            {
                remarks = "Not played";
                direction = WritePlayerDirectionText(North);
            }

            if (contract.IsArtificial)
            {
                // Builds the two adjusted scores as "own-opponent": AveragePlus against
                // AverageMinus gives "60%-40%", and a null level on either side writes "50%". This
                // replaces any "Not played" remark set above.
                remarks = WriteArtificialScoreText(contract.ArtificialResultLevel) + "-" + WriteArtificialScoreText(contract.OpponentArtificialResultLevel);
                direction = WritePlayerDirectionText(North);
            }

            // Comes last, so "Wrong direction" replaces any remark set above while the direction
            // text stays as it was.
            if (isSwitched)
            {
                remarks = "Wrong direction";
            }
            
            return new ContractWriteResult(boardContract, result, leadCard, direction, remarks);
        }
        
        /// <summary>
        /// Levels One to Seven map to their digit, Pass to "PASS" and NotPlayed to "NG"; any other
        /// value yields "".
        /// </summary>
        private static string WriteLevelText(BellaLin.Bridge.Net5.Interfaces.ContractLevel level)
        {
            switch (level)
            {
                case BellaLin.Bridge.Net5.Interfaces.ContractLevel.One:
                    return "1";
                case BellaLin.Bridge.Net5.Interfaces.ContractLevel.Two:
                    return "2";
                case BellaLin.Bridge.Net5.Interfaces.ContractLevel.Three:
                    return "3";
                case BellaLin.Bridge.Net5.Interfaces.ContractLevel.Four:
                    return "4";
                case BellaLin.Bridge.Net5.Interfaces.ContractLevel.Five:
                    return "5";
                case BellaLin.Bridge.Net5.Interfaces.ContractLevel.Six:
                    return "6";
                case BellaLin.Bridge.Net5.Interfaces.ContractLevel.Seven:
                    return "7";
                case BellaLin.Bridge.Net5.Interfaces.ContractLevel.Pass:
                    return "PASS";
                case BellaLin.Bridge.Net5.Interfaces.ContractLevel.NotPlayed:
                    return "NG";
            }

            return "";
        }

        /// <summary>
        /// NoTrump is the only two-letter code; any value not listed yields "".
        /// </summary>
        private static string WriteDenominationText(BellaLin.Bridge.Net5.Interfaces.Denomination denomination)
        {
            switch (denomination)
            {
                case BellaLin.Bridge.Net5.Interfaces.Denomination.Clubs:
                    return "C";
                case BellaLin.Bridge.Net5.Interfaces.Denomination.Diamonds:
                    return "D";
                case BellaLin.Bridge.Net5.Interfaces.Denomination.Hearts:
                    return "H";
                case BellaLin.Bridge.Net5.Interfaces.Denomination.Spades:
                    return "S";
                case BellaLin.Bridge.Net5.Interfaces.Denomination.NoTrump:
                    return "NT";
            }

            return "";
        }

        /// <summary>
        /// Only Doubled ("x") and Redoubled ("xx") produce text; every other stake yields "", which
        /// the Trim in Write removes from the end.
        /// </summary>
        private static string WriteStakeText(BellaLin.Bridge.Net5.Interfaces.ContractStake stake)
        {
            switch (stake)
            {
                case BellaLin.Bridge.Net5.Interfaces.ContractStake.Doubled:
                    return "x";
                case BellaLin.Bridge.Net5.Interfaces.ContractStake.Redoubled:
                    return "xx";
            }

            return "";
        }

        /// <summary>
        /// Four single letters; any other value, including a combination of suits, yields "".
        /// </summary>
        private static string WriteSuitText(BellaLin.Bridge.Net5.Interfaces.Suit suit)
        {
            switch (suit)
            {
                case BellaLin.Bridge.Net5.Interfaces.Suit.Clubs:
                    return "C";
                case BellaLin.Bridge.Net5.Interfaces.Suit.Diamonds:
                    return "D";
                case BellaLin.Bridge.Net5.Interfaces.Suit.Hearts:
                    return "H";
                case BellaLin.Bridge.Net5.Interfaces.Suit.Spades:
                    return "S";
            }

            return "";
        }

        /// <summary>
        /// Each case matches one exact CardFlags value, so a value holding more than one rank bit
        /// matches no case and yields "". Ten is the only two-character rank.
        /// </summary>
        private static string WriteCardText(BellaLin.Bridge.Net5.Interfaces.CardFlags card)
        {
            switch (card)
            {
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Two:
                    return "2";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Three:
                    return "3";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Four:
                    return "4";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Five:
                    return "5";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Six:
                    return "6";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Seven:
                    return "7";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Eight:
                    return "8";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Nine:
                    return "9";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Ten:
                    return "10";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Jack:
                    return "J";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Queen:
                    return "Q";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.King:
                    return "K";
                case BellaLin.Bridge.Net5.Interfaces.CardFlags.Ace:
                    return "A";
            }

            return "";
        }

        /// <summary>
        /// Maps the four seats to single letters; any other value yields "", which Write then
        /// replaces with "N".
        /// </summary>
        private static string WritePlayerDirectionText(BellaLin.Bridge.Net5.Interfaces.PlayerDirection direction)
        {
            switch (direction)
            {
                case BellaLin.Bridge.Net5.Interfaces.PlayerDirection.North:
                    return "N";
                case BellaLin.Bridge.Net5.Interfaces.PlayerDirection.East:
                    return "E";
                case BellaLin.Bridge.Net5.Interfaces.PlayerDirection.South:
                    return "S";
                case BellaLin.Bridge.Net5.Interfaces.PlayerDirection.West:
                    return "W";
            }

            return "";
        }
        
        /// <summary>
        /// Only the two pair values produce text; anything else yields "", which also makes Write
        /// fall back to "N".
        /// </summary>
        private static string WritePairDirectionText(BellaLin.Bridge.Net5.Interfaces.PairDirection direction)
        {
            switch (direction)
            {
                case BellaLin.Bridge.Net5.Interfaces.PairDirection.NorthSouth:
                    return "NS";
                case BellaLin.Bridge.Net5.Interfaces.PairDirection.EastWest:
                    return "EW";
            }

            return "";
        }

        /// <summary>
        /// A null or unlisted type gives "50%", the same text as Average, so an absent adjustment
        /// reads as a plain average.
        /// </summary>
        private static string WriteArtificialScoreText(ArtificialScoreType? scoreType)
        {
            if (!scoreType.HasValue)
            {
                return "50%";                
            }
            switch (scoreType.Value)
            {
                case ArtificialScoreType.AveragePlus:
                    return "60%";
                case ArtificialScoreType.Average:
                    return "50%";
                case ArtificialScoreType.AverageMinus:
                    return "40%";
                default:
                    return "50%";
            }
        }

        /// <summary>
        /// Get-only properties set once in the constructor, so a result cannot change after Write
        /// returns it.
        /// </summary>
        public class ContractWriteResult
        {
            public string Contract { get; }
            public string Result { get; }
            public string LeadCard { get; }
            public string Direction { get; }
            public string Remarks { get; }

            public ContractWriteResult(string contract, string result, string leadCard, string direction, string remarks)
            {
                Contract = contract;
                Result = result;
                LeadCard = leadCard;
                Direction = direction;
                Remarks = remarks;
            }
        }
    }

}

namespace DomainTypes
{
    /// <summary>
    /// A mutable holder of int-keyed differences, two flags and a list of table numbers.
    /// </summary>
    public class BridgeMovementDifference
    {
        public Dictionary<int, int> Differences { get; set; }
        public bool SeatingsAdded { get; set; }
        public bool SeatingsRemoved { get; set; }
        public List<int> RemovedTables { get; set; }
        /// <summary>
        /// Both collections start empty here, so callers can add to them at once unless a setter
        /// replaces them with null.
        /// </summary>
        public BridgeMovementDifference()
        {
            Differences = new Dictionary<int, int>();
            RemovedTables = new List<int>();
        }
                
    }
}
