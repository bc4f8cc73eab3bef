/*
 * Extension methods that map bridge seats, result codes, contract levels and scoring types to
 * related values. The direction helpers work together: ToScoringSide picks the pair for a seat,
 * ToPlayerInPairDirection picks the player within that pair, and Opposite, Next and Previous move
 * around the table in clockwise order N, E, S, W. The scoring-type checks overlap: an IMP3 Butler
 * type is true for both IsButlerImpScoringMethod and Has3ImpAveragePlusMinus.
 */
using BellaLin.Bridge.Net5.Interfaces;
using BM3Infrastructure.Enums;
using System;

namespace BellaLin.Bridgemate3.Infrastructure.Extensions
{
    public static class EnumExtensions
    {
        /// <summary>
        /// Returns North 1, South 2, East 3 and West 4, and 0 for any other value, so North–South
        /// seats take 1–2 and East–West seats take 3–4; for example, East returns 3.
        /// </summary>
        public static int ToPairRelatedPosition(this B3I_Direction direction)
        {
            switch (direction)
            {
                case B3I_Direction.North:
                    return 1;
                case B3I_Direction.South:
                    return 2;
                case B3I_Direction.East:
                    return 3;
                case B3I_Direction.West:
                    return 4;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Only Executed, NotUpdated and NotImplemented count as success; any other ResultCode
        /// value reports an error, so NotImplemented returns false and is not treated as a failure.
        /// </summary>
        public static bool HasError(this ResultCode resultcode)
        {
            return resultcode != ResultCode.Executed && resultcode != ResultCode.NotUpdated && resultcode != ResultCode.NotImplemented;
        }


        /// <summary>
        /// Maps an app-internal direction to the correct PlayerInPairDirection
        /// </summary>
        public static PlayerInPairDirection ToPlayerInPairDirection(this B3I_Direction direction)
        {
            // North and East map to PlayerA, while South and West map to PlayerB. In clockwise
            // order N, E, S, W, each pair's PlayerA therefore comes first, and any other value
            // gives NotSet.
            switch (direction)
            {
                case B3I_Direction.North:
                    return PlayerInPairDirection.PlayerA;
                case B3I_Direction.East:
                    return PlayerInPairDirection.PlayerA;
                case B3I_Direction.South:
                    return PlayerInPairDirection.PlayerB;
                case B3I_Direction.West:
                    return PlayerInPairDirection.PlayerB;
                default:
                    return PlayerInPairDirection.NotSet;
            }
        }

        /// <summary>
        /// Partners share a side: North and South give NorthSouth, East and West give EastWest, and
        /// an unset direction gives NotSetOrDefault instead of throwing.
        /// </summary>
        public static B3I_ScoringSide ToScoringSide(this B3I_Direction direction)
        {
            switch (direction)
            {
                case B3I_Direction.North:
                case B3I_Direction.South:
                    return B3I_ScoringSide.NorthSouth;
                case B3I_Direction.East:
                case B3I_Direction.West:
                    return B3I_ScoringSide.EastWest;
                default:
                    return B3I_ScoringSide.NotSetOrDefault;
            }
        }

        /// <summary>
        /// Returns the partner seat. Unlike Next and Previous, an unset direction does not throw
        /// here but gives NotSetOrDefault.
        /// </summary>
        public static B3I_Direction Opposite(this B3I_Direction direction)
        {
            switch (direction)
            {
                case B3I_Direction.North: return B3I_Direction.South;
                case B3I_Direction.South: return B3I_Direction.North;
                case B3I_Direction.West: return B3I_Direction.East;
                case B3I_Direction.East: return B3I_Direction.West;
                default: return B3I_Direction.NotSetOrDefault;
            }
        }

        /// <summary>
        /// Moves one seat clockwise, N→E→S→W→N. Any value other than the four seats, including
        /// NotSetOrDefault, throws ArgumentOutOfRangeException.
        /// </summary>
        public static B3I_Direction Next(this B3I_Direction direction)
        {
            switch (direction)
            {
                case B3I_Direction.North: return B3I_Direction.East;
                case B3I_Direction.South: return B3I_Direction.West;
                case B3I_Direction.East: return B3I_Direction.South;
                case B3I_Direction.West: return B3I_Direction.North;
                default: throw new ArgumentOutOfRangeException(nameof(direction));
            }
        }

        /// <summary>
        /// Undoes Next for each of the four seats: Next(South) is West, and Previous(West) is South
        /// again. Any other value throws, as in Next.
        /// </summary>
        public static B3I_Direction Previous(this B3I_Direction direction)
        {
            switch (direction)
            {
                case B3I_Direction.North: return B3I_Direction.West;
                case B3I_Direction.South: return B3I_Direction.East;
                case B3I_Direction.East: return B3I_Direction.North;
                case B3I_Direction.West: return B3I_Direction.South;
                default: throw new ArgumentOutOfRangeException(nameof(direction));
            }
        }

        /// <summary>
        /// Only the three average levels count as artificial results; every other contract level,
        /// including real bids, falls through to false.
        /// </summary>
        public static bool IsArtificialResult(this B3I_ContractLevel contractLevel)
        {
            switch (contractLevel)
            {
                case B3I_ContractLevel.AverageMinus:
                case B3I_ContractLevel.AveragePlus:
                case B3I_ContractLevel.Average:
                    return true;
            }

            return false;
        }

        /// <summary>
        /// True only for the six IMP2 and IMP3 variants; the cross-IMP types and TeamIMP return
        /// false. This is the same set that ToButlerDateScoreType maps to a value other than
        /// NotSet.
        /// </summary>
        public static bool IsButlerImpScoringMethod(this ScoringTypes scoringType)
        {
            return scoringType == ScoringTypes.IMP2_Weighted
                   || scoringType == ScoringTypes.IMP2_10Percent
                   || scoringType == ScoringTypes.IMP2_NoCorrection
                   || scoringType == ScoringTypes.IMP3_Weighted || scoringType == ScoringTypes.IMP3_10Percent ||
                   scoringType == ScoringTypes.IMP3_NoCorrection;

        }

        /// <summary>
        /// True for the IMP3 Butler variants, both XIMP3 types and TeamIMP; every IMP2 and XIMP2
        /// type returns false.
        /// </summary>
        public static bool Has3ImpAveragePlusMinus(this ScoringTypes scoringType)
        {
            return scoringType == ScoringTypes.IMP3_Weighted
                   || scoringType == ScoringTypes.IMP3_10Percent
                   || scoringType == ScoringTypes.IMP3_NoCorrection
                   || scoringType == ScoringTypes.XIMP3_Average
                   || scoringType == ScoringTypes.XIMP3_Total
                   || scoringType == ScoringTypes.TeamIMP;

        }

        /// <summary>
        /// True only for the four XIMP types, the 2 and 3 variants in both Total and Average form.
        /// </summary>
        public static bool IsCrossImpScoringMethod(this ScoringTypes scoringType)
        {
            return scoringType == ScoringTypes.XIMP2_Total || scoringType == ScoringTypes.XIMP2_Average ||
                   scoringType == ScoringTypes.XIMP3_Total || scoringType == ScoringTypes.XIMP3_Average;
        }

        /// <summary>
        /// Each correction method maps both its IMP2 and its IMP3 variant to one calculation type;
        /// for example, IMP3_10Percent gives OmitWeighted10Percent. Every type that is not a Butler
        /// IMP type gives NotSet.
        /// </summary>
        public static ButlerDateScoreCalculationType ToButlerDateScoreType(this ScoringTypes scoringType)
        {
            switch (scoringType)
            {
                case ScoringTypes.IMP2_Weighted:
                case ScoringTypes.IMP3_Weighted:
                    return ButlerDateScoreCalculationType.Weighted;
                case ScoringTypes.IMP2_10Percent:
                case ScoringTypes.IMP3_10Percent:
                    return ButlerDateScoreCalculationType.OmitWeighted10Percent;
                case ScoringTypes.IMP2_NoCorrection:
                case ScoringTypes.IMP3_NoCorrection:
                    return ButlerDateScoreCalculationType.NoCorrrection;

                default:
                    return ButlerDateScoreCalculationType.NotSet;
            }
        }
    }
}
