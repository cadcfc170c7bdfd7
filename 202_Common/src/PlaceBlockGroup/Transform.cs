using System;
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;

namespace PlaceBlockGroup
{
	/// <summary>
	/// The placement geometry of a cell group: the path of the located element (lines, line strings, complex strings,
	/// arcs), the projection of a point onto it, the angles that turn a cell along or across it, and the rotations of
	/// a built cell about its origin. Angles are in radians, measured in the XY plane.
	/// </summary>
	internal static class Transform
	{
		/// <summary>
		/// The element's path as points in order: a line's or string's vertices, an arc stroked every 5 degrees.
		/// </summary>
		public static List<Point3d> PathPoints(Element element)
		{
			List<Point3d> points = new List<Point3d>();
			if (element.IsArcElement())
			{
				ArcElement arc = element.AsArcElement();
				int count = Math.Max(8, (int)Math.Ceiling(Math.Abs(arc.SweepAngle) / (Math.PI / 36)));
				for (int i = 0; i <= count; i++)
				{
					double angle = arc.StartAngle + arc.SweepAngle * i / count;
					points.Add(new Point3d { X = arc.CenterPoint.X + arc.PrimaryRadius * Math.Cos(angle), Y = arc.CenterPoint.Y + arc.PrimaryRadius * Math.Sin(angle), Z = arc.CenterPoint.Z });
				}
			}
			else if (element.IsComplexStringElement())
				points.AddRange(element.AsComplexStringElement().GetVertices());
			else if (element.IsLineElement())
				points.AddRange(element.AsLineElement().GetVertices());
			return points;
		}

		/// <summary>The distance along the path of its point closest to the given point (XY).</summary>
		public static double DistanceAlong(List<Point3d> path, Point3d point)
		{
			double best = double.MaxValue, along = 0, walked = 0;
			for (int i = 1; i < path.Count; i++)
			{
				double length = Distance(path[i - 1], path[i]);
				double t = length == 0 ? 0 : Math.Max(0, Math.Min(1, ((point.X - path[i - 1].X) * (path[i].X - path[i - 1].X) + (point.Y - path[i - 1].Y) * (path[i].Y - path[i - 1].Y)) / (length * length)));
				Point3d foot = Lerp(path[i - 1], path[i], t);
				double d = Distance(foot, point);
				if (d < best)
				{
					best = d;
					along = walked + t * length;
				}
				walked += length;
			}
			return along;
		}

		/// <summary>The path's length.</summary>
		public static double Length(List<Point3d> path)
		{
			double length = 0;
			for (int i = 1; i < path.Count; i++)
				length += Distance(path[i - 1], path[i]);
			return length;
		}

		/// <summary>The point at a distance along the path (held to its ends) and the path's unit direction there.</summary>
		public static Point3d PointAt(List<Point3d> path, double distance, out Point3d direction)
		{
			direction = new Point3d { X = 1 };
			double walked = 0;
			for (int i = 1; i < path.Count; i++)
			{
				double length = Distance(path[i - 1], path[i]);
				if (length == 0)
					continue;
				direction = new Point3d { X = (path[i].X - path[i - 1].X) / length, Y = (path[i].Y - path[i - 1].Y) / length };
				if (distance <= walked + length || i == path.Count - 1)
					return Lerp(path[i - 1], path[i], Math.Max(0, Math.Min(1, (distance - walked) / length)));
				walked += length;
			}
			return path.Count > 0 ? path[0] : new Point3d();
		}

		/// <summary>The point of the element closest to the given point.</summary>
		public static Point3d pointprojection(Element element, Point3d point)
		{
			List<Point3d> path = PathPoints(element);
			Point3d direction;
			return PointAt(path, DistanceAlong(path, point), out direction);
		}

