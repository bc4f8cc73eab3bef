/*
 * Pairs the North-South and East-West BoardResultModel records of one board play and exposes them
 * as a unit. Create builds the missing side from a single record by inverting it.
 * CreateFromLinkedPairs groups full sets of records by board and needs exactly one of each side.
 * The constructor checks that the two records have the right sides and match on section, table,
 * round, board and source. Most properties read the North-South record alone; HasSuspiciousResult,
 * SuspiciousResult, HasSuspicionBeenAllayed and IsDeleted consult both.
 */
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BM3Infrastructure.Enums;
using System.Diagnostics.CodeAnalysis;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

/// <summary>
/// Combines a North-South result with an East-West result. The two results are derived from the
/// same board that was played once, witht a certain North-South pair playing a the North-South seats
/// on a certain table in a certain round.
/// </summary>
public class TwinnedBoardResult
{
    /// <summary>
    /// Collects the distinct section letters across the results; duplicates collapse in the set.
    /// </summary>
    public static HashSet<string> GetSectionLetters(IEnumerable<TwinnedBoardResult> results)
    {
        return results.Select(x => x.SectionLetters).ToHashSet();
    }

    /// <summary>
    /// A North-South record may lack an opponent, since acceptNoOpponent lets the East-West clone
    /// get pair 0, but an East-West record needs a positive Opponent or GetInvertedClone throws.
    /// The clone keeps the board coordinates and source, so the constructor's match check passes.
    /// Any other side throws.
    /// </summary>
    public static TwinnedBoardResult Create(BoardResultModel singleResult)
    {
        if (singleResult == null)
        {
            throw new ArgumentNullException(nameof(singleResult));
        }

        if (singleResult.ScoringSide == B3I_ScoringSide.NorthSouth)
        {
            return new TwinnedBoardResult(
                singleResult,
                singleResult.GetInvertedClone(singleResult.Opponent, acceptNoOpponent: true));
        }

        if (singleResult.ScoringSide == B3I_ScoringSide.EastWest)
        {
            return new TwinnedBoardResult(singleResult.GetInvertedClone(singleResult.Opponent), singleResult);
        }

        throw new ArgumentException($"Invalid scoringside for {singleResult}");
    }

    /// <summary>
    /// Calls CoupleOpponents on a list model built from the results, then groups them by section,
    /// table, round and board; each group must hold exactly two records, one per side.
    /// </summary>
    public static List<TwinnedBoardResult> CreateFromLinkedPairs(IEnumerable<BoardResultModel> boardResults)
    {
        // couple corresponding boardresults
        var boardResultsModel = new BoardResultListModel(boardResults);

        boardResultsModel.CoupleOpponents();

        var grouped = boardResults.GroupBy(br => new
        {
            br.SectionLetterId, br.TableNumberId, br.RoundId, br.BoardId
        });

        var twinned = new List<TwinnedBoardResult>();

        foreach (var boardResultGroup in grouped)
        {
            // A lone result or three results for a board throw here, with a message naming the
            // board, such as board A5 on table 3 in round 2.
            if (boardResultGroup.Count() != 2)
            {
                throw new InvalidOperationException($"Invalid number of results ({boardResultGroup.Count()}) " +
                        $"for board {boardResultGroup.Key.SectionLetterId}{boardResultGroup.Key.BoardId} " +
                        $"on table {boardResultGroup.Key.TableNumberId} in round {boardResultGroup.Key.RoundId}");
            }

            // Single throws when both records share a side, so two North-South records for one
            // board are rejected as well.
            var northSouth = boardResultGroup.Single(r => r.ScoringSide == B3I_ScoringSide.NorthSouth);
            var eastWest = boardResultGroup.Single(r => r.ScoringSide == B3I_ScoringSide.EastWest);

            twinned.Add(new TwinnedBoardResult(northSouth, eastWest));
        }

        return twinned;
    }

