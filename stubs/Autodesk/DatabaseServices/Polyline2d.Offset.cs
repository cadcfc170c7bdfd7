// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline2d.GetOffsetCurves (see Polyline2d.cs): one old-style
// polyline parallel to this one, as Polyline's offset makes it (right of the direction for a positive distance,
// neighbouring segments meeting where their offsets cross).
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Polyline2d
    {
        /// <summary>
        /// Each segment is offset as a straight line, and neighbours meet where those lines cross,
        /// or at the later segment's start when they are parallel; AutoCAD offsets arc segments as
        /// arcs.
        /// </summary>
        public override DBObjectCollection GetOffsetCurves(double offsetDist)
        {
            var owned = Owned.OfType<Vertex2d>().Where(v => !v.IsErased).Select(v => v.Position).ToList();
            var points = (owned.Count > 0 ? owned : givenPoints).Select(p => new Point2d(p.X, p.Y)).ToList();
            int segments = closed ? points.Count : points.Count - 1;
            var lines = new List<(Point2d a, Point2d b)>();
            for (int i = 0; i < segments; i++)
            {
                var a = points[i]; var b = points[(i + 1) % points.Count];
                var n = (b - a).GetNormal();
                var shift = new Vector2d(n.Y, -n.X) * offsetDist;
                lines.Add((a + shift, b + shift));
            }
            var result = new Point3dCollection();
            double z = points.Count > 0 ? (owned.Count > 0 ? owned[0].Z : givenPoints[0].Z) : 0.0;
            for (int i = 0; i < lines.Count; i++)
            {
                if (i == 0 && !closed) { result.Add(new Point3d(lines[0].a.X, lines[0].a.Y, z)); continue; }
                var prev = lines[(i - 1 + lines.Count) % lines.Count];
                var cross = new Line2d(prev.a, prev.b).IntersectWith(new Line2d(lines[i].a, lines[i].b));
                var p = cross == null ? lines[i].a : cross[0];
                result.Add(new Point3d(p.X, p.Y, z));
            }
            if (!closed && lines.Count > 0) result.Add(new Point3d(lines[lines.Count - 1].b.X, lines[lines.Count - 1].b.Y, z));
            var list = new DBObjectCollection();
            list.Add(new Polyline2d(Poly2dType.SimplePoly, result, z, closed, 0.0, 0.0, null));
            return list;
        }
    }
}
