namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// Collection of <see cref="PlayerModel"/> results
    /// </summary>
    public class PlayerListModel : ModelList<PlayerModel>
    {
        /// <summary>
        /// Default constructor that builds an empty list
        /// </summary>
        public PlayerListModel()
        {
        }

        /// <summary>
        /// Creates a list with the specified items
        /// </summary>
        /// <param name="players">The items to place in the list</param>
        public PlayerListModel(IEnumerable<PlayerModel> players) : base(players)
        {
        }
    }
}