		/// <summary>Takes the cell's own rotation off, turning it back square to the model about its origin.</summary>
		public static void Rotation(ref CellElement cell, Point3d origin)
		{
			Matrix3d rotation = cell.Rotation;
			Rotate(ref cell, origin, Program.microstation.Matrix3dInverse(ref rotation));
		}

		/// <summary>Turns the cell about its origin so that it reads square in a view of the given rotation.</summary>
		public static void ViewRotation(ref CellElement cell, Point3d origin, Matrix3d viewRotation)
		{
			Rotate(ref cell, origin, Program.microstation.Matrix3dInverse(ref viewRotation));
		}

		/// <summary>Turns the cell about its origin by the angle (radians, counter-clockwise about Z).</summary>
		public static void RotationByRadianAngle(ref CellElement cell, Point3d origin, double radians)
		{
			Rotate(ref cell, origin, Program.microstation.Matrix3dFromAxisAndRotationAngle(2, radians));
		}

		private static void Rotate(ref CellElement cell, Point3d origin, Matrix3d matrix)
		{
			Transform3d transform = Program.microstation.Transform3dFromMatrix3dAndFixedPoint3d(ref matrix, ref origin);
			cell.Transform(ref transform);
		}

		/// <summary>
		/// The direction from the first point to the second: the element's direction where the cell stands. The cell's
		/// offset point and its point on the element give no turn of their own.
		/// </summary>
		public static double AngleFromPointsRelative(Point3d startPoint, Point3d endPoint, Point3d offsetPoint, Point3d pointOnLine)
		{
			return Math.Atan2(endPoint.Y - startPoint.Y, endPoint.X - startPoint.X);
		}

		/// <summary>The direction from the point on the element out to the cell's offset point (0 when they meet).</summary>
		public static double AngleFromPointsPerpendicular(Point3d offsetPoint, Point3d pointOnLine)
		{
			if (Distance(offsetPoint, pointOnLine) == 0)
				return 0;
			return Math.Atan2(offsetPoint.Y - pointOnLine.Y, offsetPoint.X - pointOnLine.X);
		}

		/// <summary>
		/// A point one unit behind the point on the arc along its tangent, in the arc's own running direction, so that
		/// the direction from it to the point on the arc is the arc's direction there. The tangent is square to the
		/// line from the given center through the point on the arc.
		/// </summary>
		public static Point3d GetTangentProjection(ArcElement arc, Point3d center, Point3d pointOnLine)
		{
			Point3d radial = new Point3d { X = pointOnLine.X - center.X, Y = pointOnLine.Y - center.Y };
			Point3d fromCenter = new Point3d { X = pointOnLine.X - arc.CenterPoint.X, Y = pointOnLine.Y - arc.CenterPoint.Y };
			if (radial.X == 0 && radial.Y == 0)
				radial = fromCenter;
			double length = Math.Sqrt(radial.X * radial.X + radial.Y * radial.Y);
			if (length == 0)
				return pointOnLine;
			Point3d tangent = new Point3d { X = -radial.Y / length, Y = radial.X / length };
			// counter-clockwise arcs run along +90 degrees from the radius, clockwise ones the other way
			double running = Math.Sign(arc.SweepAngle) * (tangent.X * -fromCenter.Y + tangent.Y * fromCenter.X);
			if (running < 0)
				tangent = new Point3d { X = -tangent.X, Y = -tangent.Y };
			return new Point3d { X = pointOnLine.X - tangent.X, Y = pointOnLine.Y - tangent.Y, Z = pointOnLine.Z };
		}

		public static double Distance(Point3d a, Point3d b)
		{
			return Math.Sqrt((a.X - b.X) * (a.X - b.X) + (a.Y - b.Y) * (a.Y - b.Y));
		}

		private static Point3d Lerp(Point3d a, Point3d b, double t)
		{
			return new Point3d { X = a.X + (b.X - a.X) * t, Y = a.Y + (b.Y - a.Y) * t, Z = a.Z + (b.Z - a.Z) * t };
		}
	}
}
