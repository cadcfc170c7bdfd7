// Stand-in for the host geometry library's elliptic arc (Bentley.GeometryNET): centre, the two axis vectors (point at
// angle t is Center + Vector0 cos t + Vector90 sin t), start angle and sweep.
using System;

namespace Bentley.GeometryNET
{
    public struct DEllipse3d
    {
        public DPoint3d Center;
        public DVector3d Vector0;
        public DVector3d Vector90;
        public Angle Start;
        public Angle Sweep;

        public DEllipse3d(DPoint3d center, DVector3d vector0, DVector3d vector90, Angle start, Angle sweep)
        {
            Center = center; Vector0 = vector0; Vector90 = vector90; Start = start; Sweep = sweep;
        }

        public DPoint3d PointAtAngle(double radians)
        {
            return Center + Vector0 * Math.Cos(radians) + Vector90 * Math.Sin(radians);
        }

        /// <summary>Arc length: exact for a circle, else by Simpson's rule over the sweep.</summary>
        public double ArcLength()
        {
            double a = Vector0.Magnitude, b = Vector90.Magnitude;
            if (Math.Abs(a - b) < 1e-12 * Math.Max(1, a))
                return a * Math.Abs(Sweep.Radians);
            const int steps = 512;
            double h = Sweep.Radians / steps, sum = 0;
            for (int i = 0; i <= steps; i++)
            {
                double t = Start.Radians + i * h;
                DVector3d d = Vector0 * -Math.Sin(t) + Vector90 * Math.Cos(t);
                sum += d.Magnitude * (i == 0 || i == steps ? 1 : i % 2 == 1 ? 4 : 2);
            }
            return Math.Abs(sum * h / 3);
        }
    }
}
