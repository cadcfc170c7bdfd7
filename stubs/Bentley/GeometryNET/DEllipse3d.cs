// Stand-in for the host geometry library's elliptic arc (Bentley.GeometryNET): centre, the two axis vectors (point at
// angle t is Center + Vector0 cos t + Vector90 sin t), start angle and sweep.
using System;

namespace Bentley.GeometryNET
{
    public partial struct DEllipse3d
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

        /// <summary>An ellipse in plan at the placement's origin, its radii along X and Y.</summary>
        public DEllipse3d(DPlacementZX placement, double radius0, double radius90, Angle start, Angle sweep)
            : this(placement.Origin, new DVector3d(radius0, 0, 0), new DVector3d(0, radius90, 0), start, sweep) { }

        /// <summary>
        /// The circular arc of the radius tangent to the lines of both rays, in the corner where they meet (each ray's
        /// leg being the way from the corner to its point that is not the corner); false for parallel rays.
        /// </summary>
        public static bool TryCircularFilletBetweenRays(DRay3d ray0, DRay3d ray1, double radius, out DEllipse3d result)
        {
            result = new DEllipse3d();
            DVector3d d0 = ray0.Direction, d1 = ray1.Direction;
            double cross = d0.X * d1.Y - d0.Y * d1.X;
            if (System.Math.Abs(cross) < 1e-12 || radius <= 0)
                return false;
            double t = ((ray1.Origin.X - ray0.Origin.X) * d1.Y - (ray1.Origin.Y - ray0.Origin.Y) * d1.X) / cross;
            DPoint3d corner = ray0.Origin + d0 * t;
            DVector3d leg0 = Leg(ray0, corner), leg1 = Leg(ray1, corner);
            double half = System.Math.Acos(System.Math.Max(-1, System.Math.Min(1, leg0.X * leg1.X + leg0.Y * leg1.Y))) / 2;
            DVector3d bisector = Unit(new DVector3d(leg0.X + leg1.X, leg0.Y + leg1.Y, 0));
            DPoint3d center = corner + bisector * (radius / System.Math.Sin(half));
            DPoint3d tangent0 = corner + leg0 * (radius / System.Math.Tan(half));
            DPoint3d tangent1 = corner + leg1 * (radius / System.Math.Tan(half));
            double start = System.Math.Atan2(tangent0.Y - center.Y, tangent0.X - center.X);
            double end = System.Math.Atan2(tangent1.Y - center.Y, tangent1.X - center.X);
            double sweep = end - start;
            while (sweep > System.Math.PI) sweep -= 2 * System.Math.PI;
            while (sweep < -System.Math.PI) sweep += 2 * System.Math.PI;
            result = new DEllipse3d(center, new DVector3d(radius, 0, 0), new DVector3d(0, radius, 0), Angle.FromRadians(start), Angle.FromRadians(sweep));
            return true;
        }

        private static DVector3d Leg(DRay3d ray, DPoint3d corner)
        {
            DPoint3d target = ray.Origin + ray.Direction;
            DPoint3d far = (ray.Origin - corner).Magnitude > (target - corner).Magnitude ? ray.Origin : target;
            return Unit(far - corner);
        }

        private static DVector3d Unit(DVector3d v)
        {
            double m = v.Magnitude;
            return new DVector3d(v.X / m, v.Y / m, v.Z / m);
        }

        public DPoint3d PointAtAngle(double radians)
        {
            return Center + Vector0 * Math.Cos(radians) + Vector90 * Math.Sin(radians);
        }

        public Angle SweepAngle
        {
            get { return Sweep; }
        }

        /// <summary>The angle at the fraction of the sweep (0 the start, 1 the end).</summary>
        public Angle AngleAtFraction(double fraction)
        {
            return Angle.FromRadians(Start.Radians + fraction * Sweep.Radians);
        }

        /// <summary>The point at the fraction of the sweep (0 the start, 1 the end).</summary>
        public DPoint3d PointAtFraction(double fraction)
        {
            return PointAtAngle(Start.Radians + fraction * Sweep.Radians);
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

        /// <summary>A full ellipse in plan about (cx, cy): its 0-degree vector (ux, uy) and its 90-degree vector (vx, vy).</summary>
        public DEllipse3d(double cx, double cy, double ux, double uy, double vx, double vy)
            : this(new DPoint3d(cx, cy, 0), new DVector3d(ux, uy, 0), new DVector3d(vx, vy, 0), Angle.FromRadians(0), Angle.FromRadians(2 * Math.PI)) { }

        /// <summary>A full ellipse about the centre on the two vectors.</summary>
        public DEllipse3d(DPoint3d center, DVector3d vector0, DVector3d vector90)
            : this(center, vector0, vector90, Angle.FromRadians(0), Angle.FromRadians(2 * Math.PI)) { }
    }
}
