// Stand-in for Autodesk.AutoCAD.GraphicsInterface.WorldGeometry: what a draw puts on the screen; the stand-in keeps
// each polygon drawn with the colour and fill in force when it was drawn (stand-in only: Polygons).
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class WorldGeometry
    {
        private readonly WorldDraw draw;
        internal WorldGeometry(WorldDraw draw) { this.draw = draw; }

        public List<(Point3dCollection points, short color, FillType fill)> Polygons { get; } = new List<(Point3dCollection, short, FillType)>();

        public bool Polygon(Point3dCollection points)
        {
            Polygons.Add((points, draw.SubEntityTraits.Color, draw.SubEntityTraits.FillType));
            return false;
        }
    }
}
