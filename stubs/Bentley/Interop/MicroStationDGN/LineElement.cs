// Stand-in for the host's COM line element (Bentley.Interop.MicroStationDGN.LineElement); internal, and seen by the
// parts that use it, as an embedded interop type is seen only in its part, so that parts importing both this
// namespace and the host's .NET element namespace keep one LineElement.
namespace Bentley.Interop.MicroStationDGN
{
    internal interface LineElement : Element, ChainableElement
    {
        /// <summary>The vertices in master units.</summary>
        Point3d[] GetVertices();

        /// <summary>The number of vertices.</summary>
        int VerticesCount { get; }

        /// <summary>The vertex at that index (0 first), in master units.</summary>
        Point3d get_Vertex(int index);

        /// <summary>Inserts a vertex (master units) before that index (VerticesCount appends).</summary>
        void InsertVertex(int index, ref Point3d vertex);

        /// <summary>The last vertex (197_PavementMarkingTool reads it where the namespace's extensions are not in scope).</summary>
        Point3d EndPoint { get; }

        /// <summary>Turns the line about the pivot in plan (197_PavementMarkingTool).</summary>
        void RotateAboutZ(ref Point3d Pivot, double Radians);
    }
}