    /// <summary>
    /// Checks nulls first, then each record's side, then that both describe the same board play
    /// with the same source.
    /// </summary>
    public TwinnedBoardResult(
        BoardResultModel northSouthResult, BoardResultModel eastwestResult)
    {
        NorthSouthResult = northSouthResult ?? throw new ArgumentNullException(nameof(northSouthResult));
        EastWestResult = eastwestResult ?? throw new ArgumentNullException(nameof(eastwestResult));

        if (northSouthResult.ScoringSide != B3I_ScoringSide.NorthSouth)
        {
            throw new ArgumentException(
                $"The scoring direction of the {nameof(northSouthResult)} is {northSouthResult.ScoringSide}. " +
                $"It must be {B3I_ScoringSide.NorthSouth}");
        }

        if (eastwestResult.ScoringSide != B3I_ScoringSide.EastWest)
        {
            throw new ArgumentException(
                $"The scoring direction of the {nameof(eastwestResult)} is {eastwestResult.ScoringSide}. " +
                $"It must be {B3I_ScoringSide.EastWest}");
        }

        // Tuple inequality compares the five fields pairwise; for example, North-South board 5
        // against East-West board 6 at the same table and round throws.
        if (
            (
                northSouthResult.SectionLetterId,
                northSouthResult.TableNumberId,
                northSouthResult.RoundId,
                northSouthResult.BoardId,
                northSouthResult.Source

            ) !=

            (
                eastwestResult.SectionLetterId,
                eastwestResult.TableNumberId,
                eastwestResult.RoundId,
                eastwestResult.BoardId,
                eastwestResult.Source
            )
            )

        {
            throw new ArgumentException(
                "The two boardresults passed to the constructor do not pertain to the same board " +
                "in the same round on the same table. Morever, they must have the same source.");
        }
    }

    public BoardResultModel NorthSouthResult { get; }

    public BoardResultModel EastWestResult { get; }

    /// <summary>
    /// Only the North-South record is asked; it yields its own pair and, when present, its opponent
    /// on the opposite side.
    /// </summary>
    public IEnumerable<ParticipantModel> GetParticipants(WinnersType winners)
    {
        return NorthSouthResult.GetParticipants(winners);
    }

    public bool IsBackupScore => NorthSouthResult.IsBackupScore;

    public B3I_Source Source => NorthSouthResult.Source;

    public string SectionLetters => NorthSouthResult.SectionLetterId;

    public int TableNumber => NorthSouthResult.TableNumberId;

    public int RoundNumber => NorthSouthResult.RoundId;

    public int BoardNumber => NorthSouthResult.BoardId;

    /// <summary>
    /// Read from the North-South record only, unlike HasSuspiciousResult, which checks both.
    /// </summary>
    public SuspicionLevel SuspicionLevel => NorthSouthResult.SuspicionLevel;

    public bool SuspicionLevelHasChanged => NorthSouthResult.SuspicionLevelHasChanged;

    public bool HasSuspiciousResult => NorthSouthResult.HasSuspiciousResult || EastWestResult.HasSuspiciousResult;

    public bool HasArtificialResult => NorthSouthResult.HasArtificialResult;

    /// <summary>
    /// Prefers the North-South record when both are suspicious; null when neither is.
    /// </summary>
    public BoardResultModel? SuspiciousResult
    {
        get => NorthSouthResult.HasSuspiciousResult ? NorthSouthResult :
                EastWestResult.HasSuspiciousResult ? EastWestResult :
                null;
    }

    public bool HasSuspicionBeenAllayed
        => NorthSouthResult.HasSuspicionBeenAllayed || EastWestResult.HasSuspicionBeenAllayed;

    public bool IsDeleted => NorthSouthResult.IsDeleted || EastWestResult.IsDeleted;

    public override string ToString()
    {
        // Compact label, for example "T: A3 R: 2 B: 5".
        return $"T: {SectionLetters}{TableNumber} R: {RoundNumber} B: {BoardNumber}";
    }
}
