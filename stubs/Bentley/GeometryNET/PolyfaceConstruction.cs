// Stand-in for the host geometry library's mesh builder (Bentley.GeometryNET.PolyfaceConstruction): meshes added to it
// are gathered into one client mesh.
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    public class PolyfaceConstruction
    {
        private readonly List<PolyfaceHeader> m_meshes = new List<PolyfaceHeader>();

        public void Add(PolyfaceHeader mesh)
        {
            m_meshes.Add(mesh);
        }

        public PolyfaceHeader GetClientMesh()
        {
            return PolyfaceHeader.CloneWithTVertexFixup(m_meshes);
        }
    }
}
