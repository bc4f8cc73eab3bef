/*
 * Collection of SessionModel items, created empty or filled from a given sequence by the ModelList
 * base.
 */
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class SessionListModel : ModelList<SessionModel>
    {
        public SessionListModel()
            : base() { }

        public SessionListModel(IEnumerable<SessionModel> events)
            : base(events) { }
    }
}
