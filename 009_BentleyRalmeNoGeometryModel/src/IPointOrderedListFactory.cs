/*
 * Builds a PointOrderedList from any sequence of DPoint3d coordinates.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System.Collections.Generic;

    using Bentley.GeometryNET;

    public interface IPointOrderedListFactory
    {
        PointOrderedList CreatePointOrderedList(IEnumerable<DPoint3d> points);
    }
}
