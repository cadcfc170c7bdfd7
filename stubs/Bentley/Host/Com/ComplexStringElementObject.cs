// Stand-in for the host's COM complex string (Bentley.Interop.MicroStationDGN.ComplexStringElement): an open chain of
// components, kept as its points in order and its components' kinds.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class ComplexStringElementObject : ElementObject, ComplexStringElement
    {
        internal ComplexStringElementObject(ElementData data) : base(data) { }

        /// <summary>The points in master units.</summary>
        internal Point3d[] Vertices()
        {
            double uor = Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster;
            return System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(Data.Points, p => new Point3d { X = p.X / uor, Y = p.Y / uor, Z = p.Z / uor }));
        }
    }
}
