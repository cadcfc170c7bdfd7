// Stand-in for Autodesk.AutoCAD.GraphicsInterface.WorldGeometry: what a draw puts on the screen; the stand-in
// keeps the polygons drawn (stand-in only: Polygons).
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class WorldGeometry
    {
        public List<Point3dCollection> Polygons { get; } = new List<Point3dCollection>();
        public bool Polygon(Point3dCollection points) { Polygons.Add(points); return false; }
    }
}
