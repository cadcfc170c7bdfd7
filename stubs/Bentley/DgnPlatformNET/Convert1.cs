// Stand-in for the host's solid kernel conversions (Bentley.DgnPlatformNET.Convert1), for 194_ORDGeotechnicalTools:
// ElementToBody gives the body (see SolidKernelEntity) of an element with points; others have none.
using System.Linq;
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public static class Convert1
    {
        public static StatusInt ElementToBody(out SolidKernelEntity entity, Elements.Element element, bool sheet, bool wire, bool mesh)
        {
            ElementData data = element == null ? null : element.Data;
            if (data == null || data.Points.Count == 0)
            {
                entity = null;
                return StatusInt.Error;
            }
            double radius = System.Math.Max(data.Number("TopRadius"), data.Number("BottomRadius"));
            DRange3d range = new DRange3d();
            range.Low = new DPoint3d(data.Points.Min(p => p.X) - radius, data.Points.Min(p => p.Y) - radius, data.Points.Min(p => p.Z));
            range.High = new DPoint3d(data.Points.Max(p => p.X) + radius, data.Points.Max(p => p.Y) + radius, data.Points.Max(p => p.Z));
            entity = new SolidKernelEntity(range);
            return StatusInt.Success;
        }
    }
}
