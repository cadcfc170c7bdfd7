// Stand-in for Autodesk.Civil.DatabaseServices.Alignment: a named horizontal alignment. The stand-in's
// alignment is one straight tangent from StartPoint to EndPoint, stationed from StartingStation; offsets are
// positive to the right. Superelevation cross slopes are kept as text, one entry a segment type:
// "RightOutLaneCrossSlope=-0.02@0,0.06@500;LeftOutLaneCrossSlope=-0.02" (slope@station, linear between stations,
// held beyond the ends; no station means the slope holds everywhere).
using System;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.Civil.DatabaseServices
{
    public class Alignment : Entity
    {
        private string name = "";
        private Point2d startPoint;
        private Point2d endPoint = new Point2d(1, 0);
        private double startingStation;
        private string crossSlopes = "";

        public string Name { get => name; set { RecordChange(); name = value ?? ""; } }
        public Point2d StartPoint { get => startPoint; set { RecordChange(); startPoint = value; } }
        public Point2d EndPoint { get => endPoint; set { RecordChange(); endPoint = value; } }
        public double StartingStation { get => startingStation; set { RecordChange(); startingStation = value; } }
        public string CrossSlopes { get => crossSlopes; set { RecordChange(); crossSlopes = value ?? ""; } }

        [AutodeskHost.HostTransient] public double Length => startPoint.DistanceTo(endPoint);
        [AutodeskHost.HostTransient] public double EndingStation => startingStation + Length;
        [AutodeskHost.HostTransient] public AlignmentEntityCollection Entities => new AlignmentEntityCollection(Length > 0 ? 1 : 0);

        /// <summary>The alignment's plan curve: a new line from its start to its end.</summary>
        [AutodeskHost.HostTransient] public override Autodesk.AutoCAD.DatabaseServices.Curve BaseCurve =>
            new Autodesk.AutoCAD.DatabaseServices.Line(new Point3d(startPoint.X, startPoint.Y, 0), new Point3d(endPoint.X, endPoint.Y, 0));

        /// <summary>The sample line groups of model space drawn along this alignment.</summary>
        public Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection GetSampleLineGroupIds()
        {
            var ids = new Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection();
            if (Database == null) return ids;
            var ms = Autodesk.AutoCAD.DatabaseServices.SymbolUtilityServices.GetBlockModelSpaceId(Database).Target as Autodesk.AutoCAD.DatabaseServices.BlockTableRecord;
            if (ms != null) foreach (Autodesk.AutoCAD.DatabaseServices.ObjectId id in ms)
                    if (id.Target is SampleLineGroup g && !id.IsErased && g.AlignmentId == ObjectId) ids.Add(id);
            return ids;
        }

        private Vector2d Direction => Length == 0 ? new Vector2d(1, 0) : (endPoint - startPoint).GetNormal();

        public void PointLocation(double station, double offset, ref double easting, ref double northing)
        {
            var d = Direction;
            double s = station - startingStation;
            easting = startPoint.X + d.X * s + d.Y * offset;
            northing = startPoint.Y + d.Y * s - d.X * offset;
        }

        public void PointLocation(double station, double offset, double tolerance, ref double easting, ref double northing, ref double bearing)
        {
            PointLocation(station, offset, ref easting, ref northing);
            bearing = Math.Atan2(Direction.Y, Direction.X);
        }

        public void StationOffset(double easting, double northing, ref double station, ref double offset)
        {
            var d = Direction;
            double dx = easting - startPoint.X, dy = northing - startPoint.Y;
            station = startingStation + dx * d.X + dy * d.Y;
            offset = dx * d.Y - dy * d.X;
        }

        public void StationOffset(double easting, double northing, double tolerance, ref double station, ref double offset) =>
            StationOffset(easting, northing, ref station, ref offset);

        /// <summary>The station as text, "12+34.56" (hundreds, then the rest to two places); the stand-in's
        /// alignment has no station equations.</summary>
        public string GetStationStringWithEquations(double rawStation)
        {
            double r = Math.Round(rawStation, 2);
            string sign = r < 0 ? "-" : "";
            r = Math.Abs(r);
            double hundreds = Math.Floor(r / 100);
            return sign + hundreds.ToString(CultureInfo.InvariantCulture) + "+" + (r - hundreds * 100).ToString("00.00", CultureInfo.InvariantCulture);
        }

        /// <summary>The cross slope of a segment at the station; the host's error when the alignment gives none for it.</summary>
        public double GetCrossSlopeAtStation(double station, SuperelevationCrossSegmentType type, bool interpolate)
        {
            foreach (var entry in crossSlopes.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int eq = entry.IndexOf('=');
                if (eq < 0 || !string.Equals(entry.Substring(0, eq).Trim(), type.ToString(), StringComparison.OrdinalIgnoreCase)) continue;
                var pts = entry.Substring(eq + 1).Split(',').Select(v =>
                {
                    var parts = v.Split('@');
                    double st = parts.Length > 1 ? double.Parse(parts[1], CultureInfo.InvariantCulture) : startingStation;
                    return (st, slope: double.Parse(parts[0], CultureInfo.InvariantCulture));
                }).OrderBy(p => p.st).ToList();
                if (pts.Count == 0) break;
                if (station <= pts[0].st) return pts[0].slope;
                for (int i = 1; i < pts.Count; i++)
                {
                    if (station > pts[i].st) continue;
                    if (!interpolate) return pts[i - 1].slope;
                    double f = (station - pts[i - 1].st) / (pts[i].st - pts[i - 1].st);
                    return pts[i - 1].slope + f * (pts[i].slope - pts[i - 1].slope);
                }
                return pts[pts.Count - 1].slope;
            }
            throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "No superelevation for " + type + ".");
        }

        /// <summary>Where the line across this alignment at the station meets the segment a-b (in plan): the signed
        /// offset of the crossing and its fraction along a-b; false when they are parallel.</summary>
        internal bool CrossAt(double station, Point2d a, Point2d b, out double offset, out double fraction)
        {
            double px = 0, py = 0;
            PointLocation(station, 0, ref px, ref py);
            var d = Direction;
            var n = new Vector2d(d.Y, -d.X);
            var ab = b - a;
            double den = n.X * ab.Y - n.Y * ab.X;
            offset = fraction = 0;
            if (Math.Abs(den) < 1e-12) return false;
            double wx = a.X - px, wy = a.Y - py;
            offset = (wx * ab.Y - wy * ab.X) / den;
            fraction = (wx * n.Y - wy * n.X) / den;
            return true;
        }
    }
}
