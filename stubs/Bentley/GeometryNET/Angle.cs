// Stand-in for the host geometry library's angle (Bentley.GeometryNET): radians and degrees.
using System;

namespace Bentley.GeometryNET
{
    public struct Angle
    {
        public Angle(double radians)
        {
            Radians = radians;
        }

        public double Radians { get; set; }

        public double Degrees
        {
            get { return Radians * 180.0 / Math.PI; }
            set { Radians = value * Math.PI / 180.0; }
        }

        public static Angle FromDegrees(double degrees)
        {
            return new Angle(degrees * Math.PI / 180.0);
        }

        public static Angle FromRadians(double radians)
        {
            return new Angle(radians);
        }

        public double Sin
        {
            get { return Math.Sin(Radians); }
        }

        public double Cos
        {
            get { return Math.Cos(Radians); }
        }

        public static Angle operator *(double scale, Angle angle)
        {
            return new Angle(scale * angle.Radians);
        }

        public static Angle operator *(Angle angle, double scale)
        {
            return new Angle(angle.Radians * scale);
        }
    }
}
