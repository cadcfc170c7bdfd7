// Stand-in for the host's COM ellipse element (Bentley.Interop.MicroStationDGN.EllipseElement): a full arc element
// (centre, radii, rotation, start in its values), measured in master units of its model.
using System;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class EllipseElementObject : ElementObject, EllipseElement
    {
        internal EllipseElementObject(ElementData data) : base(data) { }

        private double Uor
        {
            get { return Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster; }
        }

        /// <summary>The perimeter (Ramanujan's approximation; exact for a circle).</summary>
        public double Perimeter()
        {
            double a = Data.Number("Radius1") / Uor, b = Data.Number("Radius2") / Uor;
            return Math.PI * (3 * (a + b) - Math.Sqrt((3 * a + b) * (a + 3 * b)));
        }

        /// <summary>The point at a distance along the ellipse from its start, counter-clockwise.</summary>
        public Point3d PointAtDistance(double Distance)
        {
            double a = Data.Number("Radius1") / Uor, b = Data.Number("Radius2") / Uor;
            double rotation = Data.Number("Rotation") * Math.PI / 180;
            double angle = Data.Number("Start") * Math.PI / 180;
            // Walks the ellipse in small steps until the distance is covered.
            const int steps = 3600;
            double step = 2 * Math.PI / steps, walked = 0;
            for (int i = 0; i < steps && walked < Distance; i++)
            {
                double dx = -a * Math.Sin(angle), dy = b * Math.Cos(angle);
                double length = Math.Sqrt(dx * dx + dy * dy) * step;
                if (walked + length > Distance)
                {
                    angle += step * (Distance - walked) / length;
                    walked = Distance;
                    break;
                }
                walked += length;
                angle += step;
            }
            double x = a * Math.Cos(angle), y = b * Math.Sin(angle);
            return new Point3d
            {
                X = Data.Points[0].X / Uor + x * Math.Cos(rotation) - y * Math.Sin(rotation),
                Y = Data.Points[0].Y / Uor + x * Math.Sin(rotation) + y * Math.Cos(rotation),
                Z = Data.Points[0].Z / Uor,
            };
        }
    }
}
