/*
 * Models a bridge movement as a list of seatings, each placing contestants at a table in a round
 * with a board group and section; derived classes supply that list through the abstract
 * GetSeatingsList. Most queries and mutators read the list through BridgeSeatings, which also
 * stores it in _seatingsList. From it they derive lookups by table, round, board group or
 * participant, counts of meetings, table positions, and checks such as completeness or a kept
 * north-south/east-west split. Mutators such as AddSeating, the Renumber methods, FixPairOnTable
 * and SetAbsentPlayersToNorthOrEast change the Seating objects in that list in place. Two results
 * are cached: IsTeamsMovement, cleared by ResetIsTeamsMovement, and DetermineNumberOfMatches,
 * which nothing here clears. GetFirstMovementDifferenceRounds compares the movement with an
 * earlier table-by-table snapshot to find, per table, the first round that changed.
 */
namespace DomainTypes
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.ComponentModel.DataAnnotations.Schema;
    using System.Linq;

    using BellaLin.Bridge.Net5.Domain;
    using BellaLin.Bridge.Net5.Extensions;
    using BellaLin.Bridge.Net5.Interfaces;
    using BellaLin.Framework.Net5.Extensions;
    using BellaLin.Framework.Net5.SpecialTypes;

    /// <summary>
    /// Derived classes provide the seatings and ParentSystemName; equality for IEquatable and for
    /// the operators is decided by Id, see Equals.
    /// </summary>
    public abstract class BridgeMovement : IEquatable<BridgeMovement>
    {
        /// <summary>
        /// Backing field of NumberOfContestants; loops such as DetermineNumberOfMatches,
        /// MultipleMeetingContestants and GetFixedTableParticipantNumbers read it as the highest
        /// participant number, counting from 1.
        /// </summary>
        private int _numberOfContestants;
        private bool _isIndividual;
        /// <summary>
        /// Cache for DetermineNumberOfMatches; it stays null until the first non-individual call,
        /// and no member of this class sets it back to null afterwards.
        /// </summary>
        private int? _calculatedNumberOfMatches;
        /// <summary>
        /// Holds the list last returned by GetSeatingsList, written on every BridgeSeatings call;
        /// the empty list that ResetSeatings puts here is replaced by the next BridgeSeatings call.
        /// </summary>
        private List<Seating> _seatingsList;
        /// <summary>
        /// Cache for IsTeamsMovement, where null means not computed yet; ResetIsTeamsMovement
        /// clears it, and ResetSeatings and AddSeating call that method.
        /// </summary>
        private bool? _isTeamsMovement;

        /// <summary>
        /// Starts with an empty seating list and no cached teams result, so IsTeamsMovement is
        /// computed on first use.
        /// </summary>
        public BridgeMovement()
        {
            ResetSeatings();
        }

        /// <summary>
        /// Chains to the parameterless constructor so the seating reset happens before the name is
        /// set; an empty description is left out by ToString.
        /// </summary>
        public BridgeMovement(string name, string description = "")
            : this()
        {
            this.Name = name;
            this.Description = description;
        }

        public abstract string ParentSystemName { get; set; }

        public virtual long Id { get; set; }

        public string Name { get; set; }

        public string Description { get; set; }

        public virtual long SystemId { get; set; }

        public virtual int NumberOfContestants { get => _numberOfContestants; set => _numberOfContestants = value; }

        public virtual int NumberOfRounds { get; set; }

        public virtual int NumberOfTables { get; set; }

        public virtual int NumberOfBoardGroups { get; set; }

        public double FixedBoardFraction { get; set; }

        public virtual bool HasNorthSouthEastWestDivision { get; set; }

        public bool IsIndividual { get => _isIndividual; set => _isIndividual = value; }

        public virtual bool IsCupMatch { get; set; }

        public int MaxCycleNumber { get; set; }

        public int CycleNumber { get; set; }

        /// <summary>
        /// True only for more than one cycle; a MaxCycleNumber of 0 or 1 both count as not cyclic.
        /// </summary>
        public bool IsCyclic => this.MaxCycleNumber > 1;

        /// <summary>
        /// Every member of this class uses the seating list through this method, and every call
        /// here leaves boardGroupNumber at its null default.
        /// </summary>
        public abstract List<Seating> GetSeatingsList(int? boardGroupNumber = null);

        /// <summary>
        /// Numbers the seatings from 1 in the order GetSeatingsList returns them, so both
        /// number-to-seating and seating-to-number lookups are possible. With includeEmptyTables
        /// false, seatings without participants are skipped and do not use up a number: an empty
        /// seating followed by two filled ones gives 1 and 2 to the filled ones.
        /// </summary>
        public BidirectionalDictionary<int, Seating> GetBidirectionalSeatingDictionary(bool includeEmptyTables)
        {
            int counter = 0;

            BidirectionalDictionary<int, Seating> bidict = new BidirectionalDictionary<int, Seating>();

            foreach (var seating in GetSeatingsList())
            {
                if (includeEmptyTables || seating.HasParticipants)
                {
                    counter++;
                    bidict.Add(counter, seating);
                }
            }

            return bidict;
        }

        /// <summary>
        /// Maps each board group to the highest round in which it is played; a group seated in
        /// rounds 1 and 4 maps to 4. The Select(grp =&gt; grp) step passes the groups on unchanged.
        /// </summary>
        public Dictionary<int, int> GetBoardgroupRoundCompleteDictionary()
        {
            return
                GetSeatingsList().GroupBy(seating => seating.BoardGroup)
                    .Select(grp => grp)
                    .Select(item => new { item.Key, Max = item.Max(grp => grp.Round) })
                    .ToDictionary(item => item.Key, item => item.Max);
        }

        /// <summary>
        /// Derived from the seatings rather than stored: the highest round number present, or 0
        /// when the list is null or empty, so it can differ from NumberOfRounds.
        /// </summary>
        public int NumberOfRoundsFromSeatings
        {
            get
            {
                var seatingList = this.GetSeatingsList();
                if (seatingList != null && seatingList.Count > 0)
                {
                    return seatingList.Select(s => s.Round).Max();
                }

                return 0;
            }
        }

        // Special calculation fields starting below
        [NotMapped]
        public bool UseForMultiAssignment { get; set; }

        /// <summary>
        /// Kept out of the database mapping by NotMapped; GetFirstMovementDifferenceRounds passes
        /// this offset to FindFirstRoundWithDifference, which uses it to compute board groups of
        /// the old seatings.
        /// </summary>
        [NotMapped]
        public int BoardLabelOffset { get; set; }

        /// <summary>
        /// Settable value kept apart from DetermineNumberOfMatches, which caches its own result in
        /// _calculatedNumberOfMatches and does not write this property.
        /// </summary>
        [NotMapped]
        public virtual int NumberOfMatches { get; set; }

        /// <summary>
        /// Compares the current seatings with a previous snapshot keyed by table number. The result
        /// says whether seatings were added or removed, which tables disappeared, and, per current
        /// table, the first round whose seating differs, provided that round still exists at that
        /// table. previousRounds supplies, per table, the round reached in the old version, which
        /// FindFirstRoundWithDifference uses to decide how far a difference matters.
        /// </summary>
        public static BridgeMovementDifference GetFirstMovementDifferenceRounds(
            BridgeMovement currentMovement,
            Dictionary<int, List<Seating>> previousTables,
            Dictionary<int, int> previousRounds)
        {
            // Zit er een verschil tussen de oude en de nieuwe
            // mogelijkheden:
            //  'zelfde' lengte: ga per tafel kijken en bepaal eerste verschil
            //  1er (of meer) toegevoegd
            //      oude mogelijkheden opsl en vergelijken, per tafel het eerste verschil
            //      kijken of ronde de orig ronden, anders negeren, anders opslaan
            //      toegevoegde allemaal opslaan
            //  1 of meer weggehaald
            //     oude mogelijkheden opslaan en vergelijken, per tafel het eerste verschil
            //     kijken of ronde de orig ronden, anders negeren, anders opslaan
            //     alle verwijderde + het circusvak opslaan
            Dictionary<int, List<Seating>> currentTables = currentMovement.GetTableSeatingsDictionary();
            int firstDifferentRound;
            // Collects every finding and is returned even when nothing changed, with empty
            // Differences.
            var bmDifference = new BridgeMovementDifference();

            // Alijd nieuwe zittijden op de orig. tafels en eventueel extra bij
            int previousSeatingCount = 0;
            // The totals over all tables decide added versus removed: a growing count sets
            // SeatingsAdded, a shrinking count sets SeatingsRemoved, and equal counts set neither
            // even if individual tables changed.
            int newSeatingCount = currentMovement.BridgeSeatings().Count;
            // Sums the old seatings across all tables so the total compares with the new count.
            foreach (var oldtablelist in previousTables.Values)
            {
                previousSeatingCount += oldtablelist.Count;
            }

            // Is er een groter aantal mogelijkheden, dan waren er wel degelijk
            // mogelijkheden toegevoegd
            if (newSeatingCount > previousSeatingCount)
            {
                bmDifference.SeatingsAdded = true;
            }

            // Only on a shrinking count are disappeared tables looked for; previous tables 1 to 5
            // against current tables 1 to 4 give RemovedTables [5].
            if (newSeatingCount < previousSeatingCount)
            {
                bmDifference.SeatingsRemoved = true; // nu zeker
                var existingTables = previousTables.Keys.Select(k => k).ToHashSet();
                var currentTableNumbers = currentMovement.BridgeSeatings().Select(s => s.Table).ToHashSet();
                bmDifference.RemovedTables = existingTables.Where(p => !currentTableNumbers.Contains(p)).ToList();
            }

            // Tables present only in the old snapshot are not visited here; they show up only
            // through RemovedTables.
            foreach (int tableOfCurrent in currentTables.Keys)
            {
                // A table that did not exist before differs from its first round on.
                if (!previousTables.ContainsKey(tableOfCurrent))
                {
                    firstDifferentRound = 1;
                }
                else
                {
                    // dan zit het potentieel in deze rondes

                    var previousMatches = previousTables[tableOfCurrent];

                    // previousRounds must hold a key for every table found in both snapshots,
                    // otherwise the indexer throws KeyNotFoundException. The call can change
                    // BoardGroup and board labels on the Seating objects it compares, so the
                    // seatings passed in may come back altered.
                    firstDifferentRound = FindFirstRoundWithDifference(
                        currentTables[tableOfCurrent],
                        previousMatches,
                        previousRounds[tableOfCurrent],
                        currentMovement.BoardLabelOffset);
                }

                // Nieuwe mtjes bij erfstukken of compleet nieuwe bestaande tafels van belang
                // negeren dus ronde die niet meer worden gebruikt
                if (firstDifferentRound <= currentMovement.NumberOfRoundsForTable(tableOfCurrent))
                {
                    // When no difference is found, FindFirstRoundWithDifference returns one past
                    // the table's seating count, for example 6 for a 5-round table, which is above
                    // NumberOfRoundsForTable and is therefore not recorded. Keys come from the
                    // current table dictionary, so Add sees each table once.
                    bmDifference.Differences.Add(tableOfCurrent, firstDifferentRound);
                }
            }

            return bmDifference;
        }

        /// <summary>
        /// Counts how often contestants in the north or south seat face contestants in the east or
        /// west seat, handing each facing pair's key to AddOrIncrement. Seats holding 0 or less are
        /// skipped, so an empty seat adds no meeting.
        /// </summary>
        public IDictionary<OrderedCompositeKey, int> GetMeetings()
        {
            ConcurrentDictionary<OrderedCompositeKey, int> meetings = 
                new ConcurrentDictionary<OrderedCompositeKey, int>();
            foreach (var s in this.GetSeatingsList())
            {
                int north = s.North;
                int south = s.South;
                int east = s.East;
                int west = s.West;
                // For a seating with North 1, South 2, East 3 and West 4 the keys are (1,3),
                // (1,4), (2,3) and (2,4); partners at the same side of the table are not paired.
                foreach (var half in new int[] { north, south })
                {
                    if (half > 0)
                    {
                        foreach (var opp in new int[] { east, west })
                        {
                            if (opp > 0)
                            {
                                meetings.AddOrIncrement(new OrderedCompositeKey(half, opp));
                            }
                        }
                    }
                }
            }

            return meetings;
        }
        /// <summary>
        /// Keeps seatings whose north-south and east-west participants both appear in
        /// participantNumbers, sorted by round and then table; an empty list matches nothing.
        /// </summary>
        public IEnumerable<Seating> GetSeatingsWithOnlyTheseParticipants(List<int> participantNumbers)
        {
            return this.GetSeatingsList()
                       .Where(s => participantNumbers.Any(p => p == s.NorthSouth) && participantNumbers.Any(p => p == s.EastWest))
                       .OrderBy(s => s.Round)
                       .ThenBy(s => s.Table)
                       .ToList();
        }

        /// <summary>
        /// Reads the list from GetSeatingsList and remembers it in _seatingsList. Callers that add
        /// to or change the returned list, such as AddSeating, rely on the derived class handing
        /// out the same list instance on each call for the change to stay.
        /// </summary>
        protected List<Seating> BridgeSeatings()
        {
            _seatingsList = this.GetSeatingsList();
            return _seatingsList;
        }

        /// <summary>
        /// Filters on both section and table and materializes the result, so later changes to the
        /// seating list do not alter what was returned.
        /// </summary>
        public virtual IEnumerable<Seating> GetSeatingsBySectionAndTableNumber(
            int sectionNumber,
            int tableNumber)
        {
            return this.BridgeSeatings()
                        .Where(seating => seating.Section == sectionNumber && seating.Table == tableNumber)
                        .ToList();
        }

        /// <summary>
        /// Returns the seatings of one round in one section, ordered by table number.
        /// </summary>
        public IEnumerable<Seating> GetSeatingsBySectionAndRound(int sectionNumber, int roundNumber)
        {
            return this
                .BridgeSeatings()
                .Where(seating => seating.Section == sectionNumber && seating.Round == roundNumber)
                .OrderBy(seating => seating.Table)
                .ToList();
        }

        /// <summary>
        /// Finds seatings where the participant sits in any position, optionally limited to one
        /// section. With pairnumberIncrease set, every seat number is first reduced modulo that
        /// value, so with 10 participant 3 also matches 13 and 23; a value of 0 makes the modulo
        /// throw DivideByZeroException.
        /// </summary>
        public virtual IEnumerable<Seating> GetSeatingsWithParticipant(
            int participantNumber,
            int? sectionNumber = null,
            int? pairnumberIncrease = null)
        {
            // Int32.MaxValue turns the modulo into a no-op for ordinary seat numbers, so a plain
            // equality test remains.
            if (pairnumberIncrease == null)
            {
                pairnumberIncrease = Int32.MaxValue;
            }

            return
                this.BridgeSeatings()
                    .Where(
                        seating => (sectionNumber == null || seating.Section == sectionNumber)
                                   && ((seating.NorthSouth % pairnumberIncrease == participantNumber)
                                       || (seating.EastWest % pairnumberIncrease == participantNumber)
                                       || (seating.North % pairnumberIncrease == participantNumber)
                                       || (seating.South % pairnumberIncrease == participantNumber)
                                       || (seating.East % pairnumberIncrease == participantNumber)
                                       || (seating.West % pairnumberIncrease == participantNumber)))
                    .OrderBy(seating => seating.BoardGroup).ToList();
        }

        /// <summary>
        /// Sorts by table first and round second; GetCalculatedFixedboardFraction depends on this
        /// order to walk each table round by round.
        /// </summary>
        public virtual List<Seating> GetSeatingsOrderByTableAndRound()
        {
            return (from seating in this.BridgeSeatings() orderby seating.Table, seating.Round select seating).ToList();
        }

        public virtual List<Seating> GetSeatingsOrderByRoundAndTable()
        {
            return (from seating in this.BridgeSeatings() orderby seating.Round, seating.Table select seating).ToList();
        }

        /// <summary>
        /// Sorts on board group only, so seatings within one group keep the order the list gave
        /// them.
        /// </summary>
        public virtual List<Seating> GetSeatingsOrderByBoardgroup()
        {
            return (from seating in this.BridgeSeatings() orderby seating.BoardGroup select seating).ToList();
        }

        /// <summary>
        /// Sorting before grouping keeps the groups and their members in board-group order;
        /// GetCalculatedValueIsTeamsMovement checks the seatings one board group at a time through
        /// this.
        /// </summary>
        public virtual Dictionary<int, List<Seating>> GetSeatingsGroupedByBoardgroup()
        {
            return (from seating in
                        (from seating in this.BridgeSeatings() orderby seating.BoardGroup select seating)
                    group seating by seating.BoardGroup into grp
                    select grp).ToDictionary(grp => grp.Key, grp => grp.ToList());
        }

        /// <summary>
        /// Table number to its seatings, built by the GetTableSeatingsDictionary extension on the
        /// current list; GetFirstMovementDifferenceRounds compares two of these table by table.
        /// </summary>
        public Dictionary<int, List<Seating>> GetTableSeatingsDictionary()
        {
            return this.BridgeSeatings().GetTableSeatingsDictionary();
        }

        public Dictionary<int, List<Seating>> GetRoundSeatingsDictionary()
        {
            return this.BridgeSeatings().GetRoundSeatingsDictionary();
        }

        /// <summary>
        /// Calculates fixedboard percentage from the fixedboard fraction
        /// </summary>
        public int FixedBoardPercentage => (int)Math.Round(100 * FixedBoardFraction, 0, MidpointRounding.AwayFromZero);

        /// <summary>
        /// Calculates fixedboard fraction
        /// </summary>
        public virtual double GetCalculatedFixedboardFraction()
        {
            // A fresh Seating acts as the predecessor of the first seating, so the loop needs no
            // special case for its first step.
            Seating lastSeating = new Seating();
            // The table-then-round order makes neighbours in the list consecutive rounds at the
            // same table, which is what the loop compares.
            List<Seating> seatings = GetSeatingsOrderByTableAndRound();
            // An empty movement throws instead of returning a fraction with a zero denominator.
            if (seatings.Count == 0)
            {
                throw new InvalidOperationException("Movement should have seatings to calculate fixed board percentage");
            }

            int totalAvailableSitsWithBoards = 0;
            int countWithSameBoardgroup = 0;
            foreach (Seating currentSeating in seatings)
            {
                // check groupnumber for same table in consecutive round
                if (currentSeating.HasBoardgroup)
                {
                    // A transition counts only when two neighbours share a non-zero table number;
                    // the step from the last round of one table to the first of the next is not
                    // counted.
                    if (currentSeating.Table != 0 && currentSeating.Table == lastSeating.Table)
                    {
                        if (currentSeating.BoardGroup == lastSeating.BoardGroup)
                        {
                            ++countWithSameBoardgroup;
                            ++totalAvailableSitsWithBoards;
                        }
                        else
                        {
                            ++totalAvailableSitsWithBoards;
                        }
                    }

                    // lastSeating moves on only for seatings with a board group, so a seating
                    // without one is skipped and its neighbours are compared directly.
                    lastSeating = currentSeating;
                }
            }

            // No counted transitions, for example a single round per table, yields 0 rather than a
            // division by zero.
            if (totalAvailableSitsWithBoards == 0)
            {
                return 0;
            }

            // Table 1 playing board groups 1, 1, 2, 2 over four rounds gives three transitions,
            // two of which keep the group, so 2 / 3 ≈ 0.667.
            return countWithSameBoardgroup / (double)totalAvailableSitsWithBoards;
        }

        /// <summary>
        /// Individual movements report no division. Otherwise every pair number from 1 to
        /// NumberOfContestants is checked, and one pair found sitting both north-south and
        /// east-west is enough to return false. With no contestants the loop does not run and the
        /// result is true.
        /// </summary>
        public virtual bool GetCalculatedValueHasNorthSouthEastWestDivision()
        {
            if (this.IsIndividual)
            {
                return false;
            }

            // Pairs that are never seated have no seatings and cannot break the division.
            for (int pairNumber = 1; pairNumber <= this.NumberOfContestants; pairNumber++)
            {
                var seatings =
                        this.GetSeatingsWithParticipant(pairNumber);

                // If pairNumber sits East sometimes, it has no NS-EW division
                if (seatings.Any(s => s.NorthSouth == pairNumber)
                    & seatings.Any(s => s.EastWest == pairNumber))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// For each round finds the largest number of tables playing the same board group at once,
        /// and returns the largest of those over all rounds; 0 when there are no rounds.
        /// </summary>
        public virtual int GetCalculatedValueMaxNumberOfDuplicatedBoardGroups()
        {
            int maxBoardgroupsInATime = 0;

            var roundSeatingsDictionary = this.GetRoundSeatingsDictionary();
            foreach (var list in roundSeatingsDictionary.Values)
            {
                // A round whose tables play groups 1, 1 and 2 gives 2, since group 1 is in play at
                // two tables that round.
                int maxBoardGroupsInARound =
                    list.GroupBy(seating => seating.BoardGroup)
                        .OrderByDescending(group => group.Count())
                        .First()
                        .Count();
                if (maxBoardGroupsInARound > maxBoardgroupsInATime)
                {
                    maxBoardgroupsInATime = maxBoardGroupsInARound;
                }
            }

            return maxBoardgroupsInATime;
        }

        /// <summary>
        /// Distinct table numbers from the seating list, returned as a HashSet.
        /// </summary>
        public virtual IEnumerable<int> GetAllTAbleNumbers()
        {
            return this.GetSeatingsList().OrderBy(s => s.Table).Select(s => s.Table).ToHashSet();
        }

        /// <summary>
        /// Computed on first read and cached; after changing seatings by means other than
        /// AddSeating or ResetSeatings, call ResetIsTeamsMovement so the next read recomputes.
        /// </summary>
        public bool IsTeamsMovement 
        {
            get
            {
                if (!_isTeamsMovement.HasValue)
                {
                   _isTeamsMovement = this.GetCalculatedValueIsTeamsMovement();
                }

                return _isTeamsMovement.Value;
            }
        }

        /// <summary>
        /// Within each board group, every north-south pair's team mate, as given by
        /// GetCompetititorNumberTeamMate, must play the same boards in the east-west seat but not
        /// against that pair at the same table. The first seating that breaks either rule returns
        /// false; a movement with no seatings returns true.
        /// </summary>
        private bool GetCalculatedValueIsTeamsMovement()
        {
            var seatingsPerBoardgroup = this.GetSeatingsGroupedByBoardgroup();

            foreach (var kvp in seatingsPerBoardgroup)
            {
                var groupSeatings = kvp.Value;

                for (int idx = 0; idx <= groupSeatings.Count - 1; idx++)
                {
                    Seating seating = groupSeatings[idx];
                    int ns = seating.NorthSouth;
                    int mates = ns.GetCompetititorNumberTeamMate();
                    // The team mate facing its own team at the same table rules out a teams
                    // movement.
                    if (seating.EastWest == mates)
                    {
                        return false;
                    }

                    // The mate has to appear east-west somewhere in the same board group.
                    var ews = groupSeatings.Select(s => s.EastWest);
                    if (!ews.Any(ew => ew == mates))
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Returns the first seating in list order for that round where the participant matches in
        /// the given direction, using AnyContestantEquals; when none matches,
        /// Seating.EmptySeating() is returned instead of null.
        /// </summary>
        public virtual Seating FindSeatingForParticipantInRound(
            int participantNumber,
            int roundNumber,
            PairDirection direction = PairDirection.NotSet)
        {
            var foundSeating = this.BridgeSeatings()
                          .Where(seating => seating.Round == roundNumber && seating.AnyContestantEquals(participantNumber, direction))
                          .FirstOrDefault();

            if(foundSeating == null)
            {
                return Seating.EmptySeating();
            }

            return foundSeating;

        }

        /// <summary>
        /// Complete means exactly one seating per table per round by count: 7 rounds and 8 tables
        /// need 56 seatings. Only the count is compared, so duplicate or missing table-round
        /// combinations are not detected.
        /// </summary>
        public virtual bool IsComplete()
        {
            return this.BridgeSeatings().Count == this.NumberOfRounds * this.NumberOfTables;
        }

        /// <summary>
        /// Gets a list of the tablenumbers available in the movement
        /// </summary>
        /// <returns></returns>
        public IEnumerable<int> GetTableNumbers()
        {
            // Distinct runs lazily over the list captured now, so the numbers are produced when
            // the caller enumerates them.
            return this.BridgeSeatings().Select(s => s.Table).Distinct();
        }

        /// <summary>
        /// Tables that play the given board group in the given round; empty when none do.
        /// </summary>
        public virtual List<int> GetTablesForBoardGroupInRound(int boardGroupNumber, int roundNumber)
        {
            return
                this.BridgeSeatings()
                    .Where(seating => seating.BoardGroup == boardGroupNumber && seating.Round == roundNumber)
                    .Select(seating => seating.Table)
                    .ToList();
        }

        /// <summary>
        /// Returns the numbers seated with the participant in that round: the three other seats for
        /// individuals, one opponent for pairs. Throws ArgumentException on an empty movement and
        /// InvalidOperationException when the participant has no seating in that round.
        /// </summary>
        public virtual IEnumerable<int> GetOtherPlayers(int roundNumber, int pairNumber)
        {
            List<Int32> otherPlayers = new List<Int32>();

            if (this.BridgeSeatings().Count == 0)
            {
                throw new ArgumentException("Movement should have seatings");
            }

            // The single & evaluates both sides, which gives the same result as && for these
            // bools.
            Seating currentSeating =
                this.GetSeatingsList()
                    .Where(s => s.Round == roundNumber & (s.North == pairNumber || s.East == pairNumber || s.South == pairNumber || s.West == pairNumber)).FirstOrDefault();

            if (currentSeating == null)
            {
                throw new InvalidOperationException(
                    $"No seating could be found for roundnumber {roundNumber} and pair number {pairNumber}");
            }

            // Every seat that does not hold the participant is added, so empty seats holding 0 are
            // returned as well.
            if (this.IsIndividual)
            {
                if (currentSeating.North != pairNumber)
                {
                    otherPlayers.Add(currentSeating.North);
                }

                if (currentSeating.South != pairNumber)
                {
                    otherPlayers.Add(currentSeating.South);
                }

                if (currentSeating.East != pairNumber)
                {
                    otherPlayers.Add(currentSeating.East);
                }

                if (currentSeating.West != pairNumber)
                {
                    otherPlayers.Add(currentSeating.West);
                }
            }
            else
            {
                // For pairs the opponent is East when the participant sits North, otherwise North,
                // so a participant in the East seat gets North back.
                int otherPlayer;
                if (currentSeating.North == pairNumber)
                {
                    otherPlayer = currentSeating.East;
                }
                else
                {
                    otherPlayer = currentSeating.North;
                }

                otherPlayers.Add(otherPlayer);
            }

            return otherPlayers;
        }

        /// <summary>
        /// Positions number the seats two per table, so the valid range runs up to twice
        /// NumberOfTables. Odd positions give the north-south participant and even ones the
        /// east-west participant at table (position + 1) / 2: position 5 is table 3 north-south, 6
        /// is table 3 east-west. First() throws when that table has no seating in the round.
        /// </summary>
        public virtual int GetParticipantOnPosition(int roundNumber, int position)
        {
            // Positions past the last table give 0 instead of searching a table that does not
            // exist.
            if (position > this.NumberOfTables * 2)
            {
                return 0;
            }

            return this.BridgeSeatings()
                .Where(seating => seating.Round == roundNumber && seating.Table == (position + 1) / 2)
                .Select(seating => position.IsOdd() ? seating.NorthSouth : seating.EastWest).First();
        }

        /// <summary>
        /// Inverse of GetParticipantOnPosition: the north-south pair at table 3 gets position 5 and
        /// the east-west pair gets 6. A participant not found in that round gives 0.
        /// </summary>
        public virtual int GetPositionOfParticipant(int roundnumber, int participantNumber)
        {
            Seating foundSeating =
                this.BridgeSeatings()
                    .Where(
                        seating =>
                        seating.Round == roundnumber
                        && (seating.NorthSouth == participantNumber || seating.EastWest == participantNumber))
                    .FirstOrDefault();

            if (foundSeating == null)
            {
                return 0;
            }

            if (foundSeating.NorthSouth == participantNumber)
            {
                return foundSeating.Table * 2 - 1;
            }

            return foundSeating.Table * 2;
        }

        /// <summary>
        /// Groups the seatings by table and wraps each group in a MovementTable; group keys are
        /// distinct, so Add does not hit an existing key.
        /// </summary>
        public virtual Dictionary<int, MovementTable> CreateTableDictionary()
        {
            Dictionary<int, MovementTable> retval = new Dictionary<int, MovementTable>();
            foreach (var tg in BridgeSeatings().GroupBy(seating => seating.Table).Select(grp => new { Table = grp.Key, Seatings = grp}))
            {
                retval.Add(tg.Table, new MovementTable(tg.Table, tg.Seatings));
            }

            return retval;
        }

        /// <summary>
        /// Same as CreateTableDictionary but grouped by round into MovementRound objects.
        /// </summary>
        public virtual Dictionary<int, MovementRound> CreateRoundDictionary()
        {
            Dictionary<int, MovementRound> retval = new Dictionary<int, MovementRound>();
            foreach (var rg in BridgeSeatings().GroupBy(seating => seating.Round).Select(grp => new { Round = grp.Key, Seatings = grp }))
            {
                retval.Add(rg.Round, new MovementRound(rg.Round, rg.Seatings));
            }

            return retval;
        }

        /// <summary>
        /// Builds participant number to (round to seating), sorted on both levels. North-south
        /// seatings are entered first; east-west and, for individuals, south and west seatings are
        /// merged in afterwards. When a participant already has a seating for a round, the earlier
        /// entry is kept and the later one is dropped.
        /// </summary>
        public virtual SortedDictionary<int, SortedDictionary<int, Seating>> GetParticipantDictionary()
        {
            SortedDictionary<int, SortedDictionary<int, Seating>> retval = new SortedDictionary<int, SortedDictionary<int, Seating>>();

            // Let's determine the seatings per (north south/east west) participant
            // So we can lookup them historial data very fast

            // First those sitting north-south
            var nsSeatings = 
                from seating in BridgeSeatings().Where(seating => seating.HasNorthSouthParticipant == true)
                group seating by seating.NorthSouth into seatingGroup
                select new { NorthSouth = seatingGroup.Key, Seatings = seatingGroup };

            // Secondly east-west
            var ewSeatings = 
                from seating in BridgeSeatings().Where(seating => seating.HasEastWestParticipant == true)
                group seating by seating.EastWest into seatingGroup
                select new { EastWest = seatingGroup.Key, Seatings = seatingGroup };

            // ToDictionary keyed on round throws ArgumentException if one participant has two
            // north-south seatings in the same round.
            foreach (var pair in nsSeatings)
            {
                SortedDictionary<int, Seating> seatingsDict =
                    new SortedDictionary<int, Seating>(pair.Seatings.ToDictionary(seating => seating.Round));
                retval.Add(pair.NorthSouth, seatingsDict);
            }

            foreach (var pair in ewSeatings)
            {
                var seatingsDict = pair.Seatings.ToDictionary(seating => seating.Round);

                // The participant may already be present from its north-south seatings; only
                // rounds not yet filled are added.
                if (retval.ContainsKey(pair.EastWest))
                {
                    foreach (var keyvalue in seatingsDict)
                    {
                        if (!retval[pair.EastWest].ContainsKey(keyvalue.Key))
                        {
                            retval[pair.EastWest].Add(keyvalue.Key, keyvalue.Value);
                        }
                    }
                }
                else
                {
                    SortedDictionary<int, Seating> newDictionary =
                        new SortedDictionary<int, Seating>(seatingsDict);
                    retval.Add(pair.EastWest, newDictionary);
                }
            }

            // South and west seats are merged the same way only for individual movements, where
            // each seat holds a single player.
            if (this.IsIndividual)
            {
                // First those sitting south
                var sSeatings =
                    from seating in this.BridgeSeatings().Where(seating => seating.HasSouthParticipant == true)
                    group seating by seating.South into seatingGroup
                    select new { south = seatingGroup.Key, Seatings = seatingGroup };

                // And now those sitting west
                var wSeatings =
                    from seating in this.BridgeSeatings().Where(seating => seating.HasWestParticipant == true)
                    group seating by seating.West into seatingGroup
                    select new { west = seatingGroup.Key, Seatings = seatingGroup };

                foreach (var pair in sSeatings)
                {
                    var seatingsDict = pair.Seatings.ToDictionary(seating => seating.Round);

                    if (retval.ContainsKey(pair.south))
                    {
                        foreach (var keyvalue in seatingsDict)
                        {
                            if (!retval[pair.south].ContainsKey(keyvalue.Key))
                            {
                                retval[pair.south].Add(keyvalue.Key, keyvalue.Value);
                            }
                        }
                    }
                    else
                    {
                        SortedDictionary<int, Seating> newDictionary =
                            new SortedDictionary<int, Seating>(seatingsDict);
                        retval.Add(pair.south, newDictionary);
                    }
                }

                foreach (var pair in wSeatings)
                {
                    var seatingsDict = pair.Seatings.ToDictionary(seating => seating.Round);

                    if (retval.ContainsKey(pair.west))
                    {
                        foreach (var keyvalue in seatingsDict)
                        {
                            if (!retval[pair.west].ContainsKey(keyvalue.Key))
                            {
                                retval[pair.west].Add(keyvalue.Key, keyvalue.Value);
                            }
                        }
                    }
                    else
                    {
                        SortedDictionary<int, Seating> newDictionary =
                            new SortedDictionary<int, Seating>(seatingsDict);
                        retval.Add(pair.west, newDictionary);
                    }
                }
            }

            return retval;
        }

        /// <summary>
        /// Like GetParticipantDictionary but from the four single seats, skipping seats holding 0
        /// or less. North entries are placed first and win a round clash; south, east and west
        /// follow in that order, each adding only rounds not yet present for the participant.
        /// </summary>
        public virtual SortedDictionary<int, SortedDictionary<int, Seating>> GetIndividualParticipantDictionary()
        {
            SortedDictionary<int, SortedDictionary<int, Seating>> retval = new SortedDictionary<int, SortedDictionary<int, Seating>>();

            // First those sitting north
            var nSeatings =
                from seating in this.BridgeSeatings().Where(seating => seating.North > 0)
                group seating by seating.North into seatingGroup
                select new { participant = seatingGroup.Key, Seatings = seatingGroup };

            // Now those sitting south
            var sSeatings =
                from seating in this.BridgeSeatings().Where(seating => seating.South > 0)
                group seating by seating.South into seatingGroup
                select new { participant = seatingGroup.Key, Seatings = seatingGroup };

            // Now those sitting east
            var eSeatings =
                from seating in this.BridgeSeatings().Where(seating => seating.East > 0)
                group seating by seating.East into seatingGroup
                select new { participant = seatingGroup.Key, Seatings = seatingGroup };

            // Now those sitting west
            var wSeatings =
                from seating in this.BridgeSeatings().Where(seating => seating.West > 0)
                group seating by seating.West into seatingGroup
                select new { participant = seatingGroup.Key, Seatings = seatingGroup };

            // ToDictionary on round throws if the same player sits North twice in one round.
            foreach (var pair in nSeatings)
            {
                SortedDictionary<int, Seating> seatingsDict =
                    new SortedDictionary<int, Seating>(pair.Seatings.ToDictionary(seating => seating.Round));
                retval.Add(pair.participant, seatingsDict);
            }

            foreach (var source in new[] { sSeatings, eSeatings, wSeatings })
            {
                foreach (var pair in source)
                {
                    var seatingsDict = pair.Seatings.ToDictionary(seating => seating.Round);

                    if (retval.ContainsKey(pair.participant))
                    {
                        foreach (var keyvalue in seatingsDict)
                        {
                            if (!retval[pair.participant].ContainsKey(keyvalue.Key))
                            {
                                retval[pair.participant].Add(keyvalue.Key, keyvalue.Value);
                            }
                        }
                    }
                    else
                    {
                        SortedDictionary<int, Seating> newDictionary =
                            new SortedDictionary<int, Seating>(seatingsDict);
                        retval.Add(pair.participant, newDictionary);
                    }
                }
            }

            return retval;
        }

        /// <summary>
        /// Subtracts the sum of all north-south and east-west numbers seated in the round from
        /// sumContestants. If sumContestants is the sum of all numbers, the difference is the
        /// number not seated: contestants 1 to 5 sum to 15, seatings (1,2) and (3,4) sum to 10,
        /// which leaves 5.
        /// </summary>
        public virtual int GetContestantWithWTInRound(int round, int WT, int sumContestants)
        {
            int playersInRound = 0;
            foreach (var seating in BridgeSeatings().Where(s => s.Round == round).ToList())
            {
                playersInRound += (seating.NorthSouth + seating.EastWest);
            }

            return sumContestants - playersInRound;
        }

        /// <summary>
        /// Only the NorthSouth and EastWest directions are checked; any other direction, NotSet
        /// included, returns false.
        /// </summary>
        public virtual bool HasSeatingInDirection(int participantNumber, PairDirection direction)
        {
            if (direction == PairDirection.NorthSouth)
            {
                return
                    this.BridgeSeatings().Where(s => s.NorthSouth == participantNumber)
                        .Any();
            }

            if (direction == PairDirection.EastWest)
            {
                return
                    this.BridgeSeatings()
                        .Where(s => s.EastWest == participantNumber)
                        .Any();
            }

            return false;
        }

        public virtual Seating GetSeatingByRoundAndTable(int roundNumber, int tableNumber)
        {
            // An empty movement throws here; a missing round-table combination makes First() throw
            // InvalidOperationException.
            if (BridgeSeatings() == null || BridgeSeatings().Count == 0)
            {
                throw new InvalidOperationException("Movement should have seatings");
            }

            return BridgeSeatings().Where(seating => seating.Round == roundNumber && seating.Table == tableNumber).First();
        }

        /// <summary>
        /// Tells whether the seating at this table in this round is the last one actually played
        /// there. Later seatings at the same table count only when North or East is filled and
        /// neither of them is in absentParticipants.
        /// </summary>
        public virtual bool IsLastRoundSeating(int roundNumber, int tableNumber, IEnumerable<int> absentParticipants)
        {
            if (BridgeSeatings() == null || BridgeSeatings().Count == 0)
            {
                throw new InvalidOperationException("Movement should have seatings");
            }

            // The movement's last round by NumberOfRounds is last without looking at later
            // seatings.
            if (roundNumber == NumberOfRounds)
            {
                return true;
            }

            List<Seating> otherSeatings =
                           BridgeSeatings()
                               .Where(seating => seating.Round > roundNumber && seating.Table == tableNumber).ToList();

            foreach (var seating in otherSeatings)
            {
                // A later seating with North and East both 0 is empty, and one with an absent
                // North or East player is treated as not played; any other later seating makes
                // this round not the last.
                if (!(seating.North == 0 && seating.East == 0) && !(absentParticipants.Contains(seating.North) || absentParticipants.Contains(seating.East)))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Gets a list with the contestants
        /// </summary>
        /// <returns></returns>
        public IEnumerable<int> GetContestants()
        {
            // Flattens the participant numbers of every seating via GetParticipants and removes
            // duplicates; the query is lazy and runs when enumerated.
            return this.GetSeatingsList().SelectMany(seating => seating.GetParticipants(), (seating, contestant) => contestant)
                          .Distinct();
        }

        /// <summary>
        /// Distinct board groups above 0, so seatings without a board group are left out.
        /// </summary>
        public IEnumerable<int> GetBoardGroups()
        {
            return this.GetSeatingsList().Where(seating => seating.BoardGroup > 0).Select(seating => seating.BoardGroup).Distinct();
        }

        /// <summary>
        /// True when the participant holds any of the four seats in that round.
        /// </summary>
        public bool ContestantIsActiveInRound(int participantNumber, int roundNumber)
        {
            return this.GetSeatingsList()
                    .Where(
                        seating =>
                        seating.Round == roundNumber
                        && (seating.North == participantNumber || seating.East == participantNumber
                            || seating.South == participantNumber || seating.West == participantNumber)).Any();
        }

        /// <summary>
        /// Not supported for individual movements, which throw NotImplementedException. For each
        /// pair from 1 to NumberOfContestants it counts meetings that either reach a new opponent
        /// group or repeat an opponent already met, and returns the largest count over all pairs.
        /// The first result is cached, so later calls return it whatever pairNumberIncrease they
        /// pass.
        /// </summary>
        public int DetermineNumberOfMatches(int? pairNumberIncrease = null)
        {
            if (this.IsIndividual)
            {
                throw new NotImplementedException();
            }

            if(_calculatedNumberOfMatches.HasValue)
            {
                return this._calculatedNumberOfMatches.ToInteger();
            }

            int nrMatches = 0;
            // Walks the pair's seatings in board-group order, as returned by
            // GetSeatingsWithParticipant.
            for (int curparnr = 1; curparnr <= NumberOfContestants; curparnr++)
            {
                var seatingsInMovementForCurrentPairnumber = this.GetSeatingsWithParticipant(curparnr, null, pairNumberIncrease);

                HashSet<int> possibleOpponents = new HashSet<int>();
                HashSet<int> opponents = new HashSet<int>();
                int currentOpponentPairnumber = 0;

                int incorrectMovementMeetings = 0;

                foreach (var seatingInMovement in seatingsInMovementForCurrentPairnumber)
                {
                    if (seatingInMovement.NorthSouth == curparnr)
                    {
                        currentOpponentPairnumber = seatingInMovement.EastWest; // East West
                    }

                    if (seatingInMovement.EastWest == curparnr)
                    {
                        currentOpponentPairnumber = seatingInMovement.NorthSouth; // North South
                    }

                    // Opponent numbers are grouped two by two: 1 and 2 map to 1, 3 and 4 to 2, 5
                    // and 6 to 3.
                    int opponentEvenPairnumber = (currentOpponentPairnumber - 1) / 2 + 1;
                    // Meeting 3, 4, 5 and 3 again counts: 3 (new group 2), skips 4 (group 2 seen,
                    // 4 new), counts 5 (new group 3), counts 3 again (repeat), giving 3.
                    if (!possibleOpponents.Contains(opponentEvenPairnumber) || opponents.Contains(currentOpponentPairnumber))
                    {
                        incorrectMovementMeetings++;
                    }

                    opponents.Add(currentOpponentPairnumber);
                    possibleOpponents.Add(opponentEvenPairnumber);
                }

                // The result is the worst pair's count, not a sum over pairs.
                nrMatches = Math.Max(nrMatches, incorrectMovementMeetings);
            }

            _calculatedNumberOfMatches = nrMatches;
            return nrMatches;
        }

        /// <summary>
        /// Maps each of the four seat numbers of every seating that has participants and a board
        /// group to the set of board groups it plays. Seats holding 0 are not filtered out, so 0
        /// can appear as a key.
        /// </summary>
        public Dictionary<int, HashSet<int>> GetBoardgroupsPerParticipant()
        {
            // create participant to boardgroup
            var contributions =
                GetSeatingsList()
                    .Where(seating => seating.HasParticipants && seating.HasBoardgroup)
                    .Select(seating => new { Participants = new[] { seating.North, seating.East, seating.South, seating.West }, Boardgroup = seating.BoardGroup });

            Dictionary<int, HashSet<int>> boardgroupsPerParticipant = new Dictionary<int, HashSet<int>>();
            foreach (var contribution in contributions)
            {
                foreach (int participant in contribution.Participants)
                {
                    if (!boardgroupsPerParticipant.ContainsKey(participant))
                    {
                        boardgroupsPerParticipant.Add(participant, new HashSet<int>());
                    }

                    boardgroupsPerParticipant[participant].Add(contribution.Boardgroup);
                }
            }

            return boardgroupsPerParticipant;
        }

        /// <summary>
        /// Lists participants from 1 to NumberOfContestants whose seatings all use one table
        /// number; a participant with no seatings has zero tables and is not listed.
        /// </summary>
        public IEnumerable<int> GetFixedTableParticipantNumbers()
        {
            List<int> result = new List<int>();

            for (int curparnr = 1; curparnr <= NumberOfContestants; curparnr++)
            {
                int currentParticipant = curparnr;
                var currentPossibleTables =
                    GetSeatingsList()
                    .Where(s => s.North == currentParticipant || s.South == currentParticipant || s.East == currentParticipant || s.West == currentParticipant)
                    .Select(s => s.Table).Distinct().Count();
                if (currentPossibleTables == 1)
                {
                    result.Add(currentParticipant);
                }
            }

            return result;
        }

        /// <summary>
        /// For each pair of contestants that meets more than once, stores the number of
        /// meetings. Three meetings give 3.
        /// </summary>
        public IDictionary<OrderedCompositeKey, int> MultipleMeetingContestants()
        {
            // For every contestant pair i < j, counts the seatings where both appear in any seat;
            // pairs sharing one seating or none are left out. The counting runs over all pairs for
            // each pair check, so its cost grows with the square of NumberOfContestants times the
            // number of seatings.
            ConcurrentDictionary<OrderedCompositeKey, int> errorcounter = new ConcurrentDictionary<OrderedCompositeKey, int>();

            List<Seating> seatingsList = GetSeatingsList();

            for (int contestant1Index = 1; contestant1Index <= this.NumberOfContestants - 1; contestant1Index++)
            {
                int contestant2Index = contestant1Index + 1;
                while (contestant2Index <= NumberOfContestants)
                {
                    // Count the number of times this couple meets in this movement
                    int meetingsOfCouple = seatingsList.Where(
                        seating => seating.AnyContestantEquals(contestant1Index, PairDirection.NotSet)
                            && seating.AnyContestantEquals(contestant2Index, PairDirection.NotSet))
                        .Select(seating => seating.North).Count();

                    // A single meeting is correct. We are only interested in 'too many'
                    if (meetingsOfCouple > 1)
                    {
                        // The value passed is the number of extra meetings, meetingsOfCouple - 1,
                        // so three shared seatings pass 2.
                        errorcounter.AddOrIncrement(
                            new OrderedCompositeKey(contestant1Index, contestant2Index),
                            meetingsOfCouple - 1);
                    }

                    contestant2Index++;
                }
            }

            return errorcounter;
        }

        /// <summary>
        /// True when no contestant pair shares more than one seating.
        /// </summary>
        public bool ContestantsMeetOnce()
        {
            return !this.MultipleMeetingContestants().Any();
        }

        /// <summary>
        /// For individual movements only, moves absent players of each round into the North or East
        /// seat by swapping them with their partner, West with East and South with North.
        /// absentParticipantsPerRound must hold an entry for every round present in the seatings,
        /// otherwise the indexer throws KeyNotFoundException.
        /// </summary>
        public void SetAbsentPlayersToNorthOrEast(
            SortedDictionary<int, List<int>> absentParticipantsPerRound)
        {
            if (!this.IsIndividual)
            {
                return;
            }

            foreach (Seating seating in this.BridgeSeatings())
            {
                foreach (int participant in absentParticipantsPerRound[seating.Round])
                {
                    if (seating.HasParticipant(participant))
                    {
                        // Swapping through tmp exchanges the two seats, so the partner who was
                        // East now sits West.
                        if (seating.West == participant)
                        {
                            // Oost west -> west oost
                            int tmp = seating.East;
                            seating.East = seating.West;
                            seating.West = tmp;
                        }

                        // Same exchange for the north-south side: the absent player moves to North
                        // and the partner to South.
                        if (seating.South == participant)
                        {
                            // zuid noord -> noord zuid
                            int tmp = seating.South;
                            seating.South = seating.North;
                            seating.North = tmp;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// With originalSectionNumber null every seating moves to the new section; otherwise only
        /// seatings of that section change.
        /// </summary>
        public void ReplaceSectionNumber(int newSectionNumber, int? originalSectionNumber = null)
        {
            foreach (Seating seating in this.BridgeSeatings().Where(se => originalSectionNumber != null ? se.Section == (int)originalSectionNumber : true))
            {
                seating.Section = newSectionNumber;
            }
        }

        /// <summary>
        /// Drops the cached teams result so the next IsTeamsMovement read recomputes it from the
        /// seatings.
        /// </summary>
        public void ResetIsTeamsMovement()
        {
            _isTeamsMovement = null;
        }

        /// <summary>
        /// Replaces the stored list with an empty one and clears the teams cache; the next
        /// BridgeSeatings call stores whatever GetSeatingsList returns.
        /// </summary>
        public void ResetSeatings()
        {
            _seatingsList = new List<Seating>();
            ResetIsTeamsMovement();
        }

        public void SetFixedBoardFractionToCalculatedValue()
        {
            // GetCalculatedFixedboardFraction throws on an empty movement, so this setter throws
            // as well; a raw 0.6666 is stored as 0.67.
            var calculatedValue = this.GetCalculatedFixedboardFraction();

            // two didgits is 1 percent precise
            this.FixedBoardFraction = Math.Round(calculatedValue, 2, MidpointRounding.AwayFromZero);
        }

        /// <summary>
        /// Stores the computed division, which is false for individual movements.
        /// </summary>
        public void SetHasNorthSouthEastWestDivisionToCalculatedValue()
        {
            this.HasNorthSouthEastWestDivision = this.GetCalculatedValueHasNorthSouthEastWestDivision();
        }

        /// <summary>
        /// Builds the seating from the given numbers and appends it to the list from
        /// BridgeSeatings. The new seating stays only if GetSeatingsList returns that same list
        /// instance on later calls. The teams cache is cleared because the new seating can change
        /// the result.
        /// </summary>
        public virtual void AddSeating(
            int roundNumber,
            int tableNumber,
            int northSouth,
            int eastWest,
            int boardGroupNumber,
            int sectionNumber)
        {
            Seating newSeating = new Seating(northSouth, eastWest, boardGroupNumber, tableNumber, roundNumber, sectionNumber);
            this.BridgeSeatings().Add(newSeating);
            ResetIsTeamsMovement();
        }

        /// <summary>
        /// Applies a validated permutation of pair numbers to all four seats of every seating; each
        /// seat reads its old value, so swaps such as {1→2, 2→1} work without a temporary. Every
        /// non-zero seat number must be a key of the table, otherwise the indexer throws
        /// KeyNotFoundException.
        /// </summary>
        public void RenumberPairs(Dictionary<int, int> renumberTable)
        {
            // The mapping is validated against NumberOfContestants as the highest allowed number.
            if (!this.IsCorrectRenumberTable(renumberTable, this.NumberOfContestants))
            {
                throw new ArgumentException("Renumber table is not correct");
            }

            foreach (Seating seating in this.BridgeSeatings())
            {
                if (seating.North > 0)
                {
                    seating.North = renumberTable[seating.North];
                }

                if (seating.South > 0)
                {
                    seating.South = renumberTable[seating.South];
                }

                if (seating.East > 0)
                {
                    seating.East = renumberTable[seating.East];
                }

                if (seating.West > 0)
                {
                    seating.West = renumberTable[seating.West];
                }
            }
        }

        /// <summary>
        /// Maps every table number above 0 through the permutation, after validating it against the
        /// same NumberOfContestants bound as RenumberPairs; a table number missing from the keys
        /// makes the indexer throw.
        /// </summary>
        public void RenumberTables(Dictionary<int, int> renumberTable)
        {
            if (!this.IsCorrectRenumberTable(renumberTable, this.NumberOfContestants))
            {
                throw new ArgumentException("Renumber table is not correct");
            }

            foreach (var seating in this.BridgeSeatings())
            {
                if (seating.Table > 0)
                {
                    seating.Table = renumberTable[seating.Table];
                }
            }
        }

        /// <summary>
        /// Same as RenumberTables for round numbers: validated against the NumberOfContestants
        /// bound, and only rounds above 0 are mapped.
        /// </summary>
        public void RenumberRounds(Dictionary<int, int> renumberTable)
        {
            if (!this.IsCorrectRenumberTable(renumberTable, this.NumberOfContestants))
            {
                throw new ArgumentException("Renumber table is not correct");
            }

            foreach (var seating in this.BridgeSeatings())
            {
                if (seating.Round > 0)
                {
                    seating.Round = renumberTable[seating.Round];
                }
            }
        }

        /// <summary>
        /// Same for board group numbers above 0; seatings without a board group keep 0.
        /// </summary>
        public void RenumberBoardgroups(Dictionary<int, int> renumberTable)
        {
            if (!this.IsCorrectRenumberTable(renumberTable, this.NumberOfContestants))
            {
                throw new ArgumentException("Renumber table is not correct");
            }

            foreach (var seating in this.BridgeSeatings())
            {
                if (seating.BoardGroup > 0)
                {
                    seating.BoardGroup = renumberTable[seating.BoardGroup];
                }
            }
        }

        /// <summary>
        /// Moves the participant to one table for the whole movement by swapping table numbers with
        /// whoever sits there in each round. A target one past the last table grows NumberOfTables;
        /// anything further returns an empty list. Returns the participant's seatings that end up
        /// at the target table.
        /// </summary>
        public List<Seating> FixPairOnTable(int participantNumber, int tableNumber)
        {
            List<Seating> returnvalue = new List<Seating>();
            if (tableNumber > this.NumberOfTables + 1)
            {
                return returnvalue;
            }

            // Naming the next free table number extends the movement by one table.
            if (tableNumber == this.NumberOfTables + 1)
            {
                this.NumberOfTables = tableNumber;
            }

            foreach (Seating seating in this.GetSeatingsWithParticipant(participantNumber).ToList())
            {
                if (seating.Table != tableNumber)
                {
                    // SingleOrDefault throws InvalidOperationException if two seatings share the
                    // target table in one round.
                    var currentSeating = this.GetSeatingsList().SingleOrDefault(s => s.Round == seating.Round && s.Table == tableNumber);
                    // With nobody at the target table in that round there is no swap partner; the
                    // seating stays where it is and is left out of the result.
                    if (currentSeating == null)
                    {
                        continue;
                    }

                    // Swapping both table numbers keeps one seating per table per round:
                    // participant 5 at table 2 moving to table 4 sends the table-4 seating of that
                    // round to table 2.
                    currentSeating.Table = seating.Table;
                    seating.Table = tableNumber;
                }

                returnvalue.Add(seating);
            }

            return returnvalue;
        }

        /// <summary>
        /// Picks the participant's first seating in list order with a round above 0, which need not
        /// be the lowest round, and fixes the participant to that table. Returns an empty list when
        /// the participant has no such seating.
        /// </summary>
        public List<Seating> FixPairOnTheirFirstTable(int participantNumber)
        {
            var firstSeating =
                this.BridgeSeatings()
                    .Where(
                        seating =>
                        seating.Round > 0
                        && (seating.North == participantNumber || seating.East == participantNumber
                            || seating.South == participantNumber || seating.West == participantNumber))
                    .FirstOrDefault();

            if (firstSeating != null)
            {
                return this.FixPairOnTable(participantNumber, firstSeating.Table);
            }

            return new List<Seating>();
        }

        /// <summary>
        /// Accepts a mapping only when it is a permutation of one set of numbers: distinct values,
        /// all at least 1, none above maxNumber when given, and keys and values forming the same
        /// set. {1→3, 3→1} passes; {1→2} fails because 2 is not a key. An empty table makes Min()
        /// throw InvalidOperationException.
        /// </summary>
        private bool IsCorrectRenumberTable(Dictionary<int, int> table, int? maxNumber = null)
        {
            var existingNumbers = table.Select(element => element.Key).ToHashSet();
            var designedNumbers = table.Select(element => element.Value).ToHashSet();

            if (existingNumbers.Count != table.Count)
            {
                return false;
            }

            if (designedNumbers.Count != table.Count)
            {
                return false;
            }

            if (existingNumbers.Min() < 1)
            {
                return false;
            }

            if (designedNumbers.Min() < 1)
            {
                return false;
            }

            if (maxNumber != null)
            {
                if (existingNumbers.Max() > (int)maxNumber)
                {
                    return false;
                }

                if (designedNumbers.Max() > (int)maxNumber)
                {
                    return false;
                }
            }

            // The two Except checks require the keys and values to be the same set, so no number
            // is mapped to one that is not itself renumbered.
            if (existingNumbers.Except(designedNumbers).Any())
            {
                return false;
            }

            if (designedNumbers.Except(existingNumbers).Any())
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Shows the name, adding ", description" only when the description has non-whitespace
        /// content.
        /// </summary>
        public override string ToString()
        {
            return this.Name + (String.IsNullOrWhiteSpace(this.Description) ? String.Empty : (", " + this.Description));
        }

        /// <summary>
        /// Hashes rounds, tables and name: 7 rounds and 4 tables give the text "704" followed by
        /// the name.
        /// </summary>
        public override int GetHashCode()
        {
            return ((this.NumberOfRounds * 100 + this.NumberOfTables).ToString() + this.Name).GetHashCode();
        }

        public override bool Equals(object obj)
        {
            return this.Equals(obj as BridgeMovement);
        }

        /// <summary>
        /// Equality rests on Id alone once the reference check fails; an unsaved movement with Id 0
        /// equals only itself.
        /// </summary>
        public bool Equals(BridgeMovement other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // Id 0 means not stored yet, so two different new movements never compare equal.
            if (this.Id == 0)
            {
                return false;
            }

            return this.Id.Equals(other.Id);
        }

        /// <summary>
        /// Both null counts as equal through the reference check; a null left with a non-null right
        /// is unequal.
        /// </summary>
        public static bool operator ==(BridgeMovement left, BridgeMovement right)
        {
            if (ReferenceEquals(left, right))
            {
                return true;
            }

            if (left is null)
            {
                return false; // contradiction with ref. equal check
            }

            // Equals sure handles the null check on right
            return left.Equals(right);
        }

        /// <summary>
        /// Mirrors the == operator with negated results, including the null cases.
        /// </summary>
        public static bool operator !=(BridgeMovement left, BridgeMovement right)
        {
            if (ReferenceEquals(left, right))
            {
                return false;
            }

            if (left is null)
            {
                return true; // contradiction with ref. equal check
            }

            // Equals sure handles the null check on right
            return !left.Equals(right);
        }

        /// <summary>
        /// Walks rounds 1 up to the new seating count and returns the first round whose seating
        /// differs between old and new: a round missing from the old seatings, a wait-table
        /// mismatch, or, when neither has a wait table, unequal seatings. Finding none gives the
        /// count plus one. Board groups and labels of the compared seatings are written along the
        /// way.
        /// </summary>
        private static int FindFirstRoundWithDifference(IEnumerable<Seating> newSeatings, IEnumerable<Seating> oldSeatings, int currentRoundInOldTable, int offset)
        {
            int firstDifferentRound = 0;
            bool foundDifferentRoundBeforeCircus = false;
            // The round range assumes the new seatings number their rounds from 1 up to their
            // count.
            int totalNumberofRounds = newSeatings.Count();
            bool hasWaitTableDifference = false;

            for (int currentRound = 1; currentRound <= totalNumberofRounds; currentRound++)
            {
                // Is the round larger then the previous number of rounds
                // Round added in movement maybe, so is different
                if (!oldSeatings.Any(s => s.Round == currentRound))
                {
                    // A round the old version lacks was added and counts as the first difference.
                    firstDifferentRound = currentRound;
                    foundDifferentRoundBeforeCircus = true;
                    break;
                }

                // Both rounds exist, so find it
                var oldSeating = oldSeatings.Where(s => s.Round == currentRound).FirstOrDefault();
                // currentSeating is read as the first seating of that round in the new list and is
                // used without a null check.
                var currentSeating = newSeatings.Where(s => s.Round == currentRound).FirstOrDefault();
                
                // The board group of the old seating is recalculated with the label offset, so old
                // and new compare on the same numbering.
                int calculatedCurrentRoundBoardgroup = oldSeating.CalculatedBoardgroup(offset);
                int calculatedLowBoardLabel = 0;
                int calculatedHighBoardLabel = 0;

                // Override when no sensible boardgroup known
                if (calculatedCurrentRoundBoardgroup > 0)
                {
                    // The recalculated group is written to the old seating and kept afterwards.
                    oldSeating.BoardGroup = calculatedCurrentRoundBoardgroup;
                }
                else
                {
                    // Without a usable board group the new seating's group and labels are cleared
                    // and the old labels are parked in locals, so the comparison below ignores
                    // labels on both sides.
                    currentSeating.BoardGroup = 0; // SHOW board labels
                    currentSeating.LowBoardLabel= 0;
                    currentSeating.HighBoardLabel = 0;
                    calculatedLowBoardLabel = oldSeating.LowBoardLabel;
                    calculatedHighBoardLabel = oldSeating.HighBoardLabel;
                    oldSeating.LowBoardLabel = 0;
                    oldSeating.HighBoardLabel = 0;
                }

                // Exactly one of the two seatings having a wait table counts as a difference.
                if (oldSeating.HasWaitTable ^ currentSeating.HasWaitTable)
                {
                    hasWaitTableDifference = true;
                }

                // Seatings are compared in full only when neither has a wait table; two wait-table
                // seatings are treated as equal.
                if (!hasWaitTableDifference && !oldSeating.HasWaitTable && !currentSeating.HasWaitTable)
                {
                    // Any other unequal content marks this round as the first difference.
                    if (!oldSeating.Equals(currentSeating))
                    {
                        hasWaitTableDifference = true;
                    }
                }

                // If there is a difference now, we can stop checking because no other difference
                // has to be calculated
                if (hasWaitTableDifference)
                {
                    firstDifferentRound = currentRound;
                    foundDifferentRoundBeforeCircus = true;
                    break;
                }

                // Restore applied override
                if (calculatedCurrentRoundBoardgroup == 0)
                {
                    // If No BoardGroup, then we found BoardLabels
                    oldSeating.LowBoardLabel = calculatedLowBoardLabel;
                    // The old labels are written back only when the loop goes on to the next
                    // round; when a difference ends the loop they stay at 0.
                    oldSeating.HighBoardLabel = calculatedHighBoardLabel;
                }
            }

            // No difference in any round gives one past the last round, which
            // GetFirstMovementDifferenceRounds then ignores.
            if (!foundDifferentRoundBeforeCircus)
            {
                // For 5 new rounds without differences this yields 6.
                firstDifferentRound = totalNumberofRounds + 1;
            }

            // Is the number of the round older then do we need a new version?
            // If not, then we will not create a new version and will use this as a standard version to 
            // generate the scoresheet from, so return high round number
            if (firstDifferentRound > currentRoundInOldTable)
            {
                // For a difference after the round the old table had reached, the rounds between
                // are checked again and the result moves back to the first one where exactly one
                // version has a wait table.
                for (int roundNumber = currentRoundInOldTable + 1; roundNumber <= firstDifferentRound; roundNumber++)
                {
                    // Is the round present in both versions (=not the difference round)?
                    if (oldSeatings.Any(s => s.Round == roundNumber))
                    {
                        var oldSeating = oldSeatings.Where(s => s.Round == roundNumber).FirstOrDefault();

                        // Yes, now Are both rounds the same (regular or wait)?
                        if (newSeatings.Any(s => s.Round == roundNumber))
                        {
                            var currentSeating = newSeatings.Where(s => s.Round == roundNumber).FirstOrDefault();

                            // A mismatch in wait-table handling restarts the movement from this
                            // round.
                            if (oldSeating.HasWaitTable ^ currentSeating.HasWaitTable)
                            {
                                // If the round is the same but different in handling wait table, then 
                                // we must recreate the movement from this round on
                                firstDifferentRound = roundNumber;
                                break;
                            }
                        }
                    }
                }
            }

            return firstDifferentRound;
        }

        /// <summary>
        /// Highest round at the given table, or 0 when the seating list is empty; Max() throws if
        /// the list has seatings but none at that table.
        /// </summary>
        private int NumberOfRoundsForTable(int tableNumber)
        {
            var seatingList = this.GetSeatingsList();
            if (seatingList != null && seatingList.Count > 0)
            {
                return
                   seatingList.Where(s => s.Table == tableNumber)
                       .Select(s => s.Round)
                       .Max();
            }

            return 0;
        }
    }
}
