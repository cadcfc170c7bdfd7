/*
 * Keeps a plan rectangle that starts empty and only widens as items are passed to ExpandToInclude;
 * the constructor seeds it, then makes the first such call.
 */
using System;
using System.Collections.Generic;

namespace Bentley.Services.Core.Geometry
{
    /// <summary>The rectangle holding a set of boundable items in plan; it can grow to hold more.</summary>
    public class BoundingBox2D : IBoundable2D
    {
        public BoundingBox2D(IEnumerable<IBoundable2D> items)
        {
            // Seeded inverted so the first item sets all four bounds; with no items, MinX stays
            // greater than MaxX.
            MinX = MinY = double.MaxValue;
            MaxX = MaxY = double.MinValue;
            ExpandToInclude(items);
        }

        public double MinX { get; private set; }
        public double MaxX { get; private set; }
        public double MinY { get; private set; }
        public double MaxY { get; private set; }

        public void ExpandToInclude(IEnumerable<IBoundable2D> items)
        {
            foreach (var item in items)
            {
                MinX = Math.Min(MinX, item.MinX);
                MaxX = Math.Max(MaxX, item.MaxX);
                MinY = Math.Min(MinY, item.MinY);
                MaxY = Math.Max(MaxY, item.MaxY);
            }
        }
    }
}
