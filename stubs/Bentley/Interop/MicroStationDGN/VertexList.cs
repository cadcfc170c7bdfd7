// Stand-in for the host's COM interface VertexList (Bentley.Interop.MicroStationDGN.VertexList), a base the parts' element
// declarations name; no part calls a member of it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface VertexList
    {
        /// <summary>The vertices in master units.</summary>
        Point3d[] GetVertices();
    }
}
