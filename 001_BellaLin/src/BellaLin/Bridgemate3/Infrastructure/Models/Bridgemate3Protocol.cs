/*
 * Translates between the numeric enums nested here and the program's domain enums for cards,
 * artificial scores, directions, stakes, denominations, suits, tricks and contract levels. Each
 * converter is a stateless static switch, and most come in pairs, one for each direction. Input
 * that matches no case throws ArgumentOutOfRangeException. There are two exceptions to that rule:
 * converting a ProtocolDirection to B3I_Direction returns Invalid, and converting
 * ArtificialScoreType.None returns null. The integer values of the nested enums are what the
 * converters pair with the domain values, so renumbering a member changes what every caller sends
 * or reads.
 */
using System;
using BellaLin.Bridge.Net5.Interfaces;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public static class Bridgemate3Protocol
    {
        /// <summary>
        /// Ranks run from 2 to 14 with the Ace highest at 14, and there is no member for 1. None is
        /// 0 and means no card; NotSetOrDefault is an alias with the same value. A cast value such
        /// as (ProtocolCard)1 or (ProtocolCard)15 is not a member, and ConvertCard throws on it.
        /// </summary>
        public enum ProtocolCard
        {
            None = 0,
            NotSetOrDefault = None,
            Two = 2,
            Three = 3,
            Four = 4,
            Five = 5,
            Six = 6,
            Seven = 7,
            Eight = 8,
            Nine = 9,
            Ten = 10,
            Jack = 11,
            Queen = 12,
            King = 13,
            Ace = 14
        }

        /// <summary>
        /// Numbering starts at 1, so default(ProtocolArtificialResult), which is 0, is not a member
        /// and ConvertArtificialResult throws on it. The absence of an artificial result is carried
        /// as a null ProtocolArtificialResult? instead.
        /// </summary>
        public enum ProtocolArtificialResult
        {
            AverageMinus = 1,
            Average = 2,
            AveragePlus = 3
        }

        /// <summary>
        /// Directions are numbered clockwise from North at 0 through West at 3. Any value from 4
        /// upward is not a member.
        /// </summary>
        public enum ProtocolDirection
        {
            North = 0,
            East = 1,
            South = 2,
            West = 3
        }

        /// <summary>
        /// Values run from 0 for an undoubled contract to 2 for redoubled. Both ConvertStake
        /// overloads reject anything outside that range.
        /// </summary>
        public enum ProtocolStake
        {
            None = 0,
            Doubled = 1,
            Redoubled = 2
        }

        /// <summary>
        /// The same numbering serves both denominations and suits. NoTrump, at 4, is the only value
        /// that has no Suit counterpart.
        /// </summary>
        public enum ProtocolDenomination
        {
            Clubs = 0,
            Diamonds = 1,
            Hearts = 2,
            Spades = 3,
            NoTrump = 4
        }

        /// <summary>
        /// Values 0 to 13 are trick counts. 14 is unused and IntermediateResult is 15, so a cast
        /// value of 14 or anything above 15 throws in ConvertTricks.
        /// </summary>
        public enum ProtocolTricks
        {
            Zero = 0,
            One = 1,
            Two = 2,
            Three = 3,
            Four = 4,
            Five = 5,
            Six = 6,
            Seven = 7,
            Eight = 8,
            Nine = 9,
            Ten = 10,
            Eleven = 11,
            Twelve = 12,
            Thirteen = 13,
            IntermediateResult = 15
        }

        /// <summary>
        /// Maps a rank received from a terminal to the program's card value. ProtocolCard.None maps
        /// to CardFlags.Void.
        /// </summary>
        public static CardFlags ConvertCard(ProtocolCard card)
        {
            // Each named rank maps to the CardFlags member of the same name. Because
            // NotSetOrDefault shares None's value, it also yields Void. Any unnamed value throws
            // with the parameter name card.
            switch (card)
            {
                case ProtocolCard.None:
                    return CardFlags.Void;
                case ProtocolCard.Ace:
                    return CardFlags.Ace;
                case ProtocolCard.Two:
                    return CardFlags.Two;
                case ProtocolCard.Three:
                    return CardFlags.Three;
                case ProtocolCard.Four:
                    return CardFlags.Four;
                case ProtocolCard.Five:
                    return CardFlags.Five;
                case ProtocolCard.Six:
                    return CardFlags.Six;
                case ProtocolCard.Seven:
                    return CardFlags.Seven;
                case ProtocolCard.Eight:
                    return CardFlags.Eight;
                case ProtocolCard.Nine:
                    return CardFlags.Nine;
                case ProtocolCard.Ten:
                    return CardFlags.Ten;
                case ProtocolCard.Jack:
                    return CardFlags.Jack;
                case ProtocolCard.Queen:
                    return CardFlags.Queen;
                case ProtocolCard.King:
                    return CardFlags.King;
                default:
                    throw new ArgumentOutOfRangeException(nameof(card));
            }
        }

        /// <summary>
        /// This is the inverse of the overload above, so Void becomes None and a card survives a
        /// round trip, for example CardFlags.Queen to 12 and back to Queen. Any CardFlags value
        /// other than the fourteen listed throws.
        /// </summary>
        public static ProtocolCard ConvertCard(CardFlags card)
        {
            switch (card)
            {
                case CardFlags.Void:
                    return ProtocolCard.None;
                case CardFlags.Two:
                    return ProtocolCard.Two;
                case CardFlags.Three:
                    return ProtocolCard.Three;
                case CardFlags.Four:
                    return ProtocolCard.Four;
                case CardFlags.Five:
                    return ProtocolCard.Five;
                case CardFlags.Six:
                    return ProtocolCard.Six;
                case CardFlags.Seven:
                    return ProtocolCard.Seven;
                case CardFlags.Eight:
                    return ProtocolCard.Eight;
                case CardFlags.Nine:
                    return ProtocolCard.Nine;
                case CardFlags.Ten:
                    return ProtocolCard.Ten;
                case CardFlags.Jack:
                    return ProtocolCard.Jack;
                case CardFlags.Queen:
                    return ProtocolCard.Queen;
                case CardFlags.King:
                    return ProtocolCard.King;
                case CardFlags.Ace:
                    return ProtocolCard.Ace;
                default:
                    throw new ArgumentOutOfRangeException(nameof(card));
            }
        }

        /// <summary>
        /// Only the three named markers convert. A zero or other unnamed value throws rather than
        /// falling back to a default score.
        /// </summary>
        public static ArtificialScoreType ConvertArtificialResult(ProtocolArtificialResult artificialResult)
        {
            switch (artificialResult)
            {
                case ProtocolArtificialResult.Average:
                    return ArtificialScoreType.Average;
                case ProtocolArtificialResult.AverageMinus:
                    return ArtificialScoreType.AverageMinus;
                case ProtocolArtificialResult.AveragePlus:
                    return ArtificialScoreType.AveragePlus;
                default:
                    throw new ArgumentOutOfRangeException(nameof(artificialResult));
            }
        }

        /// <summary>
        /// None yields null, meaning there is no artificial result to report, which is why the
        /// return type is nullable. Callers must test for null before using the value. Any
        /// ArtificialScoreType member beyond the four handled here throws.
        /// </summary>
        public static ProtocolArtificialResult? ConvertArtificialResult(ArtificialScoreType artificialResult)
        {
            switch (artificialResult)
            {
                case ArtificialScoreType.AverageMinus:
                    return ProtocolArtificialResult.AverageMinus;
                case ArtificialScoreType.Average:
                    return ProtocolArtificialResult.Average;
                case ArtificialScoreType.AveragePlus:
                    return ProtocolArtificialResult.AveragePlus;
                case ArtificialScoreType.None:
                    return null;
                default:
                    throw new ArgumentOutOfRangeException(nameof(artificialResult));
            }
        }

        /// <summary>
        /// Unlike the other converters, this one never throws. Any value outside 0 to 3, for
        /// example (ProtocolDirection)4, yields B3I_Direction.Invalid, so the caller has to check
        /// for Invalid itself.
        /// </summary>
        public static B3I_Direction ConvertDirection(ProtocolDirection direction)
        {
            switch (direction)
            {
                case ProtocolDirection.North:
                    return B3I_Direction.North;
                case ProtocolDirection.East:
                    return B3I_Direction.East;
                case ProtocolDirection.South:
                    return B3I_Direction.South;
                case ProtocolDirection.West:
                    return B3I_Direction.West;
                default:
                    return B3I_Direction.Invalid;
            }
        }

        /// <summary>
        /// This maps the same four directions into PlayerDirection, but an unnamed value throws
        /// instead of returning an invalid marker.
        /// </summary>
        public static PlayerDirection ConvertToDirection(ProtocolDirection direction)
        {
            switch (direction)
            {
                case ProtocolDirection.East:
                    return PlayerDirection.East;
                case ProtocolDirection.North:
                    return PlayerDirection.North;
                case ProtocolDirection.South:
                    return PlayerDirection.South;
                case ProtocolDirection.West:
                    return PlayerDirection.West;
                default:
                    throw new ArgumentOutOfRangeException(nameof(direction));
            }
        }

        /// <summary>
        /// This is the inverse of the ProtocolDirection-to-B3I_Direction conversion.
        /// B3I_Direction.Invalid has no protocol value and ends in the default branch, which throws
        /// ArgumentOutOfRangeException without a parameter name.
        /// </summary>
        public static ProtocolDirection ConvertDirection(B3I_Direction direction)
        {
            switch (direction)
            {
                case B3I_Direction.North:
                    return ProtocolDirection.North;
                case B3I_Direction.East:
                    return ProtocolDirection.East;
                case B3I_Direction.South:
                    return ProtocolDirection.South;
                case B3I_Direction.West:
                    return ProtocolDirection.West;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// This is the inverse of ConvertToDirection. As above, any PlayerDirection outside the
        /// four compass points throws without a parameter name.
        /// </summary>
        public static ProtocolDirection ConvertDirection(PlayerDirection direction)
        {
            switch (direction)
            {
                case PlayerDirection.East:
                    return ProtocolDirection.East;
                case PlayerDirection.North:
                    return ProtocolDirection.North;
                case PlayerDirection.South:
                    return ProtocolDirection.South;
                case PlayerDirection.West:
                    return ProtocolDirection.West;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// This is a one-to-one mapping of the three stake levels. An unnamed protocol value
        /// throws.
        /// </summary>
        public static ContractStake ConvertStake(ProtocolStake stake)
        {
            switch (stake)
            {
                case ProtocolStake.None:
                    return ContractStake.None;
                case ProtocolStake.Doubled:
                    return ContractStake.Doubled;
                case ProtocolStake.Redoubled:
                    return ContractStake.Redoubled;
                default:
                    throw new ArgumentOutOfRangeException(nameof(stake));
            }
        }

        /// <summary>
        /// This is the inverse of the overload above, so None, Doubled and Redoubled become 0, 1
        /// and 2. Any other ContractStake value throws.
        /// </summary>
        public static ProtocolStake ConvertStake(ContractStake stake)
        {
            switch (stake)
            {
                case ContractStake.None:
                    return ProtocolStake.None;
                case ContractStake.Doubled:
                    return ProtocolStake.Doubled;
                case ContractStake.Redoubled:
                    return ProtocolStake.Redoubled;
                default:
                    throw new ArgumentOutOfRangeException(nameof(stake));
            }
        }

        /// <summary>
        /// The four suits keep their names, and NoTrump becomes the domain member NoTrumps. An
        /// unnamed value throws.
        /// </summary>
        public static Denomination ConvertDenomination(ProtocolDenomination denomination)
        {
            switch (denomination)
            {
                case ProtocolDenomination.Clubs:
                    return Denomination.Clubs;
                case ProtocolDenomination.Diamonds:
                    return Denomination.Diamonds;
                case ProtocolDenomination.Hearts:
                    return Denomination.Hearts;
                case ProtocolDenomination.Spades:
                    return Denomination.Spades;
                case ProtocolDenomination.NoTrump:
                    return Denomination.NoTrumps;
                default:
                    throw new ArgumentOutOfRangeException(nameof(denomination));
            }
        }

        /// <summary>
        /// This is the inverse of the overload above, so for example Denomination.NoTrumps becomes
        /// 4.
        /// </summary>
        public static ProtocolDenomination ConvertDenomination(Denomination denomination)
        {
            switch (denomination)
            {
                case Denomination.Clubs:
                    return ProtocolDenomination.Clubs;
                case Denomination.Diamonds:
                    return ProtocolDenomination.Diamonds;
                case Denomination.Hearts:
                    return ProtocolDenomination.Hearts;
                case Denomination.Spades:
                    return ProtocolDenomination.Spades;
                case Denomination.NoTrumps:
                    return ProtocolDenomination.NoTrump;
                default:
                    throw new ArgumentOutOfRangeException(nameof(denomination));
            }
        }

        /// <summary>
        /// This reads a ProtocolDenomination as a suit, so only values 0 to 3 are accepted. NoTrump
        /// throws because Suit has no such member, so callers must pass only values known to be
        /// real suits.
        /// </summary>
        public static Suit ConvertSuit(ProtocolDenomination suit)
        {
            switch (suit)
            {
                case ProtocolDenomination.Clubs:
                    return Suit.Clubs;
                case ProtocolDenomination.Diamonds:
                    return Suit.Diamonds;
                case ProtocolDenomination.Hearts:
                    return Suit.Hearts;
                case ProtocolDenomination.Spades:
                    return Suit.Spades;
                default:
                    throw new ArgumentOutOfRangeException(nameof(suit));
            }
        }

        /// <summary>
        /// The result uses the shared denomination numbering, so Suit.Spades becomes
        /// ProtocolDenomination.Spades, which is 3. Any Suit value other than the four listed
        /// throws.
        /// </summary>
        public static ProtocolDenomination ConvertSuit(Suit suit)
        {
            switch (suit)
            {
                case Suit.Clubs:
                    return ProtocolDenomination.Clubs;
                case Suit.Diamonds:
                    return ProtocolDenomination.Diamonds;
                case Suit.Hearts:
                    return ProtocolDenomination.Hearts;
                case Suit.Spades:
                    return ProtocolDenomination.Spades;
                default:
                    throw new ArgumentOutOfRangeException(nameof(suit));
            }
        }

        /// <summary>
        /// Counts 0 to 13 map to the member of the same name. IntermediateResult passes through as
        /// its own marker rather than as a count, and any other value throws.
        /// </summary>
        public static ContractTricksMade ConvertTricks(ProtocolTricks tricks)
        {
            switch (tricks)
            {
                case ProtocolTricks.Zero:
                    return ContractTricksMade.Zero;
                case ProtocolTricks.One:
                    return ContractTricksMade.One;
                case ProtocolTricks.Two:
                    return ContractTricksMade.Two;
                case ProtocolTricks.Three:
                    return ContractTricksMade.Three;
                case ProtocolTricks.Four:
                    return ContractTricksMade.Four;
                case ProtocolTricks.Five:
                    return ContractTricksMade.Five;
                case ProtocolTricks.Six:
                    return ContractTricksMade.Six;
                case ProtocolTricks.Seven:
                    return ContractTricksMade.Seven;
                case ProtocolTricks.Eight:
                    return ContractTricksMade.Eight;
                case ProtocolTricks.Nine:
                    return ContractTricksMade.Nine;
                case ProtocolTricks.Ten:
                    return ContractTricksMade.Ten;
                case ProtocolTricks.Eleven:
                    return ContractTricksMade.Eleven;
                case ProtocolTricks.Twelve:
                    return ContractTricksMade.Twelve;
                case ProtocolTricks.Thirteen:
                    return ContractTricksMade.Thirteen;
                case ProtocolTricks.IntermediateResult:
                    return ContractTricksMade.IntermediateResult;
                default:
                    throw new ArgumentOutOfRangeException(nameof(tricks));
            }
        }

        /// <summary>
        /// This is the inverse of the overload above, so ContractTricksMade.IntermediateResult goes
        /// back to 15 and the counts return to 0 to 13.
        /// </summary>
        public static ProtocolTricks ConvertTricks(ContractTricksMade tricks)
        {
            switch (tricks)
            {
                case ContractTricksMade.IntermediateResult:
                    return ProtocolTricks.IntermediateResult;
                case ContractTricksMade.Zero:
                    return ProtocolTricks.Zero;
                case ContractTricksMade.One:
                    return ProtocolTricks.One;
                case ContractTricksMade.Two:
                    return ProtocolTricks.Two;
                case ContractTricksMade.Three:
                    return ProtocolTricks.Three;
                case ContractTricksMade.Four:
                    return ProtocolTricks.Four;
                case ContractTricksMade.Five:
                    return ProtocolTricks.Five;
                case ContractTricksMade.Six:
                    return ProtocolTricks.Six;
                case ContractTricksMade.Seven:
                    return ProtocolTricks.Seven;
                case ContractTricksMade.Eight:
                    return ProtocolTricks.Eight;
                case ContractTricksMade.Nine:
                    return ProtocolTricks.Nine;
                case ContractTricksMade.Ten:
                    return ProtocolTricks.Ten;
                case ContractTricksMade.Eleven:
                    return ProtocolTricks.Eleven;
                case ContractTricksMade.Twelve:
                    return ProtocolTricks.Twelve;
                case ContractTricksMade.Thirteen:
                    return ProtocolTricks.Thirteen;
                default:
                    throw new ArgumentOutOfRangeException(nameof(tricks));
            }
        }

        /// <summary>
        /// This takes a raw integer level: 0 becomes NotSet and 1 to 7 become the bid levels. For
        /// example, 3 yields ContractLevel.Three, while 8 or -1 throws. Pass and NotPlayed cannot
        /// be reached from an integer here.
        /// </summary>
        public static ContractLevel ConvertLevel(int level)
        {
            switch (level)
            {
                case 1:
                    return ContractLevel.One;
                case 2:
                    return ContractLevel.Two;
                case 3:
                    return ContractLevel.Three;
                case 4:
                    return ContractLevel.Four;
                case 5:
                    return ContractLevel.Five;
                case 6:
                    return ContractLevel.Six;
                case 7:
                    return ContractLevel.Seven;
                case 0:
                    return ContractLevel.NotSet;
                default:
                    throw new ArgumentOutOfRangeException(nameof(level));
            }
        }

        /// <summary>
        /// Every handled ContractLevel member, including Pass, NotPlayed and NotSet, maps to the
        /// B3I_ContractLevel member of the same name. Any other value throws.
        /// </summary>
        public static B3I_ContractLevel ConvertBBILevel(ContractLevel level)
        {
            switch (level)
            {
                case ContractLevel.One:
                    return B3I_ContractLevel.One;
                case ContractLevel.Two:
                    return B3I_ContractLevel.Two;
                case ContractLevel.Three:
                    return B3I_ContractLevel.Three;
                case ContractLevel.Four:
                    return B3I_ContractLevel.Four;
                case ContractLevel.Five:
                    return B3I_ContractLevel.Five;
                case ContractLevel.Six:
                    return B3I_ContractLevel.Six;
                case ContractLevel.Seven:
                    return B3I_ContractLevel.Seven;
                case ContractLevel.Pass:
                    return B3I_ContractLevel.Pass;
                case ContractLevel.NotPlayed:
                    return B3I_ContractLevel.NotPlayed;
                case ContractLevel.NotSet:
                    return B3I_ContractLevel.NotSet;
                default:
                    throw new ArgumentOutOfRangeException(nameof(level));
            }
        }

        /// <summary>
        /// This places an artificial score into the same B3I_ContractLevel enum that
        /// ConvertBBILevel produces, so one value can hold either a level or an average marker.
        /// ArtificialScoreType.None throws, so call this only when an artificial score is present.
        /// </summary>
        public static B3I_ContractLevel ConvertBBIArtifialScoreType(
            ArtificialScoreType artificialScoreType)
        {
            switch (artificialScoreType)
            {
                case ArtificialScoreType.AverageMinus:
                    return B3I_ContractLevel.AverageMinus;
                case ArtificialScoreType.Average:
                    return B3I_ContractLevel.Average;
                case ArtificialScoreType.AveragePlus:
                    return B3I_ContractLevel.AveragePlus;
                default:
                    throw new ArgumentOutOfRangeException(nameof(artificialScoreType));
            }
        }

        /// <summary>
        /// The property has an expression body, so it stores no field and returns the constant 1 on
        /// every read.
        /// </summary>
        public static byte ProtocolNumber => 1;
    }
}
