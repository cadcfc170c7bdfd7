// Stand-in for the host's COM line element object: a two-point line of the stand-in.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class LineElementObject : ElementObject, LineElement
    {
        internal LineElementObject(ElementData data) : base(data) { }

        public Point3d[] GetVertices()
        {
            double uor = Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster;
            return System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(Data.Points, p => new Point3d { X = p.X / uor, Y = p.Y / uor, Z = p.Z / uor }));
        }
    }
}
