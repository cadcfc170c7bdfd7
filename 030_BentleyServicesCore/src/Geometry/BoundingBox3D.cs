/*
 * Keeps a spatial box that starts empty and only widens as items pass through ExpandToInclude,
 * which the constructor calls first with its items.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.Services.Core.Geometry
{
    /// <summary>The box holding a set of boundable items in space; it can grow to hold more.</summary>
    public class BoundingBox3D : IBoundable3D
    {
        public BoundingBox3D(IEnumerable<IBoundable3D> items)
        {
            MinX = MinY = MinZ = double.MaxValue;
            MaxX = MaxY = MaxZ = double.MinValue;
            ExpandToInclude(items);
        }

        public double MinX { get; private set; }
        public double MaxX { get; private set; }
        public double MinY { get; private set; }
        public double MaxY { get; private set; }
        public double MinZ { get; private set; }
        public double MaxZ { get; private set; }

        public void ExpandToInclude(IEnumerable<IBoundable3D> items)
        {
            foreach (var item in items)
            {
                // Points (1,5,0) and (3,2,4) give X 1 to 3, Y 2 to 5 and Z 0 to 4; a NaN bound on
                // any item makes that bound NaN for good, since Math.Min and Math.Max return NaN.
                MinX = Math.Min(MinX, item.MinX);
                MaxX = Math.Max(MaxX, item.MaxX);
                MinY = Math.Min(MinY, item.MinY);
                MaxY = Math.Max(MaxY, item.MaxY);
                MinZ = Math.Min(MinZ, item.MinZ);
                MaxZ = Math.Max(MaxZ, item.MaxZ);
            }
        }
    }
}
