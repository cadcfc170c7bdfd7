using System;
using Bentley.Interop.MicroStationDGN;

namespace Common
{
    // The members the cell-group placement calls (PlaceCellsUtility, ElementBuilders): the side of a linear element a
    // point lies on, and the component of a complex string nearest a point.
    internal static partial class ElementUtility
    {
        /// <summary>
        /// The side of the element the point lies on, looking along the element: 1 on the left (or on the element),
        /// -1 on the right.
        /// </summary>
        public static int GetClosestSideToPoint(Element element, Point3d point)
        {
            Point3d[] path = Vertices(element);
            int best = 1;
            double bestDistance = double.MaxValue;
            for (int i = 1; i < path.Length; i++)
            {
                double dx = path[i].X - path[i - 1].X, dy = path[i].Y - path[i - 1].Y;
                double lengthSquared = dx * dx + dy * dy;
                double t = lengthSquared == 0 ? 0 : Math.Max(0, Math.Min(1, ((point.X - path[i - 1].X) * dx + (point.Y - path[i - 1].Y) * dy) / lengthSquared));
                double fx = path[i - 1].X + t * dx, fy = path[i - 1].Y + t * dy;
                double distance = (point.X - fx) * (point.X - fx) + (point.Y - fy) * (point.Y - fy);
                if (distance < bestDistance)
                {
                    bestDistance = distance;
                    best = dx * (point.Y - path[i - 1].Y) - dy * (point.X - path[i - 1].X) < 0 ? -1 : 1;
                }
            }
            return best;
        }

        /// <summary>The component (a line between two of its corners) of the complex string nearest the point.</summary>
        public static Element GetClosestElementToPoint(ComplexStringElement complexString, Point3d point)
        {
            Point3d[] path = complexString.GetVertices();
            Element closest = complexString;
            double bestDistance = double.MaxValue;
            for (int i = 1; i < path.Length; i++)
            {
                Point3d start = path[i - 1], end = path[i];
                double dx = end.X - start.X, dy = end.Y - start.Y;
                double lengthSquared = dx * dx + dy * dy;
                double t = lengthSquared == 0 ? 0 : Math.Max(0, Math.Min(1, ((point.X - start.X) * dx + (point.Y - start.Y) * dy) / lengthSquared));
                double distance = Math.Pow(point.X - start.X - t * dx, 2) + Math.Pow(point.Y - start.Y - t * dy, 2);
                if (distance < bestDistance)
                {
                    bestDistance = distance;
                    closest = (Element)Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CreateLineElement2(null, ref start, ref end);
                }
            }
            return closest;
        }

        /// <summary>The element's corners in order (an arc: its start, middle and end points).</summary>
        private static Point3d[] Vertices(Element element)
        {
            if (element.IsComplexStringElement())
                return element.AsComplexStringElement().GetVertices();
            if (element.IsLineElement())
                return element.AsLineElement().GetVertices();
            if (element.IsArcElement())
            {
                ArcElement arc = element.AsArcElement();
                double middle = arc.StartAngle + arc.SweepAngle / 2;
                Point3d mid = new Point3d { X = arc.CenterPoint.X + arc.PrimaryRadius * Math.Cos(middle), Y = arc.CenterPoint.Y + arc.PrimaryRadius * Math.Sin(middle), Z = arc.CenterPoint.Z };
                return new[] { arc.StartPoint, mid, arc.EndPoint };
            }
            return new Point3d[0];
        }
    }
}
