/*
 * A typed list of BridgemateModel items; the second constructor hands an initial sequence to the
 * ModelList base.
 */
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class BridgemateListModel : ModelList<BridgemateModel>
    {
        public BridgemateListModel() { }

        public BridgemateListModel(IEnumerable<BridgemateModel> bridgemates)
            : base(bridgemates) { }
    }
}
