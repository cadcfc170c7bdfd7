// Stand-in for the host's COM application (Bentley.Interop.MicroStationDGN.Application): UpdateGraphicGroupNumber, the
// next free graphic group number of the active file (one above the highest an element carries), and
// Point3dInPolygonXY, where a point lies against a polygon in XY (1 inside, 0 on its edge within the tolerance, -1
// outside).
using System;

namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        public int UpdateGraphicGroupNumber()
        {
            int highest = 0;
            if (Bentley.Host.HostRuntime.ActiveDesign != null)
                foreach (Bentley.Host.ModelData model in Bentley.Host.HostRuntime.ActiveDesign.Models)
                    foreach (Bentley.Host.ElementData element in model.Elements)
                        highest = Math.Max(highest, (int)element.Number("graphicGroup"));
            return highest + 1;
        }

        public int Point3dInPolygonXY(ref Point3d Point, ref Point3d[] PolygonVertices, double Tolerance)
        {
            Point3d[] v = PolygonVertices;
            bool inside = false;
            for (int i = 0, j = v.Length - 1; i < v.Length; j = i++)
            {
                double dx = v[i].X - v[j].X, dy = v[i].Y - v[j].Y, lengthSquared = dx * dx + dy * dy;
                double t = lengthSquared == 0 ? 0 : Math.Max(0, Math.Min(1, ((Point.X - v[j].X) * dx + (Point.Y - v[j].Y) * dy) / lengthSquared));
                if (Math.Sqrt(Math.Pow(Point.X - v[j].X - t * dx, 2) + Math.Pow(Point.Y - v[j].Y - t * dy, 2)) <= Tolerance)
                    return 0;
                if ((v[i].Y > Point.Y) != (v[j].Y > Point.Y) && Point.X < v[j].X + dx * (Point.Y - v[j].Y) / dy)
                    inside = !inside;
            }
            return inside ? 1 : -1;
        }
    }
}
