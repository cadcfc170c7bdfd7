// Stand-in for the host's arc element (Bentley.DgnPlatformNET.Elements.ArcElement): centre (Points[0]), radii, rotation,
// start and sweep (degrees) from the element's values.
using System;
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public partial class ArcElement : DisplayableElement
    {
        protected internal ArcElement(ElementData data) : base(data) { }

        /// <summary>An arc of the ellipse (centre, radii, rotation of its first axis, start and sweep) for a model.</summary>
        public ArcElement(DgnModel dgnModel, Element templateElement, DEllipse3d ellipse)
            : base(new ElementData { Type = "Arc", Level = templateElement == null ? HostRuntime.ActiveLevel : templateElement.Data.Level })
        {
            Data.Points.Add(ellipse.Center);
            Data.SetNumber("Radius1", ellipse.Vector0.Magnitude);
            Data.SetNumber("Radius2", ellipse.Vector90.Magnitude);
            Data.SetNumber("Rotation", Math.Atan2(ellipse.Vector0.Y, ellipse.Vector0.X) * 180 / Math.PI);
            Data.SetNumber("Start", ellipse.Start.Degrees);
            Data.SetNumber("Sweep", ellipse.Sweep.Degrees);
            TargetModel = dgnModel.Data;
        }

        public CurveVector GetCurveVector()
        {
            double rotation = Data.Number("Rotation") * Math.PI / 180;
            DVector3d axis0 = new DVector3d(Math.Cos(rotation), Math.Sin(rotation), 0) * Data.Number("Radius1");
            DVector3d axis90 = new DVector3d(-Math.Sin(rotation), Math.Cos(rotation), 0) * Data.Number("Radius2");
            DEllipse3d ellipse = new DEllipse3d(Data.Points[0], axis0, axis90,
                Angle.FromDegrees(Data.Number("Start")), Angle.FromDegrees(Data.Number("Sweep")));
            return new CurveVector { CurvePrimitive.CreateArc(ellipse) };
        }
    }
}
