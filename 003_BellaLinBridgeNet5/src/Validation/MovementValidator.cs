/*
 * Checks a bridge movement, the list of seatings that puts contestants and board groups at each
 * table in each round, against a set of consistency rules, and records each problem found as an
 * error or warning through the inherited AddError and AddWarning. Validate is the entry point: it
 * stops with a single warning when the movement has no seatings, then runs the checks in a fixed
 * order, and leaves out the last two when the scope is Direct. Each check reads the seatings from
 * the movement again, counts or compares their Round, Table, BoardGroup and seat values against
 * the header counts, and builds a result carrying the numbers involved. Two checks also set the
 * public flags IsContestantOncePerRound and IsContestantOncePerBoardgroup, so those flags describe
 * the movement only after the matching check has run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DomainTypes;
using BellaLin.Framework.Net5.Extensions;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using BellaLin.Framework.Net5.Validation;
using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Interfaces;
using BellaLin.Bridge.Net5.Properties;

namespace BellaLin.Bridge.Net5.Validation
{
    /// <summary>
    /// The base validator is typed with the movement, the error-code enum and the result type; the
    /// instance and scope given to the constructor are read back here as Instance and Scope.
    /// </summary>
    public class MovementValidator : ClassValidator<BridgeMovement, MovementValidationError, MovementValidationResult>
    {
        /// <summary>
        /// Table numbers at or above this value are exempt from the upper-bound test in
        /// SeatingValuesAreInRange: with 10 tables, table 12 is reported but table 3600 is not, and
        /// a negative table is reported either way.
        /// </summary>
        public const int CombiTableThreshold = 3598;
        /// <summary>
        /// Hides any base-class Logger with one bound to this class; Validate logs failing checks
        /// through it and the per-round and per-boardgroup checks write trace lines to it.
        /// </summary>
        protected new static ILoggingService Logger = LoggingProvider.GetClassLogger(typeof(MovementValidator));

        /// <summary>
        /// Set once by the constructor; when true, Validate skips both SeatingForEveryRoundAndTable
        /// and NoContestantNumbersMissing.
        /// </summary>
        private readonly bool _ignoreSeatingForEveryRoundAndTable;
        /// <summary>
        /// Backs IsContestantOncePerRound, so it stays false until ContestantOncePerRound has run.
        /// </summary>
        private bool _isContestantOncePerRound;

        /// <summary>
        /// The scope goes to the base class and later decides which checks Validate runs and when
        /// no-participation warnings are raised.
        /// </summary>
        public MovementValidator(BridgeMovement instance, ValidationScope scope, bool ignoreSeatingForEveryRoundAndTable = false, bool ignoreMissingContestantNumbers = false)
            : base(instance, scope)
        {
            _ignoreSeatingForEveryRoundAndTable = ignoreSeatingForEveryRoundAndTable;
        }

        /// <summary>
        /// Only ContestantOncePerRound can change this value, because the setter is private; it
        /// holds the outcome of the most recent run of that check.
        /// </summary>
        public bool IsContestantOncePerRound
        {
            get => _isContestantOncePerRound;
            private set => _isContestantOncePerRound = value;
        }

        /// <summary>
        /// Set by ContestantOncePerBoardgroup to true when no contestant appears twice in a board
        /// group; unlike IsContestantOncePerRound its setter is public, so callers can overwrite
        /// it.
        /// </summary>
        public bool IsContestantOncePerBoardgroup { get; set; }

        /// <summary>
        /// Runs the checks in turn and lets their results pile up, so one fault can be reported by
        /// several checks, for example a round number above NumberOfRounds both in
        /// SeatingValuesAreInRange and in HeaderDataCorrect.
        /// </summary>
        public override void Validate()
        {
            try
            {
                // An empty movement gets one NoSeatings warning and no other check; this also
                // keeps HeaderDataCorrect from calling Max on an empty sequence, which throws.
                if (Instance.GetSeatingsList().Count == 0)
                {
                    AddWarning(new MovementValidationResult("No seatings", MovementValidationError.NoSeatings));
                    return;
                }

                // These two run first and in every scope, so both public flags are refreshed on
                // each Validate call that finds seatings.
                ContestantOncePerRound(Instance);
                ContestantOncePerBoardgroup(Instance);

                // SeatingForEveryRoundAndTable and NoContestantNumbersMissing are both switched
                // off by the same constructor flag.
                if (!_ignoreSeatingForEveryRoundAndTable)
                    SeatingForEveryRoundAndTable(Instance);
                // These checks run in every scope and do not depend on one another's results.
                SeatingValuesAreInRange(Instance);
                ContestantsHaveBoardgroups(Instance);
                BoardgroupHasContestants(Instance);
                DifferentContestantsOnTable(Instance);
                if (!_ignoreSeatingForEveryRoundAndTable)
                    NoContestantNumbersMissing(Instance);
                NoBoardgroupNumbersMissing(Instance);
                NoRoundnumbersMissing(Instance);
                NoTablenumbersMissing(Instance);
                HeaderDataCorrect(Instance);

                // Direct scope ends here, so ContestantsMeetOnce and ContestantsHaveNoWaittable
                // only run for the other scopes.
                if (Scope == ValidationScope.Direct)
                    return;

                ContestantsMeetOnce(Instance); // This check is resource intensive
                ContestantsHaveNoWaittable(Instance);
            }
            catch (Exception ex)
            {
                // A failing check is logged and then rethrown with a bare throw, which keeps the
                // original stack trace for the caller.
                Logger.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// Makes sure a contestant sits at no more than one seating per round, testing every pair
        /// of round 1..NumberOfRounds and contestant 1..NumberOfContestants against the whole
        /// seating list, so the work grows as rounds times contestants times seatings. In a
        /// movement with a north-south/east-west division the two directions are counted apart, so
        /// a pair seated once as NS and once as EW in the same round raises no duplicate error.
        /// </summary>
        public void ContestantOncePerRound(BridgeMovement movement)
        {
            // Cleared by any duplicate and, in the divided case, by a no-participation warning;
            // copied into IsContestantOncePerRound after all loops finish.
            var noProblemFound = true;
            var seatingList = movement.GetSeatingsList();
            for (var roundIndex = 1; roundIndex <= movement.NumberOfRounds; roundIndex++)
            for (var contestantIndex = 1; contestantIndex <= movement.NumberOfContestants; contestantIndex++)
            {
                if (movement.HasNorthSouthEastWestDivision)
                {
                    // Count in NS direction
                    var countNs = seatingList
                        .Where(seating => seating.Round == roundIndex && 
                                          seating.AnyContestantEquals(contestantIndex, PairDirection.NorthSouth))
                        .Select(seating => seating.North)
                        .Count();
                    // Example: contestant 4 found in two NS seatings of round 2 gives countNs 2,
                    // one ContestantParticipatesMoreThanOnce error carrying count 2, contestant 4
                    // and round 2, plus a trace line.
                    if (countNs > 1)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(
                                Resources.MovementValidator_Error_MoreThanOneSeatingAsNorthSouth, contestantIndex,
                                countNs, roundIndex), MovementValidationError.ContestantParticipatesMoreThanOnce, countNs,
                            contestantIndex, null, null, roundIndex));
                        noProblemFound = false;
                        Logger.Trace(string.Format(
                                        Resources.MovementValidator_Error_ContestantParticipatesMoreThanOnceInNS, 
                                        contestantIndex, 
                                        roundIndex));
                    }

                    // Count in EW direction
                    var countEw = seatingList
                        .Where(seating => seating.Round == roundIndex && 
                                          seating.AnyContestantEquals(contestantIndex, PairDirection.EastWest))
                        .Select(seating => seating.North)
                        .Count();
                    // Same rule for the east-west side; a contestant doubled in both directions in
                    // one round produces two separate errors.
                    if (countEw > 1)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(
                                Resources.MovementValidator_Error_MoreThanOneSeatingAsEastWest, contestantIndex, countEw,
                                roundIndex), MovementValidationError.ContestantParticipatesMoreThanOnce, countEw,
                            contestantIndex, null, null, roundIndex));
                        noProblemFound = false;
                        Logger.Trace(string.Format(
                                        Resources.MovementValidator_Error_ContestantParticipatesMoreThanOnceInEW, 
                                        contestantIndex, 
                                        roundIndex));
                    }

                    // Under WithoutWaittables scope, a contestant with no seating in the round in
                    // either direction gets a NoParticipationInRound warning.
                    if ((countNs + countEw == 0 && Scope == ValidationScope.WithoutWaittables) || Scope == ValidationScope.CrossMovement)
                    {
                        AddWarning(new MovementValidationResult(
                            string.Format(
                                Resources.MovementValidator_Warning_NoParticipationInRound, 
                                contestantIndex, 
                                roundIndex), MovementValidationError.NoParticipationInRound, roundNumber: roundIndex, contestantNumber: contestantIndex));
                        noProblemFound = false;
                    }
                }
                else
                {
                    // Count anywhere in Round
                    var countRnd = seatingList
                        .Where(seating => seating.Round == roundIndex &&
                                          seating.AnyContestantEquals(contestantIndex, PairDirection.NotSet))
                        .Select(seating => seating.North)
                        .Count();
                    // Without a division all seat positions are counted together, so any second
                    // seating of the contestant in the same round is an error.
                    if (countRnd > 1)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(
                                Resources.MovementValidator_Error_MoretThanOneSeatingInRound, contestantIndex,
                                countRnd, roundIndex), MovementValidationError.ContestantParticipatesMoreThanOnce,
                            countRnd, contestantIndex, null, null, roundIndex));
                        noProblemFound = false;
                        Logger.Trace(string.Format(
                                        Resources.MovementValidator_Error_ContestantParticipatesMoreThanOnceInTheSameRound,
                                        contestantIndex, 
                                        roundIndex));
                    }

                    // Same no-participation rule as the divided branch, but here the warning
                    // leaves noProblemFound untouched, so in an undivided movement the flag
                    // reflects duplicates only.
                    if (countRnd == 0 && Scope == ValidationScope.WithoutWaittables ||
                        Scope == ValidationScope.CrossMovement)
                    {
                        AddWarning(new MovementValidationResult(
                            string.Format(
                                Resources.MovementValidator_Warning_NoParticipationInRound, 
                                contestantIndex,
                                roundIndex), MovementValidationError.NoParticipationInRound,
                            roundNumber: roundIndex, contestantNumber: contestantIndex));
                    }
                }
            }

            // Written only after every round and contestant has been tested, so it stands for the
            // whole movement, not the last pair checked.
            IsContestantOncePerRound = noProblemFound;
        }

        /// <summary>
        /// Applies the counting of ContestantOncePerRound to board groups: for each board group
        /// 1..NumberOfBoardGroups and each contestant, the seatings with that BoardGroup holding
        /// the contestant are counted, per direction in a divided movement, and more than one is an
        /// error. Messages show the board group through the static Seating.BoardGroups lookup,
        /// indexed by the loop value.
        /// </summary>
        public void ContestantOncePerBoardgroup(BridgeMovement movement)
        {
            var noProblemFound = true;
            var seatingList = movement.GetSeatingsList();
            for (var boardgroupIndex = 1; boardgroupIndex <= movement.NumberOfBoardGroups; boardgroupIndex++)
            for (var contestantIndex = 1; contestantIndex <= movement.NumberOfContestants; contestantIndex++)
            {
                if (movement.HasNorthSouthEastWestDivision)
                {
                    // Count in NS direction
                    var countNs = seatingList
                        .Where(seating => seating.BoardGroup == boardgroupIndex && 
                                          seating.AnyContestantEquals(contestantIndex, PairDirection.NorthSouth))
                        .Select(seating => seating.North)
                        .Count();
                    // Example: contestant 2 seated NS at two tables that both play board group 3
                    // gives countNs 2 and one ContestantParticipatesMoreThanOnceInBoardgroup error
                    // with count 2.
                    if (countNs > 1)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(
                                Resources.MovementValidator_Error_BoardgroupMoreThanOnceAsNorthSouth, 
                                contestantIndex,
                                Seating.BoardGroups[boardgroupIndex], 
                                countNs),
                            MovementValidationError.ContestantParticipatesMoreThanOnceInBoardgroup,
                            countNs, contestantIndex, boardgroupNumber: boardgroupIndex));
                        noProblemFound = false;
                        Logger.Trace($"At least one contestant in NS direction plays the same boardgroup twice NS. Contestant {contestantIndex} boardgroup {boardgroupIndex}");
                    }

                    // Count in EW direction
                    var countEw = seatingList
                        .Where(seating => seating.BoardGroup == boardgroupIndex && 
                                          seating.AnyContestantEquals(contestantIndex, PairDirection.EastWest))
                        .Select(seating => seating.North)
                        .Count();
                    // The east-west count is kept apart from the north-south one, so playing a
                    // board group once in each direction is not an error.
                    if (countEw > 1)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(
                                Resources.MovementValidator_Error_BoardgroupMoreThanOnceAsEastWest,
                                contestantIndex, 
                                Seating.BoardGroups[boardgroupIndex], 
                                countEw),
                            MovementValidationError.ContestantParticipatesMoreThanOnceInBoardgroup, countEw,
                            contestantIndex, boardgroupNumber: boardgroupIndex));
                        noProblemFound = false;
                        Logger.Trace($"At least one contestant in NS direction plays the same boardgroup twice EW. Contestant {contestantIndex} boardgroup {boardgroupIndex}");
                    }
                }
                else
                {
                    // Count anywhere in Boardgroup
                    var countInBoardgroup = seatingList
                        .Where(seating => seating.BoardGroup == boardgroupIndex && 
                                          seating.AnyContestantEquals(contestantIndex, PairDirection.NotSet))
                        .Select(seating => seating.North)
                        .Count();
                    // In an undivided movement any two seatings of the contestant with this board
                    // group are a duplicate, whatever seats they are in.
                    if (countInBoardgroup > 1)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(
                                Resources.MovementValidator_Error_BoargroupMoreThanOnce, contestantIndex,
                                Seating.BoardGroups[boardgroupIndex], countInBoardgroup),
                            MovementValidationError.ContestantParticipatesMoreThanOnceInBoardgroup, countInBoardgroup,
                            contestantIndex, boardgroupNumber: boardgroupIndex));
                        noProblemFound = false;
                    }

                    // Only the undivided branch warns about a board group a contestant never
                    // plays, and this warning does not clear noProblemFound.
                    if (countInBoardgroup == 0)
                    {
                        AddWarning(new MovementValidationResult(
                            string.Format(
                                Resources.MovementValidator_Warning_BoardgroupNotPlayed, contestantIndex,
                                Seating.BoardGroups[boardgroupIndex]),
                            MovementValidationError.BoardgroupNotPlayed, contestantNumber: contestantIndex,
                            boardgroupNumber: boardgroupIndex));
                    }
                }
            }

            IsContestantOncePerBoardgroup = noProblemFound;
        }

        /// <summary>
        /// Turns each entry returned by the movement's MultipleMeetingContestants into one
        /// OpponentsMetSeveralTimes warning; the entry key holds the two contestant numbers and its
        /// value the count shown in the message.
        /// </summary>
        public void ContestantsMeetOnce(BridgeMovement movement)
        {
            var meetings = movement.MultipleMeetingContestants();
            foreach (var pair in meetings)
            {
                var contestant1 = pair.Key.Key1;
                var contestant2 = pair.Key.Key2;
                var count = pair.Value;
                AddWarning(new MovementValidationResult(
                    string.Format(Resources.MovementValidator_Warning_OpponentMetMoreThanOnce, 
                        contestant1,
                        contestant2,
                        count),
                    MovementValidationError.OpponentsMetSeveralTimes,
                    count,
                    null,
                    pair.Key.Key1,
                    pair.Key.Key2));
            }
        }

        /// <summary>
        /// Requires exactly one seating for each round and table: with 3 rounds and 4 tables all 12
        /// combinations are counted, a combination seen twice gives a
        /// TableInRoundMissingOrMoreThanOnce error with the count, and one never seen gives
        /// TableIsNotAssigned. Seatings whose round or table fall outside those ranges are not
        /// looked at here; SeatingValuesAreInRange reports them.
        /// </summary>
        public void SeatingForEveryRoundAndTable(BridgeMovement movement)
        {
            var seatingList = movement.GetSeatingsList();
            for (var roundIndex = 1; roundIndex <= movement.NumberOfRounds; roundIndex++)
            for (var tableIndex = 1; tableIndex <= movement.NumberOfTables; tableIndex++)
            {
                // Count occurance of combination round/table
                var countRndTbl = seatingList
                    .Where(seating => seating.Round == roundIndex && seating.Table == tableIndex)
                    .Select(seating => seating.North)
                    .Count();
                if (countRndTbl > 1)
                {
                    AddError(new MovementValidationResult(
                        string.Format(Resources.MovementValidator_Error_TableInRoundMoreThanOnce, roundIndex,
                            tableIndex, countRndTbl), MovementValidationError.TableInRoundMissingOrMoreThanOnce,
                        countRndTbl, roundNumber: roundIndex, tableNumber: tableIndex));
                }

                if (countRndTbl == 0)
                {
                    AddError(new MovementValidationResult(
                        string.Format(Resources.MovementValidator_Error_TableIsNotAssigned, roundIndex,
                            tableIndex), MovementValidationError.TableIsNotAssigned, roundNumber: roundIndex,
                        tableNumber: tableIndex));
                }
            }
        }


        /// <summary>
        /// Checks each seating field against the header counts; only negatives fail the lower
        /// bound, so 0 passes everywhere. With IsCombiMovement true the four seat positions are not
        /// checked at all; Validate calls this with the default false.
        /// </summary>
        public void SeatingValuesAreInRange(BridgeMovement movement, bool IsCombiMovement = false)
        {
            foreach (var seating in movement.GetSeatingsList())
            {
                // The lookup for the message goes through SafeGet here because the board group
                // being reported lies outside the range the other methods index with.
                if (seating.BoardGroup < 0 | seating.BoardGroup > movement.NumberOfBoardGroups)
                {
                    AddError(new MovementValidationResult(
                        string.Format(Resources.MovementValidator_Error_BoardgroupNumberMoreThanNumberOfBoardgroupsInMovement,
                            seating.BoardGroup,
                            Seating.BoardGroups.SafeGet(seating.BoardGroup),
                            movement.NumberOfBoardGroups),
                        MovementValidationError.SeatingValueIsOutOfRange, boardgroupNumber: seating.BoardGroup));
                }

                // North, South, East and West are each held to 0..NumberOfContestants, and each
                // failing position adds its own error, so one seating can produce up to four.
                if (IsCombiMovement == false)
                {
                    if (seating.North < 0 | seating.North > movement.NumberOfContestants)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(Resources.MovementValidator_Error_SeatingValueIsOutOfRangeNorth,
                                seating.North,
                                movement.NumberOfContestants),
                            MovementValidationError.SeatingValueIsOutOfRange, contestantNumber: seating.North));
                    }

                    if (seating.South < 0 | seating.South > movement.NumberOfContestants)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(Resources.MovementValidator_Error_SeatingValueIsOutOfRangeSouth,
                                seating.South,
                                movement.NumberOfContestants),
                            MovementValidationError.SeatingValueIsOutOfRange, contestantNumber: seating.South));
                    }

                    if (seating.East < 0 | seating.East > movement.NumberOfContestants)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(Resources.MovementValidator_Error_SeatingValueIsOutOfRangeEast,
                                seating.East,
                                movement.NumberOfContestants),
                            MovementValidationError.SeatingValueIsOutOfRange, contestantNumber: seating.East));
                    }

                    if (seating.West < 0 | seating.West > movement.NumberOfContestants)
                    {
                        AddError(new MovementValidationResult(
                            string.Format(Resources.MovementValidator_Error_SeatingValueIsOutOfRangeWest,
                                seating.West,
                                movement.NumberOfContestants),
                            MovementValidationError.SeatingValueIsOutOfRange, contestantNumber: seating.West));
                    }
                }

                // A table above NumberOfTables is an error only while it is below
                // CombiTableThreshold.
                if (seating.Table < 0 | (seating.Table > movement.NumberOfTables && seating.Table < CombiTableThreshold))
                {
                    AddError(new MovementValidationResult(
                        string.Format(Resources.MovementValidator_Error_SeatingValueIsOutOfRangeTable, seating.Table,
                            movement.NumberOfTables),
                        MovementValidationError.SeatingValueIsOutOfRange, tableNumber: seating.Table));
                }

                // Example: with 7 rounds, round 8 or round -1 is reported, while 0 and 7 pass.
                if (seating.Round < 0 | seating.Round > movement.NumberOfRounds)
                {
                    AddError(new MovementValidationResult(
                        string.Format(Resources.MovementValidator_Error_SeatingValueIsOutOfRangeRound, seating.Round,
                            movement.NumberOfRounds), MovementValidationError.SeatingValueIsOutOfRange,
                        roundNumber: seating.Round));
                }
            }
        }

        /// <summary>
        /// Reports a seating that has a contestant but no board group; wait-table seatings are left
        /// out here and are reported as warnings by ContestantsHaveNoWaittable outside Direct
        /// scope.
        /// </summary>
        public void ContestantsHaveBoardgroups(BridgeMovement movement)
        {
            var seatingList = movement.GetSeatingsList();
            foreach (var seating in seatingList)
            {
                if (seating.HasContestant && !seating.HasBoardgroup && !seating.HasWaitTable)
                    AddError(new MovementValidationResult(
                        Resources.MovementValidator_Error_ContestantHasNoBoardgroupAssigned,
                        MovementValidationError.ContestantHasNoBoardgroupAssigned, null, null, null, null,
                        seating.Round, seating.Table));
            }
        }

        /// <summary>
        /// The inverse of ContestantsHaveBoardgroups: a seating with a board group but no
        /// contestant is an error, and here there is no wait-table exception.
        /// </summary>
        public void BoardgroupHasContestants(BridgeMovement movement)
        {
            var seatingList = movement.GetSeatingsList();
            foreach (var seating in seatingList)
            {
                if (!seating.HasContestant && seating.HasBoardgroup)
                    AddError(new MovementValidationResult(
                        Resources.MovementValidator_Error_BoardgroupHasNoContestantAssigned,
                        MovementValidationError.BoardgroupHasNoContestantAssigned, null, null, null, null,
                        seating.Round, seating.Table));
            }
        }

        /// <summary>
        /// Each wait-table seating gives its own warning with its round and table, so a movement
        /// with one sit-out in each of 5 rounds gets 5 warnings.
        /// </summary>
        public void ContestantsHaveNoWaittable(BridgeMovement movement)
        {
            var seatingList = movement.GetSeatingsList();
            foreach (var seating in seatingList)
            {
                if (seating.HasWaitTable)
                    AddWarning(new MovementValidationResult(
                        Resources.MovementValidator_Warning_ThereIsSitOut,
                        MovementValidationError.ContestantHasWaittable, null, null, null, null,
                        seating.Round, seating.Table));
            }
        }

        /// <summary>
        /// Only undivided movements are checked; a movement with a north-south/east-west division
        /// returns without any result.
        /// </summary>
        public void DifferentContestantsOnTable(BridgeMovement movement)
        {
            if (movement.HasNorthSouthEastWestDivision == false)
            {
                var seatingList = movement.GetSeatingsList();
                foreach (var seating in seatingList)
                {
                    // Zero seats are left out so that several empty positions are not taken as the
                    // same contestant; North 3, East 5, South 3, West 0 gives [3, 5, 3], which is
                    // not all different, so one error is added for that round and table.
                    var contestantList = new List<int>();
                    if (seating.North > 0) contestantList.Add(seating.North);
                    if (seating.East > 0) contestantList.Add(seating.East);
                    if (seating.South > 0) contestantList.Add(seating.South);
                    if (seating.West > 0) contestantList.Add(seating.West);

                    if (!contestantList.AllValuesAreDifferent())
                        AddError(new MovementValidationResult(Resources.MovementValidator_Warning_ContestantMeetsHimself,
                            MovementValidationError.NorthIsSouthAndEastIsWest, null, null, null, null,
                            seating.Round, seating.Table));
                }
            }
        }

        /// <summary>
        /// Gathers every positive seat number from the four positions into one set and hands it to
        /// IsConsecutiveFrom1; a false result gives one ContestantNumbersMissing error, worded for
        /// players or for pairs depending on IsIndividual.
        /// </summary>
        public void NoContestantNumbersMissing(BridgeMovement movement)
        {
            // GetSeatingsList is read once per position; these queries are deferred and only run
            // when the union is enumerated.
            var northValues = movement.GetSeatingsList().Where(s => s.North > 0).Select(s => s.North);
            var southValues = movement.GetSeatingsList().Where(s => s.South > 0).Select(s => s.South);
            var eastValues = movement.GetSeatingsList().Where(s => s.East > 0).Select(s => s.East);
            var westValues = movement.GetSeatingsList().Where(s => s.West > 0).Select(s => s.West);
            // Union removes duplicates, so a contestant seated in many rounds or positions counts
            // once.
            var allSeatValues = northValues.Union(southValues.Union(eastValues.Union(westValues)));

            if (!allSeatValues.IsConsecutiveFrom1())
                AddError(new MovementValidationResult(
                    movement.IsIndividual
                        ? Resources.MovementValidator_Error_PlayernumbersMissing
                        : Resources.MovementValidator_Error_PairnumbersMissing,
                    MovementValidationError.ContestantNumbersMissing));
        }

        /// <summary>
        /// Board group 0 is dropped before ToHashSet builds the distinct values, so seatings
        /// without a board group do not add a number to the set checked by IsConsecutiveFrom1.
        /// </summary>
        public void NoBoardgroupNumbersMissing(BridgeMovement movement)
        {
            var boardgroupValues = movement.GetSeatingsList().Where(s => s.BoardGroup > 0);
            if (!boardgroupValues.Select(seating => seating.BoardGroup).ToHashSet().IsConsecutiveFrom1())
                AddError(new MovementValidationResult(Resources.MovementValidator_Error_BoardgroupsMissing,
                    MovementValidationError.BoardgroupNumbersMissing));
        }

        /// <summary>
        /// Same pattern for round numbers: positive values only, deduplicated, then one
        /// RoundNumbersMissing error if IsConsecutiveFrom1 is false.
        /// </summary>
        public void NoRoundnumbersMissing(BridgeMovement movement)
        {
            var rounds = movement.GetSeatingsList().Where(s => s.Round > 0);
            if (!rounds.Select(seating => seating.Round).ToHashSet().IsConsecutiveFrom1())
                AddError(new MovementValidationResult(Resources.MovementValidator_Error_RoundsMissing,
                    MovementValidationError.RoundNumbersMissing));
        }

        /// <summary>
        /// Same pattern for table numbers, including any table at or above CombiTableThreshold that
        /// reaches the set.
        /// </summary>
        public void NoTablenumbersMissing(BridgeMovement movement)
        {
            var tables = movement.GetSeatingsList().Where(s => s.Table > 0);
            if (!tables.Select(seating => seating.Table).ToHashSet().IsConsecutiveFrom1())
                AddError(new MovementValidationResult(Resources.MovementValidator_Error_TablesMissing,
                    MovementValidationError.TableNumbersMissing));
        }

        // Verify that the movement header data is correct
        public void HeaderDataCorrect(BridgeMovement movement)
        {
            // Highest seat number over all four positions, zeros included; called from Validate
            // the list is never empty here, so Max has values to work on.
            var maxContestant = movement.GetSeatingsList()
                .Select(s => s.North)
                .Union(movement.GetSeatingsList().Select(s => s.South))
                .Union(movement.GetSeatingsList().Select(s => s.East))
                .Union(movement.GetSeatingsList().Select(s => s.West)).Max();
            // Individual movements compare after RoundUpToFourfold and pair movements after
            // RoundUpToEven, so the header count and the highest seat number only have to agree
            // once both sides go through the same rounding.
            if (movement.IsIndividual)
            {
                if (maxContestant.RoundUpToFourfold() != movement.NumberOfContestants.RoundUpToFourfold())
                    AddError(new MovementValidationResult(
                        string.Format(Resources.MovementValidatorError_NumberOfContestantsWrong,
                            movement.NumberOfContestants, maxContestant),
                        MovementValidationError.NumberOfContestantsWrong));
            }
            else
            {
                if (maxContestant.RoundUpToEven() != movement.NumberOfContestants.RoundUpToEven())
                    AddError(new MovementValidationResult(
                        string.Format(Resources.MovementValidatorError_NumberOfContestantsWrong,
                            movement.NumberOfContestants, maxContestant),
                        MovementValidationError.NumberOfContestantsWrong));
            }

            // Rounds, tables and board groups must match exactly: the highest value in any seating
            // has to equal the header count, so 8 rounds declared with seatings only up to round 7
            // gives NumberOfRoundsWrong.
            var maxRound = movement.GetSeatingsList().Max(s => s.Round);
            if (maxRound != movement.NumberOfRounds)
                AddError(new MovementValidationResult(
                    string.Format(Resources.MovementValidatorError_NumberOfRoundsWrong,
                        movement.NumberOfRounds, maxRound),
                    MovementValidationError.NumberOfRoundsWrong));

            // Every table value takes part in this maximum, including those at or above
            // CombiTableThreshold.
            var maxTable = movement.GetSeatingsList().Max(s => s.Table);
            if (maxTable != movement.NumberOfTables)
                AddError(new MovementValidationResult(
                    string.Format(Resources.MovementValidatorError_NumberOfTablesWrong,
                        movement.NumberOfTables, maxTable),
                    MovementValidationError.NumberOfTablesWrong));

            // Seatings with board group 0 never raise the maximum, so only the highest assigned
            // board group is compared with NumberOfBoardGroups.
            var maxBoardgroup = movement.GetSeatingsList().Max(s => s.BoardGroup);
            if (maxBoardgroup != movement.NumberOfBoardGroups)
                AddError(new MovementValidationResult(
                    string.Format(Resources.MovementValidatorError_NumberOfBoadgroupsWrong,
                        movement.NumberOfBoardGroups,
                        maxBoardgroup),
                    MovementValidationError.NumberOfBoardgroupsWrong));
        }
    }
}
