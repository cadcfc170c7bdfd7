// Stand-in for the host's named boundaries of a model (Bentley.DgnPlatformNET.NamedBoundaryCollection), for
// 194_ORDGeotechnicalTools: the model's elements that carry a boundary name (see NamedBoundary), in model order.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.DgnPlatformNET
{
    public class NamedBoundaryCollection : IEnumerable<NamedBoundary>
    {
        private readonly DgnModel model;

        public NamedBoundaryCollection(DgnModel model)
        {
            this.model = model;
        }

        public IEnumerator<NamedBoundary> GetEnumerator()
        {
            return model.Data.Elements.Where(e => e.Values.ContainsKey(NamedBoundary.NameValue)).Select(e => new NamedBoundary(e)).ToList().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
