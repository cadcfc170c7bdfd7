// Stand-in for the host's ArcElement(model, template, centre, axis1, axis2, rotation, start, sweep) (216_Signals' and
// 099_BraviLia's oval label borders): an arc of the ellipse with those radii, its first axis turned by the rotation
// (radians), from the start angle through the sweep (radians, or angles).
using System;
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET.Elements
{
    public partial class ArcElement
    {
        public ArcElement(DgnModel dgnModel, Element templateElement, DPoint3d center, double axis1, double axis2, double rotation, double start, double sweep)
            : this(dgnModel, templateElement, new DEllipse3d(center, new DVector3d(Math.Cos(rotation), Math.Sin(rotation), 0) * axis1,
                new DVector3d(-Math.Sin(rotation), Math.Cos(rotation), 0) * axis2, Angle.FromRadians(start), Angle.FromRadians(sweep)))
        {
        }

        public ArcElement(DgnModel dgnModel, Element templateElement, DPoint3d center, double axis1, double axis2, double rotation, Angle start, Angle sweep)
            : this(dgnModel, templateElement, center, axis1, axis2, rotation, start.Radians, sweep.Radians)
        {
        }
    }
}
