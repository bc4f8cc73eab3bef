using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// Collection of <see cref="ParticipantModel"/> results
    /// </summary>
    public class ParticipantListModel : ModelList<ParticipantModel>
    {

        /// <summary>
        /// Default constructor that builds an empty list
        /// </summary>
        public ParticipantListModel()
        {
        }

        /// <summary>
        /// Creates a list with the specified items
        /// </summary>
        /// <param name="results">The items to place in the list</param>
        public ParticipantListModel(IEnumerable<ParticipantModel> results) : base(results)
        {
        }
    }
}
