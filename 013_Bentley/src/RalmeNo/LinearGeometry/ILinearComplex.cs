using Bentley.GeometryNET;
using Bentley.ECObjects;

namespace Bentley.RalmeNo.LinearGeometry
{
    // ILinearComplex interface implemented by complex element which have multiple components and lines.
    public interface ILinearComplex
    {
        /// <summary>
        /// Returns the component elements of a complex element, for example the lines, arcs and
        /// spirals of a LinearComplex.
        /// </summary>
        LinearElement[] GetSubLinearElements();
    }
}
