// Stand-in for the host's associative point (Bentley.DgnPlatformNET.AssociativePoint): a point of a dimension tied to a
// vertex (origin) of another element; the dimension keeps the root element's id and the vertex (the stand-in does not
// move the point when the root moves).
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.DgnPlatformNET
{
    public class AssociativePoint
    {
        internal int Vertex { get; private set; }
        internal Element Root { get; private set; }

        /// <summary>Ties the point to the origin of the root element (vertex: which of its origins).</summary>
        public StatusInt InitializeOrigin(int vertex)
        {
            Vertex = vertex;
            return StatusInt.Success;
        }

        /// <summary>Roots the point in the path's innermost element; an empty path is refused.</summary>
        public StatusInt SetRoot(DisplayPath path, DgnModelRef parentModel, bool allowSelfRef, int rootIndex)
        {
            Root = path == null ? null : path.Tail;
            return Root == null ? StatusInt.Error : StatusInt.Success;
        }
    }
}
