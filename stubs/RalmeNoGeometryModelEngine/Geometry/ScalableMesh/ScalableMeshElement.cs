// Stand-in for the civil engine's scalable mesh element (Bentley.RalmeNo.Geometry.ScalableMesh.ScalableMeshElement), a
// native terrain mesh the geometry model (009) holds through its element proxies. The engine's mesh is not rebuilt:
// this holds the trace number, ownership flag, name and terrain flag the model reads.
using System;
using System.Threading;

namespace Bentley.RalmeNo.Geometry.ScalableMesh
{
    public class ScalableMeshElement : IDisposable
    {
        private static int s_lastTraceId;

        public ScalableMeshElement()
        {
            TraceID = Interlocked.Increment(ref s_lastTraceId);
        }

        /// <summary>A number identifying the element for tracing, unique in the session.</summary>
        public int TraceID { get; private set; }

        /// <summary>True once a proxy owns the element.</summary>
        public bool IsOwned { get; set; }

        public string Name { get; set; }

        /// <summary>True when the mesh is a terrain.</summary>
        public bool IsTerrain { get; set; }

        public void Dispose()
        {
        }
    }
}
