/*
 * Collection of SectionModel items, created empty or filled from a given sequence by the ModelList
 * base.
 */
using System.Collections.Generic;

namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class SectionListModel : ModelList<SectionModel>
    {
        public SectionListModel()
            : base() { }

        public SectionListModel(IEnumerable<SectionModel> sections)
            : base(sections) { }
    }
}
