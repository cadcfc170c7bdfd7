// Stand-in for the host's select clause of an EC query (Bentley.EC.Persistence.Query.SelectCriteria): what a query
// selects of the instances it finds, and which related instances with them (019's presentation instances keep one too).
using System.Collections.Generic;

namespace Bentley.EC.Persistence.Query
{
    public class SelectCriteria
    {
        public bool SelectAllProperties { get; set; }

        public List<RelatedInstanceSelectCriteria> SelectedRelatedInstances { get; } = new List<RelatedInstanceSelectCriteria>();
    }
}
