// Stand-in for the host's COM solid modeller (Bentley.Interop.MicroStationDGN.SmartSolid). It builds no boundary
// geometry (a solid modeller is not rebuilt here): a slab is a box centred on the origin, a cylinder stands on its axis Z centred on the origin, a union or a
// subtraction is a new solid recording its two operands, as SmartSolidElementObject describes.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class SmartSolidObject : SmartSolid
    {
        public SmartSolidElement CreateSlab(_Element Template, double width, double length, double height)
        {
            return SmartSolidElementObject.Slab(width, length, height);
        }

        public SmartSolidElement CreateCylinder(_Element Template, double Radius, double Height)
        {
            return SmartSolidElementObject.Cylinder(Radius, Height);
        }

        public SmartSolidElement SolidSubtract(SmartSolidElement body1, SmartSolidElement body2)
        {
            return SmartSolidElementObject.Combine("subtract", (SmartSolidElementObject)body1, (SmartSolidElementObject)body2);
        }

        public SmartSolidElement SolidUnion(SmartSolidElement body1, SmartSolidElement body2)
        {
            return SmartSolidElementObject.Combine("union", (SmartSolidElementObject)body1, (SmartSolidElementObject)body2);
        }
    }
}
