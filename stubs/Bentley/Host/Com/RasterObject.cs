// Stand-in for the host's COM raster (Bentley.Interop.MicroStationDGN.Raster): a raster element of a model, its
// selection, placement and clip boundary (kept as the element's "clip" value, vertices in master units).
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class RasterObject : Raster, RasterExtendedInformation, RasterGeoReferenceInformation, RasterInformation
    {
        internal RasterObject(ElementData data)
        {
            Data = data;
        }

        internal ElementData Data { get; }

        private double Uor
        {
            get { return Data.Model == null ? 1 : Data.Model.UorPerMaster; }
        }

        public RasterInformation RasterInformation { get { return this; } }
        public RasterExtendedInformation ExtendedInformation { get { return this; } }
        public RasterGeoReferenceInformation GeoReferenceInformation { get { return this; } }

        public string FullName { get { return Data.Values["file"]; } }
        public string Name { get { return Path.GetFileName(Data.Values["file"]); } }
        public ModelReference ModelReference { get { return Data.Model == null ? null : new ModelReference(Data.Model); } }
        public bool IsFileMissing { get { return !File.Exists(Data.Values["file"]); } }

        public bool IsSelected
        {
            get { return Data.Values.ContainsKey("selected"); }
            set { if (value) Data.Values["selected"] = "1"; else Data.Values.Remove("selected"); }
        }

        public Point3d Origin
        {
            get { return new Point3d { X = Data.Points[0].X / Uor, Y = Data.Points[0].Y / Uor }; }
        }

        public Point3d Extent
        {
            get { return new Point3d { X = (Data.Points[1].X - Data.Points[0].X) / Uor, Y = (Data.Points[1].Y - Data.Points[0].Y) / Uor }; }
        }

        public VertexList ClipBoundary
        {
            get
            {
                string clip;
                if (!Data.Values.TryGetValue("clip", out clip))
                    return null;
                double[] n = clip.Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray();
                Point3d[] vertices = Enumerable.Range(0, n.Length / 3).Select(i => new Point3d { X = n[3 * i], Y = n[3 * i + 1], Z = n[3 * i + 2] }).ToArray();
                return (VertexList)new Application().CreateShapeElement1(null, vertices.Take(vertices.Length - 1).ToArray(), MsdFillMode.msdFillModeNotFilled);
            }
        }

        /// <summary>Clips the raster to the shape (its vertices in master units, whichever reference system is named).</summary>
        public void SetClipBoundary(_Element ClipElement, MsdReferenceSystem ReferenceSystem)
        {
            Point3d[] vertices = ((VertexList)ClipElement).GetVertices();
            Data.Values["clip"] = string.Join(",", vertices.SelectMany(p => new[] { p.X, p.Y, p.Z }).Select(v => v.ToString("R", CultureInfo.InvariantCulture)));
            HostRuntime.Print("Raster clipped: " + Name);
        }
    }
}
