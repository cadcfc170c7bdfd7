// Stand-in for Autodesk.AutoCAD.DatabaseServices.MPolygonLoop: one loop of an MPolygon, a list of bulge vertices.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class MPolygonLoop : List<BulgeVertex>
    {
    }
}
