// Stand-in for the host's COM complex shape (Bentley.Interop.MicroStationDGN.ComplexShapeElement): a closed chain of
// components, kept as its points in order (the first repeated at the end) and its components' kinds.
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class ComplexShapeElementObject : ElementObject, ComplexShapeElement
    {
        internal ComplexShapeElementObject(ElementData data) : base(data) { }

        /// <summary>The corners in master units (the tolerance is for the host's arc stroking; the stand-in keeps corners only).</summary>
        public Point3d[] ConstructVertexList(double Tolerance)
        {
            double uor = Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster;
            return Data.Points.Select(p => new Point3d { X = p.X / uor, Y = p.Y / uor, Z = p.Z / uor }).ToArray();
        }
    }
}
