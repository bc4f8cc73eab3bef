/*
 * Represents one table in one round of a section: its section, table and round identity, the
 * movements seated there at each moment, and the boards played. The constructor stores movements
 * through SetMovement and boards through SetBoards, which rejects numbers below one, so the
 * constructor filters those out first. CreateSeating turns the during-play movement and the board
 * range into a Seating. A static factory builds a whole schedule with one RoundModel for each
 * table in each round.
 */
using BellaLin.Bridge.Net5.Domain;
using BM3Infrastructure.Enums;
using BellaLin.Framework.Net5.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.Json.Serialization;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class RoundModel : Model
{
    // factory to create Mitchell movements with alternating mismatch between boards and pairs for every second round
    public static List<RoundModel> GetMitchellMovementForOddRounds(string sectionLetters, int numberOfRounds, int numberOfBoardsPerRound)
    {
        var rounds = new List<RoundModel>();
        // The factory uses as many tables as rounds, with two pairs per table, so 3 rounds give 3
        // tables and pairs 1 to 6.
        int numberOfPairs = 2 * numberOfRounds;

        // East-West pairs are the even numbers and move down one table each round, wrapping
        // around. With 6 pairs, table 1 gets pair 2 in round 1, then 6 + (1 - 2 + 1) * 2 = 6 in
        // round 2, then 6 + (1 - 3 + 1) * 2 = 4 in round 3.
        int ewPair(int tableNr, int roundNr)
        {
            if (roundNr <= tableNr)
                return (tableNr - roundNr + 1) * 2;
            else
                return numberOfPairs + (tableNr - roundNr +1) * 2;
        }

        // Board sets move up one table each round and wrap. With 3 rounds and 2 boards per round:
        // table 1 round 1 plays boards 1-2, table 3 round 1 plays 5-6, and table 3 round 2 passes
        // the sum check (3 + 2 > 4) and wraps to (3 + 2 - 2 - 3) * 2 + 1 = 1, so it plays boards
        // 1-2.
        List<int> BoardNumberForTable(int tableNumber, int roundNumber)
        {
            if ( roundNumber + tableNumber <= numberOfRounds+1)
                return Enumerable.Range((tableNumber + roundNumber - 2) * numberOfBoardsPerRound + 1, numberOfBoardsPerRound).ToList();
            else 
                return Enumerable.Range((tableNumber + roundNumber - 2 - numberOfRounds) * numberOfBoardsPerRound + 1, numberOfBoardsPerRound).ToList();
        }

        for (int thisRound = 1; thisRound <= numberOfRounds; thisRound++)
        {
            for (int thisTable = 1; thisTable <= numberOfRounds; thisTable++)
            {
                // The movement gets the default DuringPlay moment; North-South pairs are the odd
                // numbers 1, 3, 5, and so on, and stay at their table.
                var thisRoundModel = new RoundModel(sectionLetters.ToString(), thisTable, thisRound, BoardNumberForTable(thisTable, thisRound));
                var movement = new MovementModel(sectionLetters, thisTable, thisRound)
                {
                    PairNorthSouth = (thisTable - 1) * 2 + 1,
                    PairEastWest = ewPair(thisTable, thisRound),
                };
                thisRoundModel.Movements.Add(movement);
                // One RoundModel is added per table per round, in round-major order, so the list
                // holds numberOfRounds squared entries.
                rounds.Add(thisRoundModel);
            }
        }
        return rounds;
    }


    public RoundModel(string sectionLetter, int tableNumber, int roundNumber, IEnumerable<int> boardNumbers, IEnumerable<MovementModel> movements = null)
        : this()
    {
        // A null movement sequence is treated as empty.
        if (movements == null) { movements = new List<MovementModel>(); }
        this.SectionLetterId = sectionLetter;
        this.TableNumberId = tableNumber;
        this.RoundId = roundNumber;
        foreach (var movement in movements)
        {
            this.SetMovement(movement);
        }
        // With null boardNumbers the round keeps the empty BoardModel made by the parameterless
        // constructor.
        if (boardNumbers == null) { return; }
        // Numbers of zero or less are dropped here, so SetBoards cannot throw when called from
        // this constructor.
        this.SetBoards(boardNumbers.Where(nr => nr > 0));
    }

    /// <summary>
    /// Default constructor for Json serialization.
    /// </summary>
    [JsonConstructor]
    internal RoundModel()
    {
        // Starting with empty movements and an empty board model keeps IsEmpty, HasBoards and
        // GetMovement from meeting null after JSON deserialization.
        this.Movements = new MovementListModel();
        this.BoardModel = new BoardModel();
    }

    public string SectionLetterId { get; set; }
    public int TableNumberId { get; set; }
    public int RoundId { get; set; }

    public override object Key
    {
        get { return (this.SectionLetterId, this.TableNumberId, this.RoundId); }
    }

    /// <summary>
    /// Any one condition is enough: no movements, every movement empty, or no boards.
    /// </summary>
    public bool IsEmpty => !this.Movements.Any() || this.Movements.All(mov => mov.IsEmpty) || !this.BoardModel.BoardIds.Any();

    public bool IsGhostRound => this.TableNumberId >= BridgeTableModel.GhostTableThreshold;

    public MovementListModel Movements { get; set; }

    public bool HasBoards => this.BoardModel.BoardIds.Any();

    public BoardModel BoardModel { get; set; }

    public List<int> GetBoardIds()
    {
        return this.BoardModel.BoardIds;
    }

    public void SetBoards(IEnumerable<int> boardNumbers)
    {
        // 'N/A' boards are numbered zero so check: bn < 1
        if (boardNumbers.Any(bn => bn < 1))
        {
            throw new ArgumentOutOfRangeException(nameof(boardNumbers), "The boardnumbers must be larger than zero.");
        }

        // The new BoardModel takes this round's current section, table and round ids, so those ids
        // must be set before boards are; the constructor sets them first.
        this.BoardModel = new BoardModel(this.SectionLetterId, this.TableNumberId, this.RoundId, boardNumbers);
    }

    public MovementModel GetMovement(B3I_Moment moment = B3I_Moment.DuringPlay)
    {
        // Returns null when no movement has the moment and throws when more than one does.
        return this.Movements.SingleOrDefault(mov => mov.Moment == moment);
    }

    public void SetMovement(MovementModel movement)
    {
        this.Movements.AddOrReplace(movement);
    }

    /// <summary>
    /// Factory method to convert data from this model into a seating.
    /// </summary>
    /// <returns></returns>
    public Seating CreateSeating()
    {
        // Only the DuringPlay movement feeds the seating; movements for other moments are ignored.
        var movement = this.GetMovement(B3I_Moment.DuringPlay);
        if (movement == null)
            throw new ArgumentNullException(
                    "To extract a seating from a round it must have a movement.");

        if (this.BoardModel == null)
            throw new ArgumentNullException(
                    "To extract a seating from a round it must have boards.");

        var boardIds = this.GetBoardIds().ToList();
        // A round without boards gets a single board 0 so Min and Max below do not throw on an
        // empty list; this adds 0 to a copy, not to the board model's own list.
        if (!boardIds.Any())
        {
            boardIds.Add(0);
        }
            
        // A pair number of zero marks an individual movement, so North and East then come from the
        // seat numbers instead of the pair numbers. The board labels are the lowest and highest
        // board ids, for example boards 5 and 6 give 5 and 6.
        var seating = new Seating()
        {
            North = movement.PairNorthSouth == 0 ? movement.North.ToInteger() : movement.PairNorthSouth,
            East = movement.PairEastWest == 0 ? movement.East.ToInteger() : movement.PairEastWest,
            South = movement.South.ToInteger(),
            West = movement.West.ToInteger(),
            Table = this.TableNumberId,
            Section = SectionModelMapping.ConvertToSectionNumber(this.SectionLetterId),
            LowBoardLabel = boardIds.Min(),
            HighBoardLabel = boardIds.Max(),
            Round = this.RoundId
        };
        return seating;
    }

    public override string ToString()
    {
        string sName = $"Section '{this.SectionLetterId}', table {this.TableNumberId}, round {this.RoundId}";

        // Like GetMovement, this throws if more than one DuringPlay movement exists.
        var movement = this.Movements.SingleOrDefault(mov => mov.Moment == B3I_Moment.DuringPlay);
        if (movement == null)
            return sName;

        string sPair = $"{movement.PairNorthSouth}-{movement.PairEastWest}";

        return sName + "; " + sPair;
    }
}
