/*
 * Wraps a list of hand record models, starting either empty or filled from an existing sequence.
 */
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class HandRecordListModel : ModelList<HandRecordModel>
    {
        public HandRecordListModel() { }

        public HandRecordListModel(IEnumerable<HandRecordModel> handrecords) : base(handrecords) { }
    }
}
