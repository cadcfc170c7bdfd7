// Stand-in for the host's COM solid modeller (Bentley.Interop.MicroStationDGN.SmartSolid). It builds no boundary
// geometry (a solid modeller is not rebuilt here): a slab is a box centred on the origin, a cylinder stands on its axis Z centred on the origin, a union or a
// subtraction is a new solid recording its two operands, as SmartSolidElementObject describes. A new solid takes the
// level, colour, line style and weight of its template (the active level without one), a union or a subtraction those
// of its first operand.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class SmartSolidObject : SmartSolid
    {
        public SmartSolidElement CreateSlab(_Element Template, double width, double length, double height)
        {
            return Symbology(SmartSolidElementObject.Slab(width, length, height), Template);
        }

        public SmartSolidElement CreateCylinder(_Element Template, double Radius, double Height)
        {
            return Symbology(SmartSolidElementObject.Cylinder(Radius, Height), Template);
        }

        public SmartSolidElement SolidSubtract(SmartSolidElement body1, SmartSolidElement body2)
        {
            return Symbology(SmartSolidElementObject.Combine("subtract", (SmartSolidElementObject)body1, (SmartSolidElementObject)body2), body1);
        }

        public SmartSolidElement SolidUnion(SmartSolidElement body1, SmartSolidElement body2)
        {
            return Symbology(SmartSolidElementObject.Combine("union", (SmartSolidElementObject)body1, (SmartSolidElementObject)body2), body1);
        }

        /// <summary>The element with the template's level, colour, line style and weight (as it is without one).</summary>
        internal static T Symbology<T>(T element, _Element template) where T : _Element
        {
            if (template != null)
            {
                element.Level = template.Level;
                element.Color = template.Color;
                element.LineStyle = template.LineStyle;
                element.LineWeight = template.LineWeight;
            }
            return element;
        }
    }
}
