using System;
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;

namespace PlaceBlockGroup
{
	/// <summary>
	/// Positions one cell of a group (upstream, center or downstream) along the located element and hands each
	/// position to the cell generator: the point on the element, and the point set off from it by the offset on the
	/// side of the picked point. The upstream cell stands the upstream spacing along from the center, the downstream
	/// cell the (signed) downstream spacing; the center cell stands where the spacing style puts it.
	/// </summary>
	internal class PositionAndDrawCell
	{
		/// <summary>Builds the cell at offsetPoint for the point pointOnLine on the element.</summary>
		public delegate void CellGenerator(CellJustification.CellPosition cellPosition, Element element, Point3d offsetPoint, Point3d pointOnLine);

		/// <summary>The point of the element closest to the given point.</summary>
		public delegate Point3d PointProjectionSingle(Element element, Point3d point);

		private readonly Point3d point;
		private readonly Element element;
		private readonly CellJustification.CellPosition cellPosition;
		private readonly double offset;
		private readonly double upstreamSpacing;
		private readonly double downstreamSpacing;

		public PositionAndDrawCell(Point3d point, Element element, CellJustification.CellPosition cellPosition, double offset, double upstreamSpacing, double downstreamSpacing)
		{
			this.point = point;
			this.element = element;
			this.cellPosition = cellPosition;
			this.offset = offset;
			this.upstreamSpacing = upstreamSpacing;
			this.downstreamSpacing = downstreamSpacing;
		}

		/// <summary>The distance along the element from the group's center to this cell.</summary>
		private double Shift
		{
			get
			{
				if (cellPosition == CellJustification.CellPosition.Upstream)
					return upstreamSpacing;
				if (cellPosition == CellJustification.CellPosition.Downstream)
					return downstreamSpacing;
				return 0;
			}
		}

		/// <summary>One cell, at the element's point nearest the picked point.</summary>
		public void DrawOnce(CellGenerator generator, PointProjectionSingle projection)
		{
			List<Point3d> path = Transform.PathPoints(element);
			Draw(generator, path, new[] { Transform.DistanceAlong(path, projection(element, point)) });
		}

		/// <summary>One cell at each end of the element, the begin buffer in from the end.</summary>
		public void DrawEndPoints(CellGenerator generator, PointProjectionSingle projection)
		{
			List<Point3d> path = Transform.PathPoints(element);
			double buffer = Properties.Settings.Default.userBeginBuffer;
			Draw(generator, path, new[] { buffer, Transform.Length(path) - buffer });
		}

		/// <summary>One cell at each vertex of the element.</summary>
		public void DrawVertexPoints(CellGenerator generator, PointProjectionSingle projection)
		{
			List<Point3d> path = Transform.PathPoints(element);
			List<double> stations = new List<double>();
			if (element.IsArcElement())
			{
				stations.Add(0);
				stations.Add(Transform.Length(path));
			}
			else
			{
				foreach (Point3d vertex in path)
					stations.Add(Transform.DistanceAlong(path, vertex));
			}
			Draw(generator, path, stations);
		}

		/// <summary>
		/// Cells spread along the element from the begin buffer to the buffer before its end: every spacing
		/// (increment), at the spacing with the remainder split between both ends (even), or at the widest equal
		/// spacing no wider than the spacing (max spacing).
		/// </summary>
		public void DrawDistributedPoints(CellGenerator generator, PointProjectionSingle projection)
		{
			List<Point3d> path = Transform.PathPoints(element);
			double buffer = Properties.Settings.Default.userBeginBuffer;
			double spacing = Properties.Settings.Default.userSpacing;
			double usable = Transform.Length(path) - 2 * buffer;
			List<double> stations = new List<double>();
			if (spacing <= 0 || usable < 0)
				return;

			if (SpacingStyle.IsEven)
			{
				int gaps = (int)(usable / spacing);
				double extra = (usable - gaps * spacing) / 2;
				for (int i = 0; i <= gaps; i++)
					stations.Add(buffer + extra + i * spacing);
			}
			else if (SpacingStyle.IsMaxSpacing)
			{
				int gaps = Math.Max(1, (int)Math.Ceiling(usable / spacing));
				for (int i = 0; i <= gaps; i++)
					stations.Add(buffer + usable * i / gaps);
			}
			else
			{
				for (double station = buffer; station <= buffer + usable + 1e-9; station += spacing)
					stations.Add(station);
			}
			Draw(generator, path, stations);
		}

		private void Draw(CellGenerator generator, List<Point3d> path, IEnumerable<double> centerStations)
		{
			if (path.Count < 2)
				return;
			double length = Transform.Length(path);
			Point3d picked = point;
			foreach (double center in centerStations)
			{
				double station = center + Shift;
				if (station < -1e-9 || station > length + 1e-9)
					continue;
				Point3d direction;
				Point3d pointOnLine = Transform.PointAt(path, station, out direction);

				// the offset goes to the side of the element the picked point lies on
				Point3d pickedDirection;
				Point3d nearest = Transform.PointAt(path, Transform.DistanceAlong(path, picked), out pickedDirection);
				double cross = pickedDirection.X * (picked.Y - nearest.Y) - pickedDirection.Y * (picked.X - nearest.X);
				double side = cross < 0 ? -1 : 1;
				Point3d offsetPoint = new Point3d
				{
					X = pointOnLine.X - direction.Y * offset * side,
					Y = pointOnLine.Y + direction.X * offset * side,
					Z = pointOnLine.Z
				};
				generator(cellPosition, element, offsetPoint, pointOnLine);
			}
		}
	}
}
