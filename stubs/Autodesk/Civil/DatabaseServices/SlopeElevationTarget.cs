// Stand-in for Autodesk.Civil.DatabaseServices.SlopeElevationTarget: a drawing object a subassembly's
// elevation follows. The stand-in's elevation targets are 3D lines: the elevation is the line's, where the line
// across the corridor alignment at the station meets it (in plan).
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.Civil.DatabaseServices
{
    public class SlopeElevationTarget
    {
        public SlopeElevationTarget(ObjectId targetId) { TargetId = targetId; }

        public ObjectId TargetId { get; }

        public double GetElevation(ObjectId alignmentId, double station) => GetElevation(alignmentId, station, AlignmentSide.Both);

        public double GetElevation(ObjectId alignmentId, double station, AlignmentSide side)
        {
            var alignment = alignmentId.GetObject(OpenMode.ForRead) as Alignment
                ?? throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "Not an alignment.");
            var line = TargetId.GetObject(OpenMode.ForRead) as Line
                ?? throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "Not an elevation target.");
            var a = line.StartPoint; var b = line.EndPoint;
            if (!alignment.CrossAt(station, new Autodesk.AutoCAD.Geometry.Point2d(a.X, a.Y), new Autodesk.AutoCAD.Geometry.Point2d(b.X, b.Y), out double offset, out double f)
                || f < -1e-9 || f > 1 + 1e-9
                || (side == AlignmentSide.Left && offset > 0) || (side == AlignmentSide.Right && offset < 0))
                throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "The target does not reach station " + station + ".");
            return a.Z + f * (b.Z - a.Z);
        }
    }
}
