// Stand-in for the host's COM line element (Bentley.Interop.MicroStationDGN.LineElement); internal, and seen by the
// parts that use it, as an embedded interop type is seen only in its part, so that parts importing both this
// namespace and the host's .NET element namespace keep one LineElement.
namespace Bentley.Interop.MicroStationDGN
{
    internal interface LineElement : Element, ChainableElement
    {
        /// <summary>The vertices in master units.</summary>
        Point3d[] GetVertices();
    }
}
