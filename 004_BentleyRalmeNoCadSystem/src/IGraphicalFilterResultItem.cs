/*
 * One entry of a graphical filter result, pairing an object key, element and element type with its
 * GraphicalFilterItem. It also carries symbology as plain values: level, color, line style,
 * weight, cell name, transparency and template name. Geometry is read through three getters,
 * returning a linear element, a point or a polyface.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IGraphicalFilterResultItem
    {
        ObjectKey ObjectKey { get; }
        ElementType ElementType { get; }
        Element Element { get; }
        GraphicalFilterItem GraphicalFilterItem { get; }
        
        /// <summary>
        /// Is this object a 3D object?
        /// </summary>
        bool Is3d { get; } // is this object a 3D object?

        LinearElement GetLinearElement();
        DPoint3d GetPoint();
        PolyfaceHeader GetPolyfaceHeader();

        
        string Level { get; }
        uint Color { get; }
        string LineStyle { get; }
        uint LineWeight { get; }
        string CellName { get; }
        double Transparency { get; }
        string TemplateName { get; }
    }
}
