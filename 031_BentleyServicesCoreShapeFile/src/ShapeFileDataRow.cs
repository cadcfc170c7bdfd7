/*
 * A DataRow that also carries the row's shape as a list of 3D points, empty until a reader or
 * caller fills it.
 */
using System.Collections.Generic;
using System.Data;
using Bentley.Services.Core.Geometry;

namespace Bentley.Services.Core.ShapeFile
{
    public class ShapeFileDataRow : DataRow
    {
        protected internal ShapeFileDataRow(DataRowBuilder builder) : base(builder)
        {
            Geometry = new List<Point3D>();
        }

        public List<Point3D> Geometry { get; private set; }
    }
}
