using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Properties;
using BellaLin.Framework.Net5.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// One table's seating for one round of a section at a given moment; pair fields are used for
    /// pair games and the four seat fields for individual games.
    /// </summary>
    public class MovementModel : ParentModel<ParticipationModel>
    {
        public const int NoParticipant = 0;

        /// <summary>
        /// Gets a copy of an empty movement, to be used as a placeholder.
        /// </summary>
        /// <returns></returns>
        public static MovementModel Empty()
        {
            return new MovementModel();

        }

        public MovementModel(string sectionLetters, int tableNumber, int roundNumber, B3I_Moment moment = B3I_Moment.DuringPlay)
            : this()
        {
            SectionLetterId = sectionLetters;
            TableNumberId = tableNumber;
            RoundId = roundNumber;
            Moment = moment;
        }

        public MovementModel()
        {
            this.Participations = new ParticipationsListModel();
        }

        private string _sectionLetterId;
        public string SectionLetterId
        {
            get { return _sectionLetterId; }
            set { _sectionLetterId = value; }
        }

        private int _tableNumberId;
        public int TableNumberId
        {
            get { return _tableNumberId; }
            set { _tableNumberId = value; }
        }

        private int _roundId;
        public int RoundId
        {
            get { return _roundId; }
            set { _roundId = value; }
        }

        /*
         * Quote from Bridgemate II technical manual:
         * A TMNF will have a movement for the 'session' and one for the 'Round'. The round movement
         * is almost never needed and is overwritten as soon as a round scoring is done. If for
         * instance you have a player who does not show up in round 3 and the same situation occurs
         * the next day then last time the session movement is used. This changed in A4 (?)software
         * where you now can have multiple round movements as well.
         */
        private B3I_Moment _moment;
        public B3I_Moment Moment
        {
            get { return _moment; }
            set { _moment = value; }
        }

        private int _pairNorthSouth;
        public int PairNorthSouth
        {
            get { return _pairNorthSouth; }
            set { _pairNorthSouth = value; }
        }

        private int _pairEastWest;
        public int PairEastWest
        {
            get { return _pairEastWest; }
            set { _pairEastWest = value; }
        }

        private int? _north;
        public int? North
        {
            get { return _north; }
            // Zero is stored as null so that an unset seat and a seat explicitly set to zero look
            // the same to HasValue checks and IsIndividual.
            set { _north = value == 0 ? null : value; }
        }

        private int? _south;
        public int? South
        {
            get { return _south; }
            set { _south = value == 0 ? null : value; }
        }

        private int? _east;
        public int? East
        {
            get { return _east; }
            set { _east = value == 0 ? null : value; }
        }

        private int? _west;
        public int? West
        {
            get { return _west; }
            set { _west = value == 0 ? null : value; }
        }

        private int _teamNS;
        public int TeamNS
        {
            get { return _teamNS; }
            set { _teamNS = value; }
        }

        private int _teamEW;
        public int TeamEW
        {
            get { return _teamEW; }
            set { _teamEW = value; }
        }

        /*
         * Quote from Bridgemate II technical manual:
         * If the movement is a teams movement, then where normally the 'Sees also section,
         * Sees also table, Sees also round' would be, it is replaced with 'Opponent Section',
         * TableNumberId Table opponents team sits at' and 'Round Opponent Team sits at'.
         */
        private string _teamOpponentSection;
        public string TeamOpponentSection
        {
            get { return _teamOpponentSection; }
            set { _teamOpponentSection = value; }
        }

        private int? _teamOpponentTable;
        public int? TeamOpponentTable
        {
            get { return _teamOpponentTable; }
            set { _teamOpponentTable = value; }
        }

        private int? _teamOpponentRound;
        public int? TeamOpponentRound
        {
            get { return _teamOpponentRound; }
            set { _teamOpponentRound = value; }
        }

        public bool IsEmpty
        {
            // Only North and East are checked, so a movement with just South or West filled in
            // still counts as empty.
            get { return this.PairNorthSouth == default(int) && !this.North.HasValue && this.PairEastWest == default(int) && !this.East.HasValue; }
        }

        public bool IsSitOut
        {
            get
            {
                // Exactly one of the two pair numbers is positive, e.g. 5 against 0; both zero is
                // empty, not a sit-out.
                return (this.PairNorthSouth == default(int) && this.PairEastWest > default(int))
                    || (this.PairNorthSouth > default(int) && this.PairEastWest == default(int));
            }
        }

        /// <summary>
        /// The Ghostmovement allows the table manager to remote control a table on another Bridgemate pro. This works best if the tables have the same boardnumbers.
        /// </summary>
        public bool IsGhostMovement
        {
            // Table 3501 itself is not a ghost here, while RoundModel.IsGhostRound does count
            // 3501; keep both in mind when changing either threshold.
            get { return this.TableNumberId > BridgeTableModel.GhostTableThreshold; }
        }

        public ParticipationsListModel Participations { get; set; }
        public override object Key
        {
            // Moment is part of the key, so the same table and round can hold one movement per
            // moment side by side.
            get { return (this.SectionLetterId, this.TableNumberId, this.RoundId, this.Moment); }
        }

        public ParticipationModel GetParticipationByDirection(B3I_Direction direction)
        {
            // SingleOrDefault throws if two participations share a direction;
            // AddOrUpdateParticipation keeps one per position.
            return this.Participations.SingleOrDefault(p => p.Position == direction);
        }

        public List<(int number, B3I_Direction direction)> GetAllParticipants()
        {
            // In individual movements an empty seat is listed as NoParticipant.
            if (this.IsIndividual())
            {
                return new[]
                    {
                        (this.North ?? NoParticipant, B3I_Direction.North),
                        (this.East ?? NoParticipant, B3I_Direction.East),
                        (this.South ?? NoParticipant, B3I_Direction.South),
                        (this.West ?? NoParticipant, B3I_Direction.West),
                    }
                    .ToList();
            }
            // In pair games the whole pair is reported under North for NS and East for EW.
            return new[]
                    {
                        (this.PairNorthSouth, B3I_Direction.North),
                        (this.PairEastWest, B3I_Direction.East),
                    }
                    .ToList();

        }

        /// <summary>
        /// Gets the pair names to be displayed on devices that show names when there is otherwise no room for it.
        /// </summary>
        /// <returns>A tuple with the north/south names and east/west names.</returns>
        public (string northSouth, string eastWest) GetPairNames()
        {
            var northName = this.GetParticipationByDirection(B3I_Direction.North)?.Player?.CompositeName() ?? "";
            var southName = this.GetParticipationByDirection(B3I_Direction.South)?.Player?.CompositeName() ?? "";
            var eastName = this.GetParticipationByDirection(B3I_Direction.East)?.Player?.CompositeName() ?? "";
            var westName = this.GetParticipationByDirection(B3I_Direction.West)?.Player?.CompositeName() ?? "";
            // If only one name of a pair is known, the result still carries the separator, e.g.
            // "Smith & ".
            var northSouth = northName.IsNullOrWhiteSpace() && southName.IsNullOrWhiteSpace()
                ? ""
                : northName + " & " + southName;
            var eastWest = eastName.IsNullOrWhiteSpace() && westName.IsNullOrWhiteSpace()
                ? ""
                : eastName + " & " + westName;
            return (northSouth, eastWest);
        }

        public AddOrUpdateResult AddOrUpdateParticipation(ParticipationModel participation)
        {
            if (participation == null)
            {
                throw new ArgumentNullException(nameof(participation));
            }

            // Zero or missing ids on the participation count as wildcards and are filled in by
            // GraftIds when it is added.
            if (!this.CanChildBeAdded(participation))
            {
                throw new ArgumentException(@"The participation does not belong to this movement");
            }

            var existingParticipation = this.Participations.FirstOrDefault(p => p.Position == participation.Position);
            if (existingParticipation == null)
            {
                this.GraftIds(participation);
                this.Participations.Add(participation);
                return AddOrUpdateResult.Added;
            }
            // An existing participation at the same position keeps its own object and ids; only
            // the player number is copied over.
            existingParticipation.PlayerNumberId = participation.PlayerNumberId;
            return AddOrUpdateResult.Updated;
        }

        #region Child adding logic

        public override bool CanChildBeAdded(ParticipationModel child)
        {
            return child != null &&
                   (child.SectionLetterId == this.SectionLetterId || string.IsNullOrEmpty(child.SectionLetterId)) &&
                   (child.TableNumberId == this.TableNumberId || child.TableNumberId < 1) &&
                   (child.RoundId == this.RoundId || child.RoundId < 1);
        }

        #endregion Child adding logic

        /// <summary>
        /// Update the ID's if not provided.
        /// </summary>
        /// <param name="participation"></param>
        private void GraftIds(ParticipationModel participation)
        {
            participation.SectionLetterId = this.SectionLetterId;
            participation.TableNumberId = this.TableNumberId;
            participation.RoundId = this.RoundId;
        }

        public override string ToString()
        {
            // A zero NS pair means an individual game, or an empty table when North is also unset.
            if (this.PairNorthSouth == default(int))
            {
                if (!this.North.HasValue)
                {
                    return "(empty)";
                }
                return $"T{this.SectionLetterId}{this.TableNumberId},R{this.RoundId}: {this.North},{this.South} - {this.East},{this.West}";
            }
            return $"T{this.SectionLetterId}{this.TableNumberId},R{this.RoundId}: {this.PairNorthSouth}-{this.PairEastWest}";
        }

        public bool IsIndividual()
        {
            return this.North > 0 || this.East > 0 || this.South > 0 || this.West > 0;
        }
    }
}
