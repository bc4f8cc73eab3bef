/*
 * Holds a whole event in memory as a tree (sessions contain sections, sections contain tables,
 * tables contain rounds, and each round carries a board plus movements with participations) and
 * answers the reader interface from it. Each Get method walks that tree with chained SelectMany
 * and then applies an optional predicate; most results are lazy and reflect the current Sessions
 * when enumerated, while GetParticipations builds lists straight away. GetParticipantDictionary
 * turns round-1 movements into pair-to-player lookups, and GetParticipants feeds it movements and
 * sections narrowed to chosen section letters. Several interface members return null, empty or
 * fixed values instead of reading stored data.
 */
using BM3Infrastructure.Enums;

using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridge.Net5.ScoreCalculation;
using BellaLin.Bridgemate.BwsReader.Models;
using BellaLin.Bridgemate.BwsReader.Reader;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.Helpers;
using BellaLin.Bridgemate3.Infrastructure.Interfaces;
using BellaLin.ScoringProgram.Client.Reader;
using BellaLin.Framework.Net5.Extensions;

using Bridgemate3.ScoringProgram.Infrastructure.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class ModelBasedEventData : IBwsReader
{
    /// <summary>
    /// Starts the four collections empty so every query can enumerate them without null checks; the
    /// settings dictionary is created lazily by its getter instead.
    /// </summary>
    public ModelBasedEventData()
    {
        Sessions = [];
        ScoringGroups = [];
        Players = [];
        TDCalls = [];
    }

    /// <summary>
    /// Bouwt een dictionary: sectionLetterId → { (pairNr, ScoringSide) → { pairInPair → speler die in die positie speelt} }.
    /// Alleen ronde 1 wordt gebruikt om partner-noord en partner-oost te bepalen.
    /// Bij twee winnaars wordt de kant in de sleutel opgenomen; anders is de kant NotSetOrDefault.
    /// </summary>
    public static Dictionary<string, Dictionary<(int, B3I_ScoringSide), Dictionary<PlayerInPairDirection, PlayerModel>>>
        GetParticipantDictionary(MovementListModel movements, SectionModelMapping sectionMapping)
    {
        // Lijst alle paren in de sessie in alle rondes
        var groups = movements.GroupBy(m => m.SectionLetterId).ToList();

        // Outer key is the section letter; the inner key combines a pair number with a side, and
        // the innermost map holds the two players of that pair.
        var result = new Dictionary<string, Dictionary<(int, B3I_ScoringSide), Dictionary<PlayerInPairDirection, PlayerModel>>>();

        foreach (var g in groups)
        {
            string sectionLetter = g.Key;

            var winners = sectionMapping.GetWinners(sectionLetter);
            // With two winners the same pair number can exist on both sides, so the side becomes
            // part of the key: NS pair 3 gives (3, NorthSouth) and EW pair 3 gives (3, EastWest).
            // Otherwise both would map to (3, NotSetOrDefault).
            bool isHowell = winners == WinnersType.Two;

            result.Add(sectionLetter,
                        new Dictionary<(int, B3I_ScoringSide), Dictionary<PlayerInPairDirection, PlayerModel>>());
            // NS-paren: pairNr → { North: speler, South: speler }
            foreach (var pg in g.Where(s => s.PairNorthSouth > 0).GroupBy(s => s.PairNorthSouth).ToList())
            {
                // sla uiteindelijk op in een dictionary
                (int, B3I_ScoringSide) key = isHowell ? (pg.Key, B3I_ScoringSide.NorthSouth) : (pg.Key, B3I_ScoringSide.NotSetOrDefault);

                // SingleOrDefault throws if a pair has more than one round-1 movement in the
                // section; a pair with no round-1 movement gets no entry at all.
                var round1 = pg.SingleOrDefault(m => m.RoundId == 1);
                if (round1 != null)
                {
                    // Add is enough here because grouping by PairNorthSouth makes each NS key
                    // unique within the section. A missing participation leaves a null player in
                    // the map.
                    result[sectionLetter].Add(key,
                        new[]
                        {
                        (PlayerInPairDirection.One, round1.GetParticipationByDirection(B3I_Direction.North)?.Player),
                        (PlayerInPairDirection.Two, round1.GetParticipationByDirection(B3I_Direction.South)?.Player)
                        }.ToDictionary(p => p.Item1, p => p.Item2));
                }
            }

            // EW-paren: pairNr → { East: speler, West: speler }
            foreach (var pg in g.Where(s => s.PairEastWest > 0).GroupBy(s => s.PairEastWest).ToList())
            {
                (int, B3I_ScoringSide) key = isHowell ? (pg.Key, B3I_ScoringSide.EastWest) : (pg.Key, B3I_ScoringSide.NotSetOrDefault);

                var round1 = pg.SingleOrDefault(m => m.RoundId == 1);
                if (round1 != null)
                {
                    // Here the key can already exist: in a section without two winners, EW pair 3
                    // yields (3, NotSetOrDefault), the same key NS pair 3 added above. SafeAdd is
                    // called instead of Add, which would throw on that duplicate.
                    result[sectionLetter].SafeAdd(key,
                        new[]
                        {
                        (PlayerInPairDirection.One, round1.GetParticipationByDirection(B3I_Direction.East)?.Player),
                        (PlayerInPairDirection.Two, round1.GetParticipationByDirection(B3I_Direction.West)?.Player)
                        }.ToDictionary(p => p.Item1, p => p.Item2));
                }
            }
        }

        return result;
    }

    /// <summary>
    /// Counts every table in every section, ghost tables included, and re-walks the whole tree on
    /// each read.
    /// </summary>
    public int NumberOfTables => GetTables().Count();

    public Dictionary<string, IBridgemate3Settings> Bridgemate3Settings
    {
        // Creates an empty dictionary on first read; assigning null makes the next read create a
        // fresh empty one.
        get => _bridgemate3settings ?? (_bridgemate3settings = []);
        set => _bridgemate3settings = value;
    }
    public SessionListModel Sessions { get; set; }
    public ScoringGroupListModel ScoringGroups { get; set; }
    public PlayerListModel Players { get; set; }

    public List<TDCallModel> TDCalls { get; set; }

    private Dictionary<string, IBridgemate3Settings>? _bridgemate3settings;

    /// <summary>
    /// With an id, only hand records of scoring groups with that id are returned, so an unknown id
    /// gives an empty list; without one, the hand records of all groups are concatenated in group
    /// order.
    /// </summary>
    public HandRecordListModel GetHandrecords(int? scoringGroupId = null)
    {
        var handRecords = scoringGroupId.HasValue 
                            ? ScoringGroups.Where(scoringGroup => scoringGroup.ScoringGroupId == scoringGroupId.Value).SelectMany(scoringGroup => scoringGroup.HandRecords, (scoringGroup, handrecord) => handrecord)
                            : ScoringGroups.SelectMany(scoringGroup => scoringGroup.HandRecords, (scoringGroup, handrecord) => handrecord);
        return new HandRecordListModel(handRecords);
    }

    /// <summary>
    /// A session qualifies when at least one of its sections has a letter in sectionLetters; the
    /// query is lazy, so sectionLetters is enumerated again for each section tested.
    /// </summary>
    public IEnumerable<SessionModel> GetEventsForSections(IEnumerable<string> sectionLetters)
    {
        return this.Sessions.Where(ev => ev.Sections.Select(s => s.SectionLetterId).Any(letter => sectionLetters.Contains(letter)));
    }

    /// <summary>
    /// Includes combi sections, unlike the interface overload, which can leave them out.
    /// </summary>
    public SectionModelMapping GetSectionMapping()
    {
        return new SectionModelMapping(GetSections());
    }

    /// <summary>
    /// Sections come back in session order, then in each session's section order; a null filter
    /// returns them all.
    /// </summary>
    public IEnumerable<SectionModel> GetSections(Func<SectionModel, bool>? filter = null)
    {
        var allsections = this.Sessions.SelectMany(ev => ev.Sections, (ev, section) => section);
        return filter == null ? allsections : allsections.Where(section => filter(section));
    }


    /// <summary>
    /// The anonymous pair carries the session along but only the table is projected, so the result
    /// is every table of every section, ghost tables included.
    /// </summary>
    public IEnumerable<BridgeTableModel> GetTables(Func<BridgeTableModel, bool>? filter = null)
    {
        var allTables = this.Sessions.SelectMany(
                                                ev => ev.Sections,
                                                (ev, section) => new { ev, section })
                                     .SelectMany(
                                                 b => b.section.Tables, 
                                                 (b, table) => table);

        return filter == null ? allTables : allTables.Where(tbl => filter(tbl));
    }

    /// <summary>
    /// Yields each round's BoardModel, one entry per round, in session, section, table and round
    /// order.
    /// </summary>
    public IEnumerable<BoardModel> GetBoards(Func<BoardModel, bool>? filter = null)
    {
        var allTables = this.Sessions.SelectMany(
                                                ev => ev.Sections,
                                                (ev, section) => new { ev, section })
                                     .SelectMany(
                                                 b => b.section.Tables, 
                                                 (b, table) => new { b, table })
                                     .SelectMany(
                                                 b => b.table.Rounds, 
                                                 (b, round) => round.BoardModel);
        return filter == null ? allTables : allTables.Where(board => filter(board));
    }

    /// <summary>
    /// Descends one level further than GetBoards, flattening the BoardResults of each round's board
    /// into a single sequence.
    /// </summary>
    public IEnumerable<TwinnedBoardResult> GetBoardResults(Func<TwinnedBoardResult, bool>? filter = null)
    {
        var allResults = this.Sessions.SelectMany(
                                        ev => ev.Sections,
                                        (ev, section) => new { ev, section })
                                      .SelectMany(
                                        b => b.section.Tables, 
                                        (b, table) => new { b, table })
                                      .SelectMany(
                                        b => b.table.Rounds,
                                        (b, round) => new { b, round })
                                      .SelectMany(
                                        b => b.round.BoardModel.BoardResults, 
                                        (b, result) => result);
        return filter == null ? allResults : allResults.Where(result => filter(result));
    }

    /// <summary>
    /// Ghost tables are dropped before their Bridgemates are collected, so the filter never sees
    /// devices from those tables.
    /// </summary>
    public IEnumerable<BridgemateModel> GetBridgemates(Func<BridgemateModel, bool>? filter = null)
    {
        var allBridgemates = this.Sessions.SelectMany(
                                            ev => ev.Sections,
                                            (ev, section) => new { ev, section })
                                          .SelectMany(
                                            b => b.section.Tables, 
                                            (b, table) => new { b, table })
                                          .Where(
                                            b => !b.table.IsGhostTable())
                                          .SelectMany(
                                            b => b.table.Bridgemates,
                                            (b, bm) => bm);
        return filter == null ? allBridgemates : allBridgemates.Where(bridgemate => filter(bridgemate));
    }

    public IEnumerable<RoundModel> GetRounds(Func<RoundModel, bool>? filter = null)
    {
        var allTables = this.Sessions.SelectMany(
                                            ev => ev.Sections,
                                            (ev, section) => new { ev, section })
                                          .SelectMany(
                                            b => b.section.Tables,
                                            (b, table) => new { b, table })
                                          .SelectMany(
                                            b => b.table.Rounds,
                                            (b, rnd) => rnd);
        return filter == null ? allTables : allTables.Where(round => filter(round));
    }

    /// <summary>
    /// Movements are taken from rounds of every section, combi sections included.
    /// </summary>
    public IEnumerable<MovementModel> GetMovements(Func<MovementModel, bool>? filter = null)
    {
        var allMovements = this.Sessions.SelectMany(
                                                ev => ev.Sections,
                                                (ev, section) => new { ev, section })
                                          .SelectMany(
                                                b => b.section.Tables,
                                                (b, table) => new { b, table })
                                          .SelectMany(
                                                b => b.table.Rounds,
                                                (b, round) => new { b, round })
                                          .SelectMany(
                                                b => b.round.Movements,
                                                (b, mov) => mov);
        return filter == null ? allMovements : allMovements.Where(movement => filter(movement));
    }

    /// <summary>
    /// NorthSouth matches only PairNorthSouth and EastWest only PairEastWest; any other side
    /// matches a movement where the pair sits on either side.
    /// </summary>
    public IEnumerable<(MovementModel mov, B3I_ScoringSide scoringSide)> GetMovementsForPair(string sectionLetters,
                                                                                              int pairNUmber,
                                                                                              B3I_ScoringSide scoringSide)
    {
        var allMovements = GetMovements(movement => movement.SectionLetterId == sectionLetters)
                          .Where(movement => scoringSide == B3I_ScoringSide.NorthSouth ? movement.PairNorthSouth == pairNUmber :
                                             scoringSide == B3I_ScoringSide.EastWest ? movement.PairEastWest == pairNUmber :
                                             (movement.PairEastWest == pairNUmber || movement.PairNorthSouth == pairNUmber));
        // For a side that is neither NorthSouth nor EastWest the side is resolved per movement:
        // for pair 4, a movement with NS 4 and EW 7 gives NorthSouth, and one with NS 2 and EW 4
        // gives EastWest. If both numbers equal the pair number, NorthSouth wins.
        return allMovements.Select(mov => (mov, scoringSide == B3I_ScoringSide.NorthSouth || scoringSide == B3I_ScoringSide.EastWest ? scoringSide : mov.PairNorthSouth == pairNUmber ? B3I_ScoringSide.NorthSouth : B3I_ScoringSide.EastWest));
    }

    /// <summary>
    /// Collects participations in two passes, first from non-combi sections and then from combi
    /// sections, and returns them in that order as a list built at call time, so later changes to
    /// the tree are not seen.
    /// </summary>
    public IEnumerable<ParticipationModel> GetParticipations(Func<ParticipationModel, bool>? filter = null)
    {
        var combine = this.Sessions.SelectMany(
                                                ev => ev.Sections.Where(b => !b.IsCombiSection),
                                                (ev, section) => new { ev, section })
                                   .SelectMany(
                                                b => b.section.Tables,
                                                (b, table) => new { b, table })
                                   .SelectMany(
                                                b => b.table.Rounds,
                                                (b, round) => new { b, round })
                                   .SelectMany(
                                                b => b.round.Movements,
                                                (b, mov) => new { b, mov })
                                   .SelectMany(
                                                b => b.mov.Participations,
                                                (b, part) => part)
                                   .ToList();

        var combiTable = this.Sessions.SelectMany(
                                            ev => ev.Sections.Where(b => b.IsCombiSection),
                                            (ev, section) => new { ev, section })
                                      .SelectMany(
                                            b => b.section.Tables,
                                            (b, table) => new { b, table })
                                      .SelectMany(
                                            b => b.table.Rounds,
                                            (b, round) => new { b, round })
                                      .SelectMany(
                                            b => b.round.Movements,
                                            (b, mov) => new { b, mov })
                                      .SelectMany(
                                            b => b.mov.Participations,
                                            (b, part) => part)
                                      .ToList();

        foreach (var part in combiTable)
        {
            // Sets the flag on the participation objects held in the tree, so this side effect
            // repeats on every call and outlives it. Participations from non-combi sections are
            // not touched and keep whatever value they have.
            part.IsCombiTableParticipation = true;
        }

        var allParticipations = combine.Concat(combiTable);

        return (filter == null) ? allParticipations.ToList() : allParticipations.Where(participation => filter(participation)).ToList();
    }

    /// <summary>
    /// startingFromRound is inclusive: with the default 1 every round of the section is returned,
    /// with 3 rounds 1 and 2 are dropped.
    /// </summary>
    public List<ParticipationModel> GetParticipationsForSection(string sectionLetters,
                                                                int startingFromRound = 1,
                                                                bool clearUpdateFlags = true)
    {
        return GetParticipations(p => p.SectionLetterId == sectionLetters && p.RoundId >= startingFromRound).ToList();
    }

    /// <summary>
    /// Narrows both the sections and the movements to sectionFilter before building the pair
    /// dictionary, so the winners looked up per section come from the same set of sections the
    /// movements belong to.
    /// </summary>
    public ParticipantListModel GetParticipants(IEnumerable<string> sectionFilter)
    {
        var sectionMapping = new SectionModelMapping(GetSections(s => sectionFilter.Contains(s.SectionLetterId)));
        return GetParticipantDictionary(new MovementListModel(GetMovements(m => sectionFilter.Contains(m.SectionLetterId))), sectionMapping).ConvertToParticipants();
    }

    public void ResetCache()
    {
        // There is no cache in this class
    }

    #region IBwsReader interface

    /// <summary>
    /// Returns null for any player number.
    /// </summary>
    public PlayerModel GetExternalPlayer(int playerNumberID)
    {
        return null;
    }

    public List<PlayerModel> GetExternalPlayers()
    {
        return new List<PlayerModel> { };
    }

    /// <summary>
    /// True as soon as any session has ShowInApp set; false when there are no sessions.
    /// </summary>
    public bool HaveAnySessionsBeenMarkedForCloudUpload()
    {
        return this.Sessions.Any(ses => ses.ShowInApp);
    }

    string IBwsReader.GetFullDbPath()
    {
        return string.Empty;
    }

    List<SessionModel> IBwsReader.GetEventsOverview()
    {
        return new List<SessionModel> { };
    }

    /// <summary>
    /// One GUID per session in Sessions order; duplicates are kept.
    /// </summary>
    List<string> IBwsReader.GetSessionGuids()
    {
        return [.. this.Sessions.Select(e => e.SessionGuid)];
    }

    public bool AutoShutDownBPCSetting { get; set; }

    /// <summary>
    /// Reports the value stored in AutoShutDownBPCSetting.
    /// </summary>
    bool IBwsReader.AutoShutDownBPC()
    {
        return AutoShutDownBPCSetting;
    }
    SectionModelMapping IBwsReader.GetSectionMapping(bool includeCombiSections, bool useCache)
    {
        // When includeCombiSections is false, combi sections are dropped from the mapping; when
        // true, every section is kept.
        return new SectionModelMapping(GetSections(s => includeCombiSections ? true : !s.IsCombiSection));
    }

    WinnersType IBwsReader.GetWinnersForSection(string sectionLetters)
    {
        // SingleOrDefault throws if two sections share the letter; a letter that is missing leads
        // to the exception below.
        var section = GetSections(s => s.SectionLetterId == sectionLetters).SingleOrDefault();
        if (section is null)
        {
            throw new ArgumentOutOfRangeException($"There is no section '{sectionLetters}' in the data.");
        }
        return section.Winners;
    }

    List<(string section, int tableNr, int roundNumber, B3I_ScoringSide scoringSide)> IBwsReader.GetTablesForPair(string section,
                                                                                                               (int pairnr, B3I_ScoringSide scoringSide) pair)
    {
        // Maps each matching movement to its section, table, round and the side resolved by
        // GetMovementsForPair.
        return [.. GetMovementsForPair(section, pair.pairnr, pair.scoringSide)
                    .Select(m => (m.mov.SectionLetterId, m.mov.TableNumberId, m.mov.RoundId, m.scoringSide))];
    }

    RoundModel IBwsReader.GetMovementForRound(string sectionLetters,
                                                int tableId,
                                                int roundNumber)
    {
        // Exactly one round must match section, table and round number: more than one makes
        // SingleOrDefault throw, and none raises ArgumentOutOfRangeException below.
        var round = GetRounds(r => r.SectionLetterId == sectionLetters &&
                                                  r.TableNumberId == tableId &&
                                                  r.RoundId == roundNumber)
                                        .SingleOrDefault();
        if (round is null)
        {
            throw new ArgumentOutOfRangeException($"There is no round {roundNumber} for table {sectionLetters}{tableId}");
        }
        return round;
    }

    /// <summary>
    /// Returns null for any player and section.
    /// </summary>
    ParticipationModel IBwsReader.GetFirstParticipationForPlayer(string playerNumber, string sectionLetters)
    {
        return null;
    }

    /// <summary>
    /// Returns a new empty list.
    /// </summary>
    List<ParticipationModel> IBwsReader.GetFirstParticipations()
    {
        return new List<ParticipationModel>();
    }

    /// <summary>
    /// ToList hands back a new list holding the same TDCallModel objects, so changing that list
    /// does not change TDCalls.
    /// </summary>
    List<TDCallModel> IBwsReader.GetTDCallsFromId(int fromId)
    {
        return this.TDCalls.ToList();
    }
    #endregion
}
