// Stand-in for Autodesk.Civil.DatabaseServices.WidthOffsetTarget: a drawing object a subassembly's width or
// offset follows. The stand-in's targets are alignments and lines: the offset is where the line across the
// corridor alignment at the station meets the target (in plan), positive to the right.
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.Civil.DatabaseServices
{
    public class WidthOffsetTarget
    {
        public WidthOffsetTarget(ObjectId targetId) { TargetId = targetId; }

        public ObjectId TargetId { get; }

        /// <summary>The offset from the alignment at the station to the target, and the crossing point; the
        /// host's error when the target does not cross that station on the side asked for.</summary>
        public double GetDistanceToAlignment(ObjectId alignmentId, double station, AlignmentSide side, ref double x, ref double y)
        {
            var alignment = alignmentId.GetObject(OpenMode.ForRead) as Alignment
                ?? throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "Not an alignment.");
            Point2d a, b;
            switch (TargetId.GetObject(OpenMode.ForRead))
            {
                case Alignment t: a = t.StartPoint; b = t.EndPoint; break;
                case Line l: a = new Point2d(l.StartPoint.X, l.StartPoint.Y); b = new Point2d(l.EndPoint.X, l.EndPoint.Y); break;
                default: throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "Not a width or offset target.");
            }
            if (!alignment.CrossAt(station, a, b, out double offset, out double f) || f < -1e-9 || f > 1 + 1e-9
                || (side == AlignmentSide.Left && offset > 0) || (side == AlignmentSide.Right && offset < 0))
                throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "The target does not reach station " + station + ".");
            x = a.X + f * (b.X - a.X);
            y = a.Y + f * (b.Y - a.Y);
            return offset;
        }
    }
}
