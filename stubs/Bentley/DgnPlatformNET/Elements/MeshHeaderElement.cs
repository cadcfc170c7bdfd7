// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.MeshHeaderElement (an element of kind "MeshHeader"
// in the stand-in's design file): one facet through its points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class MeshHeaderElement : DisplayableElement
    {
        protected internal MeshHeaderElement(ElementData data) : base(data) { }

        public PolyfaceHeader GetMeshData()
        {
            PolyfaceHeader mesh = PolyfaceHeader.New();
            if (Data.Points.Count > 0)
                mesh.AddFacet(Data.Points);
            return mesh;
        }
    }
}
