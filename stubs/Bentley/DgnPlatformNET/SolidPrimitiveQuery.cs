// Stand-in for the host's solid query of an element (Bentley.DgnPlatformNET.SolidPrimitiveQuery): the stand-in's design
// files keep no solid geometry, so the query finds no solid primitive.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public class SolidPrimitiveQuery
    {
        internal SolidPrimitiveQuery(Elements.Element element)
        {
            Element = element;
        }

        internal Elements.Element Element { get; }

        public SolidPrimitive GetSolidPrimitive()
        {
            return null;
        }
    }
}
