/*
 * Resolves a geometry tag string within a parent element, and also returns its tag string.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.LinearGeometry;

    public interface IGeometryTagReader
    {
        LinearElement GetGeometryByTag(LinearElement parentElement, string geometryTag);

        string GetTagString();
    }
}
