// Stand-in for Autodesk.AutoCAD.DatabaseServices.Polyline (continued): linetype generation, bulges (the stand-in
// keeps straight segments only: a non-zero bulge is refused), exploding into lines, splitting at points, and its
// vertices as saved text.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Polyline
    {
        private bool plinegen;

        /// <summary>The vertices as text, "x,y" entries separated by ';' (stand-in only: so they are saved with the
        /// drawing and rolled back with an aborted transaction).</summary>
        public string VertexData
        {
            get => string.Join(";", vertices.Select(v => v.X.ToString("R", CultureInfo.InvariantCulture) + "," + v.Y.ToString("R", CultureInfo.InvariantCulture)));
            set
            {
                RecordChange();
                vertices.Clear();
                foreach (var entry in (value ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    var xy = entry.Split(',');
                    vertices.Add(new Point2d(double.Parse(xy[0], CultureInfo.InvariantCulture), double.Parse(xy[1], CultureInfo.InvariantCulture)));
                }
            }
        }

        /// <summary>Whether the linetype runs on through the vertices.</summary>
        public bool Plinegen { get => plinegen; set { RecordChange(); plinegen = value; } }

        public double GetBulgeAt(int index) => 0.0;

        public void SetBulgeAt(int index, double bulge)
        {
            if (index < 0 || index >= vertices.Count) throw new Runtime.Exception(ErrorStatus.InvalidInput);
            if (bulge != 0) throw new Runtime.Exception(ErrorStatus.NotImplementedYet, "Arc segments are not kept by the stand-in.");
        }

        /// <summary>One line a segment, in order.</summary>
        public override void Explode(DBObjectCollection entitySet)
        {
            foreach (var (a, b) in Segments())
                entitySet.Add(new Line(a, b) { Layer = Layer });
        }

        /// <summary>The pieces between the points given (each on the polyline), in order along it; a point at an
        /// end makes no piece of its own.</summary>
        public DBObjectCollection GetSplitCurves(Point3dCollection points)
        {
            var cuts = new List<double>();
            foreach (Point3d p in points) cuts.Add(GetParameterAtPoint(p));
            cuts = cuts.Where(c => c > 1e-9 && c < EndParam - 1e-9).Distinct().OrderBy(c => c).ToList();
            var bounds = new List<double> { 0 };
            bounds.AddRange(cuts);
            bounds.Add(EndParam);
            var result = new DBObjectCollection();
            for (int k = 0; k + 1 < bounds.Count; k++)
            {
                double from = bounds[k], to = bounds[k + 1];
                if (to - from < 1e-9) continue;
                var piece = new Polyline { elevation = elevation, Layer = Layer };
                piece.vertices.Add(Flat(GetPointAtParameter(from)));
                for (int i = (int)Math.Floor(from) + 1; i < to; i++) piece.vertices.Add(vertices[i % vertices.Count]);
                piece.vertices.Add(Flat(GetPointAtParameter(to)));
                result.Add(piece);
            }
            return result;
        }

        private static Point2d Flat(Point3d p) => new Point2d(p.X, p.Y);
    }
}
