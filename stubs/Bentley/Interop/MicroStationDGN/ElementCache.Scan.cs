// Stand-in for the host's COM ElementCache.Scan (099_BraviLia scans a model's graphical element cache for one graphic
// group): the cache's model's elements the criteria accept, in model order; with IncludeOnlyGraphicGroup, only the
// elements of that group.
using System.Linq;

namespace Bentley.Interop.MicroStationDGN
{
    internal partial class ElementCache
    {
        public ElementEnumerator Scan(ElementScanCriteria ScanCriteria = null)
        {
            object group = null;
            if (ScanCriteria != null)
                ElementMembersSignPlacement.graphicGroups.TryGetValue(ScanCriteria, out group);
            return new ElementEnumerator(model.Elements
                .Where(e => ScanCriteria == null || (ScanCriteria.Accepts(e.Type) && ScanCriteria.AcceptsLevel(e.Level)))
                .Where(e => group == null || (int)e.Number("graphicGroup") == (int)group)
                .Select(Bentley.Host.Com.ElementObject.From).ToList());
        }
    }
}
