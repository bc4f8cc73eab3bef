using BM3Infrastructure.Enums;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class BoardResultListModel : ModelList<BoardResultModel>
{
    public BoardResultListModel()
    {
    }

    public BoardResultListModel(IEnumerable<BoardResultModel> results) : base(results)
    {
    }

    public ISet<string> GetSectionLetters()
    {
        return this.Select(br => br.SectionLetterId).ToHashSet();
    }

    /// <summary>
    /// Only groups with exactly two results are coupled, and groups of any other size are left
    /// unchanged. The pair is passed in enumeration order, not by scoring side.
    /// </summary>
    public void CoupleOpponents()
    {
        // Coupling of both scoring sides
        foreach (var g in this.GroupBy(el => new { el.SectionLetterId, el.TableNumberId, el.RoundId, el.BoardId }))
        {
            // We expect two BoardResults for this specific set. If we do not have so, we cannot do the coupling
            List<BoardResultModel> results = g.ToList();
            if (results.Count == 2)
                CoupleOpponents(results[0], results[1]);
        }
    }

    /// <summary>Couple two results through OpponentResult. An artificial result is coupled as well.</summary>
    /// <remarks>Result for NorthSouth must be the first argument, for EastWest the second argument.</remarks>
    /// <param name="one">Result of the one side, NorthSouth or EastWest</param>
    /// <param name="two">Result of the other side</param>
    /// <exception cref="InvalidOperationException">Exception is thrown if the first result has an artificial result and the second has not</exception>
    public static void CoupleOpponents(BoardResultModel one, BoardResultModel two)
    {
        // Opponents are set before the artificial result check, so a pair that throws is left
        // partly coupled.
        one.Opponent = two.PairPlayer;
        two.Opponent = one.PairPlayer;

        // One result has an artificial result, two should have it as well
        if (one.HasArtificialResult)
        {
            if (!two.HasArtificialResult)
            {
                throw new InvalidOperationException($"Both scoringsides must have an artificial result " +
                    $"({one.SectionLetterId}{one.TableNumberId}-{one.ScoringSide}, board {one.BoardId})");
            }
            one.OpponentArtificialResult = two.ArtificialResult;
            two.OpponentArtificialResult = one.ArtificialResult;
        }
    }
}
