/*
 * Collection of ScoringGroupModel items, created empty or filled from a given sequence through the
 * ModelList base constructors.
 */
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class ScoringGroupListModel : ModelList<ScoringGroupModel>
    {
        public ScoringGroupListModel()
            : base() { }

        public ScoringGroupListModel(IEnumerable<ScoringGroupModel> scoringGroups)
            : base(scoringGroups) { }
    }
}
