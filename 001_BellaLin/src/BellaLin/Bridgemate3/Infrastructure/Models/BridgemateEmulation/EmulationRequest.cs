/*
 * Base for emulated requests, plus static converters between the emulation enums and the domain
 * and B3I enums. Each subclass must supply EmulatedType and GetBytes. GetHeader joins the shared
 * ProtocolNumber with the subclass's EmulatedType into the two bytes that each shown GetBytes
 * writes before its own fields. The converters are standalone switch mappings. Most throw
 * ArgumentOutOfRangeException on an unlisted value; the exceptions are ConvertDirection from
 * EmulationDirection, which falls back to B3I_Direction.Invalid, and ConvertArtificialResult from
 * ArtificialScoreType, which maps None to null.
 */
using System;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;
using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Models.BridgemateEmulation
{
    /// <summary>
    /// Subclasses provide the message type through EmulatedType and the full byte layout through
    /// GetBytes; the header logic is shared here.
    /// </summary>
    public abstract class EmulationRequest
    {
        /// <summary>
        /// Numbering starts at 1 with no zero member. A default-initialised value (0) is therefore
        /// unnamed, and ConvertArtificialResult throws on it.
        /// </summary>
        public enum EmulationArtificialResult
        {
            AverageMinus = 1,
            Average = 2,
            AveragePlus = 3
        }

        /// <summary>
        /// Two = 2 and the implicit increments give every card its rank as its number: Ten = 10,
        /// Jack = 11, Queen = 12, King = 13, Ace = 14. None is 0 and 1 has no name.
        /// </summary>
        public enum EmulationCard
        {
            None = 0,
            Two = 2,
            Three,
            Four,
            Five,
            Six,
            Seven,
            Eight,
            Nine,
            Ten,
            Jack,
            Queen,
            King,
            Ace
        }

        /// <summary>
        /// Values run Clubs = 0 to NoTrump = 4. Only the first four have a Suit counterpart in
        /// ConvertSuit.
        /// </summary>
        public enum EmulationDenomination
        {
            Clubs,
            Diamonds,
            Hearts,
            Spades,
            NoTrump
        }

        /// <summary>
        /// North = 0, East = 1, South = 2, West = 3. These fit in the low four bits that
        /// ConnectionEmulationRequest packs beside the table number.
        /// </summary>
        public enum EmulationDirection
        {
            North,
            East,
            South,
            West
        }

        /// <summary>
        /// Implicit values BeforePlay = 0, DuringPlay = 1, AfterPlay = 2, Unspecfied = 3.
        /// </summary>
        public enum EmulationMoment
        {
            BeforePlay,
            DuringPlay,
            AfterPlay,
            Unspecfied
        }

        /// <summary>
        /// None = 0, Doubled = 1, Redoubled = 2, each converted one-to-one by ConvertStake.
        /// </summary>
        public enum EmulationStake
        {
            None,
            Doubled,
            Redoubled
        }

        /// <summary>
        /// Zero through Thirteen carry their own trick counts 0 to 13. IntermediateResult jumps to
        /// 15, so 14 has no name.
        /// </summary>
        public enum EmulationTricks
        {
            Zero,
            One,
            Two,
            Three,
            Four,
            Five,
            Six,
            Seven,
            Eight,
            Nine,
            Ten,
            Eleven,
            Twelve,
            Thirteen,
            IntermediateResult = 15
        }

        /// <summary>
        /// The first four values match EmulationDirection (0 to 3), the partnerships take 4 and 5,
        /// and Unspecified is set to 7, leaving 6 unnamed.
        /// </summary>
        public enum ExtendedEmulationDirection
        {
            North,
            East,
            South,
            West,
            NorthSouth,
            EastWest,
            // ReSharper disable once UnusedMember.Global
            Unspecified = 7
        }

        #region Properties and indexers

        /// <summary>
        /// Maps by member rather than by number. None becomes CardFlags.Void, and any unnamed value
        /// such as (EmulationCard)1 or 15 throws.
        /// </summary>
        public static CardFlags ConvertCard(EmulationCard card)
        {
            switch (card)
            {
                case EmulationCard.None:
                    return CardFlags.Void;
                case EmulationCard.Ace:
                    return CardFlags.Ace;
                case EmulationCard.Two:
                    return CardFlags.Two;
                case EmulationCard.Three:
                    return CardFlags.Three;
                case EmulationCard.Four:
                    return CardFlags.Four;
                case EmulationCard.Five:
                    return CardFlags.Five;
                case EmulationCard.Six:
                    return CardFlags.Six;
                case EmulationCard.Seven:
                    return CardFlags.Seven;
                case EmulationCard.Eight:
                    return CardFlags.Eight;
                case EmulationCard.Nine:
                    return CardFlags.Nine;
                case EmulationCard.Ten:
                    return CardFlags.Ten;
                case EmulationCard.Jack:
                    return CardFlags.Jack;
                case EmulationCard.Queen:
                    return CardFlags.Queen;
                case EmulationCard.King:
                    return CardFlags.King;
                default:
                    throw new ArgumentOutOfRangeException(nameof(card));
            }
        }

        /// <summary>
        /// Inverse of the overload above: Void goes back to None, each single card maps to its
        /// rank, and any other CardFlags value throws.
        /// </summary>
        public static EmulationCard ConvertCard(CardFlags card)
        {
            switch (card)
            {
                case CardFlags.Void:
                    return EmulationCard.None;
                case CardFlags.Two:
                    return EmulationCard.Two;
                case CardFlags.Three:
                    return EmulationCard.Three;
                case CardFlags.Four:
                    return EmulationCard.Four;
                case CardFlags.Five:
                    return EmulationCard.Five;
                case CardFlags.Six:
                    return EmulationCard.Six;
                case CardFlags.Seven:
                    return EmulationCard.Seven;
                case CardFlags.Eight:
                    return EmulationCard.Eight;
                case CardFlags.Nine:
                    return EmulationCard.Nine;
                case CardFlags.Ten:
                    return EmulationCard.Ten;
                case CardFlags.Jack:
                    return EmulationCard.Jack;
                case CardFlags.Queen:
                    return EmulationCard.Queen;
                case CardFlags.King:
                    return EmulationCard.King;
                case CardFlags.Ace:
                    return EmulationCard.Ace;
                default:
                    throw new ArgumentOutOfRangeException(nameof(card));
            }
        }

        /// <summary>
        /// There is no None member to convert, so an unnamed value such as 0 throws rather than
        /// producing a score type.
        /// </summary>
        public static ArtificialScoreType ConvertArtificialResult(EmulationArtificialResult artificialResult)
        {
            switch (artificialResult)
            {
                case EmulationArtificialResult.Average:
                    return ArtificialScoreType.Average;
                case EmulationArtificialResult.AverageMinus:
                    return ArtificialScoreType.AverageMinus;
                case EmulationArtificialResult.AveragePlus:
                    return ArtificialScoreType.AveragePlus;
                default:
                    throw new ArgumentOutOfRangeException(nameof(artificialResult));
            }
        }

        /// <summary>
        /// Returns a nullable so that ArtificialScoreType.None can map to null, meaning no
        /// artificial result. Values outside the four listed still throw.
        /// </summary>
        public static EmulationArtificialResult? ConvertArtificialResult(ArtificialScoreType artificialResult)
        {
            switch (artificialResult)
            {
                case ArtificialScoreType.AverageMinus:
                    return EmulationArtificialResult.AverageMinus;
                case ArtificialScoreType.Average:
                    return EmulationArtificialResult.Average;
                case ArtificialScoreType.AveragePlus:
                    return EmulationArtificialResult.AveragePlus;
                case ArtificialScoreType.None:
                    return null;
                default:
                    throw new ArgumentOutOfRangeException(nameof(artificialResult));
            }
        }

        /// <summary>
        /// Unlike the other converters this one never throws: any value outside North to West, such
        /// as (EmulationDirection)4, yields B3I_Direction.Invalid.
        /// </summary>
        public static B3I_Direction ConvertDirection(EmulationDirection direction)
        {
            switch (direction)
            {
                case EmulationDirection.North:
                    return B3I_Direction.North;
                case EmulationDirection.East:
                    return B3I_Direction.East;
                case EmulationDirection.South:
                    return B3I_Direction.South;
                case EmulationDirection.West:
                    return B3I_Direction.West;
                default:
                    return B3I_Direction.Invalid;
            }
        }

        /// <summary>
        /// Same four seats as ConvertDirection, but into PlayerDirection. Here an unlisted value
        /// throws instead of yielding a fallback.
        /// </summary>
        public static PlayerDirection ConvertToDirection(EmulationDirection direction)
        {
            switch (direction)
            {
                case EmulationDirection.North:
                    return PlayerDirection.North;
                case EmulationDirection.East:
                    return PlayerDirection.East;
                case EmulationDirection.South:
                    return PlayerDirection.South;
                case EmulationDirection.West:
                    return PlayerDirection.West;
                default:
                    throw new ArgumentOutOfRangeException(nameof(direction));
            }
        }

        /// <summary>
        /// B3I_Direction.Invalid, which the EmulationDirection overload can return, throws here. An
        /// out-of-range direction sent through both overloads therefore fails on the way back. The
        /// exception carries no parameter name.
        /// </summary>
        public static EmulationDirection ConvertDirection(B3I_Direction direction)
        {
            switch (direction)
            {
                case B3I_Direction.North:
                    return EmulationDirection.North;
                case B3I_Direction.East:
                    return EmulationDirection.East;
                case B3I_Direction.South:
                    return EmulationDirection.South;
                case B3I_Direction.West:
                    return EmulationDirection.West;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Reverse of ConvertToDirection; any PlayerDirection other than the four seats throws,
        /// again without a parameter name.
        /// </summary>
        public static EmulationDirection ConvertDirection(PlayerDirection direction)
        {
            switch (direction)
            {
                case PlayerDirection.North:
                    return EmulationDirection.North;
                case PlayerDirection.East:
                    return EmulationDirection.East;
                case PlayerDirection.South:
                    return EmulationDirection.South;
                case PlayerDirection.West:
                    return EmulationDirection.West;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// One-to-one mapping of the three stakes; any unnamed EmulationStake value throws.
        /// </summary>
        public static ContractStake ConvertStake(EmulationStake stake)
        {
            switch (stake)
            {
                case EmulationStake.None:
                    return ContractStake.None;
                case EmulationStake.Doubled:
                    return ContractStake.Doubled;
                case EmulationStake.Redoubled:
                    return ContractStake.Redoubled;
                default:
                    throw new ArgumentOutOfRangeException(nameof(stake));
            }
        }

        /// <summary>
        /// Reverse of the overload above, with the same three-way mapping and a throw on anything
        /// else.
        /// </summary>
        public static EmulationStake ConvertStake(ContractStake stake)
        {
            switch (stake)
            {
                case ContractStake.None:
                    return EmulationStake.None;
                case ContractStake.Doubled:
                    return EmulationStake.Doubled;
                case ContractStake.Redoubled:
                    return EmulationStake.Redoubled;
                default:
                    throw new ArgumentOutOfRangeException(nameof(stake));
            }
        }

        /// <summary>
        /// Maps the four suits and NoTrump by name; unnamed values throw.
        /// </summary>
        public static Denomination ConvertDenomination(EmulationDenomination denomination)
        {
            switch (denomination)
            {
                case EmulationDenomination.Clubs:
                    return Denomination.Clubs;
                case EmulationDenomination.Diamonds:
                    return Denomination.Diamonds;
                case EmulationDenomination.Hearts:
                    return Denomination.Hearts;
                case EmulationDenomination.Spades:
                    return Denomination.Spades;
                case EmulationDenomination.NoTrump:
                    return Denomination.NoTrump;
                default:
                    throw new ArgumentOutOfRangeException(nameof(denomination));
            }
        }

        /// <summary>
        /// Reverse denomination mapping; any Denomination outside the five listed throws.
        /// </summary>
        public static EmulationDenomination ConvertDenomination(Denomination denomination)
        {
            switch (denomination)
            {
                case Denomination.Clubs:
                    return EmulationDenomination.Clubs;
                case Denomination.Diamonds:
                    return EmulationDenomination.Diamonds;
                case Denomination.Hearts:
                    return EmulationDenomination.Hearts;
                case Denomination.Spades:
                    return EmulationDenomination.Spades;
                case Denomination.NoTrump:
                    return EmulationDenomination.NoTrump;
                default:
                    throw new ArgumentOutOfRangeException(nameof(denomination));
            }
        }

        /// <summary>
        /// Suit has no NoTrump case here, so passing EmulationDenomination.NoTrump throws. Only the
        /// four suit denominations convert.
        /// </summary>
        public static Suit ConvertSuit(EmulationDenomination suit)
        {
            switch (suit)
            {
                case EmulationDenomination.Clubs:
                    return Suit.Clubs;
                case EmulationDenomination.Diamonds:
                    return Suit.Diamonds;
                case EmulationDenomination.Hearts:
                    return Suit.Hearts;
                case EmulationDenomination.Spades:
                    return Suit.Spades;
                default:
                    throw new ArgumentOutOfRangeException(nameof(suit));
            }
        }

        /// <summary>
        /// Maps each of the four suits to the denomination with the same name, so the result is
        /// never NoTrump.
        /// </summary>
        public static EmulationDenomination ConvertSuit(Suit suit)
        {
            switch (suit)
            {
                case Suit.Clubs:
                    return EmulationDenomination.Clubs;
                case Suit.Diamonds:
                    return EmulationDenomination.Diamonds;
                case Suit.Hearts:
                    return EmulationDenomination.Hearts;
                case Suit.Spades:
                    return EmulationDenomination.Spades;
                default:
                    throw new ArgumentOutOfRangeException(nameof(suit));
            }
        }

        /// <summary>
        /// Zero tricks maps to ContractTricksMade.Pass rather than to a numeric zero, and
        /// IntermediateResult passes through by name. An unnamed value such as (EmulationTricks)14
        /// throws.
        /// </summary>
        public static ContractTricksMade ConvertTricks(EmulationTricks tricks)
        {
            switch (tricks)
            {
                case EmulationTricks.IntermediateResult:
                    return ContractTricksMade.IntermediateResult;
                case EmulationTricks.Zero:
                    return ContractTricksMade.Pass;
                case EmulationTricks.One:
                    return ContractTricksMade.One;
                case EmulationTricks.Two:
                    return ContractTricksMade.Two;
                case EmulationTricks.Three:
                    return ContractTricksMade.Three;
                case EmulationTricks.Four:
                    return ContractTricksMade.Four;
                case EmulationTricks.Five:
                    return ContractTricksMade.Five;
                case EmulationTricks.Six:
                    return ContractTricksMade.Six;
                case EmulationTricks.Seven:
                    return ContractTricksMade.Seven;
                case EmulationTricks.Eight:
                    return ContractTricksMade.Eight;
                case EmulationTricks.Nine:
                    return ContractTricksMade.Nine;
                case EmulationTricks.Ten:
                    return ContractTricksMade.Ten;
                case EmulationTricks.Eleven:
                    return ContractTricksMade.Eleven;
                case EmulationTricks.Twelve:
                    return ContractTricksMade.Twelve;
                case EmulationTricks.Thirteen:
                    return ContractTricksMade.Thirteen;
                default:
                    throw new ArgumentOutOfRangeException(nameof(tricks));
            }
        }

        /// <summary>
        /// Reverse mapping: Pass comes back as Zero and IntermediateResult as 15, so the two
        /// overloads round-trip every named value.
        /// </summary>
        public static EmulationTricks ConvertTricks(ContractTricksMade tricks)
        {
            switch (tricks)
            {
                case ContractTricksMade.IntermediateResult:
                    return EmulationTricks.IntermediateResult;
                case ContractTricksMade.Pass:
                    return EmulationTricks.Zero;
                case ContractTricksMade.One:
                    return EmulationTricks.One;
                case ContractTricksMade.Two:
                    return EmulationTricks.Two;
                case ContractTricksMade.Three:
                    return EmulationTricks.Three;
                case ContractTricksMade.Four:
                    return EmulationTricks.Four;
                case ContractTricksMade.Five:
                    return EmulationTricks.Five;
                case ContractTricksMade.Six:
                    return EmulationTricks.Six;
                case ContractTricksMade.Seven:
                    return EmulationTricks.Seven;
                case ContractTricksMade.Eight:
                    return EmulationTricks.Eight;
                case ContractTricksMade.Nine:
                    return EmulationTricks.Nine;
                case ContractTricksMade.Ten:
                    return EmulationTricks.Ten;
                case ContractTricksMade.Eleven:
                    return EmulationTricks.Eleven;
                case ContractTricksMade.Twelve:
                    return EmulationTricks.Twelve;
                case ContractTricksMade.Thirteen:
                    return EmulationTricks.Thirteen;
                default:
                    throw new ArgumentOutOfRangeException(nameof(tricks));
            }
        }

        /// <summary>
        /// Takes a plain int: 0 gives NotSet, 1 to 7 give the levels, and anything else, e.g. 8 or
        /// -1, throws. ContractLevel.Pass and NotPlayed are never produced here.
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
        /// Covers more than ConvertLevel produces: Pass and NotPlayed also map to their
        /// B3I_ContractLevel names, alongside NotSet and the seven levels.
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
        /// Artificial scores are expressed as B3I_ContractLevel members. ArtificialScoreType.None
        /// is not listed and throws, unlike the nullable converter above.
        /// </summary>
        public static B3I_ContractLevel ConvertBBIArtifialScoreType(ArtificialScoreType artificialScoreType)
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
        /// First byte of every request header. EmulationResponse declares the same 0x01 separately
        /// and ORs it into its ResponseByte.
        /// </summary>
        public static byte ProtocolNumber => 0x01;

        public abstract byte[] GetBytes();

        /// <summary>
        /// Builds a new two-byte array on each call. The second byte is read from the virtual
        /// EmulatedType, so each subclass puts its own message type there; CallTD, for example,
        /// yields ProtocolNumber and then (byte)EventQueueItemType.CallTD.
        /// </summary>
        public byte[] GetHeader()
        {
            return new[] { ProtocolNumber, (byte)EmulatedType };
        }

        public abstract EventQueueItemType EmulatedType { get; }

        #endregion
    }
}
