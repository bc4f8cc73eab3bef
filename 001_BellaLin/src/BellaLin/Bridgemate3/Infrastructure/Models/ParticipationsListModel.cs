/*
 * Holds a list of seat participations, filters it by any mix of section, table, round and
 * direction, and builds later-round seats from the movement. ExpandParticipations takes each
 * player number found in the lowest-round participations and looks up the movement row for that
 * seat to find the player's pair number. It then adds a participation for every later round in the
 * same section where that pair is placed. The winners setting decides whether a pair is followed
 * onto either side of a table or only onto its own side. The result is the input participations
 * plus the new ones, ordered by round and then table, or an empty list if anything fails.
 */
using BellaLin.Framework.Net5.Extensions;
using BM3Infrastructure.Enums;
using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// Collection of <see cref="ParticipationModel"/> objects
    /// </summary>
    public class ParticipationsListModel : ModelList<ParticipationModel>
    {
        /// <summary>
        /// Default constructor building an empty list
        /// </summary>
        public ParticipationsListModel()
        {
        }

        /// <summary>
        /// Constructor that builds the list from the supplied <see cref="ParticipationModel"/> results
        /// </summary>
        /// <param name="participations">The objects to include in the list</param>
        public ParticipationsListModel(IEnumerable<ParticipationModel> participations) : base(participations)
        {
        }

        /// <summary>
        /// Get any <see cref="ParticipationModel"/> objects that match the supplied criteria
        /// </summary>
        /// <param name="sectionLetter">The optional section to match</param>
        /// <param name="tableNumber">The optional table number to match</param>
        /// <param name="roundNumber">The optional round number to match</param>
        /// <param name="direction">The optional position to match</param>
        /// <returns></returns>
        public IEnumerable<ParticipationModel> GetParticipations(string? sectionLetter = null,
            int? tableNumber = null, int? roundNumber = null, B3I_Direction? direction = null)
        {
            // The filter runs lazily each time the result is enumerated, so it sees the list as it
            // stands at that moment. A null criterion is skipped, so calling with no arguments
            // yields every item.
            return this.Where (p =>
            {
                // The section match is an exact, case-sensitive string comparison.
                if (sectionLetter != null && p.SectionLetterId != sectionLetter) { return false; }
                // A nullable int compared with an int compares by value once a table number is
                // given, and round and direction below work the same way.
                if (tableNumber != null && p.TableNumberId != tableNumber) { return false; }
                if (roundNumber != null && p.RoundId != roundNumber) { return false; }
                if (direction != null && p.Position != direction) { return false; }
                return true;
            });
        }

        /// <summary>
        /// Expand the participation list using the default player numbers who are already seated in the session.
        /// </summary>
        /// <param name="winners">The number of winners for this event</param>
        /// <param name="movements">The session movement</param>
        /// <param name="lowestRoundParticipations">The participations for the lowest round in the session</param>
        /// <returns>The participations to be used for play</returns>
        public static List<ParticipationModel> ExpandParticipations(WinnersType winners, IEnumerable<MovementModel> movements,
            IEnumerable<ParticipationModel> lowestRoundParticipations)
        {
            try
            {
                // Movements are keyed by seat so that each participation's movement row can be
                // found directly. Two movements with the same section, table and round make
                // ToDictionary throw, which lands in the catch and gives an empty result.
                Dictionary<(string, int, int), MovementModel> movDict = Enumerable.ToDictionary(movements,
                m => (m.SectionLetterId, m.TableNumberId, m.RoundId));

                // Blank player numbers are dropped, and each player number is kept once, from its
                // earliest round, so a player seen at several seats starts only one expansion. If
                // two entries for that number share the earliest round, MinBy keeps the first one.
                List<ParticipationModel> defaultPlayerParticipations = lowestRoundParticipations
                    .Where(p => !p.PlayerNumberId.IsNullOrEmpty())
                    .GroupBy(p => p.PlayerNumberId)
                    .ToList()
                    .Select(gr => gr.MinBy(grp => grp.RoundId)!)
                    .ToList();
                List<ParticipationModel> newList = new ();
                foreach (ParticipationModel participationModel in defaultPlayerParticipations)
                {
                    // SafeGet gives null when no movement row matches the seat, which is handled
                    // just below.
                    MovementModel? movement = movDict.SafeGet((participationModel.SectionLetterId,
                        participationModel.TableNumberId, participationModel.RoundId));
                    if (movement == null)
                    {
                        CompositeErrorLogger.Warn($"No movement found for the participation {participationModel}");
                        continue;
                    }

                    int pairNumber = 0;
                    // The seat's side picks which pair column of the movement row this player
                    // belongs to. For example, North at a table whose row has PairNorthSouth 3
                    // gives pair 3.
                    if (participationModel.Position == B3I_Direction.North || participationModel.Position == B3I_Direction.South)
                    {
                        pairNumber = movement.PairNorthSouth;
                    }
                    else if (participationModel.Position == B3I_Direction.East || participationModel.Position == B3I_Direction.West)
                    {
                        pairNumber = movement.PairEastWest;
                    }
                    else
                    {
                        CompositeErrorLogger.Warn($"The participation {participationModel} is a nameless player.");
                        continue;           // Not going to scan; so move on.
                    }

                    if (pairNumber == 0)
                    {
                        CompositeErrorLogger.Warn($"The movement for participation {participationModel} is a sit-out or empty table.");
                        continue;           // Zero in a movement means sit-out or the table is empty
                    }

                    List<MovementModel> movementsToScan = new List<MovementModel>();
                    // With one winner a pair may switch sides between rounds, so every later round
                    // in the section where the pair sits either NS or EW is scanned. With two
                    // winners only rows where the pair holds its own side are taken.
                    if (winners == WinnersType.One)
                    {
                        movementsToScan.AddRange(movements.Where(m => m.RoundId > participationModel.RoundId
                        && m.SectionLetterId == participationModel.SectionLetterId
                        && (m.PairNorthSouth == pairNumber || m.PairEastWest == pairNumber)));
                    }
                    else if (winners == WinnersType.Two)
                    {
                        if (participationModel.ScoringSide == B3I_ScoringSide.NorthSouth)
                        {
                            movementsToScan.AddRange(movements.Where(m => m.RoundId > participationModel.RoundId
                            && m.SectionLetterId == participationModel.SectionLetterId
                            && m.PairNorthSouth == pairNumber));
                        }
                        if (participationModel.ScoringSide == B3I_ScoringSide.EastWest)
                        {
                            movementsToScan.AddRange(movements.Where(m => m.RoundId > participationModel.RoundId
                            && m.SectionLetterId == participationModel.SectionLetterId
                            && m.PairEastWest == pairNumber));
                        }
                    }
                    else
                    {
                        // An unknown winners value ends the whole expansion and discards the
                        // participations already built for earlier players.
                        CompositeErrorLogger.Error($"Invalid number of winners: {winners}");
                        return new List<ParticipationModel>();
                    }

                    foreach (MovementModel movementModel in movementsToScan)
                    {
                        // The && operator binds tighter than ||, so this reads: the pair sits NS,
                        // and either one winner is set or two winners are set with an NS
                        // participant.
                        if (movementModel.PairNorthSouth == pairNumber && winners == WinnersType.One
                            || movementModel.PairNorthSouth == pairNumber && winners == WinnersType.Two
                                && participationModel.ScoringSide == B3I_ScoringSide.NorthSouth)
                        {
                            // The new seat gets only section, table, round, moment and player
                            // number. Source and names keep the defaults from the parameterless
                            // constructor, and PlayerNumberId is written through the PlayerModel
                            // that constructor creates.
                            ParticipationModel pm = new ()
                            {
                                SectionLetterId = participationModel.SectionLetterId,
                                TableNumberId = movementModel.TableNumberId,
                                RoundId = movementModel.RoundId,
                                Moment = movementModel.Moment,
                                PlayerNumberId = participationModel.PlayerNumberId
                            };
                            // The player keeps their place within the pair: an original North or
                            // East seat becomes North, and South or West becomes South. For
                            // example, pair 3's East player moved onto an NS row at table 4, round
                            // 2 becomes North at table 4, round 2.
                            if (participationModel.Position == B3I_Direction.North || participationModel.Position == B3I_Direction.East)
                            {
                                pm.Position = B3I_Direction.North;
                            }
                            else
                            {
                                pm.Position = B3I_Direction.South;
                            }
                            newList.Add(pm);
                        }
                        // This is a separate if rather than an else, so under one winner a row
                        // that names the pair on both sides adds two seats.
                        if (movementModel.PairEastWest == pairNumber && winners == WinnersType.One
                            || movementModel.PairEastWest == pairNumber && winners == WinnersType.Two
                                && participationModel.ScoringSide == B3I_ScoringSide.EastWest)
                        {
                            ParticipationModel pm = new ()
                            {
                                SectionLetterId = participationModel.SectionLetterId,
                                TableNumberId = movementModel.TableNumberId,
                                RoundId = movementModel.RoundId,
                                Moment = movementModel.Moment,
                                PlayerNumberId = participationModel.PlayerNumberId
                            };
                            // The EW side uses the same mapping: North or East becomes East, and
                            // South or West becomes West.
                            if (participationModel.Position == B3I_Direction.North || participationModel.Position == B3I_Direction.East)
                            {
                                pm.Position = B3I_Direction.East;
                            }
                            else
                            {
                                pm.Position = B3I_Direction.West;
                            }
                            newList.Add(pm);
                        }
                    }
                }
                // The original lowest-round participations stay in the result unchanged. OrderBy
                // is stable, so within the same round and table the originals come before the new
                // seats, and the new seats keep their creation order.
                return lowestRoundParticipations.Concat(newList).OrderBy(p => p.RoundId).ThenBy(p => p.TableNumberId).ToList();
            }
            catch (Exception e)
            {
                // Any exception, including the duplicate-key case above, is logged and turned into
                // an empty list rather than passed to the caller.
                CompositeErrorLogger.Error(e);
                return new List<ParticipationModel>();
            }
        }
    }
}
