// Stand-in for the host's displayable element base (Bentley.DgnPlatformNET.Elements.DisplayableElement): the range of an
// element in storage units (a cell's recorded range, a text's box from its origin, height and width (a character
// each, master units scaled to storage units), else the box of its points).
using System;
using System.Globalization;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class DisplayableElement : Element
    {
        protected internal DisplayableElement(ElementData data) : base(data) { }

        /// <summary>The curve vector through the element's points: a region for the closed kinds (shapes, regions,
        /// ellipses, grouped holes), an open path otherwise.</summary>
        internal static CurveVector PointsCurve(ElementData data)
        {
            bool closed = data.Type == "Shape" || data.Type == "ComplexShape" || data.Type == "AssocRegionCellHeader"
                || data.Type == "GroupedHole" || data.Type == "Ellipse";
            return CurveVector.CreateLinear(data.Points, closed ? CurveVector.BoundaryType.Outer : CurveVector.BoundaryType.Open, false);
        }

        /// <summary>The element's origin (its first point, a cell's placement point).</summary>
        public StatusInt GetSnapOrigin(out DPoint3d origin)
        {
            origin = Data.Points.Count > 0 ? Data.Points[0] : DPoint3d.Zero;
            return Data.Points.Count > 0 ? StatusInt.Success : StatusInt.Error;
        }

        public StatusInt CalcElementRange(out DRange3d range)
        {
            ModelData model = Data.Model ?? TargetModel ?? HostRuntime.ActiveModel;
            double uor = model == null ? 1 : model.UorPerMaster;
            range = new DRange3d();
            string stored;
            if (Data.Values.TryGetValue("range", out stored))
            {
                double[] r = stored.Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray();
                range.Low = new DPoint3d(r[0], r[1]);
                range.High = new DPoint3d(r[2], r[3]);
            }
            else if (Data.Type == "Text" || Data.Type == "TextNode" || Data.Type == "NoteCellHeader")
            {
                string[] lines = TextData.Lines(Data);
                double width = Data.Number("width") * uor * (lines.Length == 0 ? 0 : lines.Max(l => l.Length));
                double height = Data.Number("height") * uor * Math.Max(1, lines.Length);
                DPoint3d origin = Data.Points[0];
                range.Low = new DPoint3d(origin.X, origin.Y - (Data.Type == "Text" ? 0 : height));
                range.High = new DPoint3d(origin.X + width, origin.Y + (Data.Type == "Text" ? height : 0));
            }
            else if (Data.Points.Count > 0)
            {
                range.Low = new DPoint3d(Data.Points.Min(p => p.X), Data.Points.Min(p => p.Y), Data.Points.Min(p => p.Z));
                range.High = new DPoint3d(Data.Points.Max(p => p.X), Data.Points.Max(p => p.Y), Data.Points.Max(p => p.Z));
            }
            else
                return StatusInt.Error;
            return StatusInt.Success;
        }
    }
}
