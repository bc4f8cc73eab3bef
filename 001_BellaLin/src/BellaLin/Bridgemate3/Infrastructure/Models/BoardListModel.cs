/*
 * Holds board assignments, kept unique per section, table and round by ModelList. Offers all board
 * numbers flattened into one list, and filtered subsets returned as new lists that share the same
 * model instances.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models
{
public class BoardListModel : ModelList<BoardModel>
{
    public BoardListModel()
    {
    }

    public BoardListModel(IEnumerable<BoardModel> boards) : base(boards)
    {
    }

    public List<int> GetBoardNumbers()
    {
        return this.SelectMany(board => board.BoardIds).ToList();
    }

    public BoardListModel GetBoards(string sectionLetters, int? tableNumber = null, int? roundNumber = null)
    {
        return new BoardListModel(
            this.Where(board => board.SectionLetterId == sectionLetters)
                .Where(board => { if (tableNumber.HasValue) return board.TableNumberId == tableNumber; else return true; })
                .Where(board => { if (roundNumber.HasValue) return board.RoundId == roundNumber; else return true; }));
    }
}
}
