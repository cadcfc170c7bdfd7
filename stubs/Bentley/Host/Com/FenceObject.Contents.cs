// Stand-in for the host's COM fence members IsDefined and GetContents (Bentley.Interop.MicroStationDGN.Fence), for
// 194_ORDGeotechnicalTools: the fence defined (FenceManager, "place fence view"), and the active model's elements
// inside its box (every point), or, unless only those inside are asked for, overlapping it (the element's box
// meets the fence's).
using System.Collections.Generic;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class FenceObject
    {
        public bool IsDefined
        {
            get { return ActiveSettings.Fence != null; }
        }

        public ElementEnumerator GetContents(bool InsideOnly = false, bool Overlap = false)
        {
            List<_Element> found = new List<_Element>();
            ElementData fence = ActiveSettings.Fence;
            if (fence != null && fence.Points.Count > 0 && HostRuntime.ActiveModel != null)
            {
                double xmin = fence.Points.Min(p => p.X), xmax = fence.Points.Max(p => p.X), ymin = fence.Points.Min(p => p.Y), ymax = fence.Points.Max(p => p.Y);
                foreach (ElementData element in HostRuntime.ActiveModel.Elements.Where(e => e.Points.Count > 0))
                {
                    double exmin = element.Points.Min(p => p.X), exmax = element.Points.Max(p => p.X), eymin = element.Points.Min(p => p.Y), eymax = element.Points.Max(p => p.Y);
                    bool inside = exmin >= xmin && exmax <= xmax && eymin >= ymin && eymax <= ymax;
                    bool overlaps = exmin <= xmax && exmax >= xmin && eymin <= ymax && eymax >= ymin;
                    if (inside || (!InsideOnly && overlaps))
                        found.Add(ElementObject.From(element));
                }
            }
            return new ElementEnumerator(found);
        }
    }
}
