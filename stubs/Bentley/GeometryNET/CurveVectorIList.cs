// Stand-in for the host geometry library's list view of a curve vector (Bentley.GeometryNET.CurveVectorIList): its
// primitives as a list.
using System.Collections.Generic;

namespace Bentley.GeometryNET
{
    public interface CurveVectorIList : IList<CurvePrimitive>
    {
    }
}
