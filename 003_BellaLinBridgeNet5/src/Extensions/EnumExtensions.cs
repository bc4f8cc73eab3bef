/*
 * Extension methods that translate, step through and check the bridge enumerations used by the
 * rest of the library. HasVulnerabilityMisMatch passes a score to PointScoreCalculator.CheckScore
 * and then uses the private flag helpers to decide whether the resulting check flags fit the
 * board's vulnerability, as seen from one pair. The other methods are independent, stateless
 * mappings: seat and pair rotation, suit order, card number to single-bit card flag and back,
 * counting set card flags, conversions between board result, artificial score and score status
 * values, and score method classification. The only objects used between calls are the Instance
 * descriptors that supply vulnerability text.
 */
namespace BellaLin.Bridge.Net5.Extensions
{
    using System;
    using System.Linq;
    using BellaLin.Bridge.Net5.EnumDescriptions;
    using BellaLin.Bridge.Net5.Interfaces;
    using BellaLin.Bridge.Net5.ScoreCalculation;
    using BellaLin.Framework.Net5.Extensions;

    public static class EnumExtensions
    {
        #region Public methods

        /// <summary>
        /// Returns true when the check flags for score do not fit the vulnerability on the board.
        /// With all or none vulnerable, direction is not consulted. With one side vulnerable,
        /// direction selects which pair the score is read for, and the sign of score selects which
        /// helper must hold. For example, with NorthSouth vulnerable, direction EastWest and score
        /// 420, the result is a mismatch unless the flags hold NonVulnerable with ForMadeContracts,
        /// or Vulnerable with ForFailedContracts.
        /// </summary>
        public static bool HasVulnerabilityMisMatch(this int score, VulnerabilityFlags vulnerabiltyOnBoard, PairDirection direction)
        {
            // Every branch below reads only these flags and the sign of score, never its size.
            PointScoreCheckFlags scorecheck = PointScoreCalculator.CheckScore(score);

            switch (vulnerabiltyOnBoard)
            {
                // Everyone vulnerable: any score whose check lacks the Vulnerable flag is a
                // mismatch, whatever its sign or direction.
                case VulnerabilityFlags.All:
                    return !scorecheck.HasFlag(PointScoreCheckFlags.Vulnerable);

                // Nobody vulnerable: the check must carry NonVulnerable instead.
                case VulnerabilityFlags.None:
                    return !scorecheck.HasFlag(PointScoreCheckFlags.NonVulnerable);

                // Only North-South vulnerable: the pair in direction is vulnerable when it is
                // NorthSouth and not vulnerable when it is EastWest, so the two inner cases use
                // mirrored helpers.
                case VulnerabilityFlags.NorthSouth:
                    switch (direction)
                    {
                        case PairDirection.NorthSouth:
                            return score < 0
                                ? !NonVulnerableMadeByOpponentsOrDownVulnerableBySelf(scorecheck)
                                : !VulnerableMadeBySelfOrDownNonVulnerableByOpponent(scorecheck);

                        case PairDirection.EastWest:
                            return score < 0
                                ? !VulnerableMadeByOpponentsOrDownNonVulnerableBySelf(scorecheck)
                                : !NonVulnerableMadeBySelfOrDownVulnerableByOpponent(scorecheck);

                        default:
                            // A direction such as NotSet cannot be placed against a one-sided
                            // vulnerability and throws.
                            throw new ArgumentOutOfRangeException("direction");
                    }

                // Uses the same helper choices as the NorthSouth case, with the two directions
                // swapped.
                case VulnerabilityFlags.EastWest:
                    switch (direction)
                    {
                        case PairDirection.NorthSouth:
                            return score < 0
                                ? !VulnerableMadeByOpponentsOrDownNonVulnerableBySelf(scorecheck)
                                : !NonVulnerableMadeBySelfOrDownVulnerableByOpponent(scorecheck);

                        case PairDirection.EastWest:
                            return score < 0
                                ? !NonVulnerableMadeByOpponentsOrDownVulnerableBySelf(scorecheck)
                                : !VulnerableMadeBySelfOrDownNonVulnerableByOpponent(scorecheck);

                        default:
                            throw new ArgumentOutOfRangeException("direction");
                    }

                // Any vulnerability value not matched above throws; the parameter name reported is
                // vulnerability.
                default:
                    throw new ArgumentOutOfRangeException("vulnerability");
            }
        }

