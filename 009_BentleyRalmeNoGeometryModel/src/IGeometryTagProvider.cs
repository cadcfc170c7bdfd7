/*
 * Lists the valid geometry tags in buckets and resolves a single tag to its linear element.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System.Collections.Generic;

    using Bentley.RalmeNo.LinearGeometry;

    public interface IGeometryTagProvider
    {
        List<GeometryTagBucket> GetValidGeometryTags();

        LinearElement GetGeometryFromTag(GeometryTag tag);
    }
}
