// Stand-in for the host's COM model collection (Bentley.Interop.MicroStationDGN.ModelReferences): the models of a design
// file, enumerated as ModelReference objects.
using System.Collections;
using System.Linq;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class ModelReferences : global::MicroStationDGN.ModelReferences
    {
        private readonly DesignData design;

        internal ModelReferences(DesignData design)
        {
            this.design = design;
        }

        public int Count
        {
            get { return design.Models.Count; }
        }

        public IEnumerator GetEnumerator()
        {
            return design.Models.Select(m => new ModelReference(m)).ToList().GetEnumerator();
        }
    }
}
