/*
 * Models the boards played at one table in one round of a section, together with their recorded
 * results. Key is the (section, table, round) value tuple, so a ModelList holds at most one entry
 * per combination.
 */
using System.Text.Json.Serialization;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
public class BoardModel : Model
{
    public BoardModel(string sectionLetter, int tableNumber, int roundNumber, IEnumerable<int> boardNumbers) : this()
    {
        // A null sequence becomes an empty list, and ToList copies the input so later changes to
        // the caller's collection are not seen here.
        if (boardNumbers == null)
            boardNumbers = new List<int>();

        this.SectionLetterId = sectionLetter;
        this.TableNumberId = tableNumber;
        this.RoundId = roundNumber;
        this.BoardIds = boardNumbers.ToList();
    }

    [JsonConstructor()]
    internal BoardModel()
    {
        // BoardResults is set here, so it is never null, even when JSON omits it.
        BoardResults = new List<TwinnedBoardResult>();
    }

    public string SectionLetterId { get; set; }

    public int TableNumberId { get; set; }

    public int RoundId { get; set; }

    public List<int> BoardIds { get; set; }

    public List<TwinnedBoardResult> BoardResults { get; set; }

    public override object Key => (SectionLetterId, TableNumberId, RoundId);

    public Dictionary<int, List<TwinnedBoardResult>> GetBoardResultsByBoard()
    {
        return this.BoardResults.GroupBy(boardResult => boardResult.BoardNumber).ToDictionary(grp => grp.Key, grp => new List<TwinnedBoardResult>(grp));
    }

    /// <summary>
    /// Yields results in ascending board number order. A board with several results yields all of
    /// them. A board with none yields one NorthSouth placeholder built from this model's section,
    /// table and round, and that placeholder is not added to BoardResults. Example: BoardIds [3, 1]
    /// with two results for board 3 yields the placeholder for 1, then both results for 3.
    /// </summary>
    public IEnumerable<TwinnedBoardResult> GetAllExpectedBoardResults()
    {
        return from id in BoardIds.OrderBy(boardId => boardId)
                   // Get the board results for the current table with the current boardnumber - Potentially multiple (DNF, multi-match)
               from br in BoardResults
                              .Where(br => br.BoardNumber == id).DefaultIfEmpty(
                                  TwinnedBoardResult.Create(new BoardResultModel(DateTime.Now.Ticks, BoardResultModel.NoDatabaseId, this.SectionLetterId, this.TableNumberId, this.RoundId, id, BM3Infrastructure.Enums.B3I_ScoringSide.NorthSouth, BM3Infrastructure.Enums.B3I_Source.NotSet, false))) // If none, make default result entry
               select br;
    }

    public override string ToString()
    {
        return $"Section '{SectionLetterId}', table {TableNumberId}, round {RoundId}, boards: {String.Join(",", BoardIds.Select(id => id.ToString()))}";
    }
}
}
