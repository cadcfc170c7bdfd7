/*
 * Geometry helpers for MicroStation Point3d values and a line factory, with extension wrappers so
 * points can be compared as p.Distance(q) or p.PointsEqual(q). Distance and both equality checks
 * use only X and Y, ignoring Z. OrderByUnique sorts a sequence and removes neighbours that the
 * comparer calls equal.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace BELTALOR.Helpers
{
    class MicrostationHelper
    {
        public static double Distance(Bentley.Interop.MicroStationDGN.Point3d p1, Bentley.Interop.MicroStationDGN.Point3d p2)
        {
            double x = p1.X - p2.X;
            x *= x;
            double y = p1.Y - p2.Y;
            y *= y;

            // E.g. (0,0,5) and (3,4,0) give sqrt(9+16) = 5, with Z ignored.
            return Math.Sqrt(x + y);
        }
        public static Bentley.Interop.MicroStationDGN.LineElement CreateLine(double x1, double y1, double x2, double y2)
        {
            Bentley.Interop.MicroStationDGN.Point3d p1 = new Bentley.Interop.MicroStationDGN.Point3d();
            p1.X = x1;
            p1.Y = y1;
            p1.Z = 0.0;

            Bentley.Interop.MicroStationDGN.Point3d p2 = new Bentley.Interop.MicroStationDGN.Point3d();
            p2.X = x2;
            p2.Y = y2;
            p2.Z = 0.0;

            return App.AddInMain.ComApp.CreateLineElement2(null, ref p1, ref p2);
        }
        public static bool PointsEqual(Bentley.Interop.MicroStationDGN.Point3d p1, Bentley.Interop.MicroStationDGN.Point3d p2)
        {
            // Exact floating-point equality; the margin overload in MicrostationExtensions gives a
            // tolerance.
            if (p1.X == p2.X && p2.Y == p1.Y)
                return true;
            return false;
        }
    }

    static class MicrostationExtensions
    {
        public static bool PointsEqual(this Bentley.Interop.MicroStationDGN.Point3d cur, Bentley.Interop.MicroStationDGN.Point3d test)
        {
            return MicrostationHelper.PointsEqual(cur, test);
        }
        public static double Distance(this Bentley.Interop.MicroStationDGN.Point3d cur, Bentley.Interop.MicroStationDGN.Point3d compare)
        {
            return MicrostationHelper.Distance(cur, compare);
        }
        public static bool PointsEqual(this Bentley.Interop.MicroStationDGN.Point3d cur, Bentley.Interop.MicroStationDGN.Point3d test, double margin)
        {
            var dist = cur.Distance(test);
            // The margin is inclusive, so points 0.5 apart match with a margin of 0.5.
            if (dist <= margin)
                return true;
            return false;
        }
        public static string ToStringCM(this Bentley.Interop.MicroStationDGN.Point3d cur)
        {
            return cur.X.ToString() + ", " + cur.Y.ToString() + ", " + cur.Z.ToString();
        }
        public static IEnumerable<T> OrderByUnique<T, TKey>(this IEnumerable<T> collection, Func<T, TKey> keySelector, Func<T, T, bool> comparer)
        {
            var list = collection.OrderBy(keySelector).ToList();

            for(int i = 0; i < list.Count; i++)
            {
                // Each element is compared only with its surviving predecessor; after a removal, i
                // steps back so the element that shifted into place is checked against the same
                // predecessor. E.g. 1, 1.005, 1.009 with a comparer of |a-b| < 0.01 collapse to 1.
                if(i > 0 && comparer(list[i], list[i - 1]))
                {
                    list.RemoveAt(i);
                    i--;
                }
            }

            return list;
        }
    }
}
