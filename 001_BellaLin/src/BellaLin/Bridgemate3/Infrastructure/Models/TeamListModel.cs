/*
 * Collection of TeamModel items, created empty or filled from a given sequence by the ModelList
 * base.
 */
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class TeamListModel : ModelList<TeamModel>
    {
        public TeamListModel()
            : base() { }

        public TeamListModel(IEnumerable<TeamModel> teams)
            : base(teams) { }
    }
}
