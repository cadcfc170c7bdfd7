// Stand-in for the host's COM raster list (Bentley.Interop.MicroStationDGN.Rasters): the raster elements of the active
// model (element type "Raster": the file, its lower-left origin and upper-right corner, and any clip boundary).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class RastersObject : Rasters
    {
        private static List<ElementData> Elements
        {
            get
            {
                return HostRuntime.ActiveModel == null ? new List<ElementData>() : HostRuntime.ActiveModel.Elements.Where(e => e.Type == "Raster").ToList();
            }
        }

        public int Count
        {
            get { return Elements.Count; }
        }

        public Raster this[int Index]
        {
            get
            {
                List<ElementData> elements = Elements;
                if (Index < 1 || Index > elements.Count)
                    throw new COMException("No raster " + Index + " is attached");
                return new RasterObject(elements[Index - 1]);
            }
        }

        public IEnumerator GetEnumerator()
        {
            return Elements.Select(e => (Raster)new RasterObject(e)).GetEnumerator();
        }

        /// <summary>
        /// Attaches the file to the active model at the origin, one master unit to an inch of its page: a PDF's size is
        /// its first page box (points), any other image's its pixels at 100 a unit. A missing file is an error.
        /// </summary>
        public Raster Attach(string FileName, byte TransparencyLevel, MsdAttachMode AttachMode, MsdFileAccessMode AccessMode, string Description, string LogicalName)
        {
            if (HostRuntime.ActiveModel == null)
                throw new COMException("No design file is open");
            if (!File.Exists(FileName))
                throw new COMException("Raster file not found: " + FileName);
            double width, height;
            if (FileName.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase))
            {
                Match box = Regex.Match(File.ReadAllText(FileName), @"/MediaBox\s*\[\s*([-\d.]+)\s+([-\d.]+)\s+([-\d.]+)\s+([-\d.]+)\s*\]");
                if (!box.Success)
                    throw new COMException("Not a readable PDF: " + FileName);
                Func<int, double> n = i => double.Parse(box.Groups[i].Value, CultureInfo.InvariantCulture);
                width = (n(3) - n(1)) / 72;
                height = (n(4) - n(2)) / 72;
            }
            else
            {
                using (var image = System.Drawing.Image.FromFile(FileName))
                {
                    width = image.Width / 100.0;
                    height = image.Height / 100.0;
                }
            }
            double uor = HostRuntime.ActiveModel.UorPerMaster;
            ElementData raster = new ElementData { Type = "Raster", Level = HostRuntime.ActiveLevel };
            raster.Points.Add(new Bentley.GeometryNET.DPoint3d(0, 0, 0));
            raster.Points.Add(new Bentley.GeometryNET.DPoint3d(width * uor, height * uor, 0));
            raster.Values["file"] = Path.GetFullPath(FileName);
            raster.Values["access"] = AccessMode.ToString();
            raster.Values["mode"] = AttachMode.ToString();
            HostRuntime.ActiveModel.Add(raster);
            HostRuntime.Print("Raster attached: " + raster.Values["file"]);
            return new RasterObject(raster);
        }

        public void Detach()
        {
            foreach (ElementData raster in Elements.Where(e => e.Values.ContainsKey("selected")))
            {
                HostRuntime.ActiveModel.Elements.Remove(raster);
                raster.Model = null;
                HostRuntime.Print("Raster detached: " + raster.Values["file"]);
            }
        }

        public _Element GetElementFromRaster(Raster Raster)
        {
            RasterObject raster = Raster as RasterObject;
            if (raster == null || raster.Data.Model == null || raster.Data.Model != HostRuntime.ActiveModel || !raster.Data.Model.Elements.Contains(raster.Data))
                throw new COMException("The raster is not attached");
            return ElementObject.From(raster.Data);
        }
    }
}
