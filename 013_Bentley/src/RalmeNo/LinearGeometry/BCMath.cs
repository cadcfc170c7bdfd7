using System;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Plane and space arithmetic of the civil geometry: distances, directions (radians from the positive x axis,
    /// counterclockwise), angle normalization and comparisons within a tolerance.
    /// </summary>
    public static class BCMath
    {
        public const double Angle_PI = Math.PI;
        public const double Angle_Half_PI = Math.PI / 2.0;

        /// <summary>The angle brought into [0, 2π).</summary>
        public static double NormalizeAngle(double angle)
        {
            double twoPi = 2.0 * Math.PI;
            angle %= twoPi;
            if (angle < 0.0)
                angle += twoPi;
            return angle;
        }

        /// <summary>The turn from direction1 to direction2, in (-π, π].</summary>
        public static double AngleBetweenDirections(double direction1, double direction2)
        {
            double angle = NormalizeAngle(direction2 - direction1);
            if (angle > Math.PI)
                angle -= 2.0 * Math.PI;
            return angle;
        }

        public static bool AnglesNearEqual(double angle1, double angle2, double tolerance)
        {
            return Math.Abs(AngleBetweenDirections(angle1, angle2)) <= tolerance;
        }

        public static bool DoublesNearEqual(double value1, double value2, double tolerance)
        {
            return Math.Abs(value1 - value2) <= tolerance;
        }

        public static double Distance2d(double x1, double y1, double x2, double y2)
        {
            return Math.Sqrt((x2 - x1) * (x2 - x1) + (y2 - y1) * (y2 - y1));
        }

        public static double Distance3d(double x1, double y1, double z1, double x2, double y2, double z2)
        {
            return Math.Sqrt((x2 - x1) * (x2 - x1) + (y2 - y1) * (y2 - y1) + (z2 - z1) * (z2 - z1));
        }

        /// <summary>Direction from the first point to the second, in [0, 2π).</summary>
        public static double Direction2d(double x1, double y1, double x2, double y2)
        {
            return NormalizeAngle(Math.Atan2(y2 - y1, x2 - x1));
        }

        public static double CrossProduct2d(double x1, double y1, double x2, double y2)
        {
            return x1 * y2 - y1 * x2;
        }

        /// <summary>The point at the given distance and direction from (x, y).</summary>
        public static void LocateByDistanceDirection2d(out double xOut, out double yOut, double x, double y, double distance, double direction)
        {
            xOut = x + distance * Math.Cos(direction);
            yOut = y + distance * Math.Sin(direction);
        }

        /// <summary>1 if the point lies left of the line from (x1, y1) to (x2, y2), -1 if right, 0 on it.</summary>
        public static int SideOfLine2d(double x, double y, double x1, double y1, double x2, double y2)
        {
            return Math.Sign(CrossProduct2d(x2 - x1, y2 - y1, x - x1, y - y1));
        }

        /// <summary>Intersection of the infinite lines through (x1, y1)-(x2, y2) and (x3, y3)-(x4, y4); false if parallel.</summary>
        public static bool IntersectLineWithLine2d(out double x, out double y, double x1, double y1, double x2, double y2,
            double x3, double y3, double x4, double y4)
        {
            double denominator = CrossProduct2d(x2 - x1, y2 - y1, x4 - x3, y4 - y3);
            if (denominator == 0.0)
            {
                x = y = 0.0;
                return false;
            }
            double t = CrossProduct2d(x3 - x1, y3 - y1, x4 - x3, y4 - y3) / denominator;
            x = x1 + t * (x2 - x1);
            y = y1 + t * (y2 - y1);
            return true;
        }

        /// <summary>The value rounded to the nearest multiple of the increment.</summary>
        public static double RoundToTheNearest(double increment, double value)
        {
            if (increment == 0.0)
                return value;
            return Math.Round(value / increment) * increment;
        }
    }
}
