// Stand-in for Autodesk.AutoCAD.GraphicsSystem.View: a view of drawables, zoomed to a window, whose snapshot is a
// bitmap. The host's renderer is not rebuilt: a snapshot is a white bitmap of the asked size.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.GraphicsSystem
{
    public class View : IDisposable
    {
        internal System.Drawing.Size Size { get; set; }
        internal List<Drawable> Drawables { get; } = new List<Drawable>();
        internal Point3d Minimum { get; private set; }
        internal Point3d Maximum { get; private set; }

        public bool Add(Drawable drawable, Model model)
        {
            Drawables.Add(drawable);
            return true;
        }

        public void ZoomExtents(Point3d minPoint, Point3d maxPoint)
        {
            Minimum = minPoint;
            Maximum = maxPoint;
        }

        public System.Drawing.Bitmap GetSnapshot(System.Drawing.Rectangle region)
        {
            var bmp = new System.Drawing.Bitmap(Math.Max(1, region.Width), Math.Max(1, region.Height));
            using (var g = System.Drawing.Graphics.FromImage(bmp)) g.Clear(System.Drawing.Color.White);
            return bmp;
        }

        public void Dispose() => Drawables.Clear();
    }
}