        /// <summary>
        /// True when the check carries both Vulnerable and ForMadeContracts, or both NonVulnerable
        /// and ForFailedContracts; HasFlag with a combined mask needs every bit of the mask to be
        /// set, so one flag alone is not enough.
        /// </summary>
        private static bool VulnerableMadeByOpponentsOrDownNonVulnerableBySelf(
            this PointScoreCheckFlags check)
        {
            if (check.HasFlag(PointScoreCheckFlags.Vulnerable | PointScoreCheckFlags.ForMadeContracts))
            {
                return true;
            }
            if (check.HasFlag(PointScoreCheckFlags.NonVulnerable | PointScoreCheckFlags.ForFailedContracts))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Tests the same two flag pairs as VulnerableMadeByOpponentsOrDownNonVulnerableBySelf;
        /// this one is chosen for non-negative scores where that one is chosen for negative scores.
        /// </summary>
        private static bool VulnerableMadeBySelfOrDownNonVulnerableByOpponent(
            this PointScoreCheckFlags check)
        {
            if (check.HasFlag(PointScoreCheckFlags.Vulnerable | PointScoreCheckFlags.ForMadeContracts))
            {
                return true;
            }
            if (check.HasFlag(PointScoreCheckFlags.NonVulnerable | PointScoreCheckFlags.ForFailedContracts))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// True when the check carries both NonVulnerable and ForMadeContracts, or both Vulnerable
        /// and ForFailedContracts, the mirror of the two vulnerable-made helpers.
        /// </summary>
        private static bool NonVulnerableMadeByOpponentsOrDownVulnerableBySelf(
            this PointScoreCheckFlags check)
        {
            if (check.HasFlag(PointScoreCheckFlags.NonVulnerable | PointScoreCheckFlags.ForMadeContracts))
            {
                return true;
            }
            if (check.HasFlag(PointScoreCheckFlags.Vulnerable | PointScoreCheckFlags.ForFailedContracts))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same flag pairs as NonVulnerableMadeByOpponentsOrDownVulnerableBySelf, chosen for
        /// non-negative scores.
        /// </summary>
        private static bool NonVulnerableMadeBySelfOrDownVulnerableByOpponent(
            this PointScoreCheckFlags check)
        {
            if (check.HasFlag(PointScoreCheckFlags.NonVulnerable | PointScoreCheckFlags.ForMadeContracts))
            {
                return true;
            }
            if (check.HasFlag(PointScoreCheckFlags.Vulnerable | PointScoreCheckFlags.ForFailedContracts))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Swaps NorthSouth and EastWest; NotSet or any other value is returned unchanged rather
        /// than rejected.
        /// </summary>
        public static PairDirection Opposite(this PairDirection direction)
        {
            switch (direction)
            {
                case PairDirection.NorthSouth:
                    return PairDirection.EastWest;

                case PairDirection.EastWest:
                    return PairDirection.NorthSouth;

                default:
                    return direction;
            }
        }

        /// <summary>
        /// Gives the partner's seat (North with South, East with West); unknown values pass through
        /// unchanged, unlike NextPlayer and PreviousPlayer, which throw.
        /// </summary>
        public static PlayerDirection Opposite(this PlayerDirection direction)
        {
            switch (direction)
            {
                case PlayerDirection.East:
                    return PlayerDirection.West;

                case PlayerDirection.North:
                    return PlayerDirection.South;

                case PlayerDirection.South:
                    return PlayerDirection.North;

                case PlayerDirection.West:
                    return PlayerDirection.East;

                default:
                    return direction;
            }
        }

        /// <summary>
        /// Steps clockwise North, East, South, West and back to North, so four calls return the
        /// starting seat.
        /// </summary>
        public static PlayerDirection NextPlayer(this PlayerDirection direction)
        {
            switch (direction)
            {
                case PlayerDirection.North:
                    return PlayerDirection.East;

                case PlayerDirection.East:
                    return PlayerDirection.South;

                case PlayerDirection.South:
                    return PlayerDirection.West;

                case PlayerDirection.West:
                    return PlayerDirection.North;

                default:
                    throw new ArgumentOutOfRangeException(
                        "direction",
                        string.Format("The value {0} is not North, East, South or West.", direction));
            }
        }

        /// <summary>
        /// Steps the other way round, so PreviousPlayer of NextPlayer of x is x for each of the
        /// four seats.
        /// </summary>
        public static PlayerDirection PreviousPlayer(this PlayerDirection direction)
        {
            switch (direction)
            {
                case PlayerDirection.North:
                    return PlayerDirection.West;

                case PlayerDirection.East:
                    return PlayerDirection.North;

                case PlayerDirection.South:
                    return PlayerDirection.East;

                case PlayerDirection.West:
                    return PlayerDirection.South;

                default:
                    throw new ArgumentOutOfRangeException(
                        "direction",
                        string.Format("The value {0} is not North, East, South or West.", direction));
            }
        }

        /// <summary>
        /// Moves up the suit order Clubs, Diamonds, Hearts, Spades; Spades has no next suit and
        /// throws, as does any other value, so a loop over suits must stop at Spades.
        /// </summary>
        public static Suit NextSuit(this Suit suit)
        {
            switch (suit)
            {
                case Suit.Clubs:
                    return Suit.Diamonds;

                case Suit.Diamonds:
                    return Suit.Hearts;

                case Suit.Hearts:
                    return Suit.Spades;

                default:
                    throw new ArgumentOutOfRangeException("suit");
            }
        }

        /// <summary>
        /// Sort key that puts NorthSouth (1) before every other direction (2) and NotSet (1000)
        /// after all of them.
        /// </summary>
        public static int SortingRank(this PairDirection direction)
        {
            switch (direction)
            {
                case PairDirection.NotSet:
                    return 1000;

                case PairDirection.NorthSouth:
                    return 1;

                default:
                    return 2;
            }
        }

        /// <summary>
        /// Maps a card number to the single-bit flag 2 to the power cardNumber, so 2 gives 4 and 14
        /// gives 16384; 0 means no card and gives Void, while 1, negatives and anything above 14
        /// throw.
        /// </summary>
        public static CardFlags ToCardFlags(this int cardNumber)
        {
            if (cardNumber == 0)
            {
                return CardFlags.Void;
            }

            if ((cardNumber < 2) || (cardNumber > 14))
            {
                throw new ArgumentOutOfRangeException();
            }

            // Math.Pow returns a double; powers of two up to 2^14 are exact, so the int cast loses
            // nothing.
            return (CardFlags)(int)Math.Pow(2, cardNumber);
        }

        /// <summary>
        /// Reverses ToCardFlags by taking the base-2 logarithm of the flag's integer value,
        /// truncated toward zero by the int cast; Void is handled first and returns 0.
        /// </summary>
        public static int ToCardNumber(this CardFlags card)
        {
            if (card == CardFlags.Void)
            {
                return 0;
            }
            return (int)Math.Log((int)card, 2);
        }

        /// <summary>
        /// Counts how many card flags are set in a combined value; null counts as no cards.
        /// </summary>
        public static int NumberOfCards(this CardFlags? cardFlag)
        {
            if (!cardFlag.HasValue)
            {
                return 0;
            }

            var card = !cardFlag.HasValue ? CardFlags.Void : cardFlag.Value;
            var count = 0;
            // Enum.GetValues returns the members in ascending order of their underlying value, so
            // index 0 is the lowest-valued member, which the loop below leaves out.
            var cardlevels = Enum.GetValues(typeof(CardFlags)).Cast<CardFlags>().ToList();

            for (var i = cardlevels.Count - 1; i >= 1; --i)
            {
                // Each remaining member whose bits are all present in card adds one, so the count
                // is of enum members matched rather than of raw bits.
                if (card.HasFlag(cardlevels[i]))
                {
                    ++count;
                }
            }
            return count;
        }

        /// <summary>
        /// Maps the three average kinds by name; every other artificial score type becomes NotSet
        /// instead of throwing.
        /// </summary>
        public static BoardResultStatus ToBoardresultStatus(this ArtificialScoreType artificialScore)
        {
            switch (artificialScore)
            {
                case ArtificialScoreType.AverageMinus:
                    return BoardResultStatus.AverageMinus;

                case ArtificialScoreType.Average:
                    return BoardResultStatus.Average;

                case ArtificialScoreType.AveragePlus:
                    return BoardResultStatus.AveragePlus;

                default:
                    return BoardResultStatus.NotSet;
            }
        }

        /// <summary>
        /// Inverse of ToBoardresultStatus for the three average statuses only; any other status,
        /// including NotSet, throws, so a NotSet produced by ToBoardresultStatus cannot be
        /// converted back.
        /// </summary>
        public static ArtificialScoreType ToArtificialType(this BoardResultStatus boardresultStatus)
        {
            switch (boardresultStatus)
            {
                case BoardResultStatus.Average:
                    return ArtificialScoreType.Average;

                case BoardResultStatus.AverageMinus:
                    return ArtificialScoreType.AverageMinus;

                case BoardResultStatus.AveragePlus:
                    return ArtificialScoreType.AveragePlus;

                default:
                    throw new ArgumentOutOfRangeException(
                        string.Format("The passed boardresultstatus ({0}) is out of range.", boardresultStatus));
            }
        }

        /// <summary>
        /// Mostly maps by name, but NotSet is treated as AwaitingScore, WaitTable becomes
        /// NoOpponent and Absent becomes AbsentPair.
        /// </summary>
        public static ScoreStatus ToScoreStatus(this BoardResultStatus status)
        {
            switch (status)
            {
                case BoardResultStatus.AssignedMatchScore:
                    return ScoreStatus.AssignedMatchScore;

                case BoardResultStatus.Average:
                    return ScoreStatus.Average;

                case BoardResultStatus.AverageMinus:
                    return ScoreStatus.AverageMinus;

                case BoardResultStatus.AveragePlus:
                    return ScoreStatus.AveragePlus;

                case BoardResultStatus.AwaitingScore:
                    return ScoreStatus.AwaitingScore;

                case BoardResultStatus.NotPlayed:
                    return ScoreStatus.NotPlayed;

                case BoardResultStatus.NotScheduled:
                    return ScoreStatus.NotScheduled;

                case BoardResultStatus.NotSet:
                    return ScoreStatus.AwaitingScore;
                    

                case BoardResultStatus.OwnMean:
                    return ScoreStatus.OwnMean;

                case BoardResultStatus.WaitTable:
                    return ScoreStatus.NoOpponent;

                case BoardResultStatus.Absent:
                    return ScoreStatus.AbsentPair;

                // Every status not listed above is reported as a natural score.
                default:
                    return ScoreStatus.NaturalScore;
            }
        }

        /// <summary>
        /// Passes the numeric value of the score status to IsMultipleOfTen from the framework
        /// extensions, so the result depends on the integers assigned to ScoreStatus members rather
        /// than on their names.
        /// </summary>
        public static bool IsNaturalPointScore(this ScoreStatus scoreStatus)
        {
            return ((int)scoreStatus).IsMultipleOfTen();
        }

        /// <summary>
        /// Swaps AverageMinus and AveragePlus; Average and all other statuses come back unchanged.
        /// </summary>
        public static BoardResultStatus Reverse(this BoardResultStatus value)
        {
            switch (value)
            {
                case BoardResultStatus.AverageMinus:
                    return BoardResultStatus.AveragePlus;

                case BoardResultStatus.AveragePlus:
                    return BoardResultStatus.AverageMinus;

                default:
                    return value;
            }
        }

        /// <summary>
        /// True if the method includes TeamImp or BoardAMatch; because HasFlag is used, a combined
        /// value with extra bits also qualifies.
        /// </summary>
        public static bool IsTeamsScoremethod(this ScoreMethodFlags scoremethod)
        {
            return scoremethod.HasFlag(ScoreMethodFlags.TeamImp) ||
                scoremethod.HasFlag(ScoreMethodFlags.BoardAMatch);
        }

        /// <summary>
        /// Pairs methods are MatchPoint, ButlerIMP or XIMP; a combined value can satisfy both this
        /// and IsTeamsScoremethod.
        /// </summary>
        public static bool HasPairsScoremethod(this ScoreMethodFlags scoremethod)
        {
            return scoremethod.HasFlag(ScoreMethodFlags.MatchPoint) ||
                    scoremethod.HasFlag(ScoreMethodFlags.ButlerIMP) ||
                    scoremethod.HasFlag(ScoreMethodFlags.XIMP);
        }

        /// <summary>
        /// Copies the seat by name into the enum that holds both seats and pairs; NotSet is kept
        /// and any other value throws.
        /// </summary>
        public static PairOrPlayerDirection ToPairOrPlayerDirection(this PlayerDirection direction)
        {
            switch (direction)
            {
                case PlayerDirection.East:
                    return PairOrPlayerDirection.East;

                case PlayerDirection.North:
                    return PairOrPlayerDirection.North;

                case PlayerDirection.South:
                    return PairOrPlayerDirection.South;

                case PlayerDirection.West:
                    return PairOrPlayerDirection.West;

                case PlayerDirection.NotSet:
                    return PairOrPlayerDirection.NotSet;

                default:
                    throw new ArgumentOutOfRangeException(
                        string.Format("The value '{0}'for the playerdirection is invalid.", direction));
            }
        }

        /// <summary>
        /// Pair counterpart of the method above; PairDirection values not listed throw.
        /// </summary>
        public static PairOrPlayerDirection ToPairOrPlayerDirection(this PairDirection direction)
        {
            switch (direction)
            {
                case PairDirection.EastWest:
                    return PairOrPlayerDirection.EastWest;

                case PairDirection.NorthSouth:
                    return PairOrPlayerDirection.NorthSouth;

                case PairDirection.NotSet:
                    return PairOrPlayerDirection.NotSet;

                default:
                    throw new ArgumentOutOfRangeException(
                        string.Format("The value '{0}'for the pairdirection is invalid.", direction));
            }
        }

        /// <summary>
        /// Text comes from the Instance of CompactVulnerabilityDescriptor, while GetLongDescription
        /// uses VulnerabilityLongDescriptor instead.
        /// </summary>
        public static string GetShortDescription(this VulnerabilityFlags vulnerability)
        {
            return CompactVulnerabilityDescriptor.Instance.GetDescription(vulnerability);
        }

        public static string GetLongDescription(this VulnerabilityFlags vulnerability)
        {
            return VulnerabilityLongDescriptor.Instance.GetDescription(vulnerability);
        }

        #endregion Public methods
    }
}
