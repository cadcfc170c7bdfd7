// Stand-in for the host's arc basis transform (Bentley.DgnPlatformNET.Elements.ArcElement.GetBasisTransform), for
// 197_PavementMarkingTool's end caps: the arc's own frame, its axes turned by its rotation in plan about its centre
// (UORs).
using System;
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET.Elements
{
    public partial class ArcElement
    {
        public bool GetBasisTransform(out DTransform3d transform)
        {
            double rotation = Data.Number("Rotation") * Math.PI / 180;
            double c = Math.Cos(rotation), s = Math.Sin(rotation);
            DPoint3d center = Data.Points[0];
            transform = new DTransform3d { M00 = c, M01 = -s, M10 = s, M11 = c, M22 = 1, Tx = center.X, Ty = center.Y, Tz = center.Z };
            return true;
        }
    }
}
