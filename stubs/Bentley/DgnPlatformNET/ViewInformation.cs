// Stand-in for the host's view information (Bentley.DgnPlatformNET.ViewInformation): the area a view shows (origin and
// extents, the stand-in's views look at the plan), taken from and given back to a view of the design file.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public class ViewInformation
    {
        internal ViewInformation(DPoint3d origin, DPoint3d extents)
        {
            Origin = origin;
            Extents = extents;
        }

        internal DPoint3d Origin { get; private set; }
        internal DPoint3d Extents { get; private set; }

        /// <summary>Sets the area shown: its lower left corner and its size (UORs); the rotation is the plan's.</summary>
        public void SetGeometry(DPoint3d origin, DPoint3d extents, DMatrix3d rotation)
        {
            Origin = origin;
            Extents = extents;
        }
    }
}
