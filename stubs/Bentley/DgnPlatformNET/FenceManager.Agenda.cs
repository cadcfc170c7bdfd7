// Stand-in for the host's FenceManager.InitFromActiveFence and BuildAgenda (Bentley.DgnPlatformNET.FenceManager), for
// 194_ORDGeotechnicalTools: the parameters take the active fence; the agenda gets the elements of the given models
// whose box meets the fence's (every point inside, when overlaps are not wanted).
using System.Linq;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public static partial class FenceManager
    {
        public static StatusInt InitFromActiveFence(FenceParameters fenceParameters, bool includeElements, bool includeReferences, FenceClipMode clipMode)
        {
            if (ActiveSettings.Fence == null)
                return StatusInt.Error;
            fenceParameters.Fence = ActiveSettings.Fence;
            fenceParameters.IncludeElements = includeElements;
            return StatusInt.Success;
        }

        public static StatusInt BuildAgenda(FenceParameters fenceParameters, ElementAgenda elementAgenda, DgnModelRef[] modelRefList, bool modifyOrig, bool allowLocked, bool callAsynch)
        {
            ElementData fence = fenceParameters.Fence;
            if (fence == null || fence.Points.Count == 0)
                return StatusInt.Error;
            double xmin = fence.Points.Min(p => p.X), xmax = fence.Points.Max(p => p.X), ymin = fence.Points.Min(p => p.Y), ymax = fence.Points.Max(p => p.Y);
            foreach (DgnModelRef modelRef in modelRefList)
                foreach (ElementData element in modelRef.RefData.Elements.Where(e => e.Points.Count > 0))
                    if (element.Points.Min(p => p.X) <= xmax && element.Points.Max(p => p.X) >= xmin && element.Points.Min(p => p.Y) <= ymax && element.Points.Max(p => p.Y) >= ymin)
                        elementAgenda.Insert(Elements.Element.FromData(element), true);
            return StatusInt.Success;
        }
    }
}
