/*
 * Typed list of BoardScoreModel records, created empty or from an existing sequence.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class BoardScoreListModel : ModelList<BoardScoreModel>
    {
        public BoardScoreListModel() { }

        public BoardScoreListModel(IEnumerable<BoardScoreModel> results) : base(results) { }
    }
}
