// Stand-in for the civil engine's scalable mesh element (Bentley.RalmeNo.Geometry.ScalableMesh.ScalableMeshElement), a
// native terrain mesh the geometry model (009) holds through its element proxies as a surface element. The engine's
// multi-resolution mesh is not rebuilt: this is a mesh element (Bentley.RalmeNo.Geometry.MeshElement, its surface
// queries on its own mesh, empty until given one) with the trace number, name and terrain flag the model reads.
using System.Threading;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Geometry.ScalableMesh
{
    public class ScalableMeshElement : MeshElement
    {
        private static int s_lastTraceId;

        public ScalableMeshElement() : base(PolyfaceHeader.New())
        {
            TraceID = Interlocked.Increment(ref s_lastTraceId);
        }

        /// <summary>A number identifying the element for tracing, unique in the session.</summary>
        public new int TraceID { get; private set; }

        public string Name { get; set; }

        /// <summary>True when the mesh is a terrain.</summary>
        public bool IsTerrain { get; set; }
    }
}
