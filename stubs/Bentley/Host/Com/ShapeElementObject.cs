// Stand-in for the host's COM shape element (Bentley.Interop.MicroStationDGN.ShapeElement): its vertices in master
// units of its model.
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class ShapeElementObject : ElementObject, ShapeElement, global::MicroStationDGN.ShapeElement
    {
        internal ShapeElementObject(ElementData data) : base(data) { }

        /// <summary>Filled (a "fill" value, the colour in "fillcolor") or not.</summary>
        public MsdFillMode FillMode
        {
            get { return Data.Values.ContainsKey("fill") ? MsdFillMode.msdFillModeFilled : MsdFillMode.msdFillModeNotFilled; }
            set
            {
                if (value == MsdFillMode.msdFillModeFilled || value == MsdFillMode.msdFillModeFilledOutlined)
                    Set("fill", "1");
                else
                {
                    Data.Values.Remove("fill");
                    Pending.Remove("fill");
                }
            }
        }

        public int FillColor
        {
            get { return (int)Data.Number("fillcolor"); }
            set { Set("fillcolor", (double)value); }
        }

        /// <summary>Hatches the shape with the area pattern (its cell and scale kept in the element's "pattern" value).</summary>
        public void SetPattern(Pattern Pattern, Matrix3d Rotation)
        {
            Set("pattern", Pattern.CellName + ";" + Pattern.Scale.ToString("R", System.Globalization.CultureInfo.InvariantCulture));
        }

        public Point3d[] GetVertices()
        {
            double uor = Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster;
            return Data.Points.Select(p => new Point3d { X = p.X / uor, Y = p.Y / uor, Z = p.Z / uor }).ToArray();
        }
    }
}
