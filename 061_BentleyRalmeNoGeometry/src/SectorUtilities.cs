/*
 * Numbers from 1 to 4 the sectors formed by two lines through a common origin, using which side of
 * each line a point lies on. GetSectorFromPointLocalisation finds those sides for a point and
 * passes them to GetSectorFromHandSides. That method's numbering depends on whether v2 turns left
 * or right from v1.
 */
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.Geometry
{
    public class SectorUtilities
    {
        public static int GetSectorFromHandSides(DVector3d v1, DVector3d v2, Side handSideV1, Side handSideV2)
        {
            // With a positive cross product (v2 counterclockwise from v1), v1 = (1,0) and v2 =
            // (0,1), a point left of v1 and right of v2 lies in the first quadrant and gets sector
            // 1.
            if (BCMath.CrossProduct2d(v1.X, v1.Y, v2.X, v2.Y) > 0)
            {
                if (handSideV1 == Side.Left && handSideV2 == Side.Right)
                    return 1;
                if (handSideV1 == Side.Right && handSideV2 == Side.Right)
                    return 2;
                if (handSideV1 == Side.Right && handSideV2 == Side.Left)
                    return 3;
                if (handSideV1 == Side.Left && handSideV2 == Side.Left)
                    return 4;
            }
            else
            {
                if (handSideV1 == Side.Left && handSideV2 == Side.Left)
                    return 1;
                if (handSideV1 == Side.Right && handSideV2 == Side.Left)
                    return 2;
                if (handSideV1 == Side.Right && handSideV2 == Side.Right)
                    return 3;
                if (handSideV1 == Side.Left && handSideV2 == Side.Right)
                    return 4;
            }
            // Returns 0 only when a side value is something other than Left or Right.
            return 0;
        }

        public static int GetSectorFromPointLocalisation(DPoint3d origin, DVector3d v1, DVector3d v2, DPoint3d sectorPt)
        {
            // Z is dropped so that the side tests work purely in plan.
            var dorigin = new DPoint3d(origin.X, origin.Y, 0);
            var dpoint = new DPoint3d(sectorPt.X, sectorPt.Y, 0);
            var dir1 = LinearGeometry.Helper.GetVectorDirection(v1);
            var dir2 = LinearGeometry.Helper.GetVectorDirection(v2);
            // The second point on each line sits 10 units along its direction; only the line's
            // direction matters for the side test.
            var point1 = LinearGeometry.Helper.GetPointAtDistanceAndDirection(dorigin, dir1, 10);
            var point2 = LinearGeometry.Helper.GetPointAtDistanceAndDirection(dorigin, dir2, 10);

            int side1 = BCMath.SideOfLine2d(dpoint.X, dpoint.Y, dorigin.X, dorigin.Y, point1.X, point1.Y);
            int side2 = BCMath.SideOfLine2d(dpoint.X, dpoint.Y, dorigin.X, dorigin.Y, point2.X, point2.Y);

            // A side result of 1 is read as Left, and any other result is read as Right.
            return GetSectorFromHandSides(v1, v2, (side1 == 1) ? Side.Left : Side.Right, (side2 == 1) ? Side.Left : Side.Right);
        }
    }
}
