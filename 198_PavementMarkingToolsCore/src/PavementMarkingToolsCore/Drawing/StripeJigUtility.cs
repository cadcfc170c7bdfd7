/*
 * Gives the planar angle of a segment, measured from a given x direction, within the plane whose
 * normal is the UCS Z axis.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace PavementMarkingToolsCore.Drawing
{
    public static class StripeJigUtility
    {
        /// <summary>
        /// For x &lt; 0 it subtracts π, so results lie in (-3π/2, π/2] rather than Math.Atan2's
        /// range; for example, (1, -1) gives -π/4 - π = -5π/4, and (0, 0) gives 0.
        /// </summary>
        public static double Atan(double y, double x)
        {
            if (x > 0) return Math.Atan(y / x);
            else if (x < 0) return Math.Atan(y / x) - Math.PI;
            else
            {
                if (y > 0) return Math.PI / 2;
                else if (y < 0) return -Math.PI / 2;
                else return 0;
            }
        }

        public static double ComputeAngle(Point3d startPoint, Point3d endPoint, Vector3d xdir, Matrix3d ucs)
        {
            // Halving the difference scales both dot products equally, so the angle is the same as
            // for the full vector.
            Vector3d v = new Vector3d((endPoint.X - startPoint.X) / 2, (endPoint.Y - startPoint.Y) / 2, (endPoint.Z - startPoint.Z) / 2);
            double vdotx = v.DotProduct(xdir);
            double vdoty;

            //Vector dotted with a perpendicular vector is zero

            Vector3d yaxis = Vector3d.ZAxis;
            yaxis = yaxis.TransformBy(ucs);
            // Crossing the UCS Z axis with xdir yields the in-plane perpendicular, which serves as
            // the y reference for the angle.
            vdoty = v.DotProduct(yaxis.CrossProduct(xdir));

            double angle = Atan(vdoty, vdotx);

            return angle;
        }
    }
}
