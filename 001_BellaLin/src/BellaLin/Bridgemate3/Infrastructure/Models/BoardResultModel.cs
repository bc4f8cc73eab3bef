/*
 * Holds one side's score record for a single board played at a table in a round, identified by
 * section, table, round, board and scoring side. A record is built from an event-queue item, from
 * a bridge contract, or by the static factories that pair a North-South record with its East-West
 * mirror. GetInvertedClone makes that mirror by swapping the pair numbers, flipping the scoring
 * side and swapping artificial levels. CoupleWithComparableResult links two opposite records to
 * each other. Suspicion state goes through a setter that remembers the prior level, so callers can
 * detect a change.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models;

using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Bridge.Net5.Domain;

using BM3Infrastructure.Enums;
using BM3Infrastructure.Extensions;

using System.ComponentModel.DataAnnotations;
using System.Text.Json.Serialization;
using System.Text.Json;
using BellaLin.Bridgemate3.Infrastructure.Models.EventQueue;


public class BoardResultModel : Model
{

    /// <summary>
    /// Builds a pair of passed-out records for one board: the North-South record has pair
    /// northSouth against eastWest, and its inverted clone becomes the East-West record with the
    /// numbers swapped. Both share TickId and ScoreGuid because the clone is a memberwise copy, and
    /// eastWest must be above zero or GetInvertedClone throws.
    /// </summary>
    public static BoardResultListModel CreatePassedResults(string sectionLetters, int tableNumber, 
        int roundNumber, int boardNumber, int northSouth, int eastWest, B3I_Source source)
    {
        BoardResultModel northSouthResult = new(DateTime.Now.Ticks, NoDatabaseId, sectionLetters, 
                        tableNumber, roundNumber, boardNumber, B3I_ScoringSide.NorthSouth, source)
        {
            Level = B3I_ContractLevel.Pass,
            PairPlayer = northSouth,
            Opponent = eastWest
        };

        BoardResultModel eastWestResult = northSouthResult.GetInvertedClone(eastWest);

        return new BoardResultListModel(new[] { northSouthResult, eastWestResult });
    }

    /// <summary>
    /// Same pairing as CreatePassedResults but with level NotPlayed, so the shared TickId and
    /// ScoreGuid and the positive eastWest requirement apply here too.
    /// </summary>
    public static BoardResultListModel CreateNotPlayedResults(string sectionLetters, int tableNumber, 
        int roundNumber, int boardNumber, int northSouth, int eastWest, B3I_Source source)
    {
        BoardResultModel northSouthResult = new(DateTime.Now.Ticks, NoDatabaseId, sectionLetters, 
            tableNumber, roundNumber, boardNumber, B3I_ScoringSide.NorthSouth, source)
        {
            Level = B3I_ContractLevel.NotPlayed,
            PairPlayer = northSouth,
            Opponent = eastWest
        };

        BoardResultModel eastWestResult = northSouthResult.GetInvertedClone(eastWest);

        return new BoardResultListModel(new[] { northSouthResult, eastWestResult });
    }

    /// <summary>
    /// Builds the North-South record of a saved result; the chained constructor copies the contract
    /// fields before this body runs.
    /// </summary>
    public BoardResultModel(SaveBoardResultEventQueueItem item)
    : this(DateTime.Now.Ticks, NoDatabaseId,
            item.SectionLetters, item.TableNumber, item.RoundNumber, item.BoardNumber, B3I_ScoringSide.NorthSouth, 
            item.Contract, item.Source, item.IsSwitched)
    {
        // The North-South pair becomes PairPlayer because the record is built for the NorthSouth
        // side; both nullable pair numbers must have values, otherwise Value throws.
        this.SetContestants(item.PairNS.Value, item.PairEW.Value);
        // Runs after the chained constructor, so the event's declarer overrides the one taken from
        // a natural contract.
        DeclarerDirection = item.DeclarerDirection;
        IsBackupScore = item.IsBackupScore;
        SuspicionLevel = item.SuspicionLevel;
    }

    /// <summary>
    /// Builds a North-South record that marks a deletion; with no contract, Level stays at its
    /// default and only the board coordinates and source are filled.
    /// </summary>
    public BoardResultModel(DeleteBoardResultEventQueueItem item)
        : this(DateTime.Now.Ticks, NoDatabaseId,
            item.SectionLetters, item.TableNumber, item.RoundNumber, item.BoardNumber, B3I_ScoringSide.NorthSouth, null, 
            item.Source) 
    {
        IsDeleted = true;
    }

    /// <summary>
    /// An artificial contract sets only Level and OpponentArtificialResult and leaves suit, tricks,
    /// stake, lead and declarer at their defaults; a null contract leaves all of them unset.
    /// </summary>
    public BoardResultModel(long tickId, long databaseId,
        string sectionLetters, int tableNumber, int roundNumber, int boardNumber, B3I_ScoringSide scoringSide,
        BridgeContract? contract, B3I_Source source, bool isSwitched = false)
        : this(tickId, databaseId, sectionLetters, tableNumber, roundNumber, boardNumber, scoringSide, source, isSwitched)

    {
        if (contract != null)
        {
            if (contract.IsArtificial)
            {
                Level = contract.ArtificialResultLevel.ConvertToInfraStructure();
                OpponentArtificialResult = contract.OpponentArtificialResultLevel.ConvertToInfrastructure();
            }
            else
            {
                Level = contract.Level.ConvertToInfrastructure();
                Denomination = contract.Denomination.ConvertToInfrastructure();
                Tricks = (int)contract.TricksMade;
                Stake = contract.Stake.ConvertToInfrastructure();
                // Single throws unless the converted lead card yields exactly one rank.
                LeadCardRank = contract.LeadCard.ConvertToInfrastructure().Single();
                LeadCardSuit = contract.LeadSuit.ConvertToInfrastructure();
                DeclarerDirection = contract.Declarer.ConvertToInfrastructure();
            }
        }
    }   

    /// <summary>
    /// Sets the record's identity. Every other public constructor ends up here, and this one first
    /// chains to the parameterless constructor, so ScoreGuid is assigned before anything else.
    /// </summary>
    public BoardResultModel(long tickId, long databaseId,
        string sectionLetters, int tableNumber, int roundNumber, int boardNumber, B3I_ScoringSide scoringSide,
        B3I_Source source, bool isSwitched = false) : this()
    {
        TickId = tickId;
        DatabaseId = (int) databaseId;
        SectionLetterId = sectionLetters;
        TableNumberId = tableNumber;
        RoundId = roundNumber;
        BoardId = boardNumber;
        ScoringSide = scoringSide;
        PairSwitch = isSwitched;
        Source = source;
        // Starts with an empty list so GetInvertedClone and GetResultsToCompareTo can enumerate it
        // before any coupling.
        ResultsToCompareTo = new List<BoardResultModel>();
    }

    /// <summary>
    /// Used for JSON deserialization and, through chaining, by every other constructor, so each new
    /// instance gets a fresh ScoreGuid; clones made by MemberwiseClone keep the original's Guid.
    /// </summary>
    [JsonConstructor]
    internal BoardResultModel()
    {
        ScoreGuid = Guid.NewGuid();
    }

    /// <summary>
    /// Includes ScoringSide, so the North-South and East-West records of the same board have
    /// distinct keys.
    /// </summary>
    public override object Key => (SectionLetterId, TableNumberId, RoundId, BoardId, ScoringSide);

    public long TickId { get; }

    public const int Completed = 1;
    public const int Incomplete = 0;
    /// <summary>
    /// Zero marks a record without a database row yet; the factories and event constructors pass
    /// it.
    /// </summary>
    public const long NoDatabaseId = 0;

    

    private int _databaseId;


    public int DatabaseId
    {
        get { return _databaseId; }
        set { _databaseId = value; }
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

    private int _boardId;

    public int BoardId
    {
        get { return _boardId; }
        set { _boardId = value; }
    }

    /// <summary>
    /// Nullable backing field, but the parameterless constructor assigns it and the setter only
    /// accepts a non-null Guid, so the getter's Value finds a value.
    /// </summary>
    private Guid? _scoreGuid;

    public Guid ScoreGuid
    {
        get { return _scoreGuid!.Value; }
        set { _scoreGuid = value; }
    }

    private B3I_ScoringSide _scoringSide;

    public B3I_ScoringSide ScoringSide
    {
        get { return _scoringSide; }
        set { _scoringSide = value; }
    }

    private int _pairPlayer;

    public int PairPlayer
    {
        get { return _pairPlayer; }
        set { _pairPlayer = value; }
    }

    public int Opponent { get; set; }

    public B3I_Source Source { get; set; }

    private bool _pairSwitch;

    /// <summary>
    /// Use this property only for outward communication
    /// </summary>
    public bool PairSwitch
    {
        get 
        {
            return _pairSwitch;
        }
        set 
        {
            _pairSwitch = value;
        }
    }

    private B3I_Direction _direction;

    public B3I_Direction DeclarerDirection
    {
        get { return _direction; }
        set { _direction = value; }
    }

    private B3I_Denomination _denomination;

    public B3I_Denomination Denomination
    {
        get { return _denomination; }
        set { _denomination = value; }
    }

    public B3I_ContractLevel Level { get; set; }

    public B3I_ContractLevel? OpponentArtificialResult { get; set; }



    /// <summary>
    /// Level doubles as the artificial result: when IsArtificialResult says so it is exposed here,
    /// otherwise null.
    /// </summary>
    public B3I_ContractLevel? ArtificialResult => Level.IsArtificialResult() ? Level : null;
    

    public bool HasArtificialResult => ArtificialResult != null;


    private B3I_Stake _stake;

    public B3I_Stake Stake
    {
        get { return _stake; }
        set { _stake = value; }
    }

    public int Tricks { get; set; }

    private B3I_Suit _leadCardSuit;

    public B3I_Suit LeadCardSuit
    {
        get { return _leadCardSuit; }
        set { _leadCardSuit = value; }
    }

    private B3I_CardRank _leadCardRank;

    public B3I_CardRank LeadCardRank
    {
        get { return _leadCardRank; }
        set { _leadCardRank = value; }
    }

    private sbyte _complete;

    public sbyte Complete
    {
        get { return _complete; }
        set { _complete = value; }
    }

    public bool HasSuspiciousResult => SuspicionLevel == SuspicionLevel.Suspected;

    public bool HasSuspicionBeenAllayed => SuspicionLevel == SuspicionLevel.SuspicionAllayed;

    /// <summary>
    /// Level held before the most recent actual change; null until the first change.
    /// </summary>
    protected SuspicionLevel? _previousSuspicionLevel;

    /// <summary>
    /// Falls back to the current level, so before any change previous and current are equal and
    /// SuspicionLevelHasChanged is false.
    /// </summary>
    protected SuspicionLevel PreviousSuspicionLevel => _previousSuspicionLevel ?? SuspicionLevel;


    private SuspicionLevel _suspicionLevel;

    public SuspicionLevel SuspicionLevel
    {
        get => _suspicionLevel;
        // Records the old level only on a real change; assigning the same value again keeps the
        // earlier one. Example: None to Suspected stores None, and setting Suspected again leaves
        // None as previous, so SuspicionLevelHasChanged stays true.
        protected set
        {
            if (_suspicionLevel != value)
            {
                _previousSuspicionLevel = _suspicionLevel;
            }

            _suspicionLevel = value;
        }
    }

    public bool SuspicionLevelHasChanged => Equals(PreviousSuspicionLevel, SuspicionLevel) == false;

    // To be used when the score is recovered by backup and corrections are included, because that changes 
    // the index map.
    public bool IsBackupScore { get; set; }

    protected List<BoardResultModel> ResultsToCompareTo { get; set; }

    public DateTime TimeStamp { get; set; }

    /// <summary>
    /// Only NotSet counts as awaiting; Pass and NotPlayed are recorded results.
    /// </summary>
    public bool IsAwaitingResult => this.Level == B3I_ContractLevel.NotSet;

    public void SetToSuspicionAllayed()
    {
        SuspicionLevel = SuspicionLevel.SuspicionAllayed;
    }

    /// <summary>
    /// Checks the previous level, or the current one when none is recorded, for the Allayed flag;
    /// if it is set, the record goes to SuspicionAllayed instead of Suspected, so an allayed
    /// suspicion is not raised again.
    /// </summary>
    public void SetToSuspicious()
    {
        if (PreviousSuspicionLevel.HasFlag(SuspicionLevel.Allayed))
        {
            SuspicionLevel = SuspicionLevel.SuspicionAllayed;
        }
        else
        {
            SuspicionLevel = SuspicionLevel.Suspected;
        }
    }

    public void SetToUnsuspicious()
    {
        SuspicionLevel = SuspicionLevel.None;
    }

    public void AllaySuspicion()
    {
        SuspicionLevel= SuspicionLevel.SuspicionAllayed;
    }

    public void SetContestants(int pairPlayer, int opponent)
    {
        PairPlayer = pairPlayer;
        Opponent = opponent;
    }

    /// <summary>
    /// Maps PairPlayer and Opponent onto (NorthSouth, EastWest) by scoring side: an East-West
    /// record with PairPlayer 4 and Opponent 9 gives (9, 4). Any other side returns (0, 0).
    /// </summary>
    public (int NorthSouth, int EastWest) GetContestants()
    {
        switch (ScoringSide)
        {
            case B3I_ScoringSide.NorthSouth:
                return (PairPlayer, Opponent);
            case B3I_ScoringSide.EastWest:
                return (Opponent, PairPlayer);
            default:
                return (0, 0);
        }
    }

    /// <summary>
    /// Pass is accepted explicitly alongside levels whose numeric value lies from 1 to 7; any other
    /// level returns false.
    /// </summary>
    public bool HasNaturalContract()
    {
        return (int)Level >= 1 && (int)Level <= 7 || Level == B3I_ContractLevel.Pass;
    }

    /// <summary>
    /// True when the scoring side defended: North-South with an East or West declarer, or East-West
    /// with a North or South declarer. An unset side or declarer gives false.
    /// </summary>
    public bool HasDefended => ScoringSide == B3I_ScoringSide.NorthSouth &&
        (DeclarerDirection == B3I_Direction.East || DeclarerDirection == B3I_Direction.West) ||
        ScoringSide == B3I_ScoringSide.EastWest &&
        (DeclarerDirection == B3I_Direction.North || DeclarerDirection == B3I_Direction.South);

    /// <summary>
    /// Works as an exclusive or of HasDefended and PairSwitch: exactly one true returns Opponent,
    /// otherwise PairPlayer. Example: a North-South record with declarer East and no switch returns
    /// Opponent; the same record with PairSwitch set returns PairPlayer.
    /// </summary>
    public int DeclaringPair
    {
        get
        {
            if (HasDefended && !PairSwitch || !HasDefended && PairSwitch)
            {
                return Opponent;
            }

            return PairPlayer;
        }
    }

    public IEnumerable<BoardResultModel> GetResultsToCompareTo => ResultsToCompareTo.AsEnumerable();

    /// <summary>
    /// Replaces both records' comparison lists with each other, so the link is symmetric and any
    /// earlier coupling is dropped. Records on the same side, or with an unset side, throw.
    /// </summary>
    public void CoupleWithComparableResult(BoardResultModel comparableResult)
    {
        if (ScoringSide == B3I_ScoringSide.NorthSouth && comparableResult.ScoringSide == B3I_ScoringSide.EastWest ||
            ScoringSide == B3I_ScoringSide.EastWest && comparableResult.ScoringSide == B3I_ScoringSide.NorthSouth)
        {
            ResultsToCompareTo = new List<BoardResultModel> { comparableResult };
            comparableResult.ResultsToCompareTo = new List<BoardResultModel> { this };
        }
        else
        {
            throw new InvalidOperationException("Coupled boardresults must  have different scoringsides.");
        }
    }

    /// <summary>
    /// Shallow copy: the clone shares the ResultsToCompareTo list and keeps the same TickId and
    /// ScoreGuid.
    /// </summary>
    public BoardResultModel Clone()
    {
        return (BoardResultModel)MemberwiseClone();
    }

    /// <summary>
    /// Makes the mirror record for the other side: the old PairPlayer becomes Opponent,
    /// opponentNumber becomes PairPlayer and the side is replaced by its Opposite. opponentNumber
    /// must be positive unless acceptNoOpponent is set, and an unset side throws.
    /// </summary>
    public BoardResultModel GetInvertedClone(int opponentNumber, bool includeComparableResults = true, 
        bool acceptNoOpponent = false)
    {
        if (opponentNumber <= 0 && acceptNoOpponent == false)
        {
            throw new ArgumentOutOfRangeException(nameof(opponentNumber));
        }

        if (ScoringSide == B3I_ScoringSide.NotSetOrDefault)
        {
            throw new InvalidOperationException("To clone the scoringside property must be set.");
        }

        var cloned = (BoardResultModel)MemberwiseClone();

        cloned.Opponent = cloned.PairPlayer;
        cloned.PairPlayer = opponentNumber;
        cloned.ScoringSide = cloned.ScoringSide.Opposite();

        // Each side of an artificial result has its own level, so the two are swapped: with A for
        // this side and B for the opponent, the clone gets Level B and OpponentArtificialResult A.
        if (OpponentArtificialResult != null)
        {
            cloned.Level = OpponentArtificialResult.Value;
            cloned.OpponentArtificialResult = Level;
        }

        // Each comparable record is inverted with its own Opponent, without recursing into its
        // list; when this step is skipped the clone shares the original list object.
        if (includeComparableResults)
        {
            var comparableClone = ResultsToCompareTo
                .Select(rtct => rtct.GetInvertedClone(rtct.Opponent, false))
                .ToList();

            cloned.ResultsToCompareTo = comparableClone;
        }

        return cloned;
    }

    /// <summary>
    /// Matches on section, table, board and round but not on source. Two unset sides count as
    /// opposite, a side value outside the three handled throws, and a different board returns
    /// false.
    /// </summary>
    public bool IsOpposite(BoardResultModel otherBoardresult)
    {
        if (this.SectionLetterId == otherBoardresult.SectionLetterId &&
            this.TableNumberId == otherBoardresult.TableNumberId &&
            this.BoardId == otherBoardresult.BoardId &&
            this.RoundId == otherBoardresult.RoundId)
        {
            if (ScoringSide == B3I_ScoringSide.NotSetOrDefault)
            {
                return otherBoardresult.ScoringSide == B3I_ScoringSide.NotSetOrDefault;
            }

            if (ScoringSide == B3I_ScoringSide.NorthSouth)
            {
                return otherBoardresult.ScoringSide == B3I_ScoringSide.EastWest;
            }

            if (ScoringSide == B3I_ScoringSide.EastWest)
            {
                return otherBoardresult.ScoringSide == B3I_ScoringSide.NorthSouth;
            }
            throw new ArgumentException("Invalid value for scoringside");
        }
        else
        {
            return false;
        }
    }


    /// <summary>
    /// Picks the pair the record counts for after a switch: Opponent when PairSwitch is set, else
    /// PairPlayer. With WinnersType.One the participant's side is left as NotSetOrDefault.
    /// </summary>
    public ParticipantModel GetParticipant(WinnersType winners)
    {
        return new ParticipantModel(
                this.SectionLetterId, 
                PairSwitch ? Opponent : PairPlayer,
                winners == WinnersType.One ? B3I_ScoringSide.NotSetOrDefault : ScoringSide);
    }


    /// <summary>
    /// Yields PairPlayer on this side and, when Opponent is above zero, Opponent on the opposite
    /// side; PairSwitch is not applied here. WinnersType.One leaves both sides unset.
    /// </summary>
    public IEnumerable<ParticipantModel> GetParticipants(WinnersType winners)
    {
        yield return new ParticipantModel(
                this.SectionLetterId, 
                this.PairPlayer,
                winners == WinnersType.One ? B3I_ScoringSide.NotSetOrDefault : ScoringSide);

        if (Opponent > 0)
        {
            yield return new ParticipantModel(
                this.SectionLetterId, 
                this.Opponent,
                winners == WinnersType.One ? B3I_ScoringSide.NotSetOrDefault : ScoringSide.Opposite());
        }
    }

    public override string ToString()
    {
        // The ,2 alignment right-aligns numbers in a two-character field, so table 3 prints as "
        // 3".
        return $"Section '{this.SectionLetterId}', table {this.TableNumberId,2}, round {this.RoundId,2}, board {this.BoardId,2}, scoring side {this.ScoringSide}";
    }

}
