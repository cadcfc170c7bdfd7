// Stand-in for the host's COM scan criteria (Bentley.Interop.MicroStationDGN.ElementScanCriteria): which element types a
// model scan returns. Every element of the stand-in is visible, so IncludeOnlyVisible leaves all of them in.
using System.Collections.Generic;
using Bentley.Host.Com;

namespace Bentley.Interop.MicroStationDGN
{
    public class ElementScanCriteria
    {
        private HashSet<string> types;

        public void ExcludeAllTypes()
        {
            types = new HashSet<string>();
        }

        public void IncludeOnlyVisible()
        {
        }

        public void IncludeType(MsdElementType Type)
        {
            if (types != null)
                types.Add(ElementObject.TypeName(Type));
        }

        internal bool Accepts(string type)
        {
            return types == null || types.Contains(type);
        }
    }
}
