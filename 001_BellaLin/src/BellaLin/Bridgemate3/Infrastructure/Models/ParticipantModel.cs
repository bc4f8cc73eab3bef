using BellaLin.Bridge.Net5.Interfaces;
// ScoreCalculation/ needs a scoring engine that no part holds, so it and the calculated results stay out of the build.
#if SCORE_CALCULATION
using BellaLin.Bridgemate3.Infrastructure.ScoreCalculation;
#endif
using BellaLin.Framework.Net5.Extensions;
using BM3Infrastructure.Enums;
using System;
using System.Collections.Generic;
using System.Linq;
using BellaLin.Framework.Ranking;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// Domain object for the result for one Participant in a competition/session
    /// </summary>
    public class ParticipantModel : Model, IRankable<decimal>, IEquatable<ParticipantModel>
    {
        private string? _pairName;

        /// <summary>
        /// Creates a new instance of <see cref="ParticipantModel"/> with the supplied scope and scoring side
        /// </summary>
        /// <param name="sectionLetters">The section to which the Participant is to be assigned</param>
        /// <param name="participantNumber">The Participant number of the Participant</param>
        /// <param name="scoringSide">The scoring side for the Participant</param>
        public ParticipantModel(
            string sectionLetters, int participantNumber, B3I_ScoringSide scoringSide)
        {
            SectionLetterId = sectionLetters;
            ParticipantNumber = participantNumber;
            ScoringSide = scoringSide;
#if SCORE_CALCULATION
            CalculatedResults = new List<DomainCalculatableBoardResult>();
#endif
        }

        /// <summary>
        /// The section letter for the Participant
        /// </summary>
        public string SectionLetterId { get; protected set; }

        /// <summary>
        /// The Participant number
        /// </summary>
        public int ParticipantNumber { get; protected set; }

        /// <summary>
        /// The side that scores for the Participant
        /// </summary>
        public B3I_ScoringSide ScoringSide { get; protected set; }

        /// <summary>
        /// True if <see cref="ScoringSide"/> is one of EW or NS
        /// </summary>
        public bool HasFixedDirection
        {
            get
            {
                return ScoringSide == B3I_ScoringSide.NorthSouth || ScoringSide == B3I_ScoringSide.EastWest;
            }
        }

        /// <summary>
        /// The North or East player
        /// </summary>
        public PlayerModel? NorthOrEastPlayer { get; set; }

        /// <summary>
        /// The South or West player
        /// </summary>
        public PlayerModel? SouthOrWestPlayer { get; set; }

        /// <summary>
        /// Get the player matching with the <see cref="PlayerInPairDirection"/>
        /// </summary>
        /// <param name="pipd">The direction of the player in the pair</param>
        /// <returns>The player if one match is found or NULL</returns>
        public PlayerModel? GetPlayerByDirection(PlayerInPairDirection pipd)
        {
            if (pipd == PlayerInPairDirection.NorthOrEast)
            {
                return NorthOrEastPlayer;
            }
            else if (pipd == PlayerInPairDirection.SouthOrWest)
            {
                return SouthOrWestPlayer;
            }
            // PlayerInPairDirection.NotSet, and any other value, gives null rather than
            // either player.
            return null;
        }

        /// <summary>
        /// The Match Score for the Participant
        /// </summary>
        public decimal MatchScore { get; set; }

        /// <summary>
        /// This is the gameplay score for the Participant
        /// </summary>
        public decimal TotalMatchScore { get { return MatchScore; } }

        /// <summary>
        /// The type of scoring for this Participant
        /// </summary>
        public ScoringTypes ScoringType { get; set; }

        /// <summary>
        /// True if the Participant has the same rank as another Participant
        /// </summary>
        public bool HasSharedRank { get; set; }

#if SCORE_CALCULATION
        /// <summary>
        /// The scores from the competition/session
        /// </summary>
        public List<DomainCalculatableBoardResult> CalculatedResults { get; set; }
#endif

        /// <summary>
        /// Získání jména nebo nastavení jména sdíleného páru ve složení Sever/Jih nebo Východ/Západ
        /// </summary>
        public string? Pairname
        {
            get
            {
                // The name is built from the players only while no name is cached. After the first
                // non-empty build it is kept, so later changes to either player are not reflected
                // until Pairname is set to null or empty.
                if (_pairName.IsNullOrEmpty())
                {
                    string northOrEastName = NorthOrEastPlayer?.CompositeName() ?? "";
                    string southOrWestName = SouthOrWestPlayer?.CompositeName() ?? "";
                    // The separator is added only when there is a north or east name, so a lone
                    // south or west player gives just that name. A lone north or east player gives
                    // a trailing " & ".
                    _pairName = northOrEastName + (northOrEastName.IsNullOrWhiteSpace() ? "" : " & ")
                        + southOrWestName;
                }
                return _pairName;
            }
            set
            {
                _pairName = value;
            }
        }

        /// <summary>
        /// Get the key that conveys section, table, round, and direction.  The key will be unique across all
        /// classes derived from Model.  Derived classes are not permitted to override the <see cref="Key"/>
        /// property.
        /// </summary>
        public override object Key
        {
            // This tuple matches the fields used by Equals and GetHashCode, so Key, equality and
            // hashing all treat section, number and side as the identity.
            get { return (SectionLetterId, ParticipantNumber, ScoringSide); }
        }

        /// <summary>
        /// The overall sort order number that will work for most group/cluster/subgroup scenarios
        /// </summary>
        public int NumberSortOrder
        {
            get
            {
                // Sort order is the section letters as a base-26 style number scaled by 1000, plus
                // the participant number. Participant numbers of 1000 or more spill into the next
                // section's range.
                int result = 0;
                int weight = 1000;
                foreach (char ch in SectionLetterId.Reverse())
                {
                    // Each section character is weighted by a power of 26 times 1000, so the
                    // section dominates and the participant number only orders within a section.
                    // For section "A" and participant 7, 65 * 1000 + 7 = 65007. Two or more
                    // letters can overflow int with no error.
                    result += ch * weight;
                    weight *= 26;
                }
                result += ParticipantNumber;
                return result;
            }
        }

        #region IRankable<decimal>
        /// <summary>
        /// Flag that shows that this score entry has the same rank as another
        /// </summary>
        bool IRankable<decimal>.HasSharedRank
        {
            get { return HasSharedRank; }
            set { HasSharedRank = value; }
        }

        /// <summary>
        /// Flag that shows that this score entry has the same rank as another in the current
        /// RankableSubgroup (not necessarily in the active group).
        /// </summary>
        bool IRankable<decimal>.HasSharedRankInSubGroup { get; set; }

        /// <summary>
        /// The rank for this entry
        /// </summary>
        int IRankable<decimal>.Rank { get => Rank; set => Rank = value; }

        /// <summary>
        /// Number assigned to each grouping as defined in the
        /// <see cref="BellaLin.Framework.Ranking.RankingEngine"/>
        /// </summary>
        int IRankable<decimal>.SubGroupNumber { get; set; }

        /// <summary>
        /// Another subgroup, typically used for placing ties at the same rank but in submitted order.
        /// </summary>
        int IRankable<decimal>.RankInSubGroup { get; set; }

        /// <summary>
        /// A way to add a 'tie-breaker' in an unusual group for this controller
        /// (such as should interleave columns of a group)
        /// </summary>
        string? IRankable<decimal>.CustomSort { get; set; }

        /// <summary>
        /// Unique id for a particular rankable instance
        /// </summary>
        string IRankable<decimal>.Identifier { get => $"{SectionLetterId}-{ParticipantNumber}-{ScoringSide}"; }

        /// <summary>
        /// The rankable property that this controller uses for ranking.
        /// </summary>
        decimal IRankable<decimal>.RankableProperty { get => TotalMatchScore; set => MatchScore = value; }
        #endregion

        public override int GetHashCode()
        {
            // The hash combines the same three fields that Equals compares, so equal participants
            // always hash alike.
            int result = ParticipantNumber * 1000;
            result += SectionLetterId.GetHashCode();
            result += (int)ScoringSide;
            return result;
        }

        public override bool Equals(object? obj)
        {
            ParticipantModel? pm = obj as ParticipantModel;
            if (pm == null)
            {
                return false;
            }
            return Equals(pm);
        }

        /// <summary>
        /// Test two objects for equality.
        /// </summary>
        /// <param name="other">The other object to test.</param>
        /// <returns>Flag that indicates whether the two (sub)ClassScoreEntrys are equal.</returns>
        public bool Equals(ParticipantModel? other)
        {
            if (other == null)
            {
                // Inside an instance method this is never null, so a null argument always compares
                // unequal.
                return this == null;
            }

            return ParticipantNumber == other.ParticipantNumber
                && SectionLetterId == other.SectionLetterId
                && ScoringSide == other.ScoringSide;
        }

        /// <summary>
        /// Creates a clone of this model
        /// </summary>
        /// <returns>The cloned instance</returns>
        public ParticipantModel Clone()
        {
            // MemberwiseClone shares the player references, so the clone and the original hold the
            // same PlayerModel objects. Only the result list gets fresh copies.
            ParticipantModel newOne = (ParticipantModel)MemberwiseClone();
#if SCORE_CALCULATION
            // The results are cloned one by one so that changes made to the clone's scores do not
            // reach the original.
            newOne.CalculatedResults = CalculatedResults.Select(r => r.Clone()).ToList();
#endif
            return newOne;
        }

        /// <summary>
        /// Definiční řetězec pro identifikaci instance
        /// </summary>
        /// <returns>Informace o osobě a skóre</returns>
        public override string ToString()
        {
            return Key.ToString()!;
        }
    }
}
