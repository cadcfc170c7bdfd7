// Stand-in for the host's COM shape element (Bentley.Interop.MicroStationDGN.ShapeElement): its vertices in master
// units of its model.
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class ShapeElementObject : ElementObject, ShapeElement
    {
        internal ShapeElementObject(ElementData data) : base(data) { }

        public Point3d[] GetVertices()
        {
            double uor = Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster;
            return Data.Points.Select(p => new Point3d { X = p.X / uor, Y = p.Y / uor, Z = p.Z / uor }).ToArray();
        }
    }
}
